CREATE TABLE ItemSetup (
  ItemName varchar(100) NOT NULL DEFAULT '',
  RationSort int NOT NULL DEFAULT 0,
  VerInfo int NOT NULL DEFAULT 200706,
  EditerName varchar(100) NULL, CheckerName varchar(100) NULL, EditerCode varchar(100) NULL, CheckerCode varchar(100) NULL,
  EditUnit varchar(100) NULL, EditTime varchar(100) NULL, BuildUnit varchar(100) NULL, CheckUnit varchar(100) NULL,
  ConstructUnit varchar(100) NULL, WatchUnit varchar(100) NULL, ItemPlace varchar(100) NULL,
  TotalFee decimal(18,0) NOT NULL DEFAULT 0,
  ManualNum decimal(18,4) NOT NULL DEFAULT 1, MaterialNum decimal(18,4) NOT NULL DEFAULT 1, MachineNum decimal(18,4) NOT NULL DEFAULT 1,
  LimitMaterialPrice bit NOT NULL DEFAULT 1,
  MaterialCalFormula varchar(250) NULL,
  Memo varchar(2000) NULL,
  GysNum decimal(18,4) NOT NULL DEFAULT 1,
  ISGys bit NOT NULL DEFAULT 0,
  CalcluteUnit decimal(18,4) NOT NULL DEFAULT 1)
GO
CREATE TABLE ItemUser (
  UserName varchar(50) NOT NULL PRIMARY KEY,
  Ability int NOT NULL DEFAULT 0)
GO
CREATE TABLE ProjPrice (
  PriceID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  SmallOrder int NOT NULL DEFAULT 0,
  PriceCode varchar(20) NOT NULL,
  Name varchar(200) NULL,
  Unit varchar(50) NULL,
  Price decimal(19,4) NOT NULL DEFAULT 0,
  FeeSortID int NOT NULL DEFAULT -1,
  ConstructPlan varchar(500) NULL,
  ManualNum decimal(18,4) NOT NULL DEFAULT 1, MaterialNum decimal(18,4) NOT NULL DEFAULT 1, MachineNum decimal(18,4) NOT NULL DEFAULT 1,
  PriceSort int NOT NULL DEFAULT 1,
  UserName varchar(50) NOT NULL DEFAULT '',
  UNIQUE KEY UK_ProjPrice (PriceCode))
GO
CREATE TABLE ProjRation (
  RationID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  RationCode varchar(50) NULL,
  Name varchar(200) NULL,
  Spell varchar(50) NULL,
  Unit varchar(50) NULL,
  ManualNum decimal(18,4) NOT NULL DEFAULT 1, MaterialNum decimal(18,4) NOT NULL DEFAULT 1, MachineNum decimal(18,4) NOT NULL DEFAULT 1,
  Memo varchar(100) NULL,
  SubPrice bit NOT NULL DEFAULT 0,
  RationSort int NOT NULL DEFAULT 0,
  GljType int NOT NULL DEFAULT 128)
GO
CREATE TABLE ProjPriceAndRation (
  PriceID int NOT NULL,
  RationID int NOT NULL,
  ChangeFormula varchar(100) NULL,
  Amount decimal(18,4) NOT NULL DEFAULT 1,
  PRIMARY KEY (PriceID, RationID))
GO
CREATE TABLE ProjRationDetail (
  GljID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  RationID int NOT NULL,
  SmallOrder int NOT NULL DEFAULT 0,
  GljCode varchar(20) NOT NULL,
  Unit varchar(20) NULL,
  Price decimal(18,4) NOT NULL DEFAULT 0,
  LimitPrice decimal(18,4) NOT NULL DEFAULT 0,
  OldAmount decimal(18,4) NOT NULL DEFAULT 0,
  ChangeFormula varchar(100) NULL,
  NewAmount decimal(18,4) NOT NULL DEFAULT 0,
  FeeRate decimal(18,4) NOT NULL DEFAULT 0,
  Memo varchar(100) NULL,
  GljSort int NOT NULL DEFAULT 2,
  Team varchar(20) NULL,
  CalState bit NOT NULL DEFAULT 0,
  KEY IX_ProjRationDetail (RationID))
GO
CREATE TABLE ProjRationChange (
  RationID int NOT NULL,
  RationSort int NOT NULL,
  ChangeWayID int NOT NULL,
  PRIMARY KEY (RationID, ChangeWayID))
