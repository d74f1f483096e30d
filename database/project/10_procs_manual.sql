CREATE PROCEDURE GS_Manual_Select()
SELECT AllowDelete, GljCode, Name, Spell, AreaKind, EngineeType, Grade, Unit, Price, LimitPrice, isbyhand, Memo FROM PriceManual ORDER BY GljCode
GO
CREATE PROCEDURE GS_Manual_Insert(p_AllowDelete bit, p_GljCode varchar(20), p_Name varchar(100), p_Spell varchar(50), p_AreaKind int, p_EngineeType int,
  p_Grade int, p_Unit varchar(20), p_Price decimal(18,4), p_LimitPrice decimal(18,4), p_Memo varchar(200))
INSERT INTO PriceManual (AllowDelete, GljCode, Name, Spell, AreaKind, EngineeType, Grade, Unit, Price, LimitPrice, Memo)
VALUES (IFNULL(p_AllowDelete, 1), p_GljCode, p_Name, IFNULL(p_Spell, FUN_GETSPELL(p_Name)), IFNULL(p_AreaKind, 1), IFNULL(p_EngineeType, 1), IFNULL(p_Grade, 1),
  p_Unit, IFNULL(p_Price, 0), IFNULL(p_LimitPrice, 0), p_Memo)
GO
CREATE PROCEDURE GS_Manual_Update(p_AllowDelete bit, p_GljCode varchar(20), p_Name varchar(100), p_Spell varchar(50), p_Unit varchar(20), p_Price decimal(18,4),
  p_AreaKind int, p_EngineeType int, p_Grade int, p_LimitPrice decimal(18,4), p_Memo varchar(200), p_isbyhand bit)
BEGIN
  UPDATE ProjRationDetail SET Price = IFNULL(p_Price, 0), LimitPrice = IFNULL(p_LimitPrice, 0) WHERE GljCode = p_GljCode;
  UPDATE PriceMachineDetail SET Price = IFNULL(p_Price, 0), LimitPrice = IFNULL(p_LimitPrice, 0) WHERE DetailCode = p_GljCode;
  UPDATE PriceManual SET AllowDelete = IFNULL(p_AllowDelete, AllowDelete), Name = p_Name, Spell = IFNULL(p_Spell, FUN_GETSPELL(p_Name)), Unit = p_Unit,
    Price = IFNULL(p_Price, 0), AreaKind = IFNULL(p_AreaKind, AreaKind), EngineeType = IFNULL(p_EngineeType, EngineeType), Grade = IFNULL(p_Grade, Grade),
    LimitPrice = IFNULL(p_LimitPrice, 0), Memo = p_Memo, isbyhand = IFNULL(p_isbyhand, 0)
  WHERE GljCode = p_GljCode;
END
GO
CREATE PROCEDURE GS_Manual_Delete(p_GljCode varchar(20))
BEGIN
  IF EXISTS (SELECT 1 FROM ProjRationDetail WHERE GljCode = p_GljCode) OR EXISTS (SELECT 1 FROM PriceMachineDetail WHERE DetailCode = p_GljCode)
     OR EXISTS (SELECT 1 FROM AppendRationDetail WHERE DetailCode = p_GljCode) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'used';
  END IF;
  DELETE FROM PriceManualCAL WHERE GLjCode = p_GljCode;
  DELETE FROM PriceManual WHERE GljCode = p_GljCode;
END
GO
CREATE PROCEDURE GS_Manual_Select_For_InsertDialog(p_gljCode varchar(20), p_selfTableGljCode varchar(20), p_ISZero bit, p_ISLike bit, p_TableName varchar(100),
  p_SelectType int, p_TableColGlj varchar(20), p_SelWhere varchar(100))
BEGIN
  SET @dlg_sql = CONCAT('SELECT GljCode, Name, Spell, Unit, Price, LimitPrice, Memo FROM PriceManual WHERE 1=1',
    GS_InsertDialog_Filter('GljCode', p_gljCode, p_selfTableGljCode, p_TableName, p_TableColGlj, p_SelWhere), ' ORDER BY GljCode');
  PREPARE dlg_stmt FROM @dlg_sql;
  EXECUTE dlg_stmt;
  DEALLOCATE PREPARE dlg_stmt;
END
GO
CREATE PROCEDURE GS_ManualCal_Select(p_GLjCode varchar(20))
SELECT TreeID, TreeCode, GLjCode, UserCode, Name, Unit, Formula, CalBase, Price, IsPrice, Memo FROM PriceManualCAL WHERE GLjCode = p_GLjCode ORDER BY TreeCode
GO
CREATE PROCEDURE GS_ManualCal_Insert(INOUT p_TreeID int, p_GLjCode varchar(20), p_TreeCode varchar(50), p_UserCode varchar(50), p_Name varchar(150), p_Unit varchar(20),
  p_Formula varchar(100), p_Price decimal(18,4), p_IsPrice bit, p_Memo varchar(250))
