CREATE PROCEDURE GS_Assort_Select()
SELECT AssortCode AS GljCode, Name, Spell, Unit, Price, LimitPrice, Memo, ToPrinter FROM PriceAssort ORDER BY AssortCode
GO
CREATE PROCEDURE GS_Assort_SelectToPrice()
SELECT AssortCode AS 代号, Name AS 名称, Unit AS 单位, Price AS 预算价, LimitPrice AS 基价 FROM PriceAssort ORDER BY AssortCode
GO
CREATE PROCEDURE GS_Assort_Insert(p_GljCode varchar(20), p_Name varchar(100), p_Spell varchar(50), p_Unit varchar(20), p_Price decimal(18,4), p_LimitPrice decimal(18,4),
  p_Memo varchar(200), p_ToPrinter bit)
INSERT INTO PriceAssort (AssortCode, Name, Spell, Unit, Price, LimitPrice, Memo, ToPrinter)
VALUES (p_GljCode, p_Name, IFNULL(p_Spell, FUN_GETSPELL(p_Name)), p_Unit, IFNULL(p_Price, 0), IFNULL(p_LimitPrice, 0), p_Memo, IFNULL(p_ToPrinter, 0))
GO
CREATE PROCEDURE GS_Assort_Update(p_GljCode varchar(20), p_Name varchar(100), p_Spell varchar(50), p_Unit varchar(20), p_Price decimal(18,4), p_LimitPrice decimal(18,4),
  p_Memo varchar(200), p_ToPrinter bit)
UPDATE PriceAssort SET Name = p_Name, Spell = IFNULL(p_Spell, FUN_GETSPELL(p_Name)), Unit = p_Unit, Price = IFNULL(p_Price, 0), LimitPrice = IFNULL(p_LimitPrice, 0),
  Memo = p_Memo, ToPrinter = IFNULL(p_ToPrinter, 0)
WHERE AssortCode = p_GljCode
GO
CREATE PROCEDURE GS_Assort_Delete(p_GljCode varchar(20))
BEGIN
  IF EXISTS (SELECT 1 FROM ProjRationDetail WHERE GljCode = p_GljCode) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'used';
  END IF;
  DELETE FROM PriceAssortDetail WHERE AssortCode = p_GljCode;
  DELETE FROM PriceAssort WHERE AssortCode = p_GljCode;
END
GO
CREATE PROCEDURE GS_AssortDetail_Select(p_ParentGljCode varchar(20))
SELECT d.AssortCode AS GljCode, d.DetailCode, IFNULL(m.Name, d.Name) AS Name, d.Unit, d.Price, d.LimitPrice, d.OldAmount, d.ChangeFormula, d.NewAmount
FROM PriceAssortDetail d LEFT JOIN PriceMaterial m ON m.GljCode = d.DetailCode
WHERE d.AssortCode = p_ParentGljCode ORDER BY d.DetailCode
GO
CREATE PROCEDURE GS_AssortDetail_Insert(p_GljCode varchar(20), p_DetailCode varchar(20), p_Name varchar(50), p_Unit varchar(20), p_Price decimal(18,4),
  p_LimitPrice decimal(18,4), p_OldAmount decimal(18,4), p_ChangeFormula varchar(50), p_NewAmount decimal(18,4))
INSERT INTO PriceAssortDetail (AssortCode, DetailCode, Name, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount)
VALUES (p_GljCode, p_DetailCode, p_Name, p_Unit, IFNULL(p_Price, 0), IFNULL(p_LimitPrice, 0), IFNULL(p_OldAmount, 0), p_ChangeFormula, IFNULL(p_NewAmount, IFNULL(p_OldAmount, 0)))
GO
CREATE PROCEDURE GS_AssortDetail_Update(p_GljCode varchar(20), p_DetailCode varchar(20), p_Name varchar(50), p_Unit varchar(20), p_Price decimal(18,4),
  p_LimitPrice decimal(18,4), p_OldAmount decimal(18,4), p_ChangeFormula varchar(50), p_NewAmount decimal(18,4))
