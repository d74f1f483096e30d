CREATE TABLE SoftUser (
  UserName varchar(50) NOT NULL PRIMARY KEY,
  PassW varchar(50) NOT NULL DEFAULT '',
  Ability int NOT NULL DEFAULT 0,
  Memo varchar(100) NULL)
GO
CREATE TABLE Items (
  DbName varchar(50) NOT NULL PRIMARY KEY,
  RationSort int NULL,
  CreateTime datetime NULL)
GO
CREATE TABLE FoundationRationSort (
  RationSort int NOT NULL PRIMARY KEY,
  SortIndex int NOT NULL DEFAULT 0,
  Name varchar(100) NOT NULL,
  Memo varchar(500) NULL)
GO
CREATE TABLE FoundationRationChapter (
  TreeID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  RationSort int NOT NULL,
  TreeCode varchar(100) NOT NULL,
  Name varchar(200) NULL,
  `Range` varchar(100) NULL,
  Content varchar(500) NULL)
GO
CREATE TABLE FoundationRation (
  RationSort int NOT NULL,
  RationCode varchar(20) NOT NULL,
  TreeID int NOT NULL,
  Name varchar(200) NULL,
  Spell varchar(50) NULL,
  Unit varchar(50) NULL,
  NumberSort varchar(20) NULL,
  Number double NULL,
  PRIMARY KEY (RationSort, RationCode))
GO
CREATE TABLE FoundationRationDetail (
  RationSort int NOT NULL,
  RationCode varchar(20) NOT NULL,
  DetailCode varchar(20) NOT NULL,
  Unit varchar(20) NULL,
  Amount decimal(18,4) NOT NULL DEFAULT 0,
  GljType int NOT NULL DEFAULT 2,
  Team varchar(20) NULL,
  PRIMARY KEY (RationSort, RationCode, DetailCode))
GO
CREATE TABLE GljManual (
  RationSort int NOT NULL,
  GljCode varchar(20) NOT NULL,
  Name varchar(100) NULL,
  Spell varchar(50) NULL,
  Unit varchar(20) NULL,
  Grade int NOT NULL DEFAULT 0,
  Price decimal(18,4) NOT NULL DEFAULT 0,
  PRIMARY KEY (RationSort, GljCode))
GO
CREATE TABLE GljMaterialSort (
  TreeID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  RationSort int NOT NULL,
  TreeCode varchar(100) NOT NULL,
  Name varchar(100) NULL)
GO
CREATE TABLE GljMaterial (
  RationSort int NOT NULL,
  GljCode varchar(20) NOT NULL,
  TreeID int NOT NULL,
  Name varchar(100) NULL,
  Spell varchar(50) NULL,
  Unit varchar(20) NULL,
  Price decimal(18,4) NOT NULL DEFAULT 0,
  IsMainMaterial bit NOT NULL DEFAULT 0,
  PRIMARY KEY (RationSort, GljCode))
GO
CREATE TABLE GljMachineSort (
  TreeID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  RationSort int NOT NULL,
  TreeCode varchar(100) NOT NULL,
  Name varchar(100) NULL)
GO
CREATE TABLE GljMachine (
  RationSort int NOT NULL,
  GljCode varchar(20) NOT NULL,
  TreeID int NOT NULL,
  Name varchar(100) NULL,
  Spell varchar(50) NULL,
  Unit varchar(20) NULL,
  GGName varchar(50) NULL,
  GGNumeric decimal(18,4) NOT NULL DEFAULT 0,
  OneTotol decimal(18,4) NOT NULL DEFAULT 0,
  ThreeTotol decimal(18,4) NOT NULL DEFAULT 0,
  PRIMARY KEY (RationSort, GljCode))
GO
CREATE TABLE GljMachineDetail (
  RationSort int NOT NULL,
  GljCode varchar(20) NOT NULL,
  DetailCode varchar(20) NOT NULL,
  Amount decimal(18,4) NOT NULL DEFAULT 0,
  Type int NOT NULL DEFAULT 2,
  PRIMARY KEY (RationSort, GljCode, DetailCode))
GO
CREATE TABLE GljMachineOneNumSort (
  OneNumSortID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  RationSort int NOT NULL,
  OneNumSort varchar(100) NULL)
GO
CREATE TABLE GljMachineOneNum (
  NumSortID int NOT NULL,
  GljCode varchar(20) NOT NULL,
  OneNum decimal(18,4) NOT NULL DEFAULT 1,
  PRIMARY KEY (NumSortID, GljCode))
