CREATE PROCEDURE GS_ProjPrice_Select(p_UserName varchar(50), p_PriceSort int)
SELECT ToBit(TRIM(UserName) = IFNULL(p_UserName, '') AND TRIM(UserName) <> '') AS allowEdit, SmallOrder, PriceID, PriceCode, Name, Unit, Price, FeeSortID, ConstructPlan,
  ManualNum, MaterialNum, MachineNum, PriceSort, UserName
FROM ProjPrice WHERE IFNULL(p_PriceSort, 2147483647) & PriceSort <> 0 ORDER BY SmallOrder, PriceCode
GO
CREATE PROCEDURE GS_ProjPrice_Insert(p_UserName varchar(50), p_PriceCode varchar(20), p_Name varchar(200), p_Unit varchar(50), p_Price decimal(19,4), p_FeeSortID int,
  p_ConstructPlan varchar(500), INOUT p_PriceID int, p_PriceSort int)
BEGIN
  INSERT INTO ProjPrice (SmallOrder, PriceCode, Name, Unit, Price, FeeSortID, ConstructPlan, PriceSort, UserName)
  SELECT IFNULL(MAX(SmallOrder), 0) + 1, p_PriceCode, p_Name, IFNULL(p_Unit, ''), IFNULL(p_Price, 0), IFNULL(p_FeeSortID, -1), IFNULL(p_ConstructPlan, ''),
    IFNULL(p_PriceSort, 1), IFNULL(p_UserName, '') FROM ProjPrice;
  SET p_PriceID = LAST_INSERT_ID();
END
GO
CREATE PROCEDURE GS_ProjPrice_Update(p_UpdatorName varchar(50), p_UserName varchar(50), p_PriceCode varchar(20), p_Name varchar(200), p_Unit varchar(50),
  p_Price decimal(19,4), p_FeeSortID int, p_ConstructPlan varchar(500), p_PriceID int, p_PriceSort int)
BEGIN
  DECLARE v_old varchar(20);
  IF EXISTS (SELECT 1 FROM ProjPrice WHERE PriceID = p_PriceID AND TRIM(UserName) <> '' AND TRIM(UserName) <> IFNULL(p_UpdatorName, '')) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'used';
  END IF;
  SELECT PriceCode INTO v_old FROM ProjPrice WHERE PriceID = p_PriceID;
  UPDATE ProjPrice SET UserName = IFNULL(p_UserName, ''), PriceCode = p_PriceCode, Name = p_Name, Unit = IFNULL(p_Unit, ''), Price = IFNULL(p_Price, 0),
    FeeSortID = IFNULL(p_FeeSortID, -1), ConstructPlan = p_ConstructPlan, PriceSort = IFNULL(p_PriceSort, PriceSort)
  WHERE PriceID = p_PriceID;
  IF v_old <> p_PriceCode THEN
    UPDATE ProjRationDetail SET GljCode = p_PriceCode WHERE GljCode = v_old AND GljSort = 16;
  END IF;
END
GO
CREATE PROCEDURE GS_ProjPrice_Delete(p_UserName varchar(50), p_PriceID int)
BEGIN
  IF EXISTS (SELECT 1 FROM ProjTable WHERE PriceID = p_PriceID) OR EXISTS (SELECT 1 FROM PriceSslTable WHERE PriceID = p_PriceID OR PriceQlID = p_PriceID)
     OR EXISTS (SELECT 1 FROM ProjPrice WHERE PriceID = p_PriceID AND TRIM(UserName) <> '' AND TRIM(UserName) <> IFNULL(p_UserName, '')) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'used';
  END IF;
  CREATE TEMPORARY TABLE tmp_OwnRation AS SELECT RationID FROM ProjPriceAndRation WHERE PriceID = p_PriceID
    AND RationID NOT IN (SELECT RationID FROM ProjPriceAndRation WHERE PriceID <> p_PriceID);
  DELETE FROM ProjRationDetail WHERE RationID IN (SELECT RationID FROM tmp_OwnRation);
  DELETE FROM ProjRation WHERE RationID IN (SELECT RationID FROM tmp_OwnRation);
  DROP TEMPORARY TABLE tmp_OwnRation;
  DELETE FROM ProjPriceAndRation WHERE PriceID = p_PriceID;
  DELETE FROM ProjPrice WHERE PriceID = p_PriceID;