UPDATE PriceAssortDetail SET Name = p_Name, Unit = p_Unit, Price = IFNULL(p_Price, 0), LimitPrice = IFNULL(p_LimitPrice, 0), OldAmount = IFNULL(p_OldAmount, 0),
  ChangeFormula = p_ChangeFormula, NewAmount = IFNULL(p_NewAmount, 0)
WHERE AssortCode = p_GljCode AND DetailCode = p_DetailCode
GO
CREATE PROCEDURE GS_AssortDetail_Delete(p_GljCode varchar(20), p_DetailCode varchar(20))
DELETE FROM PriceAssortDetail WHERE AssortCode = p_GljCode AND DetailCode = p_DetailCode
GO
CREATE PROCEDURE Gs_Assort_ComputeAllPrice()
BEGIN
  CALL GS_Detail_RefreshPrice();
  UPDATE PriceAssort a LEFT JOIN (SELECT AssortCode, SUM(NewAmount * Price) AS P, SUM(NewAmount * LimitPrice) AS L FROM PriceAssortDetail GROUP BY AssortCode) d
    ON d.AssortCode = a.AssortCode
  SET a.Price = IFNULL(d.P, 0), a.LimitPrice = IFNULL(d.L, 0);
  CALL GS_Detail_RefreshPrice();
END
GO
CREATE PROCEDURE GS_PriceAssort_ImportsRation(p_RationId int, p_AssortCode varchar(20))
BEGIN
  IF NOT EXISTS (SELECT 1 FROM PriceAssort WHERE AssortCode = p_AssortCode) THEN
    INSERT INTO PriceAssort (AssortCode, Name, Spell, Unit)
    SELECT a.GljCode, a.Name, a.Spell, a.Unit FROM gsfoundation.GljAssort a
    WHERE a.RationSort = p_RationId AND a.GljCode = p_AssortCode;
    INSERT INTO PriceAssortDetail (AssortCode, DetailCode, Name, Unit, Price, LimitPrice, OldAmount, NewAmount)
    SELECT d.AssortCode, d.DetailCode, m.Name, m.Unit, IFNULL(m.Price, 0), IFNULL(m.LimitPrice, 0), d.Amount, d.Amount
    FROM gsfoundation.GljAssortDetail d LEFT JOIN PriceMaterial m ON m.GljCode = d.DetailCode
    WHERE d.RationSort = p_RationId AND d.AssortCode = p_AssortCode
      AND NOT EXISTS (SELECT 1 FROM PriceAssortDetail x WHERE x.AssortCode = d.AssortCode AND x.DetailCode = d.DetailCode);
    UPDATE PriceAssort a SET a.Price = (SELECT IFNULL(SUM(NewAmount * Price), 0) FROM PriceAssortDetail WHERE AssortCode = a.AssortCode),
      a.LimitPrice = (SELECT IFNULL(SUM(NewAmount * LimitPrice), 0) FROM PriceAssortDetail WHERE AssortCode = a.AssortCode)
    WHERE a.AssortCode = p_AssortCode;
  END IF;
