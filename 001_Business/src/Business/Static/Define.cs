/*
 * Holds the shared lookup codes and display labels of the pricing modules: integer codes for price
 * sections, price kinds, cost categories and equipment kinds, each paired with a Chinese label.
 * Some classes build their label maps lazily in static properties and cache them. Others fill a
 * fresh ListDictionary per instance, and FetchFeeSort, EngineePriceType, ManualAreaDic and
 * ManualGradeDic read theirs from project tables through a PrjModule. The codes in FetchFeeType
 * and GljType are powers of two, so they can be combined into bit masks and tested as such. Where
 * a CombList string is filled, it lists the labels joined by '|' without any blank placeholder
 * entry.
 */
using System;
using System.Data;
using System.Collections;
using System.Collections.Specialized;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;



namespace Business.Static
{
	/// <summary>
	/// Section codes 1 to 5; EngineeListType repeats the same five values.
	/// </summary>
	public class PriceTable  //定义单价分区
	{
		public static readonly int Foundation	=	1;
		public static readonly int MachineFix	=	2;
		public static readonly int SteelFix		=	3;
		public static readonly int TempFee		=	4;
		public static readonly int OtherFee		=	5;
	}

	/// <summary>
	/// Price kinds as bit flags 1, 2, 4 and 8, with IntAll at int.MaxValue so that every flag bit
	/// of a positive int is set. An instance pairs one code with the label that ToString returns,
	/// which is the text a combo box shows for it.
	/// </summary>
	public class PriceType
	{
        public static readonly int IntConstruct	=	1;
        public static readonly int IntInsatll	=	2;
        public static readonly int IntSemi	    =	4;
        public static readonly int IntSsl	    =	8;
        public static readonly int IntAll	    =	int.MaxValue; 

		/// <summary>
		/// The constructor is private, so instances come only from the static properties below.
		/// </summary>
		public int Type = 0;
		private string TypeName = null;

		private PriceType ( int _type, string _typeName )
		{
			Type = _type;
			TypeName = _typeName;
		}
		public override string ToString()
		{
			return TypeName;
		}

