using System.Data.SqlClient;
using System.Windows.Forms;
using VbLibrary;
using Business;

namespace WaterCost.Ixtator
{
}