GO
CREATE TABLE ProjTableSort (
  SortID int NOT NULL PRIMARY KEY,
  SortCode varchar(20) NULL,
  SortName varchar(100) NULL,
  SortTotal decimal(18,4) NOT NULL DEFAULT 0,
  SortFixtureTotal decimal(18,4) NOT NULL DEFAULT 0)
GO
CREATE TABLE ProjTable (
  TreeID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  SortID int NOT NULL,
  TreeCode varchar(50) NOT NULL,
  Code varchar(10) NULL,
  Name varchar(50) NULL,
  GGxh varchar(100) NULL,
  Unit varchar(10) NULL,
  Amount decimal(18,4) NOT NULL DEFAULT 0,
  CalBase varchar(200) NULL,
  Price decimal(18,4) NOT NULL DEFAULT 0,
  PriceID int NOT NULL DEFAULT -1,
  FixturePrice decimal(18,4) NOT NULL DEFAULT 0,
  Total decimal(18,4) NOT NULL DEFAULT 0,
  FixtureTotal decimal(18,4) NOT NULL DEFAULT 0,
  TypeName int NOT NULL DEFAULT 0,
  Memo varchar(100) NULL,
  IsMainFixture bit NOT NULL DEFAULT 0,
  PriceCode varchar(50) NULL,
  IsSum bit NOT NULL DEFAULT 0,
  SBdriveID int NOT NULL DEFAULT -1,
  KEY IX_ProjTable (SortID, TreeCode))
GO
CREATE TABLE PriceType (
  PriceType int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  TypeName varchar(50) NULL,
  SmallOrder int NOT NULL DEFAULT 0)
GO
CREATE TABLE ProjTableYearSetup (
  YearSum int NOT NULL DEFAULT 1,
  NodeLevel int NOT NULL DEFAULT 1)
GO
CREATE TABLE ProjTableYear (
  SortID int NOT NULL, TreeID int NOT NULL PRIMARY KEY, TreeCode varchar(50) NULL, Code varchar(20) NULL, Name varchar(100) NULL,
  TotalMoney decimal(18,4) NOT NULL DEFAULT 0,
  Y1 decimal(18,4) NOT NULL DEFAULT 0, YP1 decimal(18,4) NOT NULL DEFAULT 0, Y2 decimal(18,4) NOT NULL DEFAULT 0, YP2 decimal(18,4) NOT NULL DEFAULT 0,
  Y3 decimal(18,4) NOT NULL DEFAULT 0, YP3 decimal(18,4) NOT NULL DEFAULT 0, Y4 decimal(18,4) NOT NULL DEFAULT 0, YP4 decimal(18,4) NOT NULL DEFAULT 0,
  Y5 decimal(18,4) NOT NULL DEFAULT 0, YP5 decimal(18,4) NOT NULL DEFAULT 0, Y6 decimal(18,4) NOT NULL DEFAULT 0, YP6 decimal(18,4) NOT NULL DEFAULT 0,
  Y7 decimal(18,4) NOT NULL DEFAULT 0, YP7 decimal(18,4) NOT NULL DEFAULT 0, Y8 decimal(18,4) NOT NULL DEFAULT 0, YP8 decimal(18,4) NOT NULL DEFAULT 0,
  Y9 decimal(18,4) NOT NULL DEFAULT 0, YP9 decimal(18,4) NOT NULL DEFAULT 0, Y10 decimal(18,4) NOT NULL DEFAULT 0, YP10 decimal(18,4) NOT NULL DEFAULT 0,
  Y11 decimal(18,4) NOT NULL DEFAULT 0, YP11 decimal(18,4) NOT NULL DEFAULT 0, Y12 decimal(18,4) NOT NULL DEFAULT 0, YP12 decimal(18,4) NOT NULL DEFAULT 0,
  Y13 decimal(18,4) NOT NULL DEFAULT 0, YP13 decimal(18,4) NOT NULL DEFAULT 0, Y14 decimal(18,4) NOT NULL DEFAULT 0, YP14 decimal(18,4) NOT NULL DEFAULT 0,
  Y15 decimal(18,4) NOT NULL DEFAULT 0, YP15 decimal(18,4) NOT NULL DEFAULT 0, Y16 decimal(18,4) NOT NULL DEFAULT 0, YP16 decimal(18,4) NOT NULL DEFAULT 0,
  Y17 decimal(18,4) NOT NULL DEFAULT 0, YP17 decimal(18,4) NOT NULL DEFAULT 0, Y18 decimal(18,4) NOT NULL DEFAULT 0, YP18 decimal(18,4) NOT NULL DEFAULT 0,
  Y19 decimal(18,4) NOT NULL DEFAULT 0, YP19 decimal(18,4) NOT NULL DEFAULT 0, Y20 decimal(18,4) NOT NULL DEFAULT 0, YP20 decimal(18,4) NOT NULL DEFAULT 0,
  Y21 decimal(18,4) NOT NULL DEFAULT 0, YP21 decimal(18,4) NOT NULL DEFAULT 0, Y22 decimal(18,4) NOT NULL DEFAULT 0, YP22 decimal(18,4) NOT NULL DEFAULT 0,
  Y23 decimal(18,4) NOT NULL DEFAULT 0, YP23 decimal(18,4) NOT NULL DEFAULT 0, Y24 decimal(18,4) NOT NULL DEFAULT 0, YP24 decimal(18,4) NOT NULL DEFAULT 0,
  Y25 decimal(18,4) NOT NULL DEFAULT 0, YP25 decimal(18,4) NOT NULL DEFAULT 0,
  Memo varchar(100) NULL,
  IsMoneyyear int NOT NULL DEFAULT 1)