END
GO
CREATE PROCEDURE GS_SSLPriceMain_select()
SELECT GljCode, Name, Spell, Unit, Price, LimitPrice, Memo, AllowDelete, TreeID FROM PriceMaterial WHERE LEFT(GljCode, 6) = 'C06SSL' ORDER BY GljCode
GO
CREATE PROCEDURE GS_SSLPriceMain_Insert(p_GljCode varchar(20), p_Unit varchar(20), p_name varchar(50), p_price decimal(18,4), p_limitprice decimal(18,4), p_memo varchar(200), p_treeid int)
INSERT INTO PriceMaterial (GljCode, Unit, Name, Spell, Price, LimitPrice, Memo, TreeID, AllowDelete)
VALUES (p_GljCode, p_Unit, p_name, FUN_GETSPELL(p_name), IFNULL(p_price, 0), IFNULL(p_limitprice, 0), p_memo, IFNULL(p_treeid, 0), 1)
GO
CREATE PROCEDURE GS_SSLPriceMain_update(p_GljCode varchar(20), p_Unit varchar(20), p_name varchar(50), p_price decimal(18,4), p_limitprice decimal(18,4), p_memo varchar(200))
UPDATE PriceMaterial SET Unit = p_Unit, Name = p_name, Spell = FUN_GETSPELL(p_name), Price = IFNULL(p_price, 0), LimitPrice = IFNULL(p_limitprice, 0), Memo = p_memo
WHERE GljCode = p_GljCode
GO
CREATE PROCEDURE GS_SSLPriceMain_Delete(p_Gljcode varchar(20))
BEGIN
  IF EXISTS (SELECT 1 FROM ProjRationDetail WHERE GljCode = p_Gljcode) OR EXISTS (SELECT 1 FROM PriceAssortDetail WHERE DetailCode = p_Gljcode) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'used';
  END IF;
  DELETE FROM PriceSslTable WHERE GljCode = p_Gljcode;
  DELETE FROM PriceMaterial WHERE GljCode = p_Gljcode;
END
GO
CREATE PROCEDURE GS_SSLPriceTree_Select(p_GljCode varchar(20))
SELECT TreeID, TreeCode, GljCode, UserCode, Name, Unit, Amount, PriceID, Price, pricenum, PriceCode, QcNum, PriceQlID, PriceQl, PriceQlCode, priceQLNum, PriceZSNum,
  totalpercent, Total, Memo
FROM PriceSslTable WHERE GljCode = p_GljCode ORDER BY TreeCode
GO
CREATE PROCEDURE GS_SSLPriceTree_Insert(p_GljCode varchar(20), p_Unit varchar(20), p_name varchar(50), p_price decimal(18,4), p_pricenum decimal(18,4),
  p_totalpercent decimal(18,4), p_PriceQl decimal(18,4), p_memo varchar(500), p_Amount decimal(18,4), p_QcNum decimal(18,4), p_Total decimal(18,4), INOUT p_TreeID int,
  p_PriceID int, p_PriceQlID int, p_TreeCode varchar(100), p_UserCode varchar(50), p_priceQLNum decimal(18,4), p_PriceZSNum decimal(18,4), p_pricecode varchar(20),
  p_priceqlcode varchar(20))
BEGIN
  INSERT INTO PriceSslTable (TreeCode, GljCode, UserCode, Name, Unit, Amount, PriceID, Price, pricenum, PriceCode, QcNum, PriceQlID, PriceQl, PriceQlCode, priceQLNum,
    PriceZSNum, totalpercent, Total, Memo)
  VALUES (p_TreeCode, p_GljCode, p_UserCode, p_name, p_Unit, IFNULL(p_Amount, 0), IFNULL(p_PriceID, -1), IFNULL(p_price, 0), IFNULL(p_pricenum, 0), p_pricecode,
    IFNULL(p_QcNum, 0), IFNULL(p_PriceQlID, -1), IFNULL(p_PriceQl, 0), p_priceqlcode, IFNULL(p_priceQLNum, 0), IFNULL(p_PriceZSNum, 0), IFNULL(p_totalpercent, 0),
    IFNULL(p_Total, 0), p_memo);
  SET p_TreeID = LAST_INSERT_ID();
END
GO
CREATE PROCEDURE GS_SSLPriceTree_Update(p_GljCode varchar(20), p_Unit varchar(20), p_name varchar(50), p_price decimal(18,4), p_pricenum decimal(18,4),
  p_PriceQl decimal(18,4), p_memo varchar(500), p_Amount decimal(18,4), p_QcNum decimal(18,4), p_Total decimal(18,4), p_TreeID int, p_PriceID int, p_PriceQlID int,
  p_TreeCode varchar(100), p_UserCode varchar(50), p_priceQLNum decimal(18,4), p_PriceZSNum decimal(18,4), p_pricecode varchar(20), p_totalpercent decimal(18,4),
  p_priceqlcode varchar(20))
