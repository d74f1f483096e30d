/*
 * Defines the abstract base for report templates whose data is kept in the database under each
 * report's name. A subclass supplies ReportName, the template file name and the code that writes
 * sheets into the cell control. The base class keys every stored-procedure call on ReportName,
 * stores the report file and a binary-serialized options object, and reads a sort order. The
 * constructor reads that order at once. GetReportList in ReportUtility calls SetPath after
 * construction, so TempletFileFullName has a value only once SetPath has run. Reports compare by
 * ReportName so that a collection of them can be sorted.
 */
using System;
using System.IO;
using System.Data;
using System.Data.SqlClient;
using System.Runtime.Serialization.Formatters.Binary;
using AxCELL50Lib;
using System.Diagnostics;

namespace Business.DataAccess.PrjReport.ReportClass
{ 
	public abstract class ReportBase:IComparable
	{
		/// <summary>
		/// Full template path built by SetPath; it stays null until SetPath is called.
		/// </summary>
		protected string _fileFullName;
		/// <summary>
		/// Sort order read once in the constructor; SetSmallOrder writes a new order to the
		/// database but does not update this field.
		/// </summary>
		protected int _SmallOrder;
		protected PrjModule _module;
		public ReportBase(PrjModule module)
		{
			_module =module;
			// Queries the database during construction, so the module must already be able to run
			// commands; any failure leaves the order at 0.
			_SmallOrder=this.GetSmallOrder();
		}


		/// <summary>
		/// Key for every stored-procedure call below and the sort key used by CompareTo and
		/// ToString.
		/// </summary>
		protected abstract string ReportName{get;}
		public abstract string ReportSortName{get;}
		public abstract bool NeedSetFormat{get;}
		public string TempletFileFullName
		{
			get
			{
				return _fileFullName;
			}
		}

		protected abstract string TempletFileName{get;}

		/// <summary>
		/// 往工作表中输出工程预算报表
		/// </summary>
		/// <param name="cell">报表控件</param>
		public abstract bool WriteWorkSheet(AxCELL50Lib.AxCell cell,int beginSheetIndex,int endSheetIndex);
		

		#region 辅助函数
		/// <summary>
		/// Joins the folder and the template name with exactly one backslash: D:\Rpt and D:\Rpt\
		/// both give D:\Rpt\ followed by the name, while a null or empty folder leaves the bare
		/// template name.
		/// </summary>
		public void SetPath(string Path)
		{
			if(Path ==null || Path.Length==0)
			{
				_fileFullName =TempletFileName;
			}
			else if(Path.EndsWith("\\"))
			{
				_fileFullName =Path + TempletFileName;
			}
			else
				_fileFullName =Path + "\\" + TempletFileName;

		}

		public void SetSmallOrder(int order)
		{
			_module.ExecuteScalar
				(
					CommandType.StoredProcedure,
					"[dbo].[GS_ItemReports_UpdateSmallOrder]",
					new SqlParameter("@Name",SqlDbType.NVarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Proposed,ReportName),
					new SqlParameter("@SmallOrder",SqlDbType.Int,4,ParameterDirection.Input,false,10,0,"",DataRowVersion.Proposed,order)
					);
		}

		/// <summary>
		/// 打开Excel报表之前，需要设置报表格式
		/// </summary>
		/// <returns>返回是否已经对报表格式进行设置</returns>
		public virtual bool SetReportFormat()
		{
			return false;
		}

		#region IComparable 成员
		/// <summary>
		/// Uses culture-sensitive string comparison of ReportName; a non-report argument is
		/// compared against the empty string, so it sorts before any report with a non-empty name.
		/// </summary>
		public int CompareTo(object obj)
		{
			if(obj is ReportBase)
			{
				ReportBase r =(ReportBase)obj;
				return this.ReportName.CompareTo(r.ReportName);
			}
			else
				return this.ReportName.CompareTo("");
		}

		#endregion
		#endregion