GO
CREATE TABLE ProjMoneyFlowdetail (
  SortID int NOT NULL, TreeID int NOT NULL, TreeCode varchar(50) NULL, MoneySort int NOT NULL DEFAULT 0, Code varchar(20) NULL, Name varchar(100) NULL,
  TotalMoney decimal(18,4) NOT NULL DEFAULT 0,
  YP1 decimal(18,4) NOT NULL DEFAULT 0, YP2 decimal(18,4) NOT NULL DEFAULT 0, YP3 decimal(18,4) NOT NULL DEFAULT 0, YP4 decimal(18,4) NOT NULL DEFAULT 0,
  YP5 decimal(18,4) NOT NULL DEFAULT 0, YP6 decimal(18,4) NOT NULL DEFAULT 0, YP7 decimal(18,4) NOT NULL DEFAULT 0, YP8 decimal(18,4) NOT NULL DEFAULT 0,
  YP9 decimal(18,4) NOT NULL DEFAULT 0, YP10 decimal(18,4) NOT NULL DEFAULT 0, YP11 decimal(18,4) NOT NULL DEFAULT 0, YP12 decimal(18,4) NOT NULL DEFAULT 0,
  YP13 decimal(18,4) NOT NULL DEFAULT 0, YP14 decimal(18,4) NOT NULL DEFAULT 0, YP15 decimal(18,4) NOT NULL DEFAULT 0, YP16 decimal(18,4) NOT NULL DEFAULT 0,
  YP17 decimal(18,4) NOT NULL DEFAULT 0, YP18 decimal(18,4) NOT NULL DEFAULT 0, YP19 decimal(18,4) NOT NULL DEFAULT 0, YP20 decimal(18,4) NOT NULL DEFAULT 0,
  YP21 decimal(18,4) NOT NULL DEFAULT 0, YP22 decimal(18,4) NOT NULL DEFAULT 0, YP23 decimal(18,4) NOT NULL DEFAULT 0, YP24 decimal(18,4) NOT NULL DEFAULT 0,
  YP25 decimal(18,4) NOT NULL DEFAULT 0,
  IsMoneyyear int NOT NULL DEFAULT 1,
  Memo varchar(100) NULL,
  SomePercent decimal(18,4) NOT NULL DEFAULT 0,
  FixtureComYear int NOT NULL DEFAULT 0,
  PRIMARY KEY (SortID, TreeID, MoneySort))