UPDATE PriceSslTable SET GljCode = p_GljCode, Unit = p_Unit, Name = p_name, Price = IFNULL(p_price, 0), pricenum = IFNULL(p_pricenum, 0), PriceQl = IFNULL(p_PriceQl, 0),
  Memo = p_memo, Amount = IFNULL(p_Amount, 0), QcNum = IFNULL(p_QcNum, 0), Total = IFNULL(p_Total, 0), PriceID = IFNULL(p_PriceID, -1), PriceQlID = IFNULL(p_PriceQlID, -1),
  TreeCode = p_TreeCode, UserCode = p_UserCode, priceQLNum = IFNULL(p_priceQLNum, 0), PriceZSNum = IFNULL(p_PriceZSNum, 0), PriceCode = p_pricecode,
  totalpercent = IFNULL(p_totalpercent, 0), PriceQlCode = p_priceqlcode
WHERE TreeID = p_TreeID
GO
CREATE PROCEDURE GS_SSLPriceTree_Delete(p_treeid int)
BEGIN
  DECLARE v_code varchar(100);
  DECLARE v_glj varchar(20);
  SELECT TreeCode, GljCode INTO v_code, v_glj FROM PriceSslTable WHERE TreeID = p_treeid;
  DELETE FROM PriceSslTable WHERE GljCode = v_glj AND TreeID <> p_treeid AND LEFT(TreeCode, CHAR_LENGTH(v_code)) = v_code;
  DELETE FROM PriceSslTable WHERE TreeID = p_treeid;
END
GO
CREATE PROCEDURE GS_Get_StonePriceInEgineerPrice()
SELECT PriceID AS 代号, PriceCode AS 单价编号, Name AS 名称, Unit AS 单位, Price / FUN_GetUnitPreNum(Unit) AS 单价 FROM ProjPrice WHERE PriceSort & 8 <> 0 ORDER BY PriceCode
GO
CREATE PROCEDURE GS_SSL_Compute()
BEGIN
  DECLARE v_len int;
  UPDATE PriceSslTable s JOIN ProjPrice p ON p.PriceID = s.PriceID SET s.Price = p.Price / FUN_GetUnitPreNum(p.Unit);
  UPDATE PriceSslTable s JOIN ProjPrice p ON p.PriceID = s.PriceQlID SET s.PriceQl = p.Price / FUN_GetUnitPreNum(p.Unit);
  UPDATE PriceSslTable s SET s.Total = (s.Price * s.pricenum * (s.QcNum + s.priceQLNum) / 100 + s.PriceQl * s.priceQLNum / 100) * s.PriceZSNum
  WHERE NOT EXISTS (SELECT 1 FROM (SELECT GljCode, TreeCode FROM PriceSslTable) c WHERE c.GljCode = s.GljCode AND CHAR_LENGTH(c.TreeCode) > CHAR_LENGTH(s.TreeCode)
    AND LEFT(c.TreeCode, CHAR_LENGTH(s.TreeCode)) = s.TreeCode);
  SELECT IFNULL(MAX(CHAR_LENGTH(TreeCode)), 0) INTO v_len FROM PriceSslTable;
  WHILE v_len > 4 DO
    SET v_len = v_len - 4;
    UPDATE PriceSslTable s JOIN (SELECT GljCode, LEFT(TreeCode, v_len) AS Parent, SUM(Total * totalpercent / 100) AS T FROM PriceSslTable
      WHERE CHAR_LENGTH(TreeCode) = v_len + 4 GROUP BY GljCode, LEFT(TreeCode, v_len)) c ON c.GljCode = s.GljCode AND c.Parent = s.TreeCode SET s.Total = c.T;
  END WHILE;
  UPDATE PriceMaterial m SET m.Price = (SELECT IFNULL(SUM(s.Total * s.totalpercent / 100), 0) FROM PriceSslTable s WHERE s.GljCode = m.GljCode AND CHAR_LENGTH(s.TreeCode) = 4)
  WHERE LEFT(m.GljCode, 6) = 'C06SSL' AND EXISTS (SELECT 1 FROM PriceSslTable s WHERE s.GljCode = m.GljCode);
  CALL GS_Detail_RefreshPrice();
