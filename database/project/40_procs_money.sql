CREATE PROCEDURE GS_MoneyYear_selectBegin()
SELECT SortID, TreeID, TreeCode, Code, Name, TotalMoney, Y1, YP1, Y2, YP2, Y3, YP3, Y4, YP4, Y5, YP5, Y6, YP6, Y7, YP7, Y8, YP8, Y9, YP9, Y10, YP10, Y11, YP11, Y12, YP12, Y13, YP13, Y14, YP14, Y15, YP15, Y16, YP16, Y17, YP17, Y18, YP18, Y19, YP19, Y20, YP20, Y21, YP21, Y22, YP22, Y23, YP23, Y24, YP24, Y25, YP25, Memo
FROM ProjTableYear WHERE IsMoneyyear = 1 ORDER BY SortID, TreeCode
GO
CREATE PROCEDURE GS_MoneyYear_Update(p_SortID int, p_TreeID int,
  p_Y1 decimal(18,4), p_Y2 decimal(18,4), p_Y3 decimal(18,4), p_Y4 decimal(18,4), p_Y5 decimal(18,4), p_Y6 decimal(18,4), p_Y7 decimal(18,4), p_Y8 decimal(18,4), p_Y9 decimal(18,4),
  p_Y10 decimal(18,4), p_Y11 decimal(18,4), p_Y12 decimal(18,4), p_Y13 decimal(18,4), p_Y14 decimal(18,4), p_Y15 decimal(18,4), p_Y16 decimal(18,4), p_Y17 decimal(18,4), p_Y18 decimal(18,4),
  p_Y19 decimal(18,4), p_Y20 decimal(18,4), p_Y21 decimal(18,4), p_Y22 decimal(18,4), p_Y23 decimal(18,4), p_Y24 decimal(18,4), p_Y25 decimal(18,4),
  p_YP1 decimal(18,4), p_YP2 decimal(18,4), p_YP3 decimal(18,4), p_YP4 decimal(18,4), p_YP5 decimal(18,4), p_YP6 decimal(18,4), p_YP7 decimal(18,4), p_YP8 decimal(18,4), p_YP9 decimal(18,4),
  p_YP10 decimal(18,4), p_YP11 decimal(18,4), p_YP12 decimal(18,4), p_YP13 decimal(18,4), p_YP14 decimal(18,4), p_YP15 decimal(18,4), p_YP16 decimal(18,4), p_YP17 decimal(18,4), p_YP18 decimal(18,4),
  p_YP19 decimal(18,4), p_YP20 decimal(18,4), p_YP21 decimal(18,4), p_YP22 decimal(18,4), p_YP23 decimal(18,4), p_YP24 decimal(18,4), p_YP25 decimal(18,4),
  p_Memo varchar(100), p_name varchar(100), p_code varchar(20), p_total decimal(18,4))
UPDATE ProjTableYear SET Y1 = IFNULL(p_Y1, 0), Y2 = IFNULL(p_Y2, 0), Y3 = IFNULL(p_Y3, 0), Y4 = IFNULL(p_Y4, 0), Y5 = IFNULL(p_Y5, 0), Y6 = IFNULL(p_Y6, 0),
  Y7 = IFNULL(p_Y7, 0), Y8 = IFNULL(p_Y8, 0), Y9 = IFNULL(p_Y9, 0), Y10 = IFNULL(p_Y10, 0), Y11 = IFNULL(p_Y11, 0), Y12 = IFNULL(p_Y12, 0),
  Y13 = IFNULL(p_Y13, 0), Y14 = IFNULL(p_Y14, 0), Y15 = IFNULL(p_Y15, 0), Y16 = IFNULL(p_Y16, 0), Y17 = IFNULL(p_Y17, 0), Y18 = IFNULL(p_Y18, 0),
  Y19 = IFNULL(p_Y19, 0), Y20 = IFNULL(p_Y20, 0), Y21 = IFNULL(p_Y21, 0), Y22 = IFNULL(p_Y22, 0), Y23 = IFNULL(p_Y23, 0), Y24 = IFNULL(p_Y24, 0),
  Y25 = IFNULL(p_Y25, 0),
  YP1 = IFNULL(p_YP1, 0), YP2 = IFNULL(p_YP2, 0), YP3 = IFNULL(p_YP3, 0), YP4 = IFNULL(p_YP4, 0), YP5 = IFNULL(p_YP5, 0), YP6 = IFNULL(p_YP6, 0),
  YP7 = IFNULL(p_YP7, 0), YP8 = IFNULL(p_YP8, 0), YP9 = IFNULL(p_YP9, 0), YP10 = IFNULL(p_YP10, 0), YP11 = IFNULL(p_YP11, 0), YP12 = IFNULL(p_YP12, 0),
  YP13 = IFNULL(p_YP13, 0), YP14 = IFNULL(p_YP14, 0), YP15 = IFNULL(p_YP15, 0), YP16 = IFNULL(p_YP16, 0), YP17 = IFNULL(p_YP17, 0), YP18 = IFNULL(p_YP18, 0),
  YP19 = IFNULL(p_YP19, 0), YP20 = IFNULL(p_YP20, 0), YP21 = IFNULL(p_YP21, 0), YP22 = IFNULL(p_YP22, 0), YP23 = IFNULL(p_YP23, 0), YP24 = IFNULL(p_YP24, 0),
  YP25 = IFNULL(p_YP25, 0),
  Memo = p_Memo, Name = p_name, Code = p_code, TotalMoney = IFNULL(p_total, 0)