END
GO
CREATE PROCEDURE GS_ProjRation_Select(p_PriceID int, p_UserName varchar(50))
SELECT pr.PriceID, pr.RationID, ToBit(TRIM(p.UserName) = IFNULL(p_UserName, '') AND TRIM(p.UserName) <> '') AS AllowEdit, r.RationCode, r.Name, r.Spell, r.Unit,
  pr.ChangeFormula, pr.Amount, r.ManualNum, r.MaterialNum, r.MachineNum, r.Memo, r.SubPrice, r.RationSort, r.GljType,
  (SELECT COUNT(*) FROM ProjPriceAndRation x WHERE x.RationID = pr.RationID) AS LinkCount
FROM ProjPriceAndRation pr JOIN ProjRation r ON r.RationID = pr.RationID JOIN ProjPrice p ON p.PriceID = pr.PriceID
WHERE pr.PriceID = p_PriceID ORDER BY pr.RationID
GO
CREATE PROCEDURE GS_ProjRation_Insert(p_PriceID int, p_UserName varchar(50), p_ChangeFormula varchar(100), p_Amount decimal(18,4), p_RationCode varchar(50),
  p_Name varchar(200), p_Unit varchar(50), p_ManualNum decimal(18,4), p_MaterialNum decimal(18,4), p_MachineNum decimal(18,4), p_Memo varchar(100), p_SubPrice bit,
  INOUT p_RationID int)
BEGIN
  DECLARE v_from int DEFAULT p_RationID;
  INSERT INTO ProjRation (RationCode, Name, Spell, Unit, ManualNum, MaterialNum, MachineNum, Memo, SubPrice, RationSort)
  SELECT p_RationCode, p_Name, FUN_GETSPELL(p_Name), p_Unit, IFNULL(p_ManualNum, 1), IFNULL(p_MaterialNum, 1), IFNULL(p_MachineNum, 1), p_Memo, IFNULL(p_SubPrice, 0), RationSort
  FROM ItemSetup LIMIT 1;
  SET p_RationID = LAST_INSERT_ID();
  INSERT INTO ProjPriceAndRation (PriceID, RationID, ChangeFormula, Amount) VALUES (p_PriceID, p_RationID, IFNULL(p_ChangeFormula, '1'), IFNULL(p_Amount, 1));
  UPDATE ProjRation r JOIN ProjRation f ON f.RationID = v_from SET r.RationSort = f.RationSort, r.GljType = f.GljType WHERE r.RationID = p_RationID;
  INSERT INTO ProjRationDetail (RationID, SmallOrder, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, FeeRate, Memo, GljSort, Team, CalState)
  SELECT p_RationID, SmallOrder, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, FeeRate, Memo, GljSort, Team, CalState
  FROM ProjRationDetail WHERE RationID = v_from ORDER BY GljID;
END
GO
CREATE PROCEDURE GS_ProjRation_Update(p_PriceID int, p_UserName varchar(50), p_ChangeFormula varchar(100), p_Amount decimal(18,4), p_RationCode varchar(50),
  p_Name varchar(200), p_Unit varchar(50), p_ManualNum decimal(18,4), p_MaterialNum decimal(18,4), p_MachineNum decimal(18,4), p_Memo varchar(100), p_SubPrice bit,
  p_RationID int)
BEGIN
  UPDATE ProjRation SET RationCode = p_RationCode, Name = p_Name, Spell = FUN_GETSPELL(p_Name), Unit = p_Unit, ManualNum = IFNULL(p_ManualNum, 1),
    MaterialNum = IFNULL(p_MaterialNum, 1), MachineNum = IFNULL(p_MachineNum, 1), Memo = p_Memo, SubPrice = IFNULL(p_SubPrice, 0)
  WHERE RationID = p_RationID;
  UPDATE ProjPriceAndRation SET ChangeFormula = p_ChangeFormula, Amount = IFNULL(p_Amount, 0) WHERE PriceID = p_PriceID AND RationID = p_RationID;
END
GO
CREATE PROCEDURE GS_ProjRation_Delete(p_PriceID int, p_RationID int)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM ProjPriceAndRation WHERE RationID = p_RationID AND PriceID <> p_PriceID) THEN
    DELETE FROM ProjRationDetail WHERE RationID = p_RationID;
    DELETE FROM ProjRationChange WHERE RationID = p_RationID;
    DELETE FROM ProjRation WHERE RationID = p_RationID;
  END IF;
  DELETE FROM ProjPriceAndRation WHERE PriceID = p_PriceID AND RationID = p_RationID;
