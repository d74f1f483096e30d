CREATE PROCEDURE PR_Report_AssortSelectDistinctDetail()
SELECT DISTINCT d.DetailCode AS detailcode, IFNULL(g.Name, d.Name) AS name, d.Unit AS unit FROM PriceAssortDetail d LEFT JOIN GS_Glj g ON g.GljCode = d.DetailCode ORDER BY d.DetailCode
GO
CREATE PROCEDURE PR_Report_AssortDetail_SelectALL(p_AssortCode varchar(20))
SELECT d.AssortCode, d.DetailCode, IFNULL(g.Name, d.Name) AS name, d.Unit, d.Price, d.NewAmount, ROUND(d.Price * d.NewAmount, 4) AS total
FROM PriceAssortDetail d LEFT JOIN GS_Glj g ON g.GljCode = d.DetailCode WHERE d.AssortCode = p_AssortCode ORDER BY d.DetailCode
GO
CREATE PROCEDURE PR_Report_PriceMachineSelectAllMachineUsed()
SELECT m.GljCode, m.Name, m.Unit, m.GGName, m.GGNumeric, m.OneTotol, m.TwoTotol, m.ThreeTotol, m.Price, m.PriceLimit
FROM PriceMachine m WHERE m.ToPrinter = 1 OR EXISTS (SELECT 1 FROM ProjRationDetail d WHERE d.GljCode = m.GljCode) ORDER BY m.GljCode
GO
CREATE PROCEDURE PR_Report_PriceMachineSelectDistinctDetail(p_Flag int)
SELECT DISTINCT d.DetailCode AS code, g.Name AS name, g.Unit AS unit FROM PriceMachineDetail d JOIN GS_Glj g ON g.GljCode = d.DetailCode
WHERE p_Flag = 1 OR g.GljSort <> 1 ORDER BY d.DetailCode
GO
CREATE PROCEDURE PR_Report_PriceMachineDetail_SelectAll(p_GljCode varchar(20))
SELECT d.GljCode, d.DetailCode, g.Name AS name, d.Unit AS unit, d.Price AS price, d.NewAmount AS amount, ROUND(d.Price * d.NewAmount, 4) AS total
FROM PriceMachineDetail d LEFT JOIN GS_Glj g ON g.GljCode = d.DetailCode WHERE d.GljCode = p_GljCode ORDER BY d.DetailCode
GO
CREATE PROCEDURE PR_Report_PriceMachineDetail_SelectAllSumManualMaterial(p_GljCode varchar(20))
SELECT d.GljCode, d.DetailCode, SUM(d.NewAmount) AS total FROM PriceMachineDetail d WHERE d.GljCode = p_GljCode GROUP BY d.GljCode, d.DetailCode
GO
CREATE PROCEDURE PR_Report_ProjPrice(p_Report int, p_Code varchar(50), p_Kind int)
SELECT p.PriceID AS priceid, p.PriceCode AS pricecode, p.Name AS name, p.Unit AS unit, p.Unit AS deunit, p.Price AS price, p.FeeSortID AS feesortid, p.ConstructPlan AS constructplan,
  r.RationID, r.RationCode, r.Name AS rationname, r.Unit AS rationunit, pr.Amount AS amount
FROM ProjPrice p LEFT JOIN ProjPriceAndRation pr ON pr.PriceID = p.PriceID LEFT JOIN ProjRation r ON r.RationID = pr.RationID
WHERE (IFNULL(p_Code, '') = '' OR p.PriceCode = p_Code) AND (IFNULL(p_Kind, 0) = 0 OR p.PriceSort & p_Kind <> 0)
ORDER BY p.SmallOrder, p.PriceCode, r.RationID
GO
CREATE PROCEDURE PR_Report_ProjTable(p_sortid int)
SELECT TreeID, SortID, TreeCode, Code, Name, GGxh, Unit, Amount, Price, PriceID, FixturePrice, Total, FixtureTotal, TypeName, Memo, PriceCode, IsSum,
  CHAR_LENGTH(TreeCode) DIV 4 AS Level
FROM ProjTable WHERE SortID = p_sortid ORDER BY TreeCode
GO
CREATE PROCEDURE PR_Report_ProjTableFixture(p_sortid int)
SELECT TreeID, SortID, TreeCode, Code, Name, GGxh, Unit, Amount, FixturePrice, Price, FixtureTotal, Total, IsMainFixture, Memo, PriceID,
  CHAR_LENGTH(TreeCode) DIV 4 AS Level
FROM ProjTable WHERE SortID = p_sortid ORDER BY TreeCode
GO
CREATE PROCEDURE PR_Report_SelGLj(p_Key varchar(50), p_Flag int, p_Lx int)
SELECT GljSort, GljCode AS gljcode, Name AS name, Unit AS unit, Price AS price FROM GS_Glj
WHERE (IFNULL(p_Key, '') = '' OR GljCode LIKE CONCAT('%', p_Key, '%') OR Name LIKE CONCAT('%', p_Key, '%'))
  AND (IFNULL(p_Lx, 0) = 0 OR GljSort & p_Lx <> 0)
