/*
 * Acts as a per-user login lock in SQL Server: login creates a global temporary table named from
 * the user string's hash code, and logout drops it.
 */
using System;
using System.Data;
using System.Windows.Forms;

using Business.Function;
using VbLibrary.DataLayer;

namespace Business.RightManage
{
	public class Right
	{
		/// <summary>
		/// 建立临时表相当于抢的机制，抢到就可以继续访问。
		/// </summary>
		public static bool UserLoginIn ( string user )
		{
			try
			{	
				// SELECT INTO fails when that table already exists, so a repeated login for the
				// same name returns false; a null user also lands in the catch.
				SqlHelper.ExecuteNonQuery( FoundationConnstr.ConnStr, 
					CommandType.Text, string.Format(@"SELECT 1 AS CANDO INTO [##USER_{0}]", user.GetHashCode() ) );

				return true;
			}
			catch ( Exception ex )
			{
				ExceptionFinction.HandleOtherExption ( ex ) ;
				return false;
			}
		}
		public static void UserLogout ( string user )
		{
			try
			{
				SqlHelper.ExecuteNonQuery( FoundationConnstr.ConnStr, 
					CommandType.Text, string.Format(@"DROP TABLE [##USER_{0}]", user.GetHashCode() ) );
			}
			catch ( Exception ex )
			{
				ExceptionFinction.HandleOtherExption ( ex ) ;
			}
		}
	}
}
