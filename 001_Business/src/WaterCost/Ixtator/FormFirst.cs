using System.Data.SqlClient;
using System.Windows.Forms;

namespace WaterCost.Ixtator
{
}