WHERE SortID = p_SortID AND TreeID = p_TreeID
GO
CREATE PROCEDURE GS_MoneyYear_Delete(p_SortID int, p_TreeID int)
DELETE FROM ProjTableYear WHERE SortID = p_SortID AND TreeID = p_TreeID
GO
CREATE PROCEDURE GS_MoneyYear_insert(p_level int)
BEGIN
  DELETE FROM ProjTableYear WHERE TreeID NOT IN (SELECT TreeID FROM ProjTable WHERE CHAR_LENGTH(TreeCode) <= 4 * IFNULL(p_level, 1));
  INSERT INTO ProjTableYear (SortID, TreeID, TreeCode, Code, Name, TotalMoney)
  SELECT t.SortID, t.TreeID, t.TreeCode, t.Code, t.Name, t.Total + t.FixtureTotal FROM ProjTable t
  WHERE CHAR_LENGTH(t.TreeCode) <= 4 * IFNULL(p_level, 1) AND NOT EXISTS (SELECT 1 FROM ProjTableYear y WHERE y.TreeID = t.TreeID);
  UPDATE ProjTableYear y JOIN ProjTable t ON t.TreeID = y.TreeID SET y.TreeCode = t.TreeCode, y.Code = t.Code, y.Name = t.Name, y.TotalMoney = t.Total + t.FixtureTotal;
  UPDATE ProjTableYearSetup SET NodeLevel = IFNULL(p_level, 1);