		#region 报表操作函数
		/// <summary>
		/// 存储报表文件
		/// </summary>
		/// <param name="buffer">报表文件缓冲区</param>
		public void SaveReport(byte[] buffer)
		{
			try
			{
				// Sends the whole buffer as an image parameter sized to its length, keyed on this
				// report's name.
				_module.ExecuteScalar
					(
						CommandType.StoredProcedure,
						"[dbo].[GS_ItemReports_SaveReportFile]",
						new SqlParameter("@Name",SqlDbType.NVarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Proposed,ReportName),
						new SqlParameter("@ReportFile",SqlDbType.Image,buffer.Length,ParameterDirection.Input,false,0,0,"",DataRowVersion.Proposed,buffer)
						);
			}
			catch(Exception)
			{
				throw;
			}
		}

		/// <summary>
		/// 打开报表文件
		/// </summary>
		/// <returns>报表文件缓冲区</returns>
		public byte[] OpenReport()
		{
			byte[] o=null;
			try
			{
				object objBuffer=_module.ExecuteScalar
					(
						CommandType.StoredProcedure,
						"dbo.GS_ItemReports_OpenReportFile",
						new SqlParameter("@Name",SqlDbType.NVarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Proposed,ReportName)
					);
				// A missing row and a NULL column both give null; a database or cast error is also
				// turned into null by the catch below.
				if(objBuffer ==null || objBuffer.Equals(DBNull.Value))
					return null;

				o =(byte[])objBuffer;
			}
			catch(Exception)
			{
				o=null;
			}
			return o;
		}

		/// <summary>
		/// Reads the options blob written by SaveOption and deserializes it with BinaryFormatter,
		/// so the stored object's type must still be loadable here; any failure is written to debug
		/// output and null is returned.
		/// </summary>
		public object LoadOption()
		{
			object o=null;
			try
			{
				object objBuffer=_module.ExecuteScalar
					(
						CommandType.StoredProcedure,
						"dbo.GS_ItemReports_GetOption",
						new SqlParameter("@Name",SqlDbType.NVarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Proposed,ReportName)
					);
				
				if(objBuffer ==null)
					return null;
				byte[] buffer =(byte[])objBuffer;
				
				MemoryStream streamBuffer =new MemoryStream(buffer);
				BinaryFormatter bf =new BinaryFormatter();
				o =bf.Deserialize(streamBuffer);
			}
			catch(Exception ex)
			{
				System.Diagnostics.Debug.WriteLine(ex.Message);
				o=null;
			}
			return o;
		}

		/// <summary>
		/// Serializes o with BinaryFormatter, so its type must be serializable; exceptions are not
		/// caught here and reach the caller.
		/// </summary>
		public void SaveOption(object o)
		{
			BinaryFormatter bf =new BinaryFormatter();
			MemoryStream ms =new MemoryStream();
			bf.Serialize(ms,o);
			byte[] buffer =ms.ToArray();

			_module.ExecuteScalar
				(
					CommandType.StoredProcedure,
					"[dbo].[GS_ItemReports_SetOption]",
					new SqlParameter("@Name",SqlDbType.NVarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Proposed,ReportName),
					new SqlParameter("@OptionObject",SqlDbType.Image,buffer.Length,ParameterDirection.Input,false,0,0,"",DataRowVersion.Proposed,buffer)
				);
			
		}

		public int GetSmallOrder()
		{
			int result=0;
			try
			{
				object o=_module.ExecuteScalar
					(
						CommandType.StoredProcedure,
						"[dbo].[GS_ItemReports_GetSmallOrder]",
						new SqlParameter("@Name",SqlDbType.NVarChar,100,ParameterDirection.Input,false,0,0,"",DataRowVersion.Proposed,ReportName)
					);
				// A null result or text that is not an integer throws here, and the empty catch
				// leaves the result at 0.
				result =int.Parse(o.ToString());
			}
			catch(Exception)
			{

			}
			return result;
		}

		#endregion

		public override string ToString()
		{
			return (this.ReportName);
		}


}

	public class frm_option
	{
		public bool report;
		public int dblprice;
	}

	public class frm_sumEngineer
	{
		public bool IsPrintEndSon;
	}

}