GO
CREATE TABLE PrjMoneyFinal (
  TreeID int NOT NULL PRIMARY KEY, Code varchar(20) NULL, Name varchar(100) NULL, Total decimal(18,4) NOT NULL DEFAULT 0,
  YP1 decimal(18,4) NOT NULL DEFAULT 0, YP2 decimal(18,4) NOT NULL DEFAULT 0, YP3 decimal(18,4) NOT NULL DEFAULT 0, YP4 decimal(18,4) NOT NULL DEFAULT 0,
  YP5 decimal(18,4) NOT NULL DEFAULT 0, YP6 decimal(18,4) NOT NULL DEFAULT 0, YP7 decimal(18,4) NOT NULL DEFAULT 0, YP8 decimal(18,4) NOT NULL DEFAULT 0,
  YP9 decimal(18,4) NOT NULL DEFAULT 0, YP10 decimal(18,4) NOT NULL DEFAULT 0, YP11 decimal(18,4) NOT NULL DEFAULT 0, YP12 decimal(18,4) NOT NULL DEFAULT 0,
  YP13 decimal(18,4) NOT NULL DEFAULT 0, YP14 decimal(18,4) NOT NULL DEFAULT 0, YP15 decimal(18,4) NOT NULL DEFAULT 0, YP16 decimal(18,4) NOT NULL DEFAULT 0,
  YP17 decimal(18,4) NOT NULL DEFAULT 0, YP18 decimal(18,4) NOT NULL DEFAULT 0, YP19 decimal(18,4) NOT NULL DEFAULT 0, YP20 decimal(18,4) NOT NULL DEFAULT 0,
  YP21 decimal(18,4) NOT NULL DEFAULT 0, YP22 decimal(18,4) NOT NULL DEFAULT 0, YP23 decimal(18,4) NOT NULL DEFAULT 0, YP24 decimal(18,4) NOT NULL DEFAULT 0,
  YP25 decimal(18,4) NOT NULL DEFAULT 0,
  Memo varchar(100) NULL, UserCode varchar(20) NULL)
GO
CREATE TABLE ProjMoneyFinalInfor (
  Id int NOT NULL PRIMARY KEY,
  CaptionPercent decimal(18,4) NOT NULL DEFAULT 0,
  BankMoneyPercent decimal(18,4) NOT NULL DEFAULT 0,
  baseFeeP decimal(18,4) NOT NULL DEFAULT 0,
  PriceDiffFee decimal(18,4) NOT NULL DEFAULT 0,
  IsByhand bit NOT NULL DEFAULT 0)
GO
CREATE TABLE ProjMoneyPeopleMove (
  TreeID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  TreeCode varchar(100) NOT NULL, Code varchar(50) NULL, Name varchar(100) NULL, Unit varchar(20) NULL,
  Amount decimal(18,4) NOT NULL DEFAULT 0, Price decimal(18,4) NOT NULL DEFAULT 0, Formula varchar(200) NULL,
  Totol decimal(18,4) NOT NULL DEFAULT 0, Memo varchar(500) NULL, CodeSort int NOT NULL DEFAULT 0)
GO
CREATE TABLE PriceManual (
  GljCode varchar(20) NOT NULL PRIMARY KEY,
  Name varchar(100) NULL, Spell varchar(50) NULL, Unit varchar(20) NULL,
  Price decimal(18,4) NOT NULL DEFAULT 0, LimitPrice decimal(18,4) NOT NULL DEFAULT 0,
  AreaKind int NOT NULL DEFAULT 1, EngineeType int NOT NULL DEFAULT 1, Grade int NOT NULL DEFAULT 1,
  isbyhand bit NOT NULL DEFAULT 0, AllowDelete bit NOT NULL DEFAULT 0, Memo varchar(200) NULL)
GO
CREATE TABLE PriceManualCAL (
  TreeID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  TreeCode varchar(50) NULL, GLjCode varchar(20) NULL, UserCode varchar(50) NULL, Name varchar(150) NULL, Unit varchar(20) NULL,
  Formula varchar(100) NULL, CalBase varchar(100) NULL, Price decimal(18,4) NOT NULL DEFAULT 0, IsPrice bit NOT NULL DEFAULT 1, Memo varchar(250) NULL)
GO
CREATE TABLE PriceManulCalFoundation (
  ID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  TreeCode varchar(50) NULL, GLjCode varchar(20) NULL, UserCode varchar(50) NULL, Name varchar(150) NULL, Unit varchar(20) NULL,
  Formula varchar(100) NULL, Price decimal(18,4) NOT NULL DEFAULT 0, IsPrice bit NOT NULL DEFAULT 1, Memo varchar(250) NULL)