END
GO
CREATE PROCEDURE GS_MoneyYear_oneYear100()
UPDATE ProjTableYear SET Y1 = 0, YP1 = 0, Y2 = 0, YP2 = 0, Y3 = 0, YP3 = 0, Y4 = 0, YP4 = 0, Y5 = 0, YP5 = 0, Y6 = 0, YP6 = 0, Y7 = 0, YP7 = 0, Y8 = 0, YP8 = 0, Y9 = 0, YP9 = 0, Y10 = 0, YP10 = 0, Y11 = 0, YP11 = 0, Y12 = 0, YP12 = 0, Y13 = 0, YP13 = 0, Y14 = 0, YP14 = 0, Y15 = 0, YP15 = 0, Y16 = 0, YP16 = 0, Y17 = 0, YP17 = 0, Y18 = 0, YP18 = 0, Y19 = 0, YP19 = 0, Y20 = 0, YP20 = 0, Y21 = 0, YP21 = 0, Y22 = 0, YP22 = 0, Y23 = 0, YP23 = 0, Y24 = 0, YP24 = 0, Y25 = 0, YP25 = 0, Y1 = 100, YP1 = TotalMoney
GO
CREATE PROCEDURE GS_MoneyYear_UpdatePercentToZero()
UPDATE ProjTableYear SET Y1 = 0, YP1 = 0, Y2 = 0, YP2 = 0, Y3 = 0, YP3 = 0, Y4 = 0, YP4 = 0, Y5 = 0, YP5 = 0, Y6 = 0, YP6 = 0, Y7 = 0, YP7 = 0, Y8 = 0, YP8 = 0, Y9 = 0, YP9 = 0, Y10 = 0, YP10 = 0, Y11 = 0, YP11 = 0, Y12 = 0, YP12 = 0, Y13 = 0, YP13 = 0, Y14 = 0, YP14 = 0, Y15 = 0, YP15 = 0, Y16 = 0, YP16 = 0, Y17 = 0, YP17 = 0, Y18 = 0, YP18 = 0, Y19 = 0, YP19 = 0, Y20 = 0, YP20 = 0, Y21 = 0, YP21 = 0, Y22 = 0, YP22 = 0, Y23 = 0, YP23 = 0, Y24 = 0, YP24 = 0, Y25 = 0, YP25 = 0
GO
CREATE PROCEDURE Gs_Compute_TableYear_End()
BEGIN
  UPDATE ProjTableYear y JOIN ProjTable t ON t.TreeID = y.TreeID SET y.TotalMoney = t.Total + t.FixtureTotal;
  UPDATE ProjTableYear SET YP1 = ROUND(TotalMoney * Y1 / 100, 4), YP2 = ROUND(TotalMoney * Y2 / 100, 4), YP3 = ROUND(TotalMoney * Y3 / 100, 4), YP4 = ROUND(TotalMoney * Y4 / 100, 4), YP5 = ROUND(TotalMoney * Y5 / 100, 4),
  YP6 = ROUND(TotalMoney * Y6 / 100, 4), YP7 = ROUND(TotalMoney * Y7 / 100, 4), YP8 = ROUND(TotalMoney * Y8 / 100, 4), YP9 = ROUND(TotalMoney * Y9 / 100, 4), YP10 = ROUND(TotalMoney * Y10 / 100, 4),
  YP11 = ROUND(TotalMoney * Y11 / 100, 4), YP12 = ROUND(TotalMoney * Y12 / 100, 4), YP13 = ROUND(TotalMoney * Y13 / 100, 4), YP14 = ROUND(TotalMoney * Y14 / 100, 4), YP15 = ROUND(TotalMoney * Y15 / 100, 4),
  YP16 = ROUND(TotalMoney * Y16 / 100, 4), YP17 = ROUND(TotalMoney * Y17 / 100, 4), YP18 = ROUND(TotalMoney * Y18 / 100, 4), YP19 = ROUND(TotalMoney * Y19 / 100, 4), YP20 = ROUND(TotalMoney * Y20 / 100, 4),
  YP21 = ROUND(TotalMoney * Y21 / 100, 4), YP22 = ROUND(TotalMoney * Y22 / 100, 4), YP23 = ROUND(TotalMoney * Y23 / 100, 4), YP24 = ROUND(TotalMoney * Y24 / 100, 4), YP25 = ROUND(TotalMoney * Y25 / 100, 4);
  UPDATE ProjTableYear p JOIN (
    SELECT a.TreeID, SUM(c.YP1) AS YP1, SUM(c.YP2) AS YP2, SUM(c.YP3) AS YP3, SUM(c.YP4) AS YP4, SUM(c.YP5) AS YP5, SUM(c.YP6) AS YP6, SUM(c.YP7) AS YP7, SUM(c.YP8) AS YP8, SUM(c.YP9) AS YP9, SUM(c.YP10) AS YP10, SUM(c.YP11) AS YP11, SUM(c.YP12) AS YP12, SUM(c.YP13) AS YP13, SUM(c.YP14) AS YP14, SUM(c.YP15) AS YP15, SUM(c.YP16) AS YP16, SUM(c.YP17) AS YP17, SUM(c.YP18) AS YP18, SUM(c.YP19) AS YP19, SUM(c.YP20) AS YP20, SUM(c.YP21) AS YP21, SUM(c.YP22) AS YP22, SUM(c.YP23) AS YP23, SUM(c.YP24) AS YP24, SUM(c.YP25) AS YP25
    FROM ProjTableYear a JOIN ProjTableYear c ON c.SortID = a.SortID AND CHAR_LENGTH(c.TreeCode) > CHAR_LENGTH(a.TreeCode) AND LEFT(c.TreeCode, CHAR_LENGTH(a.TreeCode)) = a.TreeCode
      AND NOT EXISTS (SELECT 1 FROM ProjTableYear g WHERE g.SortID = c.SortID AND CHAR_LENGTH(g.TreeCode) > CHAR_LENGTH(c.TreeCode) AND LEFT(g.TreeCode, CHAR_LENGTH(c.TreeCode)) = c.TreeCode)
    GROUP BY a.TreeID) s ON s.TreeID = p.TreeID
  SET p.YP1 = s.YP1, p.YP2 = s.YP2, p.YP3 = s.YP3, p.YP4 = s.YP4, p.YP5 = s.YP5, p.YP6 = s.YP6, p.YP7 = s.YP7, p.YP8 = s.YP8, p.YP9 = s.YP9, p.YP10 = s.YP10, p.YP11 = s.YP11, p.YP12 = s.YP12, p.YP13 = s.YP13, p.YP14 = s.YP14, p.YP15 = s.YP15, p.YP16 = s.YP16, p.YP17 = s.YP17, p.YP18 = s.YP18, p.YP19 = s.YP19, p.YP20 = s.YP20, p.YP21 = s.YP21, p.YP22 = s.YP22, p.YP23 = s.YP23, p.YP24 = s.YP24, p.YP25 = s.YP25;
