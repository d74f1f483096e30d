using System.Windows.Forms;

namespace Business.Function
{
}