GO
CREATE TABLE PriceManualBase (ID int NOT NULL PRIMARY KEY, GljCode varchar(20) NULL, Name varchar(20) NULL, Unit varchar(20) NULL, Hinge decimal(18,4) NOT NULL DEFAULT 0, WaterAndRiver decimal(18,4) NOT NULL DEFAULT 0)
GO
CREATE TABLE PriceManualArea (ID int NOT NULL PRIMARY KEY, AreaName varchar(20) NULL, AreaQuotiety decimal(9,4) NOT NULL DEFAULT 0)
GO
CREATE TABLE PriceManualAuxiliary (ID int NOT NULL PRIMARY KEY, Item varchar(20) NULL, Hinge decimal(9,4) NOT NULL DEFAULT 0, WaterAndRiver decimal(9,4) NOT NULL DEFAULT 0)
GO
CREATE TABLE PriceManualAppend (ID int NOT NULL PRIMARY KEY, Item varchar(20) NULL, GzAndAdvance decimal(9,4) NOT NULL DEFAULT 0, Cj decimal(9,4) NOT NULL DEFAULT 0)
GO
CREATE TABLE PriceManualOther (ID int NOT NULL PRIMARY KEY, Name varchar(20) NULL, Value decimal(9,4) NOT NULL DEFAULT 0)
GO
CREATE TABLE PriceMaterial (
  TreeID int NOT NULL DEFAULT 0,
  GljCode varchar(20) NOT NULL PRIMARY KEY,
  Name varchar(100) NULL, Spell varchar(50) NULL, Unit varchar(20) NULL,
  Price decimal(18,4) NOT NULL DEFAULT 0, LimitPrice decimal(18,4) NOT NULL DEFAULT 0,
  driveSortID int NOT NULL DEFAULT -1, driveSortFee decimal(18,4) NOT NULL DEFAULT 0, driveSortFeename varchar(100) NULL,
  IsMainMaterial bit NOT NULL DEFAULT 0, MasterGive bit NOT NULL DEFAULT 0, NotAdjust bit NOT NULL DEFAULT 0,
  Memo varchar(200) NULL, OrderPrice decimal(18,4) NOT NULL DEFAULT 0,
  -- Kept out of SELECT *: the material price reports take every column after the 15th for a price formula item.
  AllowDelete bit NOT NULL DEFAULT 0 INVISIBLE, Used bit NOT NULL DEFAULT 0 INVISIBLE)
GO
CREATE TABLE PriceMaterialCalFormula (
  ItemID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ItemName varchar(50) NOT NULL,
  Unit varchar(50) NULL,
  SmallOrder int NOT NULL DEFAULT 0)
GO
CREATE TABLE priceMaterialDriveSort (
  driveSortID int NOT NULL PRIMARY KEY,
  driveSortName varchar(50) NULL, driveunit varchar(20) NULL,
  TranGoodGride varchar(50) NULL, BoatGoodGrid varchar(50) NULL, CarGoodGrid varchar(50) NULL, OtherGoodGride varchar(50) NULL,
  TranGoodNum decimal(18,4) NOT NULL DEFAULT 0, CarGoodNum decimal(18,4) NOT NULL DEFAULT 0, BoatGoodNum decimal(18,4) NOT NULL DEFAULT 0, OtherGoodNum decimal(18,4) NOT NULL DEFAULT 0,
  TranAllPercent decimal(18,4) NOT NULL DEFAULT 0, TranPartPercent decimal(18,4) NOT NULL DEFAULT 0, Price decimal(18,4) NOT NULL DEFAULT 0)
GO
CREATE TABLE priceMaterialDriveMain (
  driveSortID int NOT NULL, ConditionID int NOT NULL,
  ConditionCode varchar(50) NULL, `Condition` varchar(50) NULL, ConditionAdress varchar(50) NULL,
  ConditionPercent decimal(18,4) NOT NULL DEFAULT 0, ConditionNum decimal(18,4) NOT NULL DEFAULT 0,
  PRIMARY KEY (driveSortID, ConditionID))
GO
CREATE TABLE priceMaterialDriveDetail (
  DriveDtailID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  driveSortID int NOT NULL, ConditionID int NOT NULL,
  DriveFeeSortName varchar(50) NULL, DriveBEAdress varchar(50) NULL, DriveLenght decimal(18,4) NOT NULL DEFAULT 0,
  DriveFeeFormula varchar(80) NULL, DriveFeeFormulaOther varchar(80) NULL, DriveFeeSUM decimal(18,4) NOT NULL DEFAULT 0)