ORDER BY GljSort, GljCode
GO
CREATE PROCEDURE GS_Report_GljAmount(p_TreeID int)
SELECT d.GljCode AS gljcode, MAX(g.Name) AS name, MAX(d.Unit) AS unit, MAX(d.Price) AS price, MAX(d.GljSort) AS GljSort,
  SUM(t.Amount / FUN_GetUnitPreNum(p.Unit) * pr.Amount * d.NewAmount) AS amount
FROM ProjTable t JOIN ProjPrice p ON p.PriceID = t.PriceID JOIN ProjPriceAndRation pr ON pr.PriceID = p.PriceID
JOIN ProjRationDetail d ON d.RationID = pr.RationID LEFT JOIN GS_Glj g ON g.GljCode = d.GljCode
WHERE p_TreeID IS NULL OR t.TreeID = p_TreeID
GROUP BY d.GljCode ORDER BY MAX(d.GljSort), d.GljCode
GO
CREATE PROCEDURE PR_Report_SumGlj()
BEGIN
  -- One result set per sheet of 人材机汇总表: labour, main and other materials, machines, mixes, intermediate prices, the rest.
  DROP TEMPORARY TABLE IF EXISTS tmp_SumGlj;
  CREATE TEMPORARY TABLE tmp_SumGlj AS
  SELECT d.GljCode AS gljcode, MAX(g.Name) AS name, MAX(d.Unit) AS unit, MAX(d.Price) AS price, MAX(d.GljSort) AS GljSort,
    SUM(t.Amount / FUN_GetUnitPreNum(p.Unit) * pr.Amount * d.NewAmount) AS amount
  FROM ProjTable t JOIN ProjPrice p ON p.PriceID = t.PriceID JOIN ProjPriceAndRation pr ON pr.PriceID = p.PriceID
  JOIN ProjRationDetail d ON d.RationID = pr.RationID LEFT JOIN GS_Glj g ON g.GljCode = d.GljCode
  GROUP BY d.GljCode;
  SELECT * FROM tmp_SumGlj WHERE GljSort = 1 ORDER BY gljcode;
  SELECT * FROM tmp_SumGlj WHERE GljSort = 2 AND gljcode IN (SELECT GljCode FROM PriceMaterial WHERE IsMainMaterial = 1) ORDER BY gljcode;
  SELECT * FROM tmp_SumGlj WHERE GljSort = 2 AND gljcode NOT IN (SELECT GljCode FROM PriceMaterial WHERE IsMainMaterial = 1) ORDER BY gljcode;
  SELECT * FROM tmp_SumGlj WHERE GljSort = 4 ORDER BY gljcode;
  SELECT * FROM tmp_SumGlj WHERE GljSort = 256 ORDER BY gljcode;
  SELECT * FROM tmp_SumGlj WHERE GljSort = 16 ORDER BY gljcode;
  SELECT * FROM tmp_SumGlj WHERE GljSort NOT IN (1, 2, 4, 16, 256) ORDER BY gljcode;
  DROP TEMPORARY TABLE tmp_SumGlj;
END
GO
CREATE PROCEDURE PR_Report_TableSumGLj(p_TreeID int)
CALL GS_Report_GljAmount(p_TreeID)
GO
CREATE PROCEDURE PR_Report_SumProjPriceOnePrice(p_PriceID int)
SELECT ROUND(IFNULL(SUM(pr.Amount * d.NewAmount * m.OneTotol), 0), 4) AS total, '机械使用费' AS name
FROM ProjPriceAndRation pr JOIN ProjRationDetail d ON d.RationID = pr.RationID JOIN PriceMachine m ON m.GljCode = d.GljCode
WHERE pr.PriceID = p_PriceID
GO
CREATE PROCEDURE PR_Report_totalGys()
SELECT SortID, SortCode, SortName, SortName AS name, CASE WHEN SortID < 5 THEN SortTotal ELSE 0 END AS JaTotal, SortFixtureTotal AS SbTotal,
  CASE WHEN SortID = 5 THEN SortTotal ELSE 0 END AS DlTotal, SortTotal, SortFixtureTotal, SortTotal + SortFixtureTotal AS Total,
  CASE WHEN (SELECT SUM(SortTotal + SortFixtureTotal) FROM ProjTableSort) > 0
    THEN ROUND((SortTotal + SortFixtureTotal) * 100 / (SELECT SUM(SortTotal + SortFixtureTotal) FROM ProjTableSort), 2) ELSE 0 END AS Percent
FROM ProjTableSort ORDER BY SortID
GO
CREATE PROCEDURE PR_Report_FinalAll()
SELECT f.TreeID, f.Code, f.Name, IF(f.TreeID = 1, s.Ja, 0) AS JaTotal, IF(f.TreeID = 1, s.Sb, 0) AS SbTotal, IF(f.TreeID = 1, s.Dl, 0) AS DlTotal, f.Total, f.Memo
FROM PrjMoneyFinal f CROSS JOIN (SELECT SUM(IF(SortID < 5, SortTotal, 0)) AS Ja, SUM(SortFixtureTotal) AS Sb, SUM(IF(SortID = 5, SortTotal, 0)) AS Dl FROM ProjTableSort) s
ORDER BY f.TreeID
GO