END
GO
CREATE PROCEDURE GS_MoneyFLow_detail_Select(p_sortid int, p_treeid int)
SELECT SortID, TreeID, TreeCode, Code, Name, TotalMoney, SomePercent, FixtureComYear, YP1, YP2, YP3, YP4, YP5, YP6, YP7, YP8, YP9, YP10, YP11, YP12, YP13, YP14, YP15, YP16, YP17, YP18, YP19, YP20, YP21, YP22, YP23, YP24, YP25, MoneySort, Memo
FROM ProjMoneyFlowdetail WHERE (IFNULL(p_sortid, 0) = 0 OR SortID = p_sortid) AND (IFNULL(p_treeid, 0) = 0 OR TreeID = p_treeid)
ORDER BY SortID, TreeCode, MoneySort
GO
CREATE PROCEDURE GS_MoneyFLow_detail_Update(p_SortID int, p_TreeID int,
  p_YP1 decimal(18,4), p_YP2 decimal(18,4), p_YP3 decimal(18,4), p_YP4 decimal(18,4), p_YP5 decimal(18,4), p_YP6 decimal(18,4), p_YP7 decimal(18,4), p_YP8 decimal(18,4), p_YP9 decimal(18,4),
  p_YP10 decimal(18,4), p_YP11 decimal(18,4), p_YP12 decimal(18,4), p_YP13 decimal(18,4), p_YP14 decimal(18,4), p_YP15 decimal(18,4), p_YP16 decimal(18,4), p_YP17 decimal(18,4), p_YP18 decimal(18,4),
  p_YP19 decimal(18,4), p_YP20 decimal(18,4), p_YP21 decimal(18,4), p_YP22 decimal(18,4), p_YP23 decimal(18,4), p_YP24 decimal(18,4), p_YP25 decimal(18,4),
  p_Memo varchar(100), p_name varchar(100), p_code varchar(20), p_SomePercent decimal(18,4), p_FixtureComYear int, p_moneysort int)
UPDATE ProjMoneyFlowdetail SET YP1 = IFNULL(p_YP1, 0), YP2 = IFNULL(p_YP2, 0), YP3 = IFNULL(p_YP3, 0), YP4 = IFNULL(p_YP4, 0), YP5 = IFNULL(p_YP5, 0), YP6 = IFNULL(p_YP6, 0),
  YP7 = IFNULL(p_YP7, 0), YP8 = IFNULL(p_YP8, 0), YP9 = IFNULL(p_YP9, 0), YP10 = IFNULL(p_YP10, 0), YP11 = IFNULL(p_YP11, 0), YP12 = IFNULL(p_YP12, 0),
  YP13 = IFNULL(p_YP13, 0), YP14 = IFNULL(p_YP14, 0), YP15 = IFNULL(p_YP15, 0), YP16 = IFNULL(p_YP16, 0), YP17 = IFNULL(p_YP17, 0), YP18 = IFNULL(p_YP18, 0),
  YP19 = IFNULL(p_YP19, 0), YP20 = IFNULL(p_YP20, 0), YP21 = IFNULL(p_YP21, 0), YP22 = IFNULL(p_YP22, 0), YP23 = IFNULL(p_YP23, 0), YP24 = IFNULL(p_YP24, 0),
  YP25 = IFNULL(p_YP25, 0),
  Memo = p_Memo, Name = p_name, Code = p_code, SomePercent = IFNULL(p_SomePercent, 0), FixtureComYear = IFNULL(p_FixtureComYear, 0)
WHERE SortID = p_SortID AND TreeID = p_TreeID AND MoneySort = IFNULL(p_moneysort, MoneySort)
GO
CREATE PROCEDURE GS_MoneyFLow_detail_delete()
DELETE FROM ProjMoneyFlowdetail
GO
CREATE PROCEDURE GS_MoneyFlow_BegineInsert()
BEGIN
  DELETE FROM ProjMoneyFlowdetail WHERE TreeID NOT IN (SELECT TreeID FROM ProjTableYear);
  INSERT INTO ProjMoneyFlowdetail (SortID, TreeID, TreeCode, MoneySort, Code, Name, TotalMoney)
  SELECT y.SortID, y.TreeID, y.TreeCode, 1, y.Code, y.Name, y.TotalMoney FROM ProjTableYear y
  WHERE NOT EXISTS (SELECT 1 FROM ProjMoneyFlowdetail f WHERE f.TreeID = y.TreeID AND f.MoneySort = 1);