GO
CREATE TABLE PriceMaterialDFS (
  TreeID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  TreeCode varchar(100) NOT NULL, GljCode varchar(20) NULL, Sort int NOT NULL DEFAULT 0,
  Name varchar(100) NULL, Spell varchar(50) NULL, Unit varchar(50) NULL,
  BasePriceNumber int NOT NULL DEFAULT 0, BasePrice decimal(18,4) NOT NULL DEFAULT 0, SJPercent decimal(18,4) NOT NULL DEFAULT 0,
  Price decimal(18,4) NOT NULL DEFAULT 0, baseAndPrice decimal(18,4) NOT NULL DEFAULT 0, IsByHand bit NOT NULL DEFAULT 0)
GO
CREATE TABLE PriceMaterialDFSParMain (
  parID int NOT NULL AUTO_INCREMENT INVISIBLE PRIMARY KEY,
  GljCode varchar(20) NULL, FldEle_ID int NOT NULL DEFAULT 0, FldEle_Para varchar(100) NULL, FldEle_Unit varchar(20) NULL,
  FldEle_Num decimal(18,4) NOT NULL DEFAULT 0, FldEle_Memo varchar(200) NULL, FldEle_SPell varchar(50) NULL, sort int NOT NULL DEFAULT 0)
GO
CREATE TABLE PriceMaterialDFSMachine (
  ID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  GljCode varchar(20) NULL, MachineCode varchar(20) NULL, Name varchar(100) NULL, Unit varchar(20) NULL,
  NumberGG decimal(18,4) NOT NULL DEFAULT 0, Price decimal(18,4) NOT NULL DEFAULT 0, Number decimal(18,4) NOT NULL DEFAULT 0,
  PriceTotol decimal(18,4) NOT NULL DEFAULT 0, Sort int NOT NULL DEFAULT 0)
GO
CREATE TABLE PriceMachineSort (
  TreeID int NOT NULL PRIMARY KEY,
  TreeCode varchar(100) NOT NULL,
  Name varchar(100) NULL)
GO
CREATE TABLE PriceMachine (
  TreeID int NOT NULL DEFAULT 0,
  GljCode varchar(20) NOT NULL PRIMARY KEY,
  Name varchar(100) NULL, Spell varchar(50) NULL, Unit varchar(20) NULL, GGName varchar(50) NULL, GGNumeric decimal(18,4) NOT NULL DEFAULT 0,
  OneTotol decimal(18,4) NOT NULL DEFAULT 0, OneNum decimal(18,4) NOT NULL DEFAULT 1, OneTotolLimit decimal(18,4) NOT NULL DEFAULT 0,
  TwoTotol decimal(18,4) NOT NULL DEFAULT 0, TwoNum decimal(18,4) NOT NULL DEFAULT 1, TwoTotolLimit decimal(18,4) NOT NULL DEFAULT 0,
  ThreeTotol decimal(18,4) NOT NULL DEFAULT 0, ThreeNum decimal(18,4) NOT NULL DEFAULT 1, ThreeTotolLimit decimal(18,4) NOT NULL DEFAULT 0,
  Price decimal(18,4) NOT NULL DEFAULT 0, PriceLimit decimal(18,4) NOT NULL DEFAULT 0,
  Memo varchar(200) NULL, ToPrinter bit NOT NULL DEFAULT 0, AllowDelete bit NOT NULL DEFAULT 0, Used bit NOT NULL DEFAULT 0)
GO
CREATE TABLE PriceMachineDetail (
  GljCode varchar(20) NOT NULL, DetailCode varchar(20) NOT NULL, Unit varchar(20) NULL,
  Price decimal(18,4) NOT NULL DEFAULT 0, LimitPrice decimal(18,4) NOT NULL DEFAULT 0,
  OldAmount decimal(18,4) NOT NULL DEFAULT 0, NewAmount decimal(18,4) NOT NULL DEFAULT 0,
  ChangeFormula varchar(100) NULL, Type int NOT NULL DEFAULT 2,
  PRIMARY KEY (GljCode, DetailCode))
GO
CREATE TABLE PriceAssort (
  AssortCode varchar(20) NOT NULL PRIMARY KEY,
  Name varchar(100) NULL, Spell varchar(50) NULL, Unit varchar(20) NULL,
  Price decimal(18,4) NOT NULL DEFAULT 0, LimitPrice decimal(18,4) NOT NULL DEFAULT 0,
  Memo varchar(200) NULL, ToPrinter bit NOT NULL DEFAULT 0,
  GljCode varchar(20) AS (AssortCode) VIRTUAL)