		/// <summary>
		/// Each get builds a new instance, and Equals is not overridden, so two reads of the same
		/// property give objects that compare unequal; compare Type instead.
		/// </summary>
		public static PriceType AllPrice
		{
			get
			{
				return new PriceType( PriceType.IntAll, "全部工程单价" );
			}
		}
		/// <summary>
		/// Code 0 matches none of the flags and carries a dashed separator label.
		/// </summary>
		public static PriceType NonePrice
		{
			get
			{
				return new PriceType( 0, "----------------" );
			}
		}
		public static PriceType ConstructPrice
		{
			get
			{
				return new PriceType( PriceType.IntConstruct, "建筑工程单价" );
			}
		}
		public static PriceType InstallPrice
		{
			get
			{
				return new PriceType( PriceType.IntInsatll, "安装工程单价" );
			}
		}
		public static PriceType SemiPrice
		{
			get
			{
				return new PriceType( PriceType.IntSemi, "中间工程单价" );
			}
		}
        public static PriceType SslPrice
        {
            get
            {
                return new PriceType(PriceType.IntSsl, "砂石料工程单价");
            }
        }
        /// <summary>
        /// Built on first read and reused afterwards. The keys are boxed int literals equal to the
        /// IntX constants, and the values are fresh PriceType objects; NonePrice has no entry.
        /// </summary>
        private static IDictionary _map = null;
        public static IDictionary DicMap
        {
            get
            {
                if ( _map != null )
                    return _map;

                // ListDictionary keeps insertion order, so enumeration yields All first and then
                // 1, 2, 4 and 8.
                _map = new ListDictionary();
                _map.Add ( int.MaxValue, PriceType.AllPrice);
                _map.Add ( 1, PriceType.ConstructPrice );
                _map.Add ( 2, PriceType.InstallPrice );
                _map.Add ( 4, PriceType.SemiPrice );
                _map.Add ( 8, PriceType.SslPrice );
                return _map;
            }
        }

	}
    /// <summary>
    /// 取费类别
    /// </summary>
    public class FetchFeeType
    {
        /// <summary>
        /// Four codes copy GljType's values 1, 2, 4 and 16, and the rest fill the gaps with 8, 32
        /// and 64, so every code in this class is a distinct power of two.
        /// </summary>
        public static readonly int Manual       = GljType.Manual;
        public static readonly int Material  = GljType.Meterial;
        public static readonly int Machine      = GljType.Machine;
        public static readonly int NotFeeMaterial = 8;
        public static readonly int SemiPrice    = GljType.Semi;
        public static readonly int OtherFee     = 32;
        public static readonly int OtherItem    = 64;
        private static System.Collections.Hashtable _GljTypeMaskDic = null;
        /// <summary>
        /// Built lazily as a Hashtable mapping the seven fee codes plus GljType's 128, 256, 512 and
        /// 1024 to labels, eleven keys in all; a Hashtable does not keep insertion order.
        /// </summary>
        public static System.Collections.Hashtable GljTypeMaskDic
        {
            get
            {
                if ( _GljTypeMaskDic != null )
                    return _GljTypeMaskDic;

                _GljTypeMaskDic = new System.Collections.Hashtable();
                _GljTypeMaskDic[ Manual ]           = "人工";
                _GljTypeMaskDic[ Material ]         = "材料";
                _GljTypeMaskDic[ Machine ]          = "机械";
                _GljTypeMaskDic[ NotFeeMaterial ]   = "未计价装置性材料";
                _GljTypeMaskDic[ SemiPrice ]        = "中间单价";
                _GljTypeMaskDic[ OtherFee ]         = "其他费用";
                _GljTypeMaskDic[ OtherItem ]        = "其他项(半成品)";

                _GljTypeMaskDic[ GljType.BaseRation ]        = "基础定额";
                _GljTypeMaskDic[ GljType.Assort ]        = "配合比";
                _GljTypeMaskDic[ GljType.Append ]        = "补充定额";
                _GljTypeMaskDic[ GljType.SubPrice ]        = "子单价";
                return _GljTypeMaskDic;
            }
        }

        /// <summary>
        /// Rebuilt on every read by copying GljTypeMaskDic without BaseRation, Append and SubPrice,
        /// which leaves eight entries. int.Equals(object) is true only for a boxed int of the same
        /// value, which is how the keys are stored, and the copy follows Hashtable enumeration
        /// order.
        /// </summary>
        public static System.Collections.IDictionary GljTypeAllMaskDic
        {
            get
            {
                System.Collections.IDictionary dic = new System.Collections.Specialized.ListDictionary();   
                foreach ( object key in GljTypeMaskDic.Keys )
                {
                    if ( GljType.SubPrice.Equals(key) ||
                        GljType.Append.Equals(key)  || 
                        GljType.BaseRation.Equals(key))
                        continue;

                    dic.Add ( key, GljTypeMaskDic[key] );
                }
                return dic;

            }
        }  
        

        /// <summary>
        /// This cache backs both GljTypeMaterialMaskDic and EditDic. Whichever is read first builds
        /// the same two entries, and after that both return the same object, so a change made
        /// through one shows through the other.
        /// </summary>
        private static System.Collections.IDictionary _EditDic = null;
        public static System.Collections.IDictionary GljTypeMaterialMaskDic
        {
            get
            {
                if ( _EditDic != null )
                    return _EditDic;

                _EditDic = new System.Collections.Specialized.ListDictionary();
                _EditDic.Add ( Material, "材料" );
                _EditDic.Add ( NotFeeMaterial, "未计价装置性材料" );
                return _EditDic;
            }
        }

        public static System.Collections.IDictionary EditDic
        {
            get
            {
                if ( _EditDic != null )
                    return _EditDic;

                _EditDic = new System.Collections.Specialized.ListDictionary();
                _EditDic.Add ( Material, "材料" );
                _EditDic.Add ( NotFeeMaterial, "未计价装置性材料" );
                return _EditDic;
            }
        }
    }