END
GO
CREATE PROCEDURE GS_MoneyFlow_clearData()
UPDATE ProjMoneyFlowdetail SET YP1 = 0, YP2 = 0, YP3 = 0, YP4 = 0, YP5 = 0, YP6 = 0, YP7 = 0, YP8 = 0, YP9 = 0, YP10 = 0, YP11 = 0, YP12 = 0, YP13 = 0, YP14 = 0, YP15 = 0, YP16 = 0, YP17 = 0, YP18 = 0, YP19 = 0, YP20 = 0, YP21 = 0, YP22 = 0, YP23 = 0, YP24 = 0, YP25 = 0 WHERE MoneySort NOT IN (4, 5, 7, 8)
GO
CREATE PROCEDURE GS_MoneyFLow_ComputeOneToFour()
UPDATE ProjMoneyFlowdetail f JOIN ProjTableYear y ON y.TreeID = f.TreeID
SET f.TotalMoney = y.TotalMoney, f.YP1 = y.YP1, f.YP2 = y.YP2, f.YP3 = y.YP3, f.YP4 = y.YP4, f.YP5 = y.YP5, f.YP6 = y.YP6, f.YP7 = y.YP7, f.YP8 = y.YP8, f.YP9 = y.YP9, f.YP10 = y.YP10, f.YP11 = y.YP11, f.YP12 = y.YP12, f.YP13 = y.YP13, f.YP14 = y.YP14, f.YP15 = y.YP15, f.YP16 = y.YP16, f.YP17 = y.YP17, f.YP18 = y.YP18, f.YP19 = y.YP19, f.YP20 = y.YP20, f.YP21 = y.YP21, f.YP22 = y.YP22, f.YP23 = y.YP23, f.YP24 = y.YP24, f.YP25 = y.YP25
WHERE f.MoneySort = 1 AND f.SortID IN (1, 3, 4)
GO
CREATE PROCEDURE GS_MoneyFLow_ComputeFiveToSix_Fixture()
UPDATE ProjMoneyFlowdetail f JOIN ProjTableYear y ON y.TreeID = f.TreeID
SET f.TotalMoney = y.TotalMoney, f.YP1 = y.YP1, f.YP2 = y.YP2, f.YP3 = y.YP3, f.YP4 = y.YP4, f.YP5 = y.YP5, f.YP6 = y.YP6, f.YP7 = y.YP7, f.YP8 = y.YP8, f.YP9 = y.YP9, f.YP10 = y.YP10, f.YP11 = y.YP11, f.YP12 = y.YP12, f.YP13 = y.YP13, f.YP14 = y.YP14, f.YP15 = y.YP15, f.YP16 = y.YP16, f.YP17 = y.YP17, f.YP18 = y.YP18, f.YP19 = y.YP19, f.YP20 = y.YP20, f.YP21 = y.YP21, f.YP22 = y.YP22, f.YP23 = y.YP23, f.YP24 = y.YP24, f.YP25 = y.YP25
WHERE f.MoneySort = 1 AND f.SortID IN (2, 5)
GO
CREATE PROCEDURE GS_MoneyFLow_ComputeToTopEND()
UPDATE ProjMoneyFlowdetail p JOIN (
  SELECT a.TreeID, a.MoneySort, SUM(c.YP1) AS YP1, SUM(c.YP2) AS YP2, SUM(c.YP3) AS YP3, SUM(c.YP4) AS YP4, SUM(c.YP5) AS YP5, SUM(c.YP6) AS YP6, SUM(c.YP7) AS YP7, SUM(c.YP8) AS YP8, SUM(c.YP9) AS YP9, SUM(c.YP10) AS YP10, SUM(c.YP11) AS YP11, SUM(c.YP12) AS YP12, SUM(c.YP13) AS YP13, SUM(c.YP14) AS YP14, SUM(c.YP15) AS YP15, SUM(c.YP16) AS YP16, SUM(c.YP17) AS YP17, SUM(c.YP18) AS YP18, SUM(c.YP19) AS YP19, SUM(c.YP20) AS YP20, SUM(c.YP21) AS YP21, SUM(c.YP22) AS YP22, SUM(c.YP23) AS YP23, SUM(c.YP24) AS YP24, SUM(c.YP25) AS YP25, SUM(c.TotalMoney) AS TotalMoney
  FROM ProjMoneyFlowdetail a JOIN ProjMoneyFlowdetail c ON c.SortID = a.SortID AND c.MoneySort = a.MoneySort AND CHAR_LENGTH(c.TreeCode) > CHAR_LENGTH(a.TreeCode)
    AND LEFT(c.TreeCode, CHAR_LENGTH(a.TreeCode)) = a.TreeCode
    AND NOT EXISTS (SELECT 1 FROM ProjMoneyFlowdetail g WHERE g.SortID = c.SortID AND g.MoneySort = c.MoneySort AND CHAR_LENGTH(g.TreeCode) > CHAR_LENGTH(c.TreeCode)
      AND LEFT(g.TreeCode, CHAR_LENGTH(c.TreeCode)) = c.TreeCode)
  GROUP BY a.TreeID, a.MoneySort) s ON s.TreeID = p.TreeID AND s.MoneySort = p.MoneySort
