using Business;
using Business.Function;
using System.Windows.Forms;

namespace WaterCost.Ixtator
{
}
