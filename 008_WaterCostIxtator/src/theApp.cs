/*
 * Starts the application by signing the user in, either silently from stored login settings or
 * through a login dialog. Only after Login returns true does Main read the server, user and
 * password from FoundationConnstr, fill the main form's status bar and run that form.
 */
namespace WaterCost.Ixtator {
using System;
using System.Windows.Forms;
using Microsoft.Win32;
using System.Data.OleDb;
using System.Data.SqlClient;
using VbLibrary.DataLayer;
using VbLibrary;
using WaterCost.Ixtator;
using WaterCost.Ixtator.Dialog;
using WaterCost.Ixtator.Struct;

#region 主程序

class theApp
{
	[STAThread]
	static void Main( string[] args)
	{
		try
		{
			SpacialInitialize();
			bool autoLogin = false;
			// A false result from the dialog or from an exception ends the program before any form
			// is shown.
			if (!Login(ref autoLogin)) return;
			string strSql = FoundationConnstr.SqlServName ;
			string strUser = FoundationConnstr.SqlUserName ;
			string strPass = FoundationConnstr.SqlPassWord ;

			FormMain.theMainForm.statusBarSql.Text = "服务器："+ strSql  ;
			FormMain.theMainForm.statusBarUser.Text = "用户："+ FoundationConnstr.UserName ;
			FormMain.theMainForm.statusBarTime.Text = "登录时间："+ System.DateTime.Now  ;

			strPass = strPass.Trim();
			int dd = ADLL.III(ref strSql,ref strUser,ref strPass);
			Application.Run(FormMain.theMainForm);			
		}
		finally 
		{
		}
	}
	static void SpacialInitialize()
	{
	}

	static bool Login(ref bool autoLogin)
	{
		try
		{	
			//自动注册
			LoginConfig loginConfigStruct=(LoginConfig)ConfigManager.Read("LoginConfig") ;
			bool connError = false;
			// Stored settings are tried in order: auto-login must be on, the GsFoundation
			// connection must succeed, then the default user must log in; the first failure falls
			// through to the dialog.
			if (!loginConfigStruct.m_AutoLogin) connError=true ;	
			else if (FoundationConnstr.Initial(loginConfigStruct.m_SqlServName, loginConfigStruct.m_SqlServUser, loginConfigStruct.m_SqlServPass, "GsFoundation") != FoundationConnstr.DbConnetError.Success) 
                connError = true;
			else if(!FoundationConnstr.LoginSql(loginConfigStruct.m_DefaultUser,loginConfigStruct.m_DefaultPass)) connError=true ;
			if (connError)
			{
				// The dialog starts from the stored settings, and its LoginSuccess becomes the
				// result.
				DlgLogin theDlg = new DlgLogin(loginConfigStruct,true);
				theDlg.ShowDialog();
				return (theDlg.LoginSuccess);
			}
			else return true;					
		}
		catch (Exception e) 
		{
			// An exception from reading settings, connecting or the dialog is reported and treated
			// as a failed login.
			Business.Function.ExceptionFinction.HandleOtherExption(e, "登录失败");
			return false;				
		}
		finally
		{
		}
	}

}

#endregion
}
