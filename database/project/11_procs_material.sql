CREATE PROCEDURE GS_Detail_RefreshPrice()
BEGIN
  UPDATE ProjRationDetail d JOIN (
    SELECT GljCode, Price, LimitPrice FROM PriceManual UNION ALL SELECT GljCode, Price, LimitPrice FROM PriceMaterial UNION ALL
    SELECT GljCode, Price, PriceLimit FROM PriceMachine UNION ALL SELECT AssortCode, Price, LimitPrice FROM PriceAssort) p ON p.GljCode = d.GljCode
  SET d.Price = p.Price, d.LimitPrice = p.LimitPrice;
  UPDATE ProjRationDetail d JOIN ProjPrice p ON p.PriceCode = d.GljCode SET d.Price = p.Price, d.LimitPrice = p.Price WHERE d.GljSort = 16;
  UPDATE PriceMachineDetail d JOIN (
    SELECT GljCode, Unit, Price, LimitPrice FROM PriceManual UNION ALL SELECT GljCode, Unit, Price, LimitPrice FROM PriceMaterial) p ON p.GljCode = d.DetailCode
  SET d.Price = p.Price / IF(p.Unit = 't' AND d.Unit = 'kg', 1000, 1), d.LimitPrice = p.LimitPrice / IF(p.Unit = 't' AND d.Unit = 'kg', 1000, 1);
  UPDATE PriceAssortDetail d JOIN (
    SELECT GljCode, Unit, Price, LimitPrice FROM PriceManual UNION ALL SELECT GljCode, Unit, Price, LimitPrice FROM PriceMaterial) p ON p.GljCode = d.DetailCode
  SET d.Price = p.Price / IF(p.Unit = 't' AND d.Unit = 'kg', 1000, 1), d.LimitPrice = p.LimitPrice / IF(p.Unit = 't' AND d.Unit = 'kg', 1000, 1);