    /// <summary>
    /// 定额里的类型
    /// </summary>
    public class GljType
    {

        /// <summary>
        /// Powers of two from 1 to 1024, skipping 8, 32 and 64, which FetchFeeType uses for its own
        /// categories.
        /// </summary>
        public static readonly int Manual   = 1;
        public static readonly int Meterial = 2;
        public static readonly int Machine  = 4;
        public static readonly int Semi     = 16;
        public static readonly int BaseRation   = 128;
        public static readonly int Assort       = 256;
        public static readonly int Append       = 512;
        public static readonly int SubPrice     = 1024;
    }

    public class DFS
    {
        public static readonly int DCal = 0;
        public static readonly int SCal = 2;
        public static readonly int FCal = 3;	
    }
    public class DFSMachine
    {
        public static readonly int CYJ     =	0;
        public static readonly int SB      =	1;
        public static readonly int KYJ     =	2;
    }
    public class ConstnFormula
    {
        public static readonly int ConstFormula =	10;			
        public static readonly int ConstAdjust  =	20;			
        public static readonly int ConstRation  =	30;		
    }
    /// <summary>
    /// Operation codes 0 to 4, in the order add, subtract, multiply, divide, replace.
    /// </summary>
    public class ChangeSignEnum
    {
        public static readonly int Add       =	0;
        public static readonly int Subtract  =	1;
        public static readonly int Multiply  =	2;
        public static readonly int Divide    =	3;
        public static readonly int Replace   =	4;
    }
    /// <summary>
    /// Consecutive positions 0 to 3, named for sort, code, name and unit.
    /// </summary>
    public class ConsntCols
    {
        public static readonly int ColSort      =	0;
        public static readonly int ColGljCode   =	1;
        public static readonly int ColName      =	2;
        public static readonly int ColUnit      =	3; 
    }

    /// <summary>
    /// 设备种类 1：水轮发电机组，2：主阀、桥机，3：主变压器120000KV．A及以上
    /// 4：主变压器120000KV．A以下，5：其它设备
    /// </summary>
    public class SBClass
    {

        /// <summary>
        /// The ids run 1 to 5 in the same order as the labels in CombList, so a zero-based list
        /// position i maps to id i + 1; for example, position 2 maps to ZBYQup (3).
        /// </summary>
        public static readonly int SLFDJZ = 1;
        public static readonly int ZFQJ	 = 2;
        public static readonly int ZBYQup = 3;
        public static readonly int ZBYQdown = 4;
        public static readonly int OtherSB = 5;
        public readonly string CombList =  "水轮发电机组|主阀、桥机|主变压器120000KV．A及以上|主变压器120000KV．A以下|其它设备";
        /// <summary>
        /// Each instance gets its own dictionary, filled by the constructor in id order.
        /// </summary>
        public System.Collections.IDictionary dic = new System.Collections.Specialized.ListDictionary();
        public SBClass()
        {
            this.dic.Add ( SLFDJZ, "水轮发电机组" );
            dic.Add ( ZFQJ, "主阀、桥机" );
            dic.Add ( ZBYQup, "主变压器120000KV．A及以上" );
            dic.Add ( ZBYQdown, "主变压器120000KV．A以下" );
            dic.Add( OtherSB, "其它设备");
        }
    }
    /// <summary>
    /// Holds five rates for one equipment class. The four static presets carry the names of SBClass
    /// ids 1 to 4, and OtherSB has no preset here.
    /// </summary>
    public class MainSBDriveFeeCompute
    {
        public double TranFeeBase = 0;
        public double carFeeBase = 0;
        public double TranFeeAddBase = 0;
        public double carFeeAdd = 0;
        public double carFeeAll = 0;

