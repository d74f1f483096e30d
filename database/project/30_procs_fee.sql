CREATE PROCEDURE GS_ItemFetchFeeSort_SelectAll()
SELECT FeeSortID, FeeSort, CalFormula, ManualNum, MaterialNum, MachineNum FROM ItemFetchFeeSort ORDER BY FeeSortID
GO
CREATE PROCEDURE GS_ItemFetchFeeSort_Insert(INOUT p_FeeSortID int, p_FeeSort varchar(50), p_CalFormula varchar(200), p_ManualNum decimal(18,4), p_MaterialNum decimal(18,4),
  p_MachineNum decimal(18,4))
BEGIN
  INSERT INTO ItemFetchFeeSort (FeeSort, CalFormula, ManualNum, MaterialNum, MachineNum)
  VALUES (p_FeeSort, p_CalFormula, IFNULL(p_ManualNum, 1), IFNULL(p_MaterialNum, 1), IFNULL(p_MachineNum, 1));
  SET p_FeeSortID = LAST_INSERT_ID();
END
GO
CREATE PROCEDURE GS_ItemFetchFeeSort_Update(p_FeeSortID int, p_FeeSort varchar(50), p_CalFormula varchar(200), p_ManualNum decimal(18,4), p_MaterialNum decimal(18,4),
  p_MachineNum decimal(18,4))
BEGIN
  UPDATE ProjPrice SET ManualNum = IFNULL(p_ManualNum, 1), MaterialNum = IFNULL(p_MaterialNum, 1), MachineNum = IFNULL(p_MachineNum, 1) WHERE FeeSortID = p_FeeSortID;
  UPDATE ItemFetchFeeSort SET FeeSort = p_FeeSort, CalFormula = p_CalFormula, ManualNum = IFNULL(p_ManualNum, 1), MaterialNum = IFNULL(p_MaterialNum, 1),
    MachineNum = IFNULL(p_MachineNum, 1)
  WHERE FeeSortID = p_FeeSortID;