END
GO
CREATE PROCEDURE GS_ProjRationDetail_SelectAllWRationIDLogic(p_RationID int)
SELECT d.SmallOrder, d.GljID, d.GljCode, g.Name, d.Unit, d.Price, d.LimitPrice, d.OldAmount, d.ChangeFormula, d.NewAmount, d.FeeRate, d.CalState, d.Memo, d.GljSort,
  d.Team, d.RationID
FROM ProjRationDetail d LEFT JOIN GS_Glj g ON g.GljCode = d.GljCode
WHERE d.RationID = p_RationID ORDER BY d.SmallOrder, d.GljID
GO
CREATE PROCEDURE GS_ProjRationDetail_Insert(INOUT p_GljID int, p_RationID int, p_SmallOrder int, p_GljCode varchar(20), p_unit varchar(20), p_Price decimal(18,4),
  p_LimitPrice decimal(18,4), p_OldAmount decimal(18,4), p_ChangeFormula varchar(100), p_NewAmount decimal(18,4), p_FeeRate decimal(18,4), p_Memo varchar(100),
  p_GljSort int, p_Team varchar(20), p_CalState bit)
BEGIN
  INSERT INTO ProjRationDetail (RationID, SmallOrder, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, FeeRate, Memo, GljSort, Team, CalState)
  VALUES (p_RationID, IFNULL(p_SmallOrder, 0), p_GljCode, p_unit, IFNULL(p_Price, 0), IFNULL(p_LimitPrice, 0), IFNULL(p_OldAmount, 0), p_ChangeFormula,
    IFNULL(p_NewAmount, IFNULL(p_OldAmount, 0)), IFNULL(p_FeeRate, 0), p_Memo, IFNULL(p_GljSort, 2), p_Team, IFNULL(p_CalState, 0));
  SET p_GljID = LAST_INSERT_ID();
END
GO
CREATE PROCEDURE GS_ProjRationDetail_Update(p_SmallOrder int, p_GljID int, p_GljCode varchar(20), p_unit varchar(20), p_Price decimal(18,4), p_LimitPrice decimal(18,4),
  p_OldAmount decimal(18,4), p_ChangeFormula varchar(100), p_NewAmount decimal(18,4), p_FeeRate decimal(18,4), p_Memo varchar(100), p_GljSort int)
UPDATE ProjRationDetail SET SmallOrder = IFNULL(p_SmallOrder, SmallOrder), GljCode = p_GljCode, Unit = p_unit, Price = IFNULL(p_Price, 0), LimitPrice = IFNULL(p_LimitPrice, 0),
  OldAmount = IFNULL(p_OldAmount, 0), ChangeFormula = p_ChangeFormula, NewAmount = IFNULL(p_NewAmount, 0), FeeRate = IFNULL(p_FeeRate, 0), Memo = p_Memo,
  GljSort = IFNULL(p_GljSort, GljSort)
WHERE GljID = p_GljID
GO
CREATE PROCEDURE GS_ProjRationDetail_Delete(p_GljID int, p_Remove int)
DELETE FROM ProjRationDetail WHERE GljID = p_GljID AND IFNULL(p_Remove, 1) <> 0
GO
CREATE PROCEDURE GS_ProjRationDetail_UpdatePrice(p_PriceId int)
BEGIN
  UPDATE ProjRationDetail d JOIN GS_Glj g ON g.GljCode = d.GljCode SET d.Price = g.Price, d.LimitPrice = g.LimitPrice
  WHERE d.RationID IN (SELECT RationID FROM ProjPriceAndRation WHERE PriceID = p_PriceId);
END
GO
CREATE PROCEDURE GS_ProjRationDetail_SelectPriceDetail(p_PriceId int, INOUT p_DiffPrice decimal(18,4), INOUT p_ManualTotal decimal(18,4), INOUT p_MaterialTotal decimal(18,4),
  INOUT p_MachineTotal decimal(18,4), INOUT p_OtherTotal decimal(18,4), INOUT p_NotFeeMaterial decimal(18,4))
