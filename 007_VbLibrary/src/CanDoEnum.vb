''' <summary>
''' Rights as bits. A foundation user's ABILITY (SoftUser) uses 1 (edit the norm library), MUserAdmin
''' (change the own password) and AppendItem (new projects), as SysUserDlg stores them; a project
''' user's ABILITY (ItemUser) holds one bit per page. The member names also name the ## lock tables
''' of the pages, so every member has a value of its own.
''' </summary>
<Flags()> Public Enum CanDoEnum As Integer
    MUserAdmin = &H2
    AppendItem = &H4
    '项目页
    [Property] = &H8
    BasePrice = &H10
    EngineeringCost = &H20
    FinalGYS = &H40
    StepGYS = &H80
    Report = &H100
    '基础单价
    eCanRead = &H200
    eCanWrite = &H400
    eCanDfs = &H800
    eCanBasePrice = &H1000
    eCanCompute = &H2000
    eCanSBDriveFee = &H4000
    eCanMaterialDrive = &H8000
    eCanStoneStep = &H10000
    '工程单价
    JGYSDJ = &H20000
    AZGCDJ = &H40000
    ZJKDJSZ = &H80000
    QFGL = &H100000
    BCDE = &H200000
    '总概算
    ccDoPrjMoneyYear = &H400000
    ccDoPrjMoneyMove = &H800000
    ccDoPrjpeopleMove = &H1000000
    ccDoPrjAllGYS = &H2000000
    '分步概算
    ConstructPriceCanDoFlag = &H4000000
    MachinePriceCanDoFlag = &H8000000
    SteepPriceCanDoFlag = &H10000000
    TempeeCanDoFlag = &H20000000
    OtherFeeCanDoFlag = &H40000000
    '全部权限
    SAAllDo = &H7FFFFFFF
End Enum
