/*
 * Holds the Chinese display titles of the program's pages as static read-only strings that other
 * code can show or compare against.
 */
namespace WaterCost.Enum
{
    /// <summary>
    /// The fields are static readonly rather than const, so their values are read at run time and
    /// cannot serve as switch case labels.
    /// </summary>
    public class EnumPageName
    {
        public static readonly string Property = "项目属性";
        public static readonly string ManualCal = "人工单价";
        public static readonly string MaterialCal = "材料单价";
        public static readonly string MachineCal = "机械单价";
        public static readonly string DFSCal = "电风水";
        public static readonly string Assort = "配合比";
        /// <summary>
        /// EngineePrice holds the same text as AllEngineerPrice, so a title string alone cannot
        /// tell these two apart.
        /// </summary>
        public static readonly string EngineePrice = "工程单价";
        public static readonly string Appendration = "补充定额";
        public static readonly string FetchFee = "取费管理";
        public static readonly string SSL = "砂石料";
        public static readonly string SBDriveFee = "设备运杂费";
        //分部概算
        public static readonly string StepGYS = "分部概算";
        /// <summary>
        /// The StepGYS-prefixed fields from here name sections grouped under the StepGYS title
        /// above.
        /// </summary>
        public static readonly string StepGYSFoundation = "建筑工程清单";
        public static readonly string StepGYSMachineFix = "机械安装工程清单";
        public static readonly string StepGYSStellFix = "金属结构设备及安装工程清单";
        public static readonly string StepGYSTempFee = "施工临时工程";
        public static readonly string StepGYSOtherFee = "独立费用";
        public static readonly string BasePrice = "基础单价";
        public static readonly string AllEngineerPrice = "工程单价";
        public static readonly string FinalGYS = "概算汇总";
        public static readonly string MoneyYear = "分年度投资";
        public static readonly string MoneyFlow = "资金流量";
        public static readonly string peopleMove = "移民环境投资";
        public static readonly string AllGYS = "总概算";
        public static readonly string Report = "报表输出";
    }
}
