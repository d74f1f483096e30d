using System.Data.SqlClient;
using System.Windows.Forms;
using CommonCSharp.Function;

namespace WaterCost.Ixtator
{
}