BEGIN
  DROP TEMPORARY TABLE IF EXISTS tmp_PriceDetail;
  CREATE TEMPORARY TABLE tmp_PriceDetail AS
  SELECT CASE WHEN d.GljSort IN (16, 256, 512, 1024) THEN 2 ELSE d.GljSort END AS GljSort, d.GljCode, MAX(g.Name) AS Name, MAX(d.Unit) AS Unit,
    SUM(d.NewAmount * pr.Amount * CASE WHEN d.GljSort = 1 THEN r.ManualNum * p.ManualNum WHEN d.GljSort = 4 THEN r.MachineNum * p.MachineNum
      ELSE r.MaterialNum * p.MaterialNum END) AS Amount,
    MAX(d.Price) AS Price, MAX(CASE WHEN d.LimitPrice > 0 AND d.LimitPrice < d.Price AND d.GljSort NOT IN (1, 4) THEN d.LimitPrice ELSE d.Price END) AS FeePrice
  FROM ProjPriceAndRation pr JOIN ProjRation r ON r.RationID = pr.RationID JOIN ProjPrice p ON p.PriceID = pr.PriceID
  JOIN ProjRationDetail d ON d.RationID = pr.RationID LEFT JOIN GS_Glj g ON g.GljCode = d.GljCode
  WHERE pr.PriceID = p_PriceId AND IFNULL(d.Unit, '') <> '%' AND (IFNULL(d.Team, '') = '' OR d.CalState = 1)
  GROUP BY 1, d.GljCode;
  SELECT IFNULL(SUM(CASE WHEN GljSort = 1 THEN Amount * FeePrice END), 0),
    IFNULL(SUM(CASE WHEN GljSort IN (2, 16, 256, 512, 1024) THEN Amount * FeePrice END), 0),
    IFNULL(SUM(CASE WHEN GljSort = 4 THEN Amount * FeePrice END), 0),
    IFNULL(SUM(CASE WHEN GljSort = 8 THEN Amount * FeePrice END), 0),
    IFNULL(SUM(CASE WHEN GljSort = 32 THEN Amount * FeePrice END), 0),
    IFNULL(SUM(CASE WHEN GljSort NOT IN (1, 4, 8, 32) THEN Amount * (Price - FeePrice) END), 0)
  INTO p_ManualTotal, p_MaterialTotal, p_MachineTotal, p_OtherTotal, p_NotFeeMaterial, p_DiffPrice
  FROM tmp_PriceDetail;
  SELECT GljSort, GljCode, Name, Unit, Amount, Price, ROUND(Amount * Price, 4) AS Total, GljCode AS ID, GljCode AS UserCode, 0 AS Custom FROM tmp_PriceDetail ORDER BY GljSort, GljCode;
  DROP TEMPORARY TABLE tmp_PriceDetail;
END
GO
CREATE PROCEDURE GS_ProjRationDetail_SelectTeam(p_RationID int, p_Team varchar(20))
SELECT d.GljID AS GljId, d.GljCode, g.Name, d.Unit, d.NewAmount, d.CalState FROM ProjRationDetail d LEFT JOIN GS_Glj g ON g.GljCode = d.GljCode
WHERE d.RationID = p_RationID AND d.Team = p_Team ORDER BY d.GljID
GO
CREATE PROCEDURE GS_ProjRationDetail_UpdateTeam(p_RationID int, p_GljId int)
UPDATE ProjRationDetail d JOIN ProjRationDetail s ON s.GljID = p_GljId AND s.RationID = d.RationID AND s.Team = d.Team
SET d.CalState = (d.GljID = p_GljId), d.NewAmount = IF(d.GljID = p_GljId, d.OldAmount, 0)
WHERE d.RationID = p_RationID
GO
CREATE PROCEDURE GS_InsertRationDetail_Base(p_RationId int, p_RationSort int, p_RationCode varchar(20))
BEGIN
  UPDATE ProjRation SET RationSort = p_RationSort, GljType = 128 WHERE RationID = p_RationId;
  INSERT INTO ProjRationDetail (RationID, SmallOrder, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, GljSort, Team)
  SELECT p_RationId, 0, f.DetailCode, IFNULL(g.Unit, f.Unit), IFNULL(g.Price, 0), IFNULL(g.LimitPrice, 0), f.Amount, '*1', IF(IFNULL(f.Team, '') = '', f.Amount, 0),
    IFNULL(g.GljSort, f.GljType), f.Team
  FROM gsfoundation.FoundationRationDetail f LEFT JOIN GS_Glj g ON g.GljCode = f.DetailCode
  WHERE f.RationSort = p_RationSort AND f.RationCode = p_RationCode
  ORDER BY f.GljType, f.DetailCode;