END
GO
CREATE PROCEDURE GS_Material_SelectSort()
SELECT s.TreeID, s.TreeCode, s.Name FROM gsfoundation.GljMaterialSort s JOIN ItemSetup i ON i.RationSort = s.RationSort ORDER BY s.TreeCode
GO
CREATE PROCEDURE GS_Material_Select(p_TreeCode varchar(100))
BEGIN
  DECLARE v_cols varchar(4000);
  SELECT GROUP_CONCAT(CONCAT('m.`', REPLACE(ItemName, '`', ''), '`') ORDER BY SmallOrder, ItemID SEPARATOR ', ') INTO v_cols FROM PriceMaterialCalFormula;
  SET @mat_sql = CONCAT('SELECT m.AllowDelete, m.TreeID, m.GljCode, m.Name, m.Spell, m.Unit, ', IF(v_cols IS NULL, '', CONCAT(v_cols, ', ')),
    'm.driveSortID, m.driveSortFee, m.driveSortFeename, m.Price, m.LimitPrice, m.IsMainMaterial, m.MasterGive, m.NotAdjust, m.Memo, m.OrderPrice, m.Used AS isused ',
    'FROM PriceMaterial m WHERE ', QUOTE(IFNULL(p_TreeCode, '')), ' = '''' OR m.TreeID IN (SELECT TreeID FROM gsfoundation.GljMaterialSort WHERE LEFT(TreeCode, ',
    CHAR_LENGTH(IFNULL(p_TreeCode, '')), ') = ', QUOTE(IFNULL(p_TreeCode, '')), ') ORDER BY m.GljCode');
  PREPARE mat_stmt FROM @mat_sql;
  EXECUTE mat_stmt;
  DEALLOCATE PREPARE mat_stmt;
END
GO
CREATE PROCEDURE GS_Material_Insert(p_GljCode varchar(20), p_TreeId int)
BEGIN
  IF EXISTS (SELECT 1 FROM PriceMaterial WHERE GljCode = p_GljCode) THEN
    SIGNAL SQLSTATE '23000' SET MESSAGE_TEXT = 'duplicate GljCode';
  END IF;
  INSERT INTO PriceMaterial (TreeID, GljCode, Name, Spell, Unit, Price, LimitPrice, IsMainMaterial, AllowDelete)
  SELECT IFNULL(p_TreeId, g.TreeID), g.GljCode, g.Name, g.Spell, g.Unit, g.Price, g.Price, g.IsMainMaterial, 1
  FROM gsfoundation.GljMaterial g JOIN ItemSetup i ON i.RationSort = g.RationSort WHERE g.GljCode = p_GljCode;
  IF ROW_COUNT() = 0 THEN
    INSERT INTO PriceMaterial (TreeID, GljCode, AllowDelete) VALUES (IFNULL(p_TreeId, 0), p_GljCode, 1);
  END IF;
END
GO
CREATE PROCEDURE GS_Material_Update(p_AllowDelete bit, p_TreeId int, p_GljCode varchar(20), p_Name varchar(100), p_Unit varchar(20), p_Price decimal(18,4),
  p_driveSortID int, p_driveSortFee decimal(18,4), p_driveSortFeename varchar(100), p_LimitPrice decimal(18,4), p_IsMainMaterial bit, p_MasterGive bit,
  p_NotAdjust bit, p_Memo varchar(200), p_ItemFormulaValue varchar(200))
BEGIN
  DECLARE v_rest varchar(200) DEFAULT IFNULL(p_ItemFormulaValue, '');
  DECLARE v_pair varchar(200);
  WHILE v_rest <> '' DO
    SET v_pair = SUBSTRING_INDEX(v_rest, ',', 1);
    SET v_rest = IF(LOCATE(',', v_rest) > 0, SUBSTRING(v_rest, LOCATE(',', v_rest) + 1), '');
    IF LOCATE('=', v_pair) > 0 AND EXISTS (SELECT 1 FROM PriceMaterialCalFormula WHERE ItemName = SUBSTRING_INDEX(v_pair, '=', 1)) THEN
      SET @matu_sql = CONCAT('UPDATE PriceMaterial SET `', REPLACE(SUBSTRING_INDEX(v_pair, '=', 1), '`', ''), '` = ? WHERE GljCode = ?');
      SET @matu_val = CAST(IF(TRIM(SUBSTRING(v_pair, LOCATE('=', v_pair) + 1)) REGEXP '^-?[0-9]+(\\.[0-9]*)?$', TRIM(SUBSTRING(v_pair, LOCATE('=', v_pair) + 1)), '0') AS decimal(18,4));
      SET @matu_code = p_GljCode;
      PREPARE matu_stmt FROM @matu_sql;
      EXECUTE matu_stmt USING @matu_val, @matu_code;
      DEALLOCATE PREPARE matu_stmt;
    END IF;
  END WHILE;
  UPDATE ProjRationDetail SET Price = IFNULL(p_Price, 0), LimitPrice = IFNULL(p_LimitPrice, 0) WHERE GljCode = p_GljCode;
  UPDATE PriceMachineDetail SET Price = IFNULL(p_Price, 0), LimitPrice = IFNULL(p_LimitPrice, 0) WHERE DetailCode = p_GljCode;
  UPDATE PriceAssortDetail SET Price = IFNULL(p_Price, 0), LimitPrice = IFNULL(p_LimitPrice, 0) WHERE DetailCode = p_GljCode;
  UPDATE PriceMaterial SET AllowDelete = IFNULL(p_AllowDelete, AllowDelete), TreeID = IFNULL(p_TreeId, TreeID), Name = p_Name, Spell = FUN_GETSPELL(p_Name),
    Unit = p_Unit, Price = IFNULL(p_Price, 0), driveSortID = IFNULL(p_driveSortID, -1), driveSortFee = IFNULL(p_driveSortFee, 0), driveSortFeename = p_driveSortFeename,
    LimitPrice = IFNULL(p_LimitPrice, 0), IsMainMaterial = IFNULL(p_IsMainMaterial, 0), MasterGive = IFNULL(p_MasterGive, 0), NotAdjust = IFNULL(p_NotAdjust, 0), Memo = p_Memo
  WHERE GljCode = p_GljCode;
END
GO
CREATE PROCEDURE GS_Material_Delete(p_GljCode varchar(20))
BEGIN
  IF EXISTS (SELECT 1 FROM ProjRationDetail WHERE GljCode = p_GljCode) OR EXISTS (SELECT 1 FROM PriceMachineDetail WHERE DetailCode = p_GljCode)
     OR EXISTS (SELECT 1 FROM PriceAssortDetail WHERE DetailCode = p_GljCode) OR EXISTS (SELECT 1 FROM AppendRationDetail WHERE DetailCode = p_GljCode) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'used';
  END IF;
  DELETE FROM PriceMaterial WHERE GljCode = p_GljCode;
END
GO
-- As the page's calcluteItemFormula does: the formula prices only the materials given items (a price typed by hand clears
-- them), and the item lines (name=expression after the first comma) are set on those rows ahead of the price.
CREATE PROCEDURE GS_Material_Compute()
BEGIN
  DECLARE v_formula varchar(250);
  DECLARE v_given varchar(4000);
  UPDATE PriceMaterial m JOIN priceMaterialDriveSort s ON s.driveSortID = m.driveSortID SET m.driveSortFee = s.Price, m.driveSortFeename = s.driveSortName;
  SELECT REPLACE(REPLACE(IFNULL(MaterialCalFormula, ''), '[运杂费]', 'driveSortFee'), '运杂费', 'driveSortFee') INTO v_formula FROM ItemSetup LIMIT 1;
  SELECT GROUP_CONCAT('`', ItemName, '` <> 0' SEPARATOR ' OR ') INTO v_given FROM PriceMaterialCalFormula;
  IF TRIM(SUBSTRING_INDEX(IFNULL(v_formula, ''), ',', 1)) <> '' AND v_given IS NOT NULL THEN
    SET @matc_sql = CONCAT('UPDATE PriceMaterial SET ', IF(LOCATE(',', v_formula) > 0, CONCAT(SUBSTRING(v_formula, LOCATE(',', v_formula) + 1), ', '), ''),
      'Price = IFNULL(', SUBSTRING_INDEX(v_formula, ',', 1), ', Price) WHERE (', v_given,
      ') AND IFNULL(Memo, '''') NOT IN (''电'', ''风'', ''水'') AND LEFT(GljCode, 6) <> ''C06SSL''');
    PREPARE matc_stmt FROM @matc_sql;
    EXECUTE matc_stmt;
    DEALLOCATE PREPARE matc_stmt;
  END IF;
  CALL GS_Detail_RefreshPrice();