SET p.TotalMoney = s.TotalMoney, p.YP1 = s.YP1, p.YP2 = s.YP2, p.YP3 = s.YP3, p.YP4 = s.YP4, p.YP5 = s.YP5, p.YP6 = s.YP6,
    p.YP7 = s.YP7, p.YP8 = s.YP8, p.YP9 = s.YP9, p.YP10 = s.YP10, p.YP11 = s.YP11, p.YP12 = s.YP12,
    p.YP13 = s.YP13, p.YP14 = s.YP14, p.YP15 = s.YP15, p.YP16 = s.YP16, p.YP17 = s.YP17, p.YP18 = s.YP18,
    p.YP19 = s.YP19, p.YP20 = s.YP20, p.YP21 = s.YP21, p.YP22 = s.YP22, p.YP23 = s.YP23, p.YP24 = s.YP24,
    p.YP25 = s.YP25
GO
CREATE PROCEDURE GS_MoneyPeopleMove_Select()
SELECT TreeID, TreeCode, Code, Name, Unit, Amount, Price, Formula, Totol, Memo, CodeSort FROM ProjMoneyPeopleMove ORDER BY TreeCode
GO
CREATE PROCEDURE GS_MoneyPeopleMove_insert(INOUT p_TreeID int, p_totol decimal(18,4), p_code varchar(50), p_unit varchar(20), p_treecode varchar(100), p_name varchar(100),
  p_formula varchar(200), p_memo varchar(500), p_amount decimal(18,4), p_price decimal(18,4), p_codesort int)
BEGIN
  INSERT INTO ProjMoneyPeopleMove (TreeCode, Code, Name, Unit, Amount, Price, Formula, Totol, Memo, CodeSort)
  VALUES (p_treecode, p_code, p_name, p_unit, IFNULL(p_amount, 0), IFNULL(p_price, 0), p_formula, IFNULL(p_totol, 0), p_memo, IFNULL(p_codesort, 0));
  SET p_TreeID = LAST_INSERT_ID();
END
GO
CREATE PROCEDURE GS_MoneyPeopleMove_update(p_TreeID int, p_totol decimal(18,4), p_treecode varchar(100), p_code varchar(50), p_name varchar(100), p_formula varchar(200),
  p_unit varchar(20), p_codesort int, p_memo varchar(500), p_amount decimal(18,4), p_price decimal(18,4))
UPDATE ProjMoneyPeopleMove SET Totol = IFNULL(p_totol, 0), TreeCode = p_treecode, Code = p_code, Name = p_name, Formula = p_formula, Unit = p_unit,
  CodeSort = IFNULL(p_codesort, 0), Memo = p_memo, Amount = IFNULL(p_amount, 0), Price = IFNULL(p_price, 0)
WHERE TreeID = p_TreeID
GO
CREATE PROCEDURE GS_MoneyPeopleMove_delete(p_TreeID int)
BEGIN
  DECLARE v_code varchar(100);
  SELECT TreeCode INTO v_code FROM ProjMoneyPeopleMove WHERE TreeID = p_TreeID;
  DELETE FROM ProjMoneyPeopleMove WHERE TreeID <> p_TreeID AND LEFT(TreeCode, CHAR_LENGTH(v_code)) = v_code;
  DELETE FROM ProjMoneyPeopleMove WHERE TreeID = p_TreeID;
END
GO
CREATE PROCEDURE GS_MoneyPeopleMove_update_compute()
BEGIN
  UPDATE ProjMoneyPeopleMove c SET c.Totol = ROUND(c.Amount * c.Price, 4)
  WHERE NOT EXISTS (SELECT 1 FROM ProjMoneyPeopleMove x WHERE CHAR_LENGTH(x.TreeCode) > CHAR_LENGTH(c.TreeCode) AND LEFT(x.TreeCode, CHAR_LENGTH(c.TreeCode)) = c.TreeCode)
    AND (c.Amount <> 0 OR c.Price <> 0);
  UPDATE ProjMoneyPeopleMove p SET p.Totol = (SELECT IFNULL(SUM(c.Totol), 0) FROM ProjMoneyPeopleMove c WHERE CHAR_LENGTH(c.TreeCode) > CHAR_LENGTH(p.TreeCode)
      AND LEFT(c.TreeCode, CHAR_LENGTH(p.TreeCode)) = p.TreeCode
      AND NOT EXISTS (SELECT 1 FROM ProjMoneyPeopleMove x WHERE CHAR_LENGTH(x.TreeCode) > CHAR_LENGTH(c.TreeCode) AND LEFT(x.TreeCode, CHAR_LENGTH(c.TreeCode)) = c.TreeCode))
  WHERE EXISTS (SELECT 1 FROM ProjMoneyPeopleMove x WHERE CHAR_LENGTH(x.TreeCode) > CHAR_LENGTH(p.TreeCode) AND LEFT(x.TreeCode, CHAR_LENGTH(p.TreeCode)) = p.TreeCode);