        public MainSBDriveFeeCompute(double _TranFeeBase, double _carFeeBase,
            double _TranFeeAddBase, double _carFeeAdd, double _carFeeAll)
        {
            this.TranFeeBase = _TranFeeBase;
            this.carFeeBase = _carFeeBase;
            this.TranFeeAddBase = _TranFeeAddBase;
            this.carFeeAdd = _carFeeAdd;
            this.carFeeAll = _carFeeAll;
        }
        /// <summary>
        /// Static values shared by all presets, named after the first four rate fields; carFeeAll
        /// has no counterpart.
        /// </summary>
        public static double TranFeeBaseDis = 1000;
        public static double carFeeBaseDis = 50;
        public static double TranFeeAddBaseDis = 500;
        public static double carFeeAddDis = 10;
        public static MainSBDriveFeeCompute SLFDJZ = new MainSBDriveFeeCompute(2.21,1.06,0.40,0.10,1.01);
        public static MainSBDriveFeeCompute ZFQJ = new MainSBDriveFeeCompute(2.99,1.85,0.70,0.18,1.33);

        public static MainSBDriveFeeCompute ZBYQup = new MainSBDriveFeeCompute(3.50,2.80,0.56,0.25,1.20);

        public static MainSBDriveFeeCompute ZBYQdown = new MainSBDriveFeeCompute(2.97,0.92,0.56,0.10,1.20);//0.92
    }

    public class SBComeFrom
    {
        /// <summary>
        /// Codes 1 and 2 follow CombList order, so list index i maps to code i + 1.
        /// </summary>
        public static readonly int MadeInchina = 1;
        public static readonly int MadeInOther = 2;
        public readonly string CombList =  "国产|进口";
        public System.Collections.IDictionary dic = new System.Collections.Specialized.ListDictionary();
        public SBComeFrom()
        {
            this.dic.Add ( MadeInchina, "国产" );
            dic.Add ( MadeInOther, "进口" );
        }
    }
    public class FeeKindDefine
    {
        /// <summary>
        /// Machine (0) is in neither CombList nor dic, so CombList index i maps to code i + 1 for
        /// codes 1 to 3.
        /// </summary>
        public static readonly int Machine = 0;
        public static readonly int OneFee = 1;
        public static readonly int TwoFee = 2;
        public static readonly int ThreeFee = 3;

        public  readonly string CombList =  "一类|二类|三类";
        public System.Collections.IDictionary dic = new System.Collections.Specialized.ListDictionary();
        public FeeKindDefine()
        {
            dic.Add ( OneFee, "一类" );
            dic.Add ( TwoFee, "二类" );
            dic.Add ( ThreeFee, "三类" );
        }
    }

   
    /// <summary>
    /// 取费类别排序
    /// </summary>
    public class FetchFeeSort
    {
        public string CombList = "";
        public System.Collections.IDictionary dic = new System.Collections.Specialized.ListDictionary();
        

        /// <summary>
        /// Reads the fee sorts from ItemFetchFeeSort in FeeSortID order. dic starts with key -1 and
        /// a blank label but CombList does not, so CombList entry i matches dic entry i + 1. With
        /// rows A and B, CombList ends as 'A|B'. With no rows or a null DataSet it stays empty and
        /// dic holds only -1. A repeated FeeSortID makes ListDictionary.Add throw.
        /// </summary>
        public FetchFeeSort ( PrjModule module )
        {
            System.Data.DataSet ds = module.ExecuteDataset( CommandType.Text, 
                "SELECT FeeSortID, FeeSort FROM ItemFetchFeeSort ORDER BY FeeSortID" );

            dic.Add ( -1, "    " );

            if ( ds != null )
            {
                foreach ( System.Data.DataRow row in ds.Tables[0].Rows )
                {
                    // CombList takes the trimmed label while dic keeps the raw column value, so
                    // the two can differ by surrounding spaces.
                    CombList = CombList + row["FeeSort"].ToString().Trim() + "|";
                    dic.Add ( row["FeeSortID"], row["FeeSort"] );                    
                }
            }

            // The length check skips the cut when no row was read, where Substring would get a
            // negative length.
            if ( CombList.Length > 0 )
                CombList = CombList.Substring(0,CombList.Length-1);
        }