GO
CREATE TABLE PriceAssortDetail (
  AssortCode varchar(20) NOT NULL, DetailCode varchar(20) NOT NULL, Name varchar(50) NULL, Unit varchar(20) NULL,
  Price decimal(18,4) NOT NULL DEFAULT 0, LimitPrice decimal(18,4) NOT NULL DEFAULT 0,
  OldAmount decimal(18,4) NOT NULL DEFAULT 0, NewAmount decimal(18,4) NOT NULL DEFAULT 0, ChangeFormula varchar(50) NULL,
  GljCode varchar(20) AS (AssortCode) VIRTUAL,
  PRIMARY KEY (AssortCode, DetailCode))
GO
CREATE TABLE AppendRation (
  AppendRationCode varchar(20) NOT NULL PRIMARY KEY,
  Name varchar(100) NULL, Spell varchar(50) NULL, Unit varchar(20) NULL)
GO
CREATE TABLE AppendRationDetail (
  GljID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  AppendRationCode varchar(20) NOT NULL, DetailCode varchar(20) NOT NULL, Unit varchar(20) NULL,
  Amount decimal(18,4) NOT NULL DEFAULT 0, GljType int NOT NULL DEFAULT 2)
GO
CREATE TABLE ItemFetchFeeSort (
  FeeSortID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  FeeSort varchar(50) NULL, CalFormula varchar(200) NULL,
  ManualNum decimal(18,4) NOT NULL DEFAULT 1, MaterialNum decimal(18,4) NOT NULL DEFAULT 1, MachineNum decimal(18,4) NOT NULL DEFAULT 1)
GO
CREATE TABLE ItemFetchFee (
  TreeID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  FeeSortID int NOT NULL, TreeCode varchar(100) NOT NULL, UserCode varchar(50) NULL, Name varchar(50) NULL, Unit varchar(20) NULL,
  CalBase varchar(200) NULL, Fee decimal(18,4) NOT NULL DEFAULT 0, IsShow bit NOT NULL DEFAULT 1)
GO
CREATE TABLE PriceSslTable (
  TreeID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  TreeCode varchar(100) NOT NULL, GljCode varchar(20) NULL, UserCode varchar(50) NULL, Name varchar(50) NULL, Unit varchar(20) NULL,
  Amount decimal(18,4) NOT NULL DEFAULT 0, PriceID int NOT NULL DEFAULT -1, Price decimal(18,4) NOT NULL DEFAULT 0,
  pricenum decimal(18,4) NOT NULL DEFAULT 0, PriceCode varchar(20) NULL, QcNum decimal(18,4) NOT NULL DEFAULT 0,
  PriceQlID int NOT NULL DEFAULT -1, PriceQl decimal(18,4) NOT NULL DEFAULT 0, PriceQlCode varchar(20) NULL,
  priceQLNum decimal(18,4) NOT NULL DEFAULT 0, PriceZSNum decimal(18,4) NOT NULL DEFAULT 0, totalpercent decimal(18,4) NOT NULL DEFAULT 0,
  Total decimal(18,4) NOT NULL DEFAULT 0, Memo varchar(500) NULL)
GO
CREATE TABLE PriceFeeForSBDrive (
  SBDriveID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  SBUserCode varchar(20) NULL, SBName varchar(50) NULL, SBType varchar(50) NULL, SBFrom varchar(50) NULL,
  SBTrainlength decimal(18,4) NOT NULL DEFAULT 0, SBCarlength decimal(18,4) NOT NULL DEFAULT 0, SBCarAndTrain decimal(18,4) NOT NULL DEFAULT 0,
  SBDriveBXFee decimal(18,4) NOT NULL DEFAULT 0, SBBuyBGFee decimal(18,4) NOT NULL DEFAULT 0, SBBigAddFee decimal(18,4) NOT NULL DEFAULT 0,
  SBnumforFee decimal(18,4) NOT NULL DEFAULT 1, SBAllFee decimal(18,4) NOT NULL DEFAULT 0, SBIsByhand bit NOT NULL DEFAULT 0,
  SBFeeformula varchar(100) NULL, SBfeeOther varchar(500) NULL)
GO
CREATE TABLE ItemReports (
  Name varchar(100) NOT NULL PRIMARY KEY,
  SmallOrder int NOT NULL DEFAULT 0,
  ReportFile longblob NULL,
  OptionObject longblob NULL)
GO
CREATE TABLE ReportSort (
  TreeID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  TreeCode varchar(100) NOT NULL,
  Name varchar(100) NULL)
GO
