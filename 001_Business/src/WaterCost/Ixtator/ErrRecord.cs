using System.Windows.Forms;

namespace WaterCost.Ixtator
{
}