END
GO
CREATE PROCEDURE GS_Material_Select_For_InsertDialog(p_gljCode varchar(20), p_selfTableGljCode varchar(20), p_ISZero bit, p_ISLike bit, p_TableName varchar(100),
  p_SelectType int, p_TableColGlj varchar(20), p_SelWhere varchar(100))
BEGIN
  SET @dlg_sql = CONCAT('SELECT GljCode, Name, Spell, Unit, Price, LimitPrice, IsMainMaterial, Memo FROM PriceMaterial WHERE 1=1',
    GS_InsertDialog_Filter('GljCode', p_gljCode, p_selfTableGljCode, p_TableName, p_TableColGlj, p_SelWhere), ' ORDER BY GljCode');
  PREPARE dlg_stmt FROM @dlg_sql;
  EXECUTE dlg_stmt;
  DEALLOCATE PREPARE dlg_stmt;
END
GO
CREATE PROCEDURE GS_PriceMaterialCalFormula_SelectAll()
SELECT ItemID, ItemName, Unit, SmallOrder FROM PriceMaterialCalFormula ORDER BY SmallOrder, ItemID
GO
CREATE PROCEDURE GS_PriceMaterialCalFormula_Insert(INOUT p_ItemID int, p_ItemName varchar(50), p_Unit varchar(50))
BEGIN
  IF IFNULL(p_ItemName, '') = '' OR p_ItemName LIKE '%`%' OR EXISTS (SELECT 1 FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = 'pricematerial' AND COLUMN_NAME = p_ItemName) THEN
    SIGNAL SQLSTATE '23000' SET MESSAGE_TEXT = 'duplicate ItemName';
  END IF;
  SET @mf_sql = CONCAT('ALTER TABLE PriceMaterial ADD COLUMN `', p_ItemName, '` decimal(18,4) NOT NULL DEFAULT 0');
  PREPARE mf_stmt FROM @mf_sql;
  EXECUTE mf_stmt;
  DEALLOCATE PREPARE mf_stmt;
  INSERT INTO PriceMaterialCalFormula (ItemName, Unit, SmallOrder) SELECT p_ItemName, p_Unit, IFNULL(MAX(SmallOrder), 0) + 1 FROM PriceMaterialCalFormula;
  SET p_ItemID = LAST_INSERT_ID();