END
GO
CREATE PROCEDURE GS_InsertRationDetail_Append(p_RationId int, p_RationCode varchar(20))
BEGIN
  UPDATE ProjRation SET GljType = 512 WHERE RationID = p_RationId;
  INSERT INTO ProjRationDetail (RationID, SmallOrder, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, GljSort)
  SELECT p_RationId, 0, a.DetailCode, IFNULL(g.Unit, a.Unit), IFNULL(g.Price, 0), IFNULL(g.LimitPrice, 0), a.Amount, '*1', a.Amount, IFNULL(g.GljSort, a.GljType)
  FROM AppendRationDetail a LEFT JOIN GS_Glj g ON g.GljCode = a.DetailCode
  WHERE a.AppendRationCode = p_RationCode ORDER BY a.GljID;
END
GO
CREATE PROCEDURE GS_InsertRationDetail_SubPrice(p_NewRationId int, p_FromRationId varchar(20))
BEGIN
  UPDATE ProjRation SET GljType = 1024 WHERE RationID = p_NewRationId;
  INSERT INTO ProjRationDetail (RationID, SmallOrder, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, FeeRate, Memo, GljSort, Team, CalState)
  SELECT p_NewRationId, SmallOrder, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, FeeRate, Memo, GljSort, Team, CalState
  FROM ProjRationDetail WHERE RationID = CAST(p_FromRationId AS signed) AND CAST(p_FromRationId AS signed) <> p_NewRationId ORDER BY GljID;
END
GO
CREATE PROCEDURE GS_InsertRationDetail_Replaced()
INSERT INTO ProjRationDetail (RationID, SmallOrder, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, GljSort)
SELECT t.RationID, 0, t.DetailCode, IFNULL(g.Unit, t.Unit), IFNULL(g.Price, 0), IFNULL(g.LimitPrice, 0), t.Amount, '*1', t.Amount, IFNULL(g.GljSort, t.GljType)
FROM `#T` t LEFT JOIN GS_Glj g ON g.GljCode = t.DetailCode
GO
CREATE PROCEDURE GS_Replace_GetNeedReplace(p_RationSortNew int)
SELECT t.RationSort, t.DetailCode AS GljCode, o.Name, t.Unit, r.GljCodeNew, n.Name AS NameNew, n.Unit AS UnitNew, IFNULL(r.Number, 1) AS Number, IFNULL(n.GljSort, t.GljType) AS GljSort
FROM `#T` t
LEFT JOIN (SELECT RationSort, GljCode, Name FROM gsfoundation.GljManual UNION ALL SELECT RationSort, GljCode, Name FROM gsfoundation.GljMaterial UNION ALL
  SELECT RationSort, GljCode, Name FROM gsfoundation.GljMachine) o ON o.RationSort = t.RationSort AND o.GljCode = t.DetailCode
LEFT JOIN gsfoundation.GljReplace r ON r.OldRationSort = t.RationSort AND r.RationSort = p_RationSortNew AND r.GljCode = t.DetailCode
LEFT JOIN GS_Glj n ON n.GljCode = r.GljCodeNew
WHERE t.RationSort <> p_RationSortNew
  AND t.DetailCode NOT IN (SELECT GljCode FROM gsfoundation.GljMaterial WHERE RationSort = p_RationSortNew UNION SELECT GljCode FROM gsfoundation.GljConst)