END
GO
CREATE PROCEDURE GS_GetSBDriveFee_select()
SELECT SBDriveID, SBUserCode, SBName, SBType, SBFrom, SBTrainlength, SBCarlength, SBCarAndTrain, SBDriveBXFee, SBBuyBGFee, SBBigAddFee, SBnumforFee, SBAllFee,
  SBIsByhand, SBFeeformula, SBfeeOther
FROM PriceFeeForSBDrive ORDER BY SBUserCode, SBDriveID
GO
CREATE PROCEDURE GS_GetSBDriveFee_Insert(INOUT p_SBDriveID int, p_SBUserCode varchar(20), p_SBName varchar(50), p_SBType varchar(50), p_SBFrom varchar(50),
  p_SBFeeformula varchar(100), p_SBfeeOther varchar(500), p_SBTrainlength decimal(18,4), p_SBCarlength decimal(18,4), p_SBCarAndTrain decimal(18,4),
  p_SBDriveBXFee decimal(18,4), p_SBBuyBGFee decimal(18,4), p_SBBigAddFee decimal(18,4), p_SBnumforFee decimal(18,4), p_SBIsByhand bit, p_SBAllFee decimal(18,4))
BEGIN
  INSERT INTO PriceFeeForSBDrive (SBUserCode, SBName, SBType, SBFrom, SBFeeformula, SBfeeOther, SBTrainlength, SBCarlength, SBCarAndTrain, SBDriveBXFee, SBBuyBGFee,
    SBBigAddFee, SBnumforFee, SBIsByhand, SBAllFee)
  VALUES (p_SBUserCode, p_SBName, p_SBType, p_SBFrom, p_SBFeeformula, p_SBfeeOther, IFNULL(p_SBTrainlength, 0), IFNULL(p_SBCarlength, 0), IFNULL(p_SBCarAndTrain, 0),
    IFNULL(p_SBDriveBXFee, 0), IFNULL(p_SBBuyBGFee, 0), IFNULL(p_SBBigAddFee, 0), IFNULL(p_SBnumforFee, 1), IFNULL(p_SBIsByhand, 0), IFNULL(p_SBAllFee, 0));
  SET p_SBDriveID = LAST_INSERT_ID();
END
GO
CREATE PROCEDURE GS_GetSBDriveFee_Update(p_SBDriveID int, p_SBUserCode varchar(20), p_SBName varchar(50), p_SBType varchar(50), p_SBFrom varchar(50),
  p_SBFeeformula varchar(100), p_SBfeeOther varchar(500), p_SBTrainlength decimal(18,4), p_SBCarlength decimal(18,4), p_SBCarAndTrain decimal(18,4),
  p_SBDriveBXFee decimal(18,4), p_SBBuyBGFee decimal(18,4), p_SBBigAddFee decimal(18,4), p_SBnumforFee decimal(18,4), p_SBIsByhand bit, p_SBAllFee decimal(18,4))
UPDATE PriceFeeForSBDrive SET SBUserCode = p_SBUserCode, SBName = p_SBName, SBType = p_SBType, SBFrom = p_SBFrom, SBFeeformula = p_SBFeeformula, SBfeeOther = p_SBfeeOther,
  SBTrainlength = IFNULL(p_SBTrainlength, 0), SBCarlength = IFNULL(p_SBCarlength, 0), SBCarAndTrain = IFNULL(p_SBCarAndTrain, 0), SBDriveBXFee = IFNULL(p_SBDriveBXFee, 0),
  SBBuyBGFee = IFNULL(p_SBBuyBGFee, 0), SBBigAddFee = IFNULL(p_SBBigAddFee, 0), SBnumforFee = IFNULL(p_SBnumforFee, 1), SBIsByhand = IFNULL(p_SBIsByhand, 0),
  SBAllFee = IFNULL(p_SBAllFee, 0)