END
GO
CREATE PROCEDURE GS_PriceMaterialCalFormula_Update(p_ItemID int, p_ItemName varchar(50), p_Unit varchar(50), p_SmallOrder int)
BEGIN
  DECLARE v_old varchar(50);
  SELECT ItemName INTO v_old FROM PriceMaterialCalFormula WHERE ItemID = p_ItemID;
  IF v_old IS NOT NULL AND v_old <> p_ItemName AND IFNULL(p_ItemName, '') <> '' AND p_ItemName NOT LIKE '%`%' THEN
    SET @mf_sql = CONCAT('ALTER TABLE PriceMaterial CHANGE COLUMN `', v_old, '` `', p_ItemName, '` decimal(18,4) NOT NULL DEFAULT 0');
    PREPARE mf_stmt FROM @mf_sql;
    EXECUTE mf_stmt;
    DEALLOCATE PREPARE mf_stmt;
  END IF;
  UPDATE PriceMaterialCalFormula SET ItemName = IFNULL(NULLIF(p_ItemName, ''), ItemName), Unit = p_Unit, SmallOrder = IFNULL(p_SmallOrder, SmallOrder) WHERE ItemID = p_ItemID;
END
GO
CREATE PROCEDURE GS_PriceMaterialCalFormula_Delete(p_ItemID int)
BEGIN
  DECLARE v_old varchar(50);
  SELECT ItemName INTO v_old FROM PriceMaterialCalFormula WHERE ItemID = p_ItemID;
  IF v_old IS NOT NULL AND EXISTS (SELECT 1 FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = 'pricematerial' AND COLUMN_NAME = v_old) THEN
    SET @mf_sql = CONCAT('ALTER TABLE PriceMaterial DROP COLUMN `', v_old, '`');
    PREPARE mf_stmt FROM @mf_sql;
    EXECUTE mf_stmt;
    DEALLOCATE PREPARE mf_stmt;
  END IF;
  DELETE FROM PriceMaterialCalFormula WHERE ItemID = p_ItemID;
END
GO
CREATE PROCEDURE GS_MaterialDriveFee_Select()
SELECT driveSortID, driveSortName, driveunit, TranGoodGride, CarGoodGrid, BoatGoodGrid, OtherGoodGride, TranGoodNum, CarGoodNum, BoatGoodNum, OtherGoodNum,
  TranAllPercent, TranPartPercent, Price
FROM priceMaterialDriveSort ORDER BY driveSortID
GO
CREATE PROCEDURE GS_MaterialDriveFee_SelectTOMaterial()
SELECT driveSortID AS 代号, driveSortName AS 运杂费名称, Price AS 价格 FROM priceMaterialDriveSort ORDER BY driveSortID
GO
CREATE PROCEDURE GS_MaterialDriveFee_Insert(p_driveSortName varchar(50), p_driveunit varchar(20), p_driveSortID int, p_Price decimal(18,4), p_TranGoodGride varchar(50),
  p_BoatGoodGrid varchar(50), p_CarGoodGrid varchar(50), p_OtherGoodGride varchar(50), p_TranGoodNum decimal(18,4), p_CarGoodNum decimal(18,4),
  p_BoatGoodNum decimal(18,4), p_OtherGoodNum decimal(18,4), p_TranAllPercent decimal(18,4), p_TranPartPercent decimal(18,4))