ORDER BY t.DetailCode
GO
CREATE PROCEDURE GS_PriceRation_Insert(p_RationSort int, p_PriceID int, p_Amount decimal(18,4), p_Code varchar(50), p_SubPriceID int, p_Style int)
BEGIN
  DECLARE v_id int;
  IF p_Style = 4 THEN
    INSERT INTO ProjRation (RationCode, Name, Spell, Unit, ManualNum, MaterialNum, MachineNum, Memo, SubPrice, RationSort, GljType)
    SELECT RationCode, Name, Spell, Unit, ManualNum, MaterialNum, MachineNum, Memo, 0, RationSort, 1024 FROM ProjRation WHERE RationID = p_SubPriceID;
  ELSEIF p_Style = 2 THEN
    INSERT INTO ProjRation (RationCode, Name, Spell, Unit, RationSort, GljType)
    SELECT AppendRationCode, Name, Spell, Unit, p_RationSort, 512 FROM AppendRation WHERE AppendRationCode = p_Code;
  ELSE
    INSERT INTO ProjRation (RationCode, Name, Spell, Unit, RationSort, GljType)
    SELECT RationCode, Name, Spell, Unit, p_RationSort, 128 FROM gsfoundation.FoundationRation WHERE RationSort = p_RationSort AND RationCode = p_Code;
  END IF;
  IF ROW_COUNT() > 0 THEN
    SET v_id = LAST_INSERT_ID();
    INSERT INTO ProjPriceAndRation (PriceID, RationID, ChangeFormula, Amount) VALUES (p_PriceID, v_id, CAST(IFNULL(p_Amount, 1) AS char), IFNULL(p_Amount, 1));
    IF p_Style = 4 THEN
      CALL GS_InsertRationDetail_SubPrice(v_id, CAST(p_SubPriceID AS char));
    ELSEIF p_Style = 2 THEN
      CALL GS_InsertRationDetail_Append(v_id, p_Code);
    ELSE
      CALL GS_InsertRationDetail_Base(v_id, p_RationSort, p_Code);
    END IF;
  END IF;
END
GO
CREATE PROCEDURE GS_RationSort_Chapter_Select(p_RationSort int)
SELECT TreeID, TreeCode, Name, `Range`, Content, RationSort FROM gsfoundation.FoundationRationChapter WHERE RationSort = p_RationSort ORDER BY TreeCode
GO
CREATE PROCEDURE GS_RationSort_Ration_Select(p_RationCode int, p_TreeCode varchar(50))
SELECT r.TreeID, r.RationSort, r.RationCode, r.Name, r.Spell, r.Unit, r.NumberSort, r.Number
FROM gsfoundation.FoundationRation r JOIN gsfoundation.FoundationRationChapter c ON c.TreeID = r.TreeID
WHERE r.RationSort = p_RationCode AND LEFT(c.TreeCode, CHAR_LENGTH(IFNULL(p_TreeCode, ''))) = IFNULL(p_TreeCode, '')
ORDER BY r.RationCode
GO
CREATE PROCEDURE GS_SemiPrice_Select()
SELECT PriceID, PriceCode, Name, Price, Unit FROM ProjPrice WHERE PriceSort = 4 ORDER BY PriceCode
GO
CREATE PROCEDURE GS_SemiPrice_SelectToChange()
SELECT PriceCode AS 代号, Name AS 名称, Price AS 价格, Unit AS 单位 FROM ProjPrice WHERE PriceSort = 4 ORDER BY PriceCode
GO
CREATE PROCEDURE GS_Sub_Price_Select()
SELECT RationID, RationCode, Name, Unit FROM ProjRation WHERE SubPrice = 1 ORDER BY RationCode
GO
CREATE PROCEDURE GS_000RationChange_insertNo(p_rationid int, p_rationsort int, p_changewayid int)
REPLACE INTO ProjRationChange (RationID, RationSort, ChangeWayID) VALUES (p_rationid, p_rationsort, p_changewayid)
GO
CREATE PROCEDURE GS_000RationChangeMain_Select(p_RationSort int, p_RationCode varchar(20))
SELECT DISTINCT m.MainID, m.Name, m.Memo FROM gsfoundation.RationChangeMain m JOIN gsfoundation.RationChangeRange r ON r.MainID = m.MainID
WHERE m.RationSort = p_RationSort AND r.RationCode1 <= p_RationCode AND r.RationCode2 >= p_RationCode ORDER BY m.MainID
GO
CREATE PROCEDURE GS_000RationChangeWay_Select(p_RationSort int, p_mainid int)
SELECT ChangeWayID, MainID, WayName, Number, IsSelect FROM gsfoundation.RationChangeWay WHERE MainID = p_mainid ORDER BY ChangeWayID
GO
CREATE PROCEDURE GS_000RationChangeWay_UPDATE(p_changewayid int, p_isselect bit)
UPDATE gsfoundation.RationChangeWay SET IsSelect = IFNULL(p_isselect, 0) WHERE ChangeWayID = p_changewayid
GO