GO
CREATE TABLE GljConst (
  Sort int NOT NULL,
  GljCode varchar(20) NOT NULL,
  Name varchar(100) NULL,
  Unit varchar(20) NULL,
  PRIMARY KEY (Sort, GljCode))
GO
CREATE TABLE GljAssortSort (
  TreeID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  RationSort int NOT NULL,
  TreeCode varchar(100) NOT NULL,
  Name varchar(100) NULL)
GO
CREATE TABLE GljAssort (
  RationSort int NOT NULL,
  GljCode varchar(20) NOT NULL,
  TreeID int NOT NULL,
  Name varchar(100) NULL,
  Spell varchar(50) NULL,
  Unit varchar(20) NULL,
  QiangDuDengJi varchar(50) NULL,
  ShuiNiQiangDu varchar(50) NULL,
  ShuiHueiBi varchar(50) NULL,
  JiPei varchar(50) NULL,
  MaxLiJing varchar(50) NULL,
  PeiHeBi varchar(50) NULL,
  ChiQi varchar(50) NULL,
  ShuiJiaoBi varchar(50) NULL,
  ShaLv varchar(50) NULL,
  Capability varchar(50) NULL,
  PRIMARY KEY (RationSort, GljCode))
GO
CREATE TABLE GljAssortDetail (
  RationSort int NOT NULL,
  AssortCode varchar(20) NOT NULL,
  DetailCode varchar(20) NOT NULL,
  Amount decimal(18,4) NOT NULL DEFAULT 0,
  PRIMARY KEY (RationSort, AssortCode, DetailCode))
GO
CREATE TABLE GljAssortChange (
  ChangeWayID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  RationSort int NOT NULL,
  WayName varchar(200) NULL,
  isSelect bit NOT NULL DEFAULT 0)
GO
CREATE TABLE GljAssortChangeDetail (
  ID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ChangeWayID int NOT NULL,
  GljCode varchar(20) NULL,
  ChangeCode varchar(50) NULL,
  Number decimal(18,4) NOT NULL DEFAULT 1)
GO
CREATE TABLE GljReplace (
  OldRationSort int NOT NULL,
  RationSort int NOT NULL,
  GljCode varchar(20) NOT NULL,
  GljCodeNew varchar(20) NOT NULL,
  Number decimal(18,4) NOT NULL DEFAULT 1,
  PRIMARY KEY (OldRationSort, RationSort, GljCode))
GO
CREATE TABLE GljFetchFeeSort (
  RationSort int NOT NULL,
  FeeSortID int NOT NULL,
  FeeSort varchar(50) NULL,
  CalFormula varchar(200) NULL,
  PRIMARY KEY (RationSort, FeeSortID))
GO
CREATE TABLE GljFetchFee (
  RationSort int NOT NULL,
  FeeSortID int NOT NULL,
  TreeCode varchar(100) NOT NULL,
  UserCode varchar(50) NULL,
  Name varchar(50) NULL,
  Unit varchar(20) NULL,
  CalBase varchar(200) NULL,
  Fee decimal(18,4) NOT NULL DEFAULT 0,
  IsShow bit NOT NULL DEFAULT 1,
  PRIMARY KEY (RationSort, FeeSortID, TreeCode))
GO
CREATE TABLE RationChangeMain (
  MainID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  RationSort int NOT NULL,
  Name varchar(200) NULL,
  Memo varchar(500) NULL)
GO
CREATE TABLE RationChangeRange (
  ID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  MainID int NOT NULL,
  RationSort int NOT NULL,
  RationCode1 varchar(20) NULL,
  RationCode2 varchar(20) NULL)
GO
CREATE TABLE RationChangeWay (
  ChangeWayID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  MainID int NOT NULL,
  RationSort int NOT NULL,
  WayName varchar(200) NULL,
  Number decimal(18,0) NULL,
  IsSelect bit NOT NULL DEFAULT 0)
GO
CREATE TABLE RationChangeDetail (
  ID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ChangeWayID int NOT NULL,
  RationSort int NOT NULL,
  GljCode varchar(200) NULL,
  ChangeCode varchar(50) NULL,
  Number float NULL)
GO
CREATE TABLE PriceMaterialDFSparaDetail (
  FldEle_ID int NOT NULL,
  FldEle_Para varchar(100) NULL,
  FldEle_Unit varchar(20) NULL,
  FldEle_Num decimal(18,4) NOT NULL DEFAULT 0,
  FldEle_Memo varchar(200) NULL,
  FldEle_SPell varchar(50) NULL,
  sort int NOT NULL,
  PRIMARY KEY (sort, FldEle_ID))
GO
CREATE FUNCTION ToBit(p int) RETURNS bit DETERMINISTIC
RETURN p <> 0
GO