INSERT INTO priceMaterialDriveSort (driveSortID, driveSortName, driveunit, TranGoodGride, BoatGoodGrid, CarGoodGrid, OtherGoodGride, TranGoodNum, CarGoodNum,
  BoatGoodNum, OtherGoodNum, TranAllPercent, TranPartPercent, Price)
VALUES (p_driveSortID, p_driveSortName, p_driveunit, p_TranGoodGride, p_BoatGoodGrid, p_CarGoodGrid, p_OtherGoodGride, IFNULL(p_TranGoodNum, 0), IFNULL(p_CarGoodNum, 0),
  IFNULL(p_BoatGoodNum, 0), IFNULL(p_OtherGoodNum, 0), IFNULL(p_TranAllPercent, 0), IFNULL(p_TranPartPercent, 0), IFNULL(p_Price, 0))
GO
CREATE PROCEDURE GS_MaterialDriveFee_update(p_driveSortName varchar(50), p_driveunit varchar(20), p_driveSortID int, p_Price decimal(18,4), p_TranGoodGride varchar(50),
  p_BoatGoodGrid varchar(50), p_CarGoodGrid varchar(50), p_OtherGoodGride varchar(50), p_TranGoodNum decimal(18,4), p_CarGoodNum decimal(18,4),
  p_BoatGoodNum decimal(18,4), p_OtherGoodNum decimal(18,4), p_TranAllPercent decimal(18,4), p_TranPartPercent decimal(18,4))
BEGIN
  UPDATE PriceMaterial SET driveSortFee = IFNULL(p_Price, 0), driveSortFeename = p_driveSortName WHERE driveSortID = p_driveSortID;
  UPDATE priceMaterialDriveSort SET driveSortName = p_driveSortName, driveunit = p_driveunit, TranGoodGride = p_TranGoodGride, BoatGoodGrid = p_BoatGoodGrid,
    CarGoodGrid = p_CarGoodGrid, OtherGoodGride = p_OtherGoodGride, TranGoodNum = IFNULL(p_TranGoodNum, 0), CarGoodNum = IFNULL(p_CarGoodNum, 0),
    BoatGoodNum = IFNULL(p_BoatGoodNum, 0), OtherGoodNum = IFNULL(p_OtherGoodNum, 0), TranAllPercent = IFNULL(p_TranAllPercent, 0),
    TranPartPercent = IFNULL(p_TranPartPercent, 0), Price = IFNULL(p_Price, 0)
  WHERE driveSortID = p_driveSortID;
