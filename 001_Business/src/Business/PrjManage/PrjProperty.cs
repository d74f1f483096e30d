/*
 * Exposes one project settings row, m_Row, as typed properties that index it by the positions in
 * PrjPropertyCols. The select and update commands both use stored procedures on the shared
 * connection. The update takes its parameters from m_Row, so edits made through the setters are
 * what get saved. With no row loaded, getters return null, 0, false or an empty string, and
 * setters do nothing.
 */
using Business.Static;
using System.Data.SqlClient;
using System.Data;
namespace Business.PrjManage
{
	public class PrjProperty:PrjDataAccess
	{
		public string  PrjName
		{
			// A DBNull cell comes back as an empty string, because DBNull.ToString returns that,
			// so a loaded row never yields null here.
			get{return m_Row==null?null:m_Row[PrjPropertyCols.ColItemName].ToString();}
			// With no row loaded the value is dropped without error.
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColItemName]=value;}
		}
		public string EditerName
		{
			get{return m_Row==null?null:m_Row[PrjPropertyCols.ColEditerName].ToString();}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColEditerName]=value;}
		}
		public string CheckerName
		{
			get{return m_Row==null?null:m_Row[PrjPropertyCols.ColCheckerName].ToString();}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColCheckerName]=value;}
		}
		public string EditerCode
		{
			get{return m_Row==null?null:m_Row[PrjPropertyCols.ColEditerCode].ToString();}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColEditerCode]=value;}
		}
		public string CheckerCode
		{
			get{return m_Row==null?null:m_Row[PrjPropertyCols.ColCheckerCode].ToString();}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColCheckerCode]=value;}
		}
	
		public string EditUnit
		{
			get{return m_Row==null?null:m_Row[PrjPropertyCols.ColEditUnit].ToString();}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColEditUnit]=value;}
		}
		public string  EditTime
		{
			get{return m_Row==null?null:m_Row[PrjPropertyCols.ColEditTime].ToString();}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColEditTime]=value;}
		}
		public string  BuildUnit
		{
			get{return m_Row==null?null:m_Row[PrjPropertyCols.ColBuildUnit].ToString();}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColBuildUnit]=value;}
		}
		public string  CheckUnit
		{
			get{return m_Row==null?null:m_Row[PrjPropertyCols.ColCheckUnit].ToString();}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColCheckUnit]=value;}
		}
		public string  ConstructUnit
		{
			get{return m_Row==null?null:m_Row[PrjPropertyCols.ColConstructUnit].ToString();}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColConstructUnit]=value;}
		}
		public string  WatchUnit
		{
			get{return m_Row==null?null:m_Row[PrjPropertyCols.ColWatchUnit].ToString();}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColWatchUnit]=value;}
		}
		public string ItemPlace
		{
			get{return m_Row==null?null:m_Row[PrjPropertyCols.ColItemPlace].ToString();}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColItemPlace]=value;}
		}
		public decimal  TotalFee
		{
			// Reads the cell's text and parses it rather than casting. A stored 12.5 round-trips
			// as "12.5", but an empty or DBNull cell makes decimal.Parse throw a FormatException.
			get{return m_Row==null?0:decimal.Parse(m_Row[PrjPropertyCols.ColTotalFee].ToString());}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColTotalFee]=value;}
		}

			
		public string RationSort
		{
			// This is the only text property that returns an empty string instead of null when no
			// row is loaded.
			get{return m_Row==null?"":m_Row[PrjPropertyCols.ColRationSort].ToString();}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColRationSort]=value;}
		}
		public int RationSortID
		{
			// Reads m_Row without a null check and has no setter, so a row must be loaded before
			// reading. The text is parsed to an int, and empty text throws.
			get{return int.Parse(m_Row[PrjPropertyCols.ColRationSortID].ToString());}
		}
		//已配手册乘数
		public decimal  ManualNum
		{
			get{return m_Row==null?0:decimal.Parse(m_Row[PrjPropertyCols.ColManualNUm].ToString());}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColManualNUm]=value;}
		}
		//配合比材料乘数
		public decimal  MaterialNum
		{
			get{return m_Row==null?0:decimal.Parse(m_Row[PrjPropertyCols.ColMaterialNum].ToString());}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColMaterialNum]=value;}
		}
		//机械乘数
		public decimal  MachineNum
		{
			get{return m_Row==null?0:decimal.Parse(m_Row[PrjPropertyCols.ColMachineNum].ToString());}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColMachineNum]=value;}
		}
		//是否限价
		public bool  LimitPrice
		{
			// bool.Parse accepts the "True" or "False" text that a boolean cell produces, ignoring
			// case. Any other text, including an empty DBNull cell, throws.
			get{return m_Row==null?false:bool.Parse(m_Row[PrjPropertyCols.ColLimitMaterialPrice].ToString());}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColLimitMaterialPrice]=value;}
		}
		//计算公式
		public string MaterialCalFormula
		{
			get{return m_Row==null?null:m_Row[PrjPropertyCols.ColMaterialCalFormula].ToString();}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColMaterialCalFormula]=value;}
		}
		//备注
		public string  Memo
		{
			get{return m_Row==null?null:m_Row[PrjPropertyCols.ColMemo].ToString();}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColMemo]=value;}
		}

		//是否是供应商解析
		public bool  ckbISGys
		{
			// Same parse rules as LimitPrice, read from position 20.
			get{return m_Row==null?false:bool.Parse(m_Row[PrjPropertyCols.ColckbISGys].ToString());}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColckbISGys]=value;}
		}
		//供应商系数
		public decimal  GysNum
		{
			get{return m_Row==null?0:decimal.Parse(m_Row[PrjPropertyCols.ColGysNum].ToString());}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColGysNum]=value;}
		}

		public decimal  CalcluteUnit
		{
			get{return m_Row==null?0:decimal.Parse(m_Row[PrjPropertyCols.ColCalcluteUnit].ToString());}
			set{if(m_Row!=null)m_Row[PrjPropertyCols.ColCalcluteUnit]=value;}
		}

		public int VerInfo
		{
			// Queries the ItemSetup table on every read instead of using m_Row, so it works with
			// no row loaded. The scalar result goes through its text to int.Parse.
			get{return int.Parse(this.TheModule.ExecuteScalar(CommandType.Text,"SELECT VerInfo FROM ItemSetup").ToString());}
		}


		public PrjProperty():base()
		{
		}
		public override SqlCommand Get_SelectCommand(object row)
		{  //存储过程
			// The procedure takes no parameters, so the row argument is not used.
			SqlCommand comm=new SqlCommand();
			comm.Connection=m_Connection;
			comm.CommandType=CommandType.StoredProcedure;
			comm.CommandText= "[dbo].[GS_ItemSetup_Select]";
			comm.Connection=this.m_Connection;
			return comm;
		}
		
		public override SqlCommand Get_UpdateCommand(object row)
		{
			SqlCommand comm=new SqlCommand();
			comm.CommandType=CommandType.StoredProcedure;
			comm.CommandText= "[dbo].[GS_ItemSetup_Update]";
			comm.Connection=this.m_Connection;
			// Parameters are built from the current m_Row, not from the row argument, so all edits
			// must already be in m_Row when this runs.
			SqlParameter[] prams=ParameterDefine.get_UPDATE_PROPERTY(this.m_Row);
			for(int i=0;i<prams.Length;i++)
				comm.Parameters.Add(prams[i]);
			return comm;

		}

	
	}
}
