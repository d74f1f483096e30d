CREATE FUNCTION ToBit(p int) RETURNS bit DETERMINISTIC
RETURN p <> 0
GO
CREATE FUNCTION FUN_GetUnitPreNum(p_Unit varchar(50)) RETURNS decimal(18,4) DETERMINISTIC
RETURN CASE WHEN IFNULL(p_Unit, '') REGEXP '^[ ]*[0-9]+(\\.[0-9]+)?' AND CAST(REGEXP_SUBSTR(p_Unit, '[0-9]+(\\.[0-9]+)?') AS decimal(18,4)) > 0
  THEN CAST(REGEXP_SUBSTR(p_Unit, '[0-9]+(\\.[0-9]+)?') AS decimal(18,4)) ELSE 1 END
GO
CREATE FUNCTION FUN_GetIsNode(p_SortID int, p_TreeCode varchar(100)) RETURNS int READS SQL DATA
RETURN CASE WHEN EXISTS (SELECT 1 FROM ProjTable WHERE SortID = p_SortID AND CHAR_LENGTH(TreeCode) > CHAR_LENGTH(p_TreeCode)
  AND LEFT(TreeCode, CHAR_LENGTH(p_TreeCode)) = p_TreeCode) THEN 1 ELSE 0 END
GO
CREATE FUNCTION FUN_GETSPELL(p_Name varchar(200)) RETURNS varchar(200) DETERMINISTIC
BEGIN
  DECLARE i int DEFAULT 1;
  DECLARE c varchar(1);
  DECLARE n int;
  DECLARE r varchar(200) DEFAULT '';
  WHILE i <= CHAR_LENGTH(IFNULL(p_Name, '')) DO
    SET c = SUBSTRING(p_Name, i, 1);
    SET n = ORD(CONVERT(c USING gbk));
    SET r = CONCAT(r, CASE
      WHEN n < 128 THEN UPPER(c)
      WHEN n < 45217 OR n >= 55290 THEN ''
      ELSE ELT(INTERVAL(n, 45217, 45253, 45761, 46318, 46826, 47010, 47297, 47614, 48119, 49062, 49324, 49896, 50371, 50614, 50622, 50906, 51387, 51446, 52218, 52698, 52980, 53689, 54481),
        'A','B','C','D','E','F','G','H','J','K','L','M','N','O','P','Q','R','S','T','W','X','Y','Z') END);
    SET i = i + 1;
  END WHILE;
  RETURN r;
END
GO
CREATE FUNCTION ChangeHight(p_Hight decimal(18,4)) RETURNS decimal(18,4) DETERMINISTIC
RETURN CASE WHEN p_Hight <= 2000 THEN 1 WHEN p_Hight <= 2500 THEN 1.25 WHEN p_Hight <= 3000 THEN 1.35
  WHEN p_Hight <= 3500 THEN 1.45 WHEN p_Hight <= 4000 THEN 1.55 WHEN p_Hight <= 4500 THEN 1.65 ELSE 1.75 END
GO
CREATE TRIGGER insertPriceMaterialDFS AFTER INSERT ON PriceMaterialDFS FOR EACH ROW
UPDATE PriceMaterial SET Price = NEW.Price WHERE GljCode = NEW.GljCode AND CHAR_LENGTH(NEW.TreeCode) = 4
GO
CREATE TRIGGER update_PriceMaterialDFS AFTER UPDATE ON PriceMaterialDFS FOR EACH ROW
UPDATE PriceMaterial SET Price = IF(EXISTS (SELECT 1 FROM PriceMaterialDFS c WHERE c.Sort = NEW.Sort AND c.TreeCode LIKE CONCAT(NEW.TreeCode, '_%')),
  NEW.baseAndPrice, NEW.Price + NEW.BasePrice) WHERE GljCode = NEW.GljCode AND CHAR_LENGTH(NEW.TreeCode) = 4
GO
CREATE TRIGGER DelPriceMaterialDFS AFTER DELETE ON PriceMaterialDFS FOR EACH ROW
BEGIN
  DELETE FROM PriceMaterialDFSMachine WHERE GljCode = OLD.GljCode AND OLD.GljCode NOT IN ('C110010', 'C110020', 'C110030');
  DELETE FROM PriceMaterialDFSParMain WHERE GljCode = OLD.GljCode AND OLD.GljCode NOT IN ('C110010', 'C110020', 'C110030');
END
GO
CREATE TRIGGER item AFTER DELETE ON ProjPrice FOR EACH ROW
DELETE FROM ProjPriceAndRation WHERE PriceID = OLD.PriceID
GO
CREATE TRIGGER DelProjRation AFTER DELETE ON ProjRation FOR EACH ROW
DELETE FROM ProjPriceAndRation WHERE RationID = OLD.RationID
GO
CREATE TRIGGER Delete_Moneyyear AFTER DELETE ON ProjTable FOR EACH ROW
DELETE FROM ProjTableYear WHERE TreeID = OLD.TreeID
GO
CREATE FUNCTION GS_InsertDialog_Filter(p_KeyCol varchar(64), p_gljCode varchar(20), p_selfTableGljCode varchar(64), p_TableName varchar(100),
  p_TableColGlj varchar(64), p_SelWhere varchar(100)) RETURNS varchar(1000) DETERMINISTIC
RETURN CONCAT(
  CASE WHEN p_TableName REGEXP '^[A-Za-z_][A-Za-z0-9_]*$' AND p_selfTableGljCode REGEXP '^[A-Za-z_][A-Za-z0-9_]*$' AND p_TableColGlj REGEXP '^[A-Za-z_][A-Za-z0-9_]*$'
    THEN CONCAT(' AND ', p_KeyCol, ' NOT IN (SELECT ', p_TableColGlj, ' FROM ', p_TableName, ' WHERE ', p_selfTableGljCode, ' = ', QUOTE(IFNULL(p_gljCode, '')),
      ' AND ', p_TableColGlj, ' IS NOT NULL)') ELSE '' END,
  CASE WHEN TRIM(IFNULL(p_SelWhere, '')) <> '' THEN CONCAT(' AND (', p_SelWhere, ')') ELSE '' END)
GO