END
GO
CREATE PROCEDURE GS_MaterialDriveFee_delete(p_driveSortID int)
BEGIN
  IF EXISTS (SELECT 1 FROM PriceMaterial WHERE driveSortID = p_driveSortID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'used';
  END IF;
  DELETE FROM priceMaterialDriveDetail WHERE driveSortID = p_driveSortID;
  DELETE FROM priceMaterialDriveMain WHERE driveSortID = p_driveSortID;
  DELETE FROM priceMaterialDriveSort WHERE driveSortID = p_driveSortID;
END
GO
CREATE PROCEDURE GS_MaterialDriveMain_Select(p_driveSortID int)
SELECT driveSortID, ConditionID, ConditionCode, `Condition`, ConditionAdress, ConditionPercent, ConditionNum FROM priceMaterialDriveMain
WHERE driveSortID = p_driveSortID ORDER BY ConditionID
GO
CREATE PROCEDURE GS_MaterialDriveMain_Insert(p_driveSortID int, p_ConditionID int, p_ConditionCode varchar(50), p_Condition varchar(50), p_ConditionAdress varchar(50),
  p_ConditionPercent decimal(18,4), p_ConditionNum decimal(18,4))
INSERT INTO priceMaterialDriveMain (driveSortID, ConditionID, ConditionCode, `Condition`, ConditionAdress, ConditionPercent, ConditionNum)
VALUES (p_driveSortID, p_ConditionID, p_ConditionCode, p_Condition, p_ConditionAdress, IFNULL(p_ConditionPercent, 0), IFNULL(p_ConditionNum, 0))
GO
CREATE PROCEDURE GS_MaterialDriveMain_Update(p_driveSortID int, p_ConditionID int, p_ConditionCode varchar(50), p_Condition varchar(50), p_ConditionAdress varchar(50),
  p_ConditionPercent decimal(18,4), p_ConditionNum decimal(18,4))
UPDATE priceMaterialDriveMain SET ConditionCode = p_ConditionCode, `Condition` = p_Condition, ConditionAdress = p_ConditionAdress,
  ConditionPercent = IFNULL(p_ConditionPercent, 0), ConditionNum = IFNULL(p_ConditionNum, 0)
WHERE driveSortID = p_driveSortID AND ConditionID = p_ConditionID
GO
CREATE PROCEDURE GS_MaterialDriveMain_Delete(p_driveSortID int, p_ConditionID int)
BEGIN
  DELETE FROM priceMaterialDriveDetail WHERE driveSortID = p_driveSortID AND ConditionID = p_ConditionID;
  DELETE FROM priceMaterialDriveMain WHERE driveSortID = p_driveSortID AND ConditionID = p_ConditionID;
END
GO
CREATE PROCEDURE GS_MaterialDriveDetail_Select(p_driveSortID int, p_ConditionID int)
SELECT DriveDtailID, driveSortID, ConditionID, DriveFeeSortName, DriveBEAdress, DriveLenght, DriveFeeFormula, DriveFeeFormulaOther, DriveFeeSUM
FROM priceMaterialDriveDetail WHERE driveSortID = p_driveSortID AND ConditionID = p_ConditionID ORDER BY DriveDtailID
GO
CREATE PROCEDURE GS_MaterialDriveDetail_Insert(INOUT p_DriveDtailID int, p_driveSortID int, p_ConditionID int, p_DriveFeeSortName varchar(50), p_DriveBEAdress varchar(50),
  p_DriveLenght decimal(18,4), p_DriveFeeFormula varchar(80), p_DriveFeeFormulaOther varchar(80), p_DriveFeeSUM decimal(18,4))
BEGIN
  INSERT INTO priceMaterialDriveDetail (driveSortID, ConditionID, DriveFeeSortName, DriveBEAdress, DriveLenght, DriveFeeFormula, DriveFeeFormulaOther, DriveFeeSUM)
  VALUES (p_driveSortID, p_ConditionID, p_DriveFeeSortName, p_DriveBEAdress, IFNULL(p_DriveLenght, 0), p_DriveFeeFormula, p_DriveFeeFormulaOther, IFNULL(p_DriveFeeSUM, 0));
  SET p_DriveDtailID = LAST_INSERT_ID();
END
GO
CREATE PROCEDURE GS_MaterialDriveDetail_Update(p_DriveDtailID int, p_driveSortID int, p_ConditionID int, p_DriveFeeSortName varchar(50), p_DriveBEAdress varchar(50),
  p_DriveLenght decimal(18,4), p_DriveFeeFormula varchar(80), p_DriveFeeFormulaOther varchar(80), p_DriveFeeSUM decimal(18,4))
UPDATE priceMaterialDriveDetail SET driveSortID = p_driveSortID, ConditionID = p_ConditionID, DriveFeeSortName = p_DriveFeeSortName, DriveBEAdress = p_DriveBEAdress,
  DriveLenght = IFNULL(p_DriveLenght, 0), DriveFeeFormula = p_DriveFeeFormula, DriveFeeFormulaOther = p_DriveFeeFormulaOther, DriveFeeSUM = IFNULL(p_DriveFeeSUM, 0)
WHERE DriveDtailID = p_DriveDtailID
GO
CREATE PROCEDURE GS_MaterialDriveDetail_Delete(p_DriveDtailID int)
DELETE FROM priceMaterialDriveDetail WHERE DriveDtailID = p_DriveDtailID
GO
