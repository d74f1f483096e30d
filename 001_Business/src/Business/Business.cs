/*
 * Gives the program one hub per project database: PrjModule opens a single non-pooled SQL Server
 * connection, checks the database version, then creates every calculation component and gives each
 * a back reference to itself. Through that reference the components can reach the Execute*
 * wrappers, which serialize use of the connection with a process-wide mutex and reopen it when it
 * has dropped. EnableCando and DisableCanDo create and drop global temporary tables that act as
 * flags across connections. ResourceMange exposes one shared image collection, ColIdexs holds
 * column positions, and IDataControl declares a read/write data hook.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Diagnostics;
using DataLayer = VbLibrary.DataLayer;

namespace Business
{
	/// <summary>
	///  为用户提供资源的访问方式，包括图片、菜单、工具栏及布局等。
	///  在Image中存储图片，在Layout中存储布局。
	///  在Menu中存储菜单，在ToolBar中存储工具栏。
	/// </summary>
	public class ResourceMange
	{
		/// <summary>
		/// 返回图片数组
		/// </summary>
		public static System.Windows.Forms.ImageList.ImageCollection Images
		{
			get
			{
				return m_RasourceContants.imageList.Images;
			}
		}
		/// <summary>
		/// Created once, when the type is first used, so every caller of Images gets the same
		/// collection and sees any image added or removed through it.
		/// </summary>
		static RasourceContants	m_RasourceContants=new RasourceContants();
	}

	/// <summary>
	/// 实现与用户工程相关的所有变量，包括文件名等，
	/// </summary>
	public class PrjModule
	{
		#region 门户功能
		/// <summary>
		/// Permission value passed to the constructor and read back through UserCanDo; nothing here
		/// changes it after construction.
		/// </summary>
		int m_UserCanDo;	// 用户具有的能力
		#endregion
		/// <summary>
		/// Result of VerInfo.UpdateVerInfo at construction; a value of 0 or less means the
		/// constructor stopped before creating any component.
		/// </summary>
		private int m_Version;			// 数据库版本控制
		/// <summary>
		/// Static and unnamed, so one lock is shared by every PrjModule in this process but not
		/// with other processes. A Mutex belongs to the thread that acquired it, so ReleaseMutex
		/// must run on that same thread. The same thread may acquire it again, and then needs one
		/// release for each acquire.
		/// </summary>
		static System.Threading.Mutex mtx=new System.Threading.Mutex();
		/// <summary>
		/// Blocks until the mutex is held. Each 10-second timeout shows a modal "database busy" box
		/// and, once that box is dismissed, waits again, so the method never gives up and never
		/// returns without the lock.
		/// </summary>
		public void LockConnection()
		{
			while(true)
			{
				bool rt=mtx.WaitOne(10000,true);
				if(!rt) 
				{
					MessageBox.Show("数据库忙...");
					continue;
				}
				else
				{
					break;
				}
			}
		}
		/// <summary>
		/// Must follow each LockConnection on the same thread; releasing a mutex the thread does
		/// not hold throws.
		/// </summary>
		public void UnLockConnection()
		{
			mtx.ReleaseMutex();
		}
		#region 工程属性
		/// <summary>
		/// The component fields below stay null when the version check fails. Otherwise each is
		/// created once in the constructor and given this module as TheModule.
		/// </summary>
		public Business.PrjManage.PrjProperty	m_PrjProperty;
		#endregion
		#region 手册
		public Business.PrjManualCal.PrjManualCal	m_PrjManualCal;
		public Business.PrjManualCal.PrjManual		m_PrjManual;
		#endregion
		#region 材料价差
		public  Business.PrjMaterialCal.PrjMaterialSort m_PrjMaterialSort;
		public  Business.PrjMaterialCal.PrjMaterialDetail m_PrjMaterialDetail;
		public 	Business.PrjMaterialCal.PrjMaterialDriveFee m_PrjMaterialDriveFee;
		public  Business.PrjMaterialCal.PrjMaterialDriveMain m_PrjMaterialDriveMain;
		public  Business.PrjMaterialCal.PrjMaterialDriveDetail m_PrjMaterialDriveDetail;
		#endregion 
		#region 机械
		public Business.PrjMachine.PrjMachineSort	m_PrjMachineSort;
		public Business.PrjMachine.PrjMachineMain	m_PrjMachineMain;
		public Business.PrjMachine.PrjMachineDetail	m_PrjMachineDetail;
		#endregion
		#region 地方水费
		public Business.PrjDfShui.PrjDParCal m_PrjDPar;
		public Business.PrjDfShui.PrjDMachineCal m_PrjDMachine;
		public Business.PrjDfShui.PrjDnotgrid m_PrjDTree;
		public Business.PrjDfShui.PrjFParCal m_PrjFpar;
		public Business.PrjDfShui.PrjFTreeCal m_PrjFTree;
		public Business.PrjDfShui.PrjFMachineKYJCal m_PrjFMachineKYJ;
		public Business.PrjDfShui.PrjFMachineSBCal m_PrjFMachineSB;
		public Business.PrjDfShui.PrjSTreeCal m_PrjSTree;
		public Business.PrjDfShui.PrjSParCal m_PrjSpar;
		public Business.PrjDfShui.PrjSMachineSBCal m_PrjSMachineSB;
		#endregion 
		#region 装配式块
		public Business.PrjAssort.PrjAssortMain		m_PrjAssortMain;
		public Business.PrjAssort.PrjAssortDetail	m_PrjAssortDetail;
		#endregion
		#region 工程造价
		/// <summary>
		/// Four parallel groups (Foundation, Setup, Semi, Ssl): the PrjPrice, PrjPriceRation and
		/// PrjRationDetail with the same suffix are linked to one another in the constructor.
		/// </summary>
		public Business.EngineePrice.PrjPrice			m_prjPriceFoundation;
		public Business.EngineePrice.PrjPrice			m_prjPriceSetup;
		public Business.EngineePrice.PrjPrice			m_prjPriceSemi;
		public Business.EngineePrice.PrjPrice			m_prjPriceSsl;
		public Business.EngineePrice.PrjPriceRation		m_prjPriceRationFoundation;
		public Business.EngineePrice.PrjPriceRation		m_prjPriceRationSetup;
		public Business.EngineePrice.PrjPriceRation		m_prjPriceRationSemi;
		public Business.EngineePrice.PrjPriceRation		m_prjPriceRationSsl;
		public Business.EngineePrice.PrjRationDetail	m_prjRationDetailFoundation;
		public Business.EngineePrice.PrjRationDetail	m_prjRationDetailSetup;
		public Business.EngineePrice.PrjRationDetail	m_prjRationDetailSemi;
		public Business.EngineePrice.PrjRationDetail	m_prjRationDetailSsl;
		#endregion 
		#region 暂列金额
		public Business.AppendRation.PrjAppendration	m_PrjAppendRation;
		public Business.AppendRation.PrjappendRationdetail m_Prjappendrationdetail;
		#endregion
		#region 取费表
		public Business.FetchFee.PrjFetchFeeCal			m_PrjFetchfee;
		public Business.FetchFee.PrjFetchFeedetailCal	m_PrjFetchFeeDetail;
		#endregion 
		#region 石方
		public Business.PrjStone.PrjStoneMainCal m_PrjStoneMain;
		public Business.PrjStone.PrjStoneTreecal m_PrjStoneTree;
		#endregion 
		#region 水表电费
		public Business.SBDriveFee.PrjSBDriveFee m_PrjSBDriveFee;
		public Business.MaterialFormal.PrjMaterialFormula m_PrjMaterialFormula;
		#endregion 
		#region 供应商管理
		//供应商模块缓存
		public Business.PrjStepGys.PrjStepFundation	m_PrjStepFundation;
		public Business.PrjStepGys.PrjStepMachineFix m_PrjStepMachineFix;
		public Business.PrjStepGys.PrjStepSteelFix m_PrjStepStellFix;
		public Business.PrjStepGys.PrjStepTempFee m_PrjStepTempFee;
		public Business.PrjStepGys.PrjStepOtherFee m_PrjStepOtherFee;
		public Business.PrjStepGys.ListPrice m_PrjLstPrice;
		#endregion 
		#region 资金计划
		public Business.PrjMoneyYyear.PrjMoneyYyear	m_PrjMoneyYyear;//资金计划
		public Business.prjfinalGYS.Prjmoneyinform	m_PrjMoneyYearInfo;//资金计划
		public Business.PrjMoneyYyear.PrjMoneyFlow	m_PrjmoneyFlow;//资金流量
		public Business.PrjMoneyYyear.PrjMoneyFlowDetail	m_PrjMoneyFlowDetail; //资金流量明细
		public Business.PrjMoneyYyear.PrjMoneyFinal m_prjMoneyFinal;//结算表
		public Business.prjfinalGYS.PrjAllGysinfor m_PrjMoneyFinalInfor;//资金计划结算表
		#endregion 

		public Business.PrjReportSort.PrjReportSort m_prjReportSort;
		public Business.PrjMoneyYyear.PrjMoneyPeopleMove m_prjMoneyPeopleMove;

		/// <summary>
		/// One physical connection per module, shared by all components and guarded by mtx; read it
		/// through Connection, which reconnects when needed.
		/// </summary>
		private SqlConnection m_Connection;			// 数据连接		
		public int Version 
		{
			get
			{
				return m_Version;
			}
		}
		/// <summary>
		/// Comes from the static FoundationConnstr user name rather than the SQL login in the
		/// connection string, so every module in the process reports the same user.
		/// </summary>
		public string CurrentUser
		{
			get
			{
				return DataLayer.FoundationConnstr.UserName;
			}
		}
		public int UserCanDo 
		{
			get 
			{
				return m_UserCanDo;
			}
		}
		/// <summary>
		/// Any state other than Open triggers Close and then Open, which replaces a broken or
		/// closed connection. After such a reopen, the active page's PurviewAuthentication runs, so
		/// TheItemForm and its ActivePage must already be set. The wrappers in this class read this
		/// property while holding the lock.
		/// </summary>
		public SqlConnection Connection
		{
			get
			{
				if(m_Connection.State!=ConnectionState.Open)
				{
					Debug.WriteLine("数据连接中断...");
					m_Connection.Close();
					m_Connection.Open();
					TheItemForm.ActivePage.PurviewAuthentication();
				}
				return m_Connection;
			}
		}
		/// <summary>
		/// dbName selects the database on the server named in FoundationConnstr. The connection is
		/// opened and the version checked before any component exists, so a failure to open throws
		/// out of the constructor.
		/// </summary>
		public PrjModule(string dbName,int userCando)
		{
			m_UserCanDo=userCando;
			string strCon=null;
			// A null or blank SqlUserName selects Windows authentication; otherwise the stored SQL
			// user and password are used. For example, SqlUserName "  " trims to length 0 and
			// gives Integrated Security=SSPI.
			if(null==DataLayer.FoundationConnstr.SqlUserName
				|| 0==DataLayer.FoundationConnstr.SqlUserName.Trim().Length)
				strCon=string.Format("Server={0}; Database={1}; Integrated Security=SSPI; Pooling=false",
					DataLayer.FoundationConnstr.SqlServName,
					dbName
					);
			else
				strCon=string.Format("Server={0}; Database={1}; User Id={2}; Password={3}; Pooling=false",
					DataLayer.FoundationConnstr.SqlServName,
					dbName,
					DataLayer.FoundationConnstr.SqlUserName,
					DataLayer.FoundationConnstr.SqlPassWord);
			// Pooling=false means closing this connection really ends the server session, and that
			// also ends any ## tables the session created.
			m_Connection=new SqlConnection(strCon);
			m_Connection.Open();
			m_Version=VersionControl.Version.VerInfo.UpdateVerInfo(m_Connection);
			// This early return leaves every component field null, so callers should check Version
			// before using them.
			if(m_Version<=0) return;
			m_PrjProperty=new Business.PrjManage.PrjProperty();		
			m_PrjManual=new Business.PrjManualCal.PrjManual();
			m_PrjManualCal=new Business.PrjManualCal.PrjManualCal();
			m_PrjMaterialSort=new Business.PrjMaterialCal.PrjMaterialSort();	
			m_PrjMaterialDetail=new Business.PrjMaterialCal.PrjMaterialDetail();	
			m_PrjMaterialDriveFee=new Business.PrjMaterialCal.PrjMaterialDriveFee();
			m_PrjMaterialDriveMain=new Business.PrjMaterialCal.PrjMaterialDriveMain();
			m_PrjMaterialDriveDetail=new Business.PrjMaterialCal.PrjMaterialDriveDetail();
			m_PrjMachineSort=new Business.PrjMachine.PrjMachineSort();	
			m_PrjMachineMain=new Business.PrjMachine.PrjMachineMain();
			m_PrjMachineDetail=new Business.PrjMachine.PrjMachineDetail();		
			m_PrjDPar=new Business.PrjDfShui.PrjDParCal();
			m_PrjDMachine=new Business.PrjDfShui.PrjDMachineCal();
			m_PrjDTree=new Business.PrjDfShui.PrjDnotgrid();
			m_PrjFTree=new Business.PrjDfShui.PrjFTreeCal();
			m_PrjFpar=new Business.PrjDfShui.PrjFParCal();
			m_PrjFMachineSB=new Business.PrjDfShui.PrjFMachineSBCal();
			m_PrjFMachineKYJ=new Business.PrjDfShui.PrjFMachineKYJCal();
			m_PrjSTree=new Business.PrjDfShui.PrjSTreeCal();
			m_PrjSpar=new Business.PrjDfShui.PrjSParCal();
			m_PrjSMachineSB=new Business.PrjDfShui.PrjSMachineSBCal();
			m_PrjAssortMain=new Business.PrjAssort.PrjAssortMain();
			m_PrjAssortDetail=new Business.PrjAssort.PrjAssortDetail();
			m_prjPriceFoundation=new Business.EngineePrice.PrjPrice();
			m_prjPriceSetup=new Business.EngineePrice.PrjPrice();	
			m_prjPriceSemi=new Business.EngineePrice.PrjPrice();	
			m_prjPriceSsl=new Business.EngineePrice.PrjPrice();
			m_prjPriceRationFoundation=new Business.EngineePrice.PrjPriceRation();
			m_prjPriceRationSetup=new Business.EngineePrice.PrjPriceRation();	
			m_prjPriceRationSemi=new Business.EngineePrice.PrjPriceRation();
			m_prjPriceRationSsl=new Business.EngineePrice.PrjPriceRation();
			m_prjRationDetailFoundation=new Business.EngineePrice.PrjRationDetail();
			m_prjRationDetailSetup=new Business.EngineePrice.PrjRationDetail();
			m_prjRationDetailSemi=new Business.EngineePrice.PrjRationDetail();
			m_prjRationDetailSsl=new Business.EngineePrice.PrjRationDetail();

			// In each group, the price ration and the price share one detail object, and that
			// detail points back to the price. For example, m_prjPriceSetup and
			// m_prjPriceRationSetup both reach m_prjRationDetailSetup, whose ThePrice is
			// m_prjPriceSetup.
			m_prjPriceRationFoundation.TheDetail=m_prjRationDetailFoundation;
			m_prjPriceRationSetup.TheDetail=m_prjRationDetailSetup;
			m_prjPriceRationSemi.TheDetail=m_prjRationDetailSemi;
			m_prjPriceRationSsl.TheDetail=m_prjRationDetailSsl;
			m_prjPriceFoundation.TheDetail=m_prjRationDetailFoundation;
			m_prjPriceSetup.TheDetail=m_prjRationDetailSetup;
			m_prjPriceSemi.TheDetail=m_prjRationDetailSemi;
			m_prjPriceSsl.TheDetail=m_prjRationDetailSsl;
			m_prjRationDetailFoundation.ThePrice=m_prjPriceFoundation;
			m_prjRationDetailSetup.ThePrice=m_prjPriceSetup;
			m_prjRationDetailSemi.ThePrice=m_prjPriceSemi;
			m_prjRationDetailSsl.ThePrice=m_prjPriceSsl;

			m_PrjAppendRation=new Business.AppendRation.PrjAppendration();
			m_Prjappendrationdetail=new Business.AppendRation.PrjappendRationdetail();
			
			m_PrjFetchfee=new Business.FetchFee.PrjFetchFeeCal();
			m_PrjFetchFeeDetail=new Business.FetchFee.PrjFetchFeedetailCal();

			m_PrjStoneMain=new Business.PrjStone.PrjStoneMainCal();
			m_PrjStoneTree=new Business.PrjStone.PrjStoneTreecal();

			m_PrjSBDriveFee=new Business.SBDriveFee.PrjSBDriveFee();
			m_PrjMaterialFormula=new Business.MaterialFormal.PrjMaterialFormula();
			
			m_PrjStepFundation=new Business.PrjStepGys.PrjStepFundation();
			m_PrjStepMachineFix=new Business.PrjStepGys.PrjStepMachineFix();
			m_PrjStepStellFix=new Business.PrjStepGys.PrjStepSteelFix();
			m_PrjStepTempFee=new Business.PrjStepGys.PrjStepTempFee();
			m_PrjStepOtherFee=new Business.PrjStepGys.PrjStepOtherFee();
			m_PrjLstPrice=new Business.PrjStepGys.ListPrice();

			m_PrjMoneyYyear=new Business.PrjMoneyYyear.PrjMoneyYyear();
			m_PrjMoneyYearInfo=new Business.prjfinalGYS.Prjmoneyinform();
			m_PrjmoneyFlow=new Business.PrjMoneyYyear.PrjMoneyFlow();
			m_PrjMoneyFlowDetail=new Business.PrjMoneyYyear.PrjMoneyFlowDetail();
			m_prjMoneyFinal=new Business.PrjMoneyYyear.PrjMoneyFinal();
			m_PrjMoneyFinalInfor=new Business.prjfinalGYS.PrjAllGysinfor();

			m_prjMoneyPeopleMove=new Business.PrjMoneyYyear.PrjMoneyPeopleMove();

			m_prjReportSort=new Business.PrjReportSort.PrjReportSort();

			// Back references are set only after every component exists, so a component can reach
			// its siblings through TheModule once construction finishes. A component added above
			// also needs a line here.
			m_PrjProperty.TheModule=this;
			m_PrjManual.TheModule=this;
			m_PrjManualCal.TheModule=this;
			m_PrjMaterialSort.TheModule=this;
			m_PrjMaterialDetail.TheModule=this;
			m_PrjMaterialDriveFee.TheModule=this;
			m_PrjMaterialDriveMain.TheModule=this;
			m_PrjMaterialDriveDetail.TheModule=this;
			m_PrjMachineSort.TheModule=this;
			m_PrjMachineMain.TheModule=this;
			m_PrjMachineDetail.TheModule=this;
			m_PrjDPar.TheModule=this;
			m_PrjDTree.TheModule=this;
			m_PrjDMachine.TheModule=this;
			m_PrjFTree.TheModule=this;
			m_PrjFpar.TheModule=this;
			m_PrjFMachineSB.TheModule=this;
			m_PrjFMachineKYJ.TheModule=this;
			m_PrjSTree.TheModule=this;
			m_PrjSpar.TheModule=this;
			m_PrjSMachineSB.TheModule=this;
			m_PrjAssortMain.TheModule=this;
			m_PrjAssortDetail.TheModule=this;
			m_prjPriceFoundation.TheModule=this;
			m_prjPriceSetup.TheModule=this;
			m_prjPriceSemi.TheModule=this;
			m_prjPriceSsl.TheModule=this;
			m_prjPriceRationFoundation.TheModule=this;
			m_prjPriceRationSetup.TheModule=this;
			m_prjPriceRationSemi.TheModule=this;
			m_prjPriceRationSsl.TheModule=this;
			m_prjRationDetailFoundation.TheModule=this;
			m_prjRationDetailSetup.TheModule=this;
			m_prjRationDetailSemi.TheModule=this;
			m_prjRationDetailSsl.TheModule=this;
			m_PrjAppendRation.TheModule=this;
			m_Prjappendrationdetail.TheModule=this;
			m_PrjFetchfee.TheModule=this;
			m_PrjFetchFeeDetail.TheModule=this;
			m_PrjStoneMain.TheModule=this;
			m_PrjStoneTree.TheModule=this;
			m_PrjSBDriveFee.TheModule=this;
			m_PrjMaterialFormula.TheModule=this;
			m_PrjStepFundation.TheModule=this;
			m_PrjStepMachineFix.TheModule=this;
			m_PrjStepStellFix.TheModule=this;
			m_PrjStepTempFee.TheModule=this;
			m_PrjStepOtherFee.TheModule=this;
			m_PrjLstPrice.TheModule=this;
			m_PrjMoneyYyear.TheModule=this;
			m_PrjMoneyYearInfo.TheModule=this;
			m_PrjmoneyFlow.TheModule=this;
			m_PrjMoneyFlowDetail.TheModule=this;
			m_prjMoneyFinal.TheModule=this;
			m_PrjMoneyFinalInfor.TheModule=this;
			m_prjMoneyPeopleMove.TheModule=this;

			m_prjReportSort.TheModule=this;
		}
		/// <summary>
		/// The class has no Dispose, so the connection stays open for the object's whole life and
		/// closes only when the garbage collector finalizes it.
		/// </summary>
		~PrjModule()
		{
			if(m_Connection!=null) m_Connection.Close();
		}
		/// <summary>
		/// Main form. It must be set before Connection has to reopen, because reopening calls its
		/// ActivePage.
		/// </summary>
		public WaterCost.Ixtator.FormItem TheItemForm = null;		// 主窗体
		/// <summary>
		/// Starts empty; nothing in this class adds to it or reads it.
		/// </summary>
		public System.Collections.ArrayList TheDataAccessList = new System.Collections.ArrayList( );		// 数据接口列表

		/// <summary>
		/// Uses a global temporary table as a flag visible to every connection on the server.
		/// SELECT INTO creates the table; if it already exists, the statement fails, the error goes
		/// to HandleOtherExption and false is returned. For example, with database P1 and a cando
		/// named X, the single-user table is ##P1X.
		/// </summary>
		public bool EnableCando(VbLibrary.CanDoEnum cando,bool multiUser)
		{
			bool rt=true;
			try
			{
				this.LockConnection();
				string txtSQL=null;
				// In multi-user mode the hash of the user name is appended, which gives each user
				// a separate flag. The brackets keep the name valid when the hash is negative and
				// so contains a minus sign.
				if(multiUser)
					txtSQL="SELECT 1 AS CANDO INTO [##"+Connection.Database+cando.ToString()+DataLayer.FoundationConnstr.UserName.GetHashCode().ToString( )+"]";
				else
					txtSQL="SELECT 1 AS CANDO INTO ##"+Connection.Database+cando.ToString();
				// Runs under the lock, so testing for the flag and creating it happen in one
				// statement on the shared connection.
				DataLayer.SqlHelper.ExecuteNonQuery(Connection,CommandType.Text,txtSQL);
			}
			catch(Exception e)
			{
				Business.Function.ExceptionFinction.HandleOtherExption(e,this);
				rt=false;
			}
			finally
			{
				this.UnLockConnection();
			}
			return rt;
		}
		/// <summary>
		/// Drops the table that EnableCando created, built from the same parts, so multiUser must
		/// match the value used there. Failures, such as dropping a table that does not exist, go
		/// to HandleOtherExption and are not reported to the caller.
		/// </summary>
		public void DisableCanDo(VbLibrary.CanDoEnum cando,bool multiUser)
		{
			try
			{
				this.LockConnection();
				string txtSQL=null;
				if(multiUser)
					txtSQL="DROP TABLE [##"+Connection.Database+cando.ToString()+DataLayer.FoundationConnstr.UserName.GetHashCode().ToString()+"]";
				else
					txtSQL="DROP TABLE ##"+Connection.Database+cando.ToString();
				DataLayer.SqlHelper.ExecuteNonQuery(Connection,CommandType.Text,txtSQL);
			}
			catch(Exception e)
			{
				Business.Function.ExceptionFinction.HandleOtherExption(e,this);
			}
			finally
			{
				this.UnLockConnection();
			}
		}
		#region 数据库操作

		/// <summary>
		/// Every wrapper below follows one pattern: take the lock, run the SqlHelper call on
		/// Connection, and release the lock in finally. Any exception is discarded, so a failure
		/// here returns 0, the same as a command that affected no rows.
		/// </summary>
		public int ExecuteNonQuery(CommandType commandType, string commandText, params SqlParameter[] commandParameters)
		{
			try
			{
				this.LockConnection();
				return DataLayer.SqlHelper.ExecuteNonQuery(Connection,commandType,commandText,commandParameters);
			}
			catch(Exception )
			{
			}
			finally
			{
				this.UnLockConnection();
			}
			return 0;
		}
		public int ExecuteNonQuery(CommandType commandType, string commandText)
		{
			try
			{
				this.LockConnection();
				return DataLayer.SqlHelper.ExecuteNonQuery(Connection,commandType,commandText);
			}
			catch(Exception )
			{
			}
			finally
			{
				this.UnLockConnection();
			}
			return 0;
		}
		/// <summary>
		/// spName names a stored procedure, and parameterValues are passed to SqlHelper in order.
		/// </summary>
		public int ExecuteNonQuery(string spName, params object[] parameterValues)
		{
			try
			{
				this.LockConnection();
				return DataLayer.SqlHelper.ExecuteNonQuery(Connection,spName,parameterValues);
			}
			catch(Exception )
			{
			}
			finally
			{
				this.UnLockConnection();
			}
			return 0;
		}
		/// <summary>
		/// Returns null when the query throws, so callers must check for null before using the
		/// DataSet.
		/// </summary>
		public DataSet ExecuteDataset(CommandType commandType, string commandText)
		{
			try
			{
				this.LockConnection();
				return DataLayer.SqlHelper.ExecuteDataset(Connection,commandType, commandText);
			}
			catch(Exception )
			{
			}
			finally
			{
				this.UnLockConnection();
			}
			return null;
		}
		public DataSet ExecuteDataset(CommandType commandType, string commandText, params SqlParameter[] commandParameters)
		{
			try
			{
				this.LockConnection();
				return DataLayer.SqlHelper.ExecuteDataset(Connection,commandType,commandText,commandParameters);
			}
			catch(Exception )
			{
			}
			finally
			{
				this.UnLockConnection();
			}
			return null;
		}
		public DataSet ExecuteDataset(string spName, params object[] parameterValues)
		{
			try
			{
				this.LockConnection();
				return DataLayer.SqlHelper.ExecuteDataset(Connection,spName,parameterValues);
			}
			catch(Exception )
			{
			}
			finally
			{
				this.UnLockConnection();
			}
			return null;
		}
		/// <summary>
		/// The lock is released on return while the reader is still open on the shared connection.
		/// The reader must therefore be closed before any other command runs on this module. A
		/// failure returns null.
		/// </summary>
		public SqlDataReader ExecuteReader(CommandType commandType, string commandText)
		{
			try
			{
				this.LockConnection();
				return DataLayer.SqlHelper.ExecuteReader(Connection,commandType, commandText);
			}
			catch(Exception )
			{
			}
			finally
			{
				this.UnLockConnection();
			}
			return null;
		}
		public SqlDataReader ExecuteReader(CommandType commandType, string commandText, params SqlParameter[] commandParameters)
		{
			try
			{
				this.LockConnection();
				return DataLayer.SqlHelper.ExecuteReader(Connection, commandType, commandText, commandParameters);
			}
			catch(Exception )
			{
			}
			finally
			{
				this.UnLockConnection();
			}
			return null;
		}
		public SqlDataReader ExecuteReader(string spName, params object[] parameterValues)
		{
			try
			{
				this.LockConnection();
				return DataLayer.SqlHelper.ExecuteReader(Connection,spName,parameterValues);
			}
			catch(Exception )
			{
			}
			finally
			{
				this.UnLockConnection();
			}
			return null;
		}
		/// <summary>
		/// Returns null on failure, which callers cannot tell apart from a query that returned no
		/// rows.
		/// </summary>
		public object ExecuteScalar(CommandType commandType, string commandText)
		{
			try
			{
				this.LockConnection();
				return DataLayer.SqlHelper.ExecuteScalar(Connection,commandType,commandText);
			}
			catch(Exception )
			{
			}
			finally
			{
				this.UnLockConnection();
			}
			return null;
		}
		public object ExecuteScalar(CommandType commandType, string commandText, params SqlParameter[] commandParameters)
		{
			try
			{
				this.LockConnection();
				return DataLayer.SqlHelper.ExecuteScalar(Connection,commandType,commandText,commandParameters);
			}
			catch(Exception )
			{
			}
			finally
			{
				this.UnLockConnection();
			}
			return null;
		}
		public object ExecuteScalar(string spName, params object[] parameterValues)
		{
			try
			{
				this.LockConnection();
				return DataLayer.SqlHelper.ExecuteScalar(Connection,spName,parameterValues);
			}
			catch(Exception )
			{
			}
			finally
			{
				this.UnLockConnection();
			}
			return null;
		}
		#endregion
	}

	/// <summary>
	/// 记录列索引
	/// </summary>
	public class ColIdexs
	{
		/// <summary>
		/// -1 marks a column whose index has not been set.
		/// </summary>
		public int ID=-1;
		public int TreeCode=-1;
		public int Formual=-1;
		public int Result=-1;
	}
	/// <summary>
	/// 负责数据的获取和存储
	/// </summary>
	public interface IDataControl
	{
		/// <summary>
		/// 更新数据
		/// </summary>
		/// <param name="read">是写入还是读出</param>
		/// <param name="par">附加参数</param>
		void UpdateData(bool read,object par);
	}
}