BEGIN
  INSERT INTO PriceManualCAL (TreeCode, GLjCode, UserCode, Name, Unit, Formula, CalBase, Price, IsPrice, Memo)
  VALUES (p_TreeCode, p_GLjCode, p_UserCode, p_Name, p_Unit, p_Formula, p_Formula, IFNULL(p_Price, 0), IFNULL(p_IsPrice, 1), p_Memo);
  SET p_TreeID = LAST_INSERT_ID();
END
GO
CREATE PROCEDURE GS_ManualCal_Update(p_TreeID int, p_TreeCode varchar(50), p_UserCode varchar(50), p_Name varchar(150), p_Unit varchar(20), p_Formula varchar(100),
  p_CalBase varchar(100), p_Price decimal(18,4), p_IsPrice bit, p_Memo varchar(250))
UPDATE PriceManualCAL SET TreeCode = p_TreeCode, UserCode = p_UserCode, Name = p_Name, Unit = p_Unit, Formula = p_Formula, CalBase = p_CalBase,
  Price = IFNULL(p_Price, 0), IsPrice = IFNULL(p_IsPrice, 1), Memo = p_Memo
WHERE TreeID = p_TreeID
GO
CREATE PROCEDURE GS_ManualCal_Delete(p_TreeID int)
DELETE FROM PriceManualCAL WHERE TreeID = p_TreeID
GO
CREATE PROCEDURE Gs_Manual_Base_select()
SELECT ID, GljCode, Name, Unit, Hinge, WaterAndRiver FROM PriceManualBase ORDER BY ID
GO
CREATE PROCEDURE Gs_Manual_Base_Update(p_id int, p_GljCode varchar(20), p_name varchar(20), p_unit varchar(20), p_hinge double, p_WaterAndRiver double)
UPDATE PriceManualBase SET GljCode = p_GljCode, Name = p_name, Unit = p_unit, Hinge = IFNULL(p_hinge, 0), WaterAndRiver = IFNULL(p_WaterAndRiver, 0) WHERE ID = p_id
GO
CREATE PROCEDURE Gs_Manual_Area_select()
SELECT ID, AreaName, AreaQuotiety FROM PriceManualArea ORDER BY ID
GO
CREATE PROCEDURE Gs_Manual_Area_Update(p_id int, p_AreaName varchar(20), p_AreaQuotiety decimal(9,4))
UPDATE PriceManualArea SET AreaName = p_AreaName, AreaQuotiety = IFNULL(p_AreaQuotiety, 0) WHERE ID = p_id
GO
CREATE PROCEDURE Gs_Manual_Auxiliary_select()
SELECT ID, Item, Hinge, WaterAndRiver FROM PriceManualAuxiliary ORDER BY ID
GO
CREATE PROCEDURE Gs_Manual_Auxiliary_Update(p_id int, p_item varchar(20), p_Hinge decimal(9,4), p_WaterAndRiver decimal(9,4))
UPDATE PriceManualAuxiliary SET Item = p_item, Hinge = IFNULL(p_Hinge, 0), WaterAndRiver = IFNULL(p_WaterAndRiver, 0) WHERE ID = p_id
GO
CREATE PROCEDURE Gs_Manual_Append_select()
SELECT ID, Item, GzAndAdvance, Cj FROM PriceManualAppend ORDER BY ID
GO
CREATE PROCEDURE Gs_Manual_Append_Update(p_id int, p_item varchar(20), p_GzAndAdvance decimal(9,4), p_Cj decimal(9,4))
UPDATE PriceManualAppend SET Item = p_item, GzAndAdvance = IFNULL(p_GzAndAdvance, 0), Cj = IFNULL(p_Cj, 0) WHERE ID = p_id
GO
CREATE PROCEDURE get_UPDATE_MANUAL_Append()
SELECT ID, Item, GzAndAdvance, Cj FROM PriceManualAppend ORDER BY ID
GO
CREATE PROCEDURE Gs_Manual_Other_select()
SELECT ID, Name, Value FROM PriceManualOther ORDER BY ID
GO
CREATE PROCEDURE Gs_Manual_Other_Update(p_id int, p_name varchar(20), p_value decimal(9,4))
UPDATE PriceManualOther SET Name = p_name, Value = IFNULL(p_value, 0) WHERE ID = p_id
GO
CREATE PROCEDURE PR_MANUAL_CONST_Get(p_Grade int, p_EngineeType int, p_AreaCode int)
SELECT '基本工资' AS name, CASE WHEN p_EngineeType = 2 THEN b.WaterAndRiver ELSE b.Hinge END AS value FROM PriceManualBase b WHERE b.ID = p_Grade
UNION ALL SELECT '地区系数', a.AreaQuotiety FROM PriceManualArea a WHERE a.ID = p_AreaCode
UNION ALL SELECT x.Item, CASE WHEN p_EngineeType = 2 THEN x.WaterAndRiver ELSE x.Hinge END FROM PriceManualAuxiliary x
UNION ALL SELECT p.Item, p.GzAndAdvance FROM PriceManualAppend p
UNION ALL SELECT o.Name, o.Value FROM PriceManualOther o
GO