        /// <summary>
        /// Returns a new FeeKindDefine on each read.
        /// </summary>
        public static FeeKindDefine TheFeeKindDefine
        {
            get
            {
                return new FeeKindDefine();
            }
        }
    }

    public class EngineeListType
    {
        public static readonly int Foundation	=	1;
        public static readonly int MachineFix	=	2;
        public static readonly int SteelFix		=	3;
        public static readonly int TempFee		=	4;
        public static readonly int OtherFee		=	5;
    }

    
    /// <summary>
    /// 单价标识
    /// </summary>
    public class EngineePriceType
    {
        public string CombList = "";
        public System.Collections.IDictionary dic = new System.Collections.Specialized.ListDictionary();

        /// <summary>
        /// Entry order is the blank -1 first, then the PriceType rows by SmallOrder, then -999
        /// labelled '...' last; -999 is added even when the query returns null.
        /// </summary>
        public EngineePriceType ( PrjModule module )
        {
            dic.Add ( -1, "" );
            System.Data.DataSet ds = module.ExecuteDataset( CommandType.Text, 
                "SELECT SmallOrder,TypeName FROM PriceType ORDER BY SmallOrder" );

            if ( ds != null )
            {
                foreach ( System.Data.DataRow row in ds.Tables[0].Rows )
                    dic.Add ( row["SmallOrder"], row["TypeName"] );                    
            }
            dic.Add ( -999, "..." );
        }       
    }

    /// <summary>
    /// 手册地区
    /// </summary>
    public class ManualAreaDic
    {
        public System.Collections.IDictionary dic;

        /// <summary>
        /// dic starts empty, and the blank 0 entry and the area rows are added only when a DataSet
        /// comes back, so a null result leaves no entries at all. With no ORDER BY, the row order
        /// is whatever the database returns.
        /// </summary>
        public ManualAreaDic(PrjModule module, int RationSort)
        {
            this.dic = new System.Collections.Specialized.ListDictionary();

            string sqlString = @"SELECT AreaName, ID FROM dbo.PriceManualArea";
            sqlString = string.Format(sqlString, RationSort);

            DataSet ds = module.ExecuteDataset( CommandType.Text, sqlString );

            if (ds != null)
            {
                dic.Add(0, "");
                foreach ( System.Data.DataRow row in ds.Tables[0].Rows )
                    dic.Add ( row["ID"], row["AreaName"] );                    
            }
        }
    }

    /// <summary>
    /// 手册级别
    /// </summary>
    public class ManualGradeDic
    {
        public System.Collections.IDictionary dic;

        /// <summary>
        /// Same shape as ManualAreaDic, but the rows come ordered by id and the labels come from
        /// the Name column.
        /// </summary>
        public ManualGradeDic(PrjModule module, int RationSort)
        {
            this.dic = new System.Collections.Specialized.ListDictionary();

            string sqlString = @"SELECT ID,Name FROM dbo.PriceManualBase order by id";
            sqlString = string.Format(sqlString, RationSort);

            DataSet ds = module.ExecuteDataset(CommandType.Text, sqlString );

            if (ds != null)
            {
                dic.Add(0, "");
                foreach (System.Data.DataRow row in ds.Tables[0].Rows)
                    dic.Add(row["ID"], row["Name"]);
            }
        }
    }

    public class EngineeType
    {
        public System.Collections.IDictionary dic;

        /// <summary>
        /// Fixed entries: blank 0 first, then codes 1 and 2.
        /// </summary>
        public EngineeType()
        {
            this.dic = new System.Collections.Specialized.ListDictionary();
            this.dic.Add(0, "");
            this.dic.Add(1, "枢纽工程");
            this.dic.Add(2, "引水工程及河道工程");
        }
    }
}