END
GO
CREATE PROCEDURE GS_ItemFetchFeeSort_Delete(p_FeeSortID int)
BEGIN
  IF EXISTS (SELECT 1 FROM ProjPrice WHERE FeeSortID = p_FeeSortID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'used';
  END IF;
  DELETE FROM ItemFetchFee WHERE FeeSortID = p_FeeSortID;
  DELETE FROM ItemFetchFeeSort WHERE FeeSortID = p_FeeSortID;
END
GO
CREATE PROCEDURE GS_ItemFetchFee_SelectAllWFeeSortIDLogic(p_FeeSortID int)
SELECT TreeID, TreeCode, UserCode, Name, Unit, CalBase, Fee, IsShow, FeeSortID FROM ItemFetchFee WHERE FeeSortID = p_FeeSortID ORDER BY TreeCode
GO
CREATE PROCEDURE GS_ItemFetchFee_Insert(INOUT p_TreeID int, p_FeeSortID int, p_TreeCode varchar(100), p_UserCode varchar(50), p_Name varchar(50), p_CalBase varchar(200),
  p_Unit varchar(20), p_Fee decimal(18,4), p_IsShow bit)
BEGIN
  INSERT INTO ItemFetchFee (FeeSortID, TreeCode, UserCode, Name, CalBase, Unit, Fee, IsShow)
  VALUES (p_FeeSortID, p_TreeCode, p_UserCode, p_Name, p_CalBase, p_Unit, IFNULL(p_Fee, 0), IFNULL(p_IsShow, 1));
  SET p_TreeID = LAST_INSERT_ID();
END
GO
CREATE PROCEDURE GS_ItemFetchFee_Update(p_TreeID int, p_TreeCode varchar(100), p_UserCode varchar(50), p_Name varchar(50), p_CalBase varchar(200), p_Unit varchar(20),
  p_Fee decimal(18,4), p_IsShow bit)
UPDATE ItemFetchFee SET TreeCode = p_TreeCode, UserCode = p_UserCode, Name = p_Name, CalBase = p_CalBase, Unit = p_Unit, Fee = IFNULL(p_Fee, 0), IsShow = IFNULL(p_IsShow, 1)
WHERE TreeID = p_TreeID
GO
CREATE PROCEDURE GS_ItemFetchFee_Delete(p_TreeID int)
DELETE FROM ItemFetchFee WHERE TreeID = p_TreeID
GO
CREATE PROCEDURE GS_StepGys_Select(p_SortID int)
SELECT SortID, TreeID, TreeCode, Code, Name, GGxh, Unit, Amount, CalBase, FixturePrice, PriceID, Price, FixtureTotal, Total, TypeName, Memo, IsMainFixture, PriceCode,
  IsSum, SBdriveID AS DriveFeeID
FROM ProjTable WHERE SortID = p_SortID ORDER BY TreeCode
GO
CREATE PROCEDURE GS_StepGys_Insert(p_SortID int, INOUT p_TreeID int, p_TreeCode varchar(50), p_Code varchar(10), p_Name varchar(50), p_GGxh varchar(100), p_Unit varchar(10),
  p_Amount decimal(18,4), p_CalBase varchar(200), p_Price decimal(18,4), p_PriceID int, p_FixturePrice decimal(18,4), p_Total decimal(18,4), p_FixtureTotal decimal(18,4),
  p_TypeName int, p_Memo varchar(100), p_IsMainFixture bit, p_PriceCode varchar(50), p_IsSum bit, p_SBdriveID int)
BEGIN
  INSERT INTO ProjTable (SortID, TreeCode, Code, Name, GGxh, Unit, Amount, CalBase, Price, PriceID, FixturePrice, Total, FixtureTotal, TypeName, Memo, IsMainFixture,
    PriceCode, IsSum, SBdriveID)
  VALUES (p_SortID, p_TreeCode, p_Code, p_Name, p_GGxh, p_Unit, IFNULL(p_Amount, 0), p_CalBase, IFNULL(p_Price, 0), IFNULL(p_PriceID, -1), IFNULL(p_FixturePrice, 0),
    IFNULL(p_Total, 0), IFNULL(p_FixtureTotal, 0), IFNULL(p_TypeName, 0), p_Memo, IFNULL(p_IsMainFixture, 0), p_PriceCode, IFNULL(p_IsSum, 0), IFNULL(p_SBdriveID, -1));
  SET p_TreeID = LAST_INSERT_ID();
END
GO
CREATE PROCEDURE GS_StepGys_Update(p_TreeID int, p_SortID int, p_TreeCode varchar(50), p_Code varchar(10), p_Name varchar(50), p_GGxh varchar(100), p_Unit varchar(10),
  p_Amount decimal(18,4), p_CalBase varchar(200), p_Price decimal(18,4), p_PriceID int, p_FixturePrice decimal(18,4), p_Total decimal(18,4), p_FixtureTotal decimal(18,4),
  p_TypeName int, p_Memo varchar(100), p_IsMainFixture bit, p_PriceCode varchar(50), p_IsSum bit, p_SBdriveID int)
UPDATE ProjTable SET SortID = p_SortID, TreeCode = p_TreeCode, Code = p_Code, Name = p_Name, GGxh = p_GGxh, Unit = p_Unit, Amount = IFNULL(p_Amount, 0), CalBase = p_CalBase,
  Price = IFNULL(p_Price, 0), PriceID = IFNULL(p_PriceID, -1), FixturePrice = IFNULL(p_FixturePrice, 0), Total = IFNULL(p_Total, 0), FixtureTotal = IFNULL(p_FixtureTotal, 0),
  TypeName = IFNULL(p_TypeName, 0), Memo = p_Memo, IsMainFixture = IFNULL(p_IsMainFixture, 0), PriceCode = p_PriceCode, IsSum = IFNULL(p_IsSum, 0),
  SBdriveID = IFNULL(p_SBdriveID, -1)
WHERE TreeID = p_TreeID
GO
CREATE PROCEDURE GS_StepGys_Delete(p_TreeID int)
DELETE FROM ProjTable WHERE TreeID = p_TreeID
GO
CREATE PROCEDURE GS_000TableWithPriceDiff_creatBaseRows()
BEGIN
  DECLARE v_code varchar(50);
  SELECT CONCAT('0001', LPAD(IFNULL(MAX(CAST(SUBSTRING(TreeCode, 5, 4) AS unsigned)), 0) + 1, 4, '0')) INTO v_code FROM ProjTable WHERE SortID = 1 AND CHAR_LENGTH(TreeCode) = 8;
  IF NOT EXISTS (SELECT 1 FROM ProjTable WHERE SortID = 1 AND PriceCode = '材料价差') THEN
    INSERT INTO ProjTable (SortID, TreeCode, Code, Name, PriceCode, IsSum) VALUES (1, v_code, '', '材料价差', '材料价差', 0);
  END IF;
  SELECT CONCAT('0001', LPAD(IFNULL(MAX(CAST(SUBSTRING(TreeCode, 5, 4) AS unsigned)), 0) + 1, 4, '0')) INTO v_code FROM ProjTable WHERE SortID = 1 AND CHAR_LENGTH(TreeCode) = 8;
  IF NOT EXISTS (SELECT 1 FROM ProjTable WHERE SortID = 1 AND PriceCode = '税金') THEN
    INSERT INTO ProjTable (SortID, TreeCode, Code, Name, PriceCode, IsSum) VALUES (1, v_code, '', '税金', '税金', 0);
  END IF;
END
GO
CREATE PROCEDURE GS_ItemSetup_Select()
SELECT i.ItemName, i.EditerName, i.CheckerName, i.EditerCode, i.CheckerCode, i.EditUnit, i.EditTime, i.BuildUnit, i.CheckUnit, i.ConstructUnit, i.WatchUnit, i.ItemPlace,
  i.TotalFee, s.Name AS RationSort, i.ManualNum, i.MaterialNum, i.MachineNum, i.LimitMaterialPrice, i.MaterialCalFormula, i.Memo, i.ISGys, i.GysNum,
  i.RationSort AS RationSortID, i.CalcluteUnit
FROM ItemSetup i LEFT JOIN gsfoundation.FoundationRationSort s ON s.RationSort = i.RationSort
GO
CREATE PROCEDURE GS_ItemSetup_Update(p_ItemName varchar(100), p_EditerName varchar(100), p_CheckerName varchar(100), p_EditerCode varchar(100), p_CheckerCode varchar(100),
  p_EditUnit varchar(100), p_EditTime varchar(100), p_BuildUnit varchar(100), p_CheckUnit varchar(100), p_ConstructUnit varchar(100), p_WatchUnit varchar(100),
  p_ItemPlace varchar(100), p_TotalFee decimal(18,0), p_ManualNum decimal(18,4), p_MaterialNum decimal(18,4), p_MachineNum decimal(18,4), p_LimitMaterialPrice bit,
  p_MaterialCalFormula varchar(250), p_Memo varchar(2000), p_GysNum decimal(18,4), p_ISGys bit, p_CalcluteUnit decimal(18,4))
UPDATE ItemSetup SET ItemName = IFNULL(p_ItemName, ItemName), EditerName = p_EditerName, CheckerName = p_CheckerName, EditerCode = p_EditerCode, CheckerCode = p_CheckerCode,
  EditUnit = p_EditUnit, EditTime = p_EditTime, BuildUnit = p_BuildUnit, CheckUnit = p_CheckUnit, ConstructUnit = p_ConstructUnit, WatchUnit = p_WatchUnit,
  ItemPlace = p_ItemPlace, TotalFee = IFNULL(p_TotalFee, 0), ManualNum = IFNULL(p_ManualNum, 1), MaterialNum = IFNULL(p_MaterialNum, 1), MachineNum = IFNULL(p_MachineNum, 1),
  LimitMaterialPrice = IFNULL(p_LimitMaterialPrice, 0), MaterialCalFormula = p_MaterialCalFormula, Memo = p_Memo, GysNum = IFNULL(p_GysNum, 1), ISGys = IFNULL(p_ISGys, 0),
  CalcluteUnit = IFNULL(p_CalcluteUnit, 1)
GO
CREATE PROCEDURE GS_ItemReports_OpenReportFile(p_Name varchar(100))
SELECT ReportFile FROM ItemReports WHERE Name = p_Name
GO
CREATE PROCEDURE GS_ItemReports_SaveReportFile(p_Name varchar(100), p_ReportFile longblob)
INSERT INTO ItemReports (Name, ReportFile) VALUES (p_Name, p_ReportFile) ON DUPLICATE KEY UPDATE ReportFile = p_ReportFile
GO
CREATE PROCEDURE GS_ItemReports_GetOption(p_Name varchar(100))
SELECT OptionObject FROM ItemReports WHERE Name = p_Name
GO
CREATE PROCEDURE GS_ItemReports_SetOption(p_Name varchar(100), p_OptionObject longblob)
INSERT INTO ItemReports (Name, OptionObject) VALUES (p_Name, p_OptionObject) ON DUPLICATE KEY UPDATE OptionObject = p_OptionObject
GO
CREATE PROCEDURE GS_ItemReports_GetSmallOrder(p_Name varchar(100))
SELECT SmallOrder FROM ItemReports WHERE Name = p_Name
GO
CREATE PROCEDURE GS_ItemReports_UpdateSmallOrder(p_Name varchar(100), p_SmallOrder int)
INSERT INTO ItemReports (Name, SmallOrder) VALUES (p_Name, IFNULL(p_SmallOrder, 0)) ON DUPLICATE KEY UPDATE SmallOrder = IFNULL(p_SmallOrder, 0)
GO
CREATE PROCEDURE GS_Report_SELECT_Sort()
SELECT TreeID, TreeCode, Name FROM ReportSort ORDER BY TreeCode
GO