END
GO
CREATE PROCEDURE GS_MoneyFinalInfor_Select()
SELECT Id, CaptionPercent, BankMoneyPercent, baseFeeP, PriceDiffFee, IsByhand FROM ProjMoneyFinalInfor ORDER BY Id
GO
CREATE PROCEDURE GS_MoneyFinalInfor_Update(p_CaptionPercent decimal(18,4), p_BankMoneyPercent decimal(18,4), p_basefeeP decimal(18,4), p_pricedifffee decimal(18,4), p_IsByhand bit)
UPDATE ProjMoneyFinalInfor SET CaptionPercent = IFNULL(p_CaptionPercent, 0), BankMoneyPercent = IFNULL(p_BankMoneyPercent, 0), baseFeeP = IFNULL(p_basefeeP, 0),
  PriceDiffFee = IFNULL(p_pricedifffee, 0), IsByhand = IFNULL(p_IsByhand, 0)
GO
CREATE PROCEDURE GS_MoneyYearInfor_Select()
SELECT YearSum, NodeLevel FROM ProjTableYearSetup
GO
CREATE PROCEDURE GS_MoneyYearInfor_Update(p_level int, p_yearsum int)
UPDATE ProjTableYearSetup SET NodeLevel = IFNULL(p_level, NodeLevel), YearSum = IFNULL(p_yearsum, YearSum)
GO
CREATE PROCEDURE GS_MoneyFlow_Select()
SELECT SortID, TreeID, TreeCode, Code, Name, TotalMoney FROM ProjMoneyFlowdetail WHERE MoneySort = 1 ORDER BY SortID, TreeCode
GO
CREATE PROCEDURE GS_MoneyFinal_Select()
SELECT TreeID, Code, Name, Total, YP1, YP2, YP3, YP4, YP5, YP6, YP7, YP8, YP9, YP10, YP11, YP12, YP13, YP14, YP15, YP16, YP17, YP18, YP19, YP20, YP21, YP22, YP23, YP24, YP25, Memo FROM PrjMoneyFinal ORDER BY TreeID
GO
CREATE PROCEDURE GS_MoneyFinal_Update(p_TreeID int,
  p_YP1 decimal(18,4), p_YP2 decimal(18,4), p_YP3 decimal(18,4), p_YP4 decimal(18,4), p_YP5 decimal(18,4), p_YP6 decimal(18,4), p_YP7 decimal(18,4), p_YP8 decimal(18,4), p_YP9 decimal(18,4),
  p_YP10 decimal(18,4), p_YP11 decimal(18,4), p_YP12 decimal(18,4), p_YP13 decimal(18,4), p_YP14 decimal(18,4), p_YP15 decimal(18,4), p_YP16 decimal(18,4), p_YP17 decimal(18,4), p_YP18 decimal(18,4),
  p_YP19 decimal(18,4), p_YP20 decimal(18,4), p_YP21 decimal(18,4), p_YP22 decimal(18,4), p_YP23 decimal(18,4), p_YP24 decimal(18,4), p_YP25 decimal(18,4),
  p_Memo varchar(100), p_name varchar(100), p_usercode varchar(20), p_total decimal(18,4))
UPDATE PrjMoneyFinal SET YP1 = IFNULL(p_YP1, 0), YP2 = IFNULL(p_YP2, 0), YP3 = IFNULL(p_YP3, 0), YP4 = IFNULL(p_YP4, 0), YP5 = IFNULL(p_YP5, 0), YP6 = IFNULL(p_YP6, 0),
  YP7 = IFNULL(p_YP7, 0), YP8 = IFNULL(p_YP8, 0), YP9 = IFNULL(p_YP9, 0), YP10 = IFNULL(p_YP10, 0), YP11 = IFNULL(p_YP11, 0), YP12 = IFNULL(p_YP12, 0),
  YP13 = IFNULL(p_YP13, 0), YP14 = IFNULL(p_YP14, 0), YP15 = IFNULL(p_YP15, 0), YP16 = IFNULL(p_YP16, 0), YP17 = IFNULL(p_YP17, 0), YP18 = IFNULL(p_YP18, 0),
  YP19 = IFNULL(p_YP19, 0), YP20 = IFNULL(p_YP20, 0), YP21 = IFNULL(p_YP21, 0), YP22 = IFNULL(p_YP22, 0), YP23 = IFNULL(p_YP23, 0), YP24 = IFNULL(p_YP24, 0),
  YP25 = IFNULL(p_YP25, 0),
  Memo = p_Memo, Name = p_name, Code = p_usercode, Total = IFNULL(p_total, 0)
