CREATE PROCEDURE PR_SoftUser_SelectAll()
SELECT UserName, PassW, Ability, Memo FROM SoftUser ORDER BY UserName
GO
CREATE PROCEDURE PR_SoftUser_Insert(p_UserName varchar(50), p_PassW varchar(50), p_Ability int, p_Memo varchar(100))
INSERT INTO SoftUser (UserName, PassW, Ability, Memo) VALUES (p_UserName, IFNULL(p_PassW, ''), IFNULL(p_Ability, 0), p_Memo)
GO
CREATE PROCEDURE PR_SoftUser_Update(p_UserName varchar(50), p_Ability int, p_Memo varchar(100))
UPDATE SoftUser SET Ability = IFNULL(p_Ability, 0), Memo = p_Memo WHERE UserName = p_UserName
GO
CREATE PROCEDURE PR_SoftUser_UpdatePassWord(p_UserName varchar(50), p_NewPass varchar(50))
UPDATE SoftUser SET PassW = IFNULL(p_NewPass, '') WHERE UserName = p_UserName
GO
CREATE PROCEDURE PR_SoftUser_Delete(p_UserName varchar(50))
DELETE FROM SoftUser WHERE UserName = p_UserName
GO
CREATE PROCEDURE PR_OPEN_ITEMS()
SELECT CONCAT('GS', SUBSTRING(s.SCHEMA_NAME, 3)) AS DbName
FROM information_schema.SCHEMATA s
WHERE s.SCHEMA_NAME REGEXP '^gs[0-9a-f]{32}$'
ORDER BY s.SCHEMA_NAME
GO
CREATE PROCEDURE PR_OnItemNewd(p_RationSort int, p_DbName varchar(50))
BEGIN
  DECLARE v_db varchar(64);
  SET v_db = LOWER(p_DbName);
  IF v_db NOT REGEXP '^gs[0-9a-f]{32}$' OR NOT EXISTS (SELECT 1 FROM information_schema.SCHEMATA WHERE SCHEMA_NAME = v_db) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'no such project database';
  END IF;
  REPLACE INTO Items (DbName, RationSort, CreateTime) VALUES (p_DbName, p_RationSort, NOW());
  SET @onnew_sql = CONCAT('CALL ', v_db, '.GS_ItemSetup_FromFoundation(', CAST(p_RationSort AS char), ')');
  PREPARE onnew_stmt FROM @onnew_sql;
  EXECUTE onnew_stmt;
  DEALLOCATE PREPARE onnew_stmt;
END
GO
CREATE PROCEDURE PR_FoundationRationSort_SelectAll()
SELECT RationSort, SortIndex, Name, Memo FROM FoundationRationSort ORDER BY SortIndex
GO
CREATE PROCEDURE PR_FoundationRationSort_NextId()
SELECT IFNULL(MAX(RationSort), 0) + 1 FROM FoundationRationSort
GO
CREATE PROCEDURE PR_FoundationRationSort_Insert(p_RationSort int, p_SortIndex int, p_Name varchar(100), p_Memo varchar(500))
INSERT INTO FoundationRationSort (RationSort, SortIndex, Name, Memo) VALUES (p_RationSort, IFNULL(p_SortIndex, 0), p_Name, p_Memo)
GO
CREATE PROCEDURE PR_FoundationRationSort_Update(p_RationSort int, p_SortIndex int, p_Name varchar(100), p_Memo varchar(500))
UPDATE FoundationRationSort SET SortIndex = IFNULL(p_SortIndex, 0), Name = p_Name, Memo = p_Memo WHERE RationSort = p_RationSort
GO
CREATE PROCEDURE PR_FoundationRationSort_Delete(p_RationSort int)
BEGIN
  IF EXISTS (SELECT 1 FROM Items WHERE RationSort = p_RationSort) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'used';
  END IF;
  DELETE FROM FoundationRationSort WHERE RationSort = p_RationSort;
END
GO
CREATE PROCEDURE PR_GljConst_SelectAll(p_Sort int)
SELECT Sort, GljCode, Name, Unit FROM GljConst WHERE Sort = p_Sort ORDER BY GljCode
GO
CREATE PROCEDURE PR_GljReplace_Update(p_OldRationSort int, p_RationSort int, p_GljCode varchar(20), p_GljCodeNew varchar(20), p_Number decimal(18,4))
REPLACE INTO GljReplace (OldRationSort, RationSort, GljCode, GljCodeNew, Number) VALUES (p_OldRationSort, p_RationSort, p_GljCode, p_GljCodeNew, IFNULL(p_Number, 1))
GO
CREATE PROCEDURE PR_GljAssortSort_SelectAllWRationSortLogic(p_RationSort int)
SELECT TreeID, TreeCode, Name FROM GljAssortSort WHERE RationSort = p_RationSort ORDER BY TreeCode
GO
CREATE PROCEDURE PR_GljAssort_SelectAllWTreeId(p_RationSort int, p_TreeCode varchar(100))
SELECT ToBit(0) AS IsImport, a.GljCode, a.TreeID, a.Name, a.Spell, a.Unit, a.QiangDuDengJi, a.ShuiNiQiangDu, a.ShuiHueiBi,
  a.JiPei, a.MaxLiJing, a.PeiHeBi, a.ChiQi, a.ShuiJiaoBi, a.ShaLv, a.Capability
FROM GljAssort a JOIN GljAssortSort s ON s.TreeID = a.TreeID
WHERE a.RationSort = p_RationSort AND LEFT(s.TreeCode, CHAR_LENGTH(IFNULL(p_TreeCode, ''))) = IFNULL(p_TreeCode, '')
ORDER BY a.GljCode
GO
CREATE PROCEDURE PR_GljAssortDetail_SelectAllWLogic(p_RationSort int, p_AssortCode varchar(20))
SELECT d.AssortCode, d.DetailCode, g.Name, g.Unit, d.Amount
FROM GljAssortDetail d LEFT JOIN (
  SELECT RationSort, GljCode, Name, Unit FROM GljMaterial UNION ALL
  SELECT RationSort, GljCode, Name, Unit FROM GljManual UNION ALL
  SELECT RationSort, GljCode, Name, Unit FROM GljMachine) g ON g.RationSort = d.RationSort AND g.GljCode = d.DetailCode
WHERE d.RationSort = p_RationSort AND d.AssortCode = p_AssortCode
ORDER BY d.DetailCode
GO
