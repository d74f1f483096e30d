using System.Data.SqlClient;
using System.Security.Cryptography;
using System.Windows.Forms;

namespace VbLibrary.DataLayer
{
}