WHERE TreeID = p_TreeID
GO
-- Rows of PrjMoneyFinal: 1 engineering (top items of the money flow), 2 resettlement and environment (spread over the years
-- like 1), 3 basic contingency, 4 price contingency ((1 + index)^year - 1), 5 interest on the loan part (1 - capital share),
-- half a year on the year's loan, kept as typed when IsByhand, 6 total.
CREATE PROCEDURE GS_MoneyFinal_ComputeEnd()
BEGIN
  DECLARE n int DEFAULT 1;
  DECLARE v_years, v_byhand int DEFAULT 1;
  DECLARE v_base, v_index, v_capital, v_rate, v_t1, v_t2, a1, a2, a3, a4, a5, v_loan double DEFAULT 0;
  SELECT baseFeeP / 100, PriceDiffFee / 100, CaptionPercent / 100, BankMoneyPercent / 100, IsByhand
    INTO v_base, v_index, v_capital, v_rate, v_byhand FROM ProjMoneyFinalInfor ORDER BY Id LIMIT 1;
  SELECT LEAST(GREATEST(YearSum, 1), 25) INTO v_years FROM ProjTableYearSetup LIMIT 1;
  SELECT IFNULL(SUM(TotalMoney), 0) INTO v_t1 FROM ProjMoneyFlowdetail WHERE MoneySort = 1 AND CHAR_LENGTH(TreeCode) = 4;
  SELECT IFNULL(SUM(Totol), 0) INTO v_t2 FROM ProjMoneyPeopleMove WHERE CHAR_LENGTH(TreeCode) = 4;
  WHILE n <= 25 DO
    SET @mf_sql = CONCAT('SELECT IFNULL(SUM(YP', n, '), 0), (SELECT YP', n, ' FROM PrjMoneyFinal WHERE TreeID = 5) INTO @mf_a1, @mf_a5',
      ' FROM ProjMoneyFlowdetail WHERE MoneySort = 1 AND CHAR_LENGTH(TreeCode) = 4');
    PREPARE mf_stmt FROM @mf_sql;
    EXECUTE mf_stmt;
    DEALLOCATE PREPARE mf_stmt;
    SET a1 = IF(n <= v_years, @mf_a1, 0);
    SET a2 = IF(n > v_years, 0, IF(v_t1 = 0, IF(n = 1, v_t2, 0), v_t2 * a1 / v_t1));
    SET a3 = (a1 + a2) * v_base;
    SET a4 = (a1 + a2 + a3) * (POW(1 + v_index, n) - 1);
    SET a5 = IF(n > v_years, 0, IF(v_byhand = 1, IFNULL(@mf_a5, 0), (v_loan + (a1 + a2 + a3 + a4) * (1 - v_capital) / 2) * v_rate));
    SET v_loan = v_loan + (a1 + a2 + a3 + a4) * (1 - v_capital) + a5;
    SET @mf_sql = CONCAT('UPDATE PrjMoneyFinal SET YP', n, ' = ROUND(CASE TreeID WHEN 1 THEN ? WHEN 2 THEN ? WHEN 3 THEN ? WHEN 4 THEN ? WHEN 5 THEN ? ',
      'WHEN 6 THEN ? ELSE YP', n, ' END, 4)');
    PREPARE mf_stmt FROM @mf_sql;
    EXECUTE mf_stmt USING a1, a2, a3, a4, a5, a1 + a2 + a3 + a4 + a5;
    DEALLOCATE PREPARE mf_stmt;
    SET n = n + 1;
  END WHILE;
  UPDATE PrjMoneyFinal SET Total = CASE TreeID WHEN 1 THEN ROUND(v_t1, 4) WHEN 2 THEN ROUND(v_t2, 4) ELSE YP1 + YP2 + YP3 + YP4 + YP5 + YP6 + YP7 + YP8 + YP9 + YP10 + YP11 + YP12 + YP13 + YP14 + YP15 + YP16 + YP17 + YP18 + YP19 + YP20 + YP21 + YP22 + YP23 + YP24 + YP25 END WHERE TreeID BETWEEN 1 AND 5;
  UPDATE PrjMoneyFinal SET Total = (SELECT SUM(Total) FROM (SELECT Total FROM PrjMoneyFinal WHERE TreeID BETWEEN 1 AND 5) t) WHERE TreeID = 6;
END