WHERE SBDriveID = p_SBDriveID
GO
CREATE PROCEDURE GS_GetSBDriveFee_delete(p_SBDriveID int)
BEGIN
  IF EXISTS (SELECT 1 FROM ProjTable WHERE SBdriveID = p_SBDriveID) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'used';
  END IF;
  DELETE FROM PriceFeeForSBDrive WHERE SBDriveID = p_SBDriveID;
END
GO
CREATE PROCEDURE GS_AppendRation_SelectAll()
SELECT AppendRationCode, Name, Spell, Unit FROM AppendRation ORDER BY AppendRationCode
GO
CREATE PROCEDURE GS_AppendRation_Insert(p_AppendRationCode varchar(20), p_Name varchar(100), p_Unit varchar(20))
INSERT INTO AppendRation (AppendRationCode, Name, Spell, Unit) VALUES (p_AppendRationCode, p_Name, FUN_GETSPELL(p_Name), p_Unit)
GO
CREATE PROCEDURE GS_AppendRation_Update(p_AppendRationCode varchar(20), p_Name varchar(100), p_Unit varchar(20), p_AppendRationCodeOld varchar(20))
BEGIN
  UPDATE AppendRation SET AppendRationCode = p_AppendRationCode, Name = p_Name, Spell = FUN_GETSPELL(p_Name), Unit = p_Unit WHERE AppendRationCode = p_AppendRationCodeOld;
  IF p_AppendRationCode <> p_AppendRationCodeOld THEN
    UPDATE AppendRationDetail SET AppendRationCode = p_AppendRationCode WHERE AppendRationCode = p_AppendRationCodeOld;
  END IF;
END
GO
CREATE PROCEDURE GS_AppendRation_Delete(p_AppendRationCode varchar(20))
BEGIN
  DELETE FROM AppendRationDetail WHERE AppendRationCode = p_AppendRationCode;
  DELETE FROM AppendRation WHERE AppendRationCode = p_AppendRationCode;
END
GO
CREATE PROCEDURE GS_AppendRationDetail_SelectAllWAppendRationCodeLogic(p_AppendRationCode varchar(20))
SELECT d.GljID, d.AppendRationCode, d.DetailCode, g.Name, d.Unit, d.Amount, d.GljType
FROM AppendRationDetail d LEFT JOIN (SELECT GljCode, Name FROM PriceManual UNION ALL SELECT GljCode, Name FROM PriceMaterial UNION ALL
  SELECT GljCode, Name FROM PriceMachine UNION ALL SELECT AssortCode, Name FROM PriceAssort) g ON g.GljCode = d.DetailCode
WHERE d.AppendRationCode = p_AppendRationCode ORDER BY d.GljID
GO
CREATE PROCEDURE GS_AppendRationDetail_Insert(INOUT p_GljId int, p_Unit varchar(20), p_Amount decimal(18,4), p_GljType int, p_AppendRationCode varchar(20), p_DetailCode varchar(20))
BEGIN
  INSERT INTO AppendRationDetail (AppendRationCode, DetailCode, Unit, Amount, GljType)
  VALUES (p_AppendRationCode, p_DetailCode, p_Unit, IFNULL(p_Amount, 0), IFNULL(p_GljType, 2));
  SET p_GljId = LAST_INSERT_ID();
END
GO
CREATE PROCEDURE GS_AppendRationDetail_Update(p_GljId int, p_Unit varchar(20), p_Amount decimal(18,4), p_GljType int)
UPDATE AppendRationDetail SET Unit = p_Unit, Amount = IFNULL(p_Amount, 0), GljType = IFNULL(p_GljType, GljType) WHERE GljID = p_GljId
GO
CREATE PROCEDURE GS_AppendRationDetail_Delete(p_GljId varchar(20))
DELETE FROM AppendRationDetail WHERE GljID = p_GljId
GO
