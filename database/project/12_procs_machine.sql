CREATE PROCEDURE GS_Machine_SelectSort()
SELECT s.TreeID, s.TreeCode, s.Name, (SELECT COUNT(*) FROM PriceMachine m JOIN PriceMachineSort t ON t.TreeID = m.TreeID WHERE LEFT(t.TreeCode, CHAR_LENGTH(s.TreeCode)) = s.TreeCode) AS ItemPriceNum
FROM PriceMachineSort s ORDER BY s.TreeCode
GO
CREATE PROCEDURE GS_Machine_Select(p_TreeCode varchar(100))
SELECT m.TreeID, m.AllowDelete, m.GljCode, m.Name, m.Spell, m.Unit, m.GGName, m.GGNumeric, m.OneTotol, m.OneNum, m.OneTotolLimit, m.TwoTotol, m.TwoNum, m.TwoTotolLimit,
  m.ThreeTotol, m.ThreeNum, m.ThreeTotolLimit, m.Price, m.PriceLimit, m.Memo, m.ToPrinter, m.Used AS isused
FROM PriceMachine m
WHERE IFNULL(p_TreeCode, '') = '' OR m.TreeID IN (SELECT TreeID FROM PriceMachineSort WHERE LEFT(TreeCode, CHAR_LENGTH(p_TreeCode)) = p_TreeCode)
ORDER BY m.GljCode
GO
CREATE PROCEDURE GS_Machine_Insert(p_TreeID int, p_GLJCode varchar(20), p_Name varchar(100), p_Unit varchar(20), p_GGName varchar(50), p_GGNumeric decimal(18,4),
  p_OneTotol decimal(18,4), p_OneTotolLimit decimal(18,4), p_OneNum decimal(18,4), p_TwoTotol decimal(18,4), p_TwoTotolLimit decimal(18,4), p_TwoNum decimal(18,4),
  p_ThreeTotol decimal(18,4), p_ThreeTotolLimit decimal(18,4), p_ThreeNum decimal(18,4), p_Memo varchar(200), p_ToPrinter bit)
INSERT INTO PriceMachine (TreeID, GljCode, Name, Spell, Unit, GGName, GGNumeric, OneTotol, OneTotolLimit, OneNum, TwoTotol, TwoTotolLimit, TwoNum,
  ThreeTotol, ThreeTotolLimit, ThreeNum, Memo, ToPrinter, AllowDelete, Price, PriceLimit)
VALUES (IFNULL(p_TreeID, 0), p_GLJCode, p_Name, FUN_GETSPELL(p_Name), p_Unit, p_GGName, IFNULL(p_GGNumeric, 0), IFNULL(p_OneTotol, 0), IFNULL(p_OneTotolLimit, 0),
  IFNULL(p_OneNum, 1), IFNULL(p_TwoTotol, 0), IFNULL(p_TwoTotolLimit, 0), IFNULL(p_TwoNum, 1), IFNULL(p_ThreeTotol, 0), IFNULL(p_ThreeTotolLimit, 0), IFNULL(p_ThreeNum, 1),
  p_Memo, IFNULL(p_ToPrinter, 0), 1,
  IFNULL(p_OneTotol, 0) + IFNULL(p_TwoTotol, 0) + IFNULL(p_ThreeTotol, 0), IFNULL(p_OneTotolLimit, 0) + IFNULL(p_TwoTotolLimit, 0) + IFNULL(p_ThreeTotolLimit, 0))
GO
CREATE PROCEDURE GS_Machine_Update(p_GLJCode varchar(20), p_Name varchar(100), p_Unit varchar(20), p_GGName varchar(50), p_GGNumeric decimal(18,4),
  p_OneTotol decimal(18,4), p_OneTotolLimit decimal(18,4), p_OneNum decimal(18,4), p_TwoTotol decimal(18,4), p_TwoTotolLimit decimal(18,4), p_TwoNum decimal(18,4),
  p_ThreeTotol decimal(18,4), p_ThreeTotolLimit decimal(18,4), p_ThreeNum decimal(18,4), p_Memo varchar(200), p_ToPrinter bit, p_GLJCodeOld varchar(50))
BEGIN
  IF p_GLJCode <> p_GLJCodeOld THEN
    UPDATE PriceMachineDetail SET GljCode = p_GLJCode WHERE GljCode = p_GLJCodeOld;
    UPDATE ProjRationDetail SET GljCode = p_GLJCode WHERE GljCode = p_GLJCodeOld;
  END IF;
  UPDATE PriceMachine SET GljCode = p_GLJCode, Name = p_Name, Spell = FUN_GETSPELL(p_Name), Unit = p_Unit, GGName = p_GGName, GGNumeric = IFNULL(p_GGNumeric, 0),
    OneTotol = IFNULL(p_OneTotol, 0), OneTotolLimit = IFNULL(p_OneTotolLimit, 0), OneNum = IFNULL(p_OneNum, 1), TwoTotol = IFNULL(p_TwoTotol, 0),
    TwoTotolLimit = IFNULL(p_TwoTotolLimit, 0), TwoNum = IFNULL(p_TwoNum, 1), ThreeTotol = IFNULL(p_ThreeTotol, 0), ThreeTotolLimit = IFNULL(p_ThreeTotolLimit, 0),
    ThreeNum = IFNULL(p_ThreeNum, 1), Memo = p_Memo, ToPrinter = IFNULL(p_ToPrinter, 0),
    Price = IFNULL(p_OneTotol, 0) + IFNULL(p_TwoTotol, 0) + IFNULL(p_ThreeTotol, 0),
    PriceLimit = IFNULL(p_OneTotolLimit, 0) + IFNULL(p_TwoTotolLimit, 0) + IFNULL(p_ThreeTotolLimit, 0)
  WHERE GljCode = p_GLJCodeOld;
END
GO
CREATE PROCEDURE GS_Machine_Delete(p_GLJCode varchar(20))
BEGIN
  IF EXISTS (SELECT 1 FROM ProjRationDetail WHERE GljCode = p_GLJCode) OR EXISTS (SELECT 1 FROM AppendRationDetail WHERE DetailCode = p_GLJCode)
     OR EXISTS (SELECT 1 FROM PriceMaterialDFSMachine WHERE MachineCode = p_GLJCode) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'used';
  END IF;
  DELETE FROM PriceMachineDetail WHERE GljCode = p_GLJCode;
  DELETE FROM PriceMachine WHERE GljCode = p_GLJCode;
END
GO
CREATE PROCEDURE GS_Machine_ComputeAllPrice()
BEGIN
  UPDATE PriceMachine m JOIN (SELECT d.GljCode,
      SUM(IF(d.Type = 1, d.NewAmount * d.Price, 0) + IF(d.Type = 0, d.NewAmount * IFNULL(s.OneTotol, 0), 0)) AS O,
      SUM(IF(d.Type = 2, d.NewAmount * d.Price, 0) + IF(d.Type = 0, d.NewAmount * IFNULL(s.TwoTotol, 0), 0)) AS T,
      SUM(IF(d.Type = 3, d.NewAmount * d.Price, 0) + IF(d.Type = 0, d.NewAmount * IFNULL(s.ThreeTotol, 0), 0)) AS H,
      SUM(IF(d.Type = 1, d.NewAmount * d.LimitPrice, 0) + IF(d.Type = 0, d.NewAmount * IFNULL(s.OneTotolLimit, 0), 0)) AS OL,
      SUM(IF(d.Type = 2, d.NewAmount * d.LimitPrice, 0) + IF(d.Type = 0, d.NewAmount * IFNULL(s.TwoTotolLimit, 0), 0)) AS TL,
      SUM(IF(d.Type = 3, d.NewAmount * d.LimitPrice, 0) + IF(d.Type = 0, d.NewAmount * IFNULL(s.ThreeTotolLimit, 0), 0)) AS HL
    FROM PriceMachineDetail d LEFT JOIN PriceMachine s ON s.GljCode = d.DetailCode GROUP BY d.GljCode) d ON d.GljCode = m.GljCode
  SET m.OneTotol = d.O * m.OneNum, m.TwoTotol = d.T * m.TwoNum, m.ThreeTotol = d.H * m.ThreeNum,
    m.OneTotolLimit = d.OL * m.OneNum, m.TwoTotolLimit = d.TL * m.TwoNum, m.ThreeTotolLimit = d.HL * m.ThreeNum;
  UPDATE PriceMachine SET Price = OneTotol + TwoTotol + ThreeTotol, PriceLimit = OneTotolLimit + TwoTotolLimit + ThreeTotolLimit;
  UPDATE PriceMachine m SET m.Used = EXISTS (SELECT 1 FROM ProjRationDetail d WHERE d.GljCode = m.GljCode);
  CALL GS_Detail_RefreshPrice();
END
GO
CREATE PROCEDURE GS_Machine_DFS_ComputeAllPrice()
BEGIN
  CALL GS_Machine_ComputeAllPrice();
  UPDATE PriceMaterialDFSMachine d JOIN PriceMachine m ON m.GljCode = d.MachineCode SET d.Price = m.Price, d.PriceTotol = m.Price * d.Number;
END
GO
CREATE PROCEDURE GS_Machine_Select_For_InsertDialog(p_gljCode varchar(20), p_selfTableGljCode varchar(20), p_ISZero bit, p_ISLike bit, p_TableName varchar(100),
  p_SelectType int, p_TableColGlj varchar(20), p_SelWhere varchar(100))
BEGIN
  SET @dlg_sql = CONCAT('SELECT GljCode, Name, Spell, Unit, GGName, GGNumeric, Price, PriceLimit AS LimitPrice, Memo FROM PriceMachine WHERE 1=1',
    GS_InsertDialog_Filter('GljCode', p_gljCode, p_selfTableGljCode, p_TableName, p_TableColGlj, p_SelWhere), ' ORDER BY GljCode');
  PREPARE dlg_stmt FROM @dlg_sql;
  EXECUTE dlg_stmt;
  DEALLOCATE PREPARE dlg_stmt;
END
GO
CREATE PROCEDURE GS_MachineDetail_SelectAllWMachineCodeLogic(p_GljCode varchar(20))
SELECT d.GljCode, d.DetailCode, g.Name, d.Unit, d.Price, d.LimitPrice, d.OldAmount, d.ChangeFormula, d.NewAmount, d.Type
FROM PriceMachineDetail d LEFT JOIN (SELECT GljCode, Name FROM PriceManual UNION ALL SELECT GljCode, Name FROM PriceMaterial UNION ALL SELECT GljCode, Name FROM PriceMachine) g
  ON g.GljCode = d.DetailCode
WHERE d.GljCode = p_GljCode ORDER BY d.DetailCode
GO
CREATE PROCEDURE GS_MachineDetail_Insert(p_GljCode varchar(20), p_DetailCode varchar(20), p_Unit varchar(20), p_Price decimal(18,4), p_LimitPrice decimal(18,4),
  p_OldAmount decimal(18,4), p_NewAmount decimal(18,4), p_ChangeFormula varchar(100), p_Type int)
INSERT INTO PriceMachineDetail (GljCode, DetailCode, Unit, Price, LimitPrice, OldAmount, NewAmount, ChangeFormula, Type)
VALUES (p_GljCode, p_DetailCode, p_Unit, IFNULL(p_Price, 0), IFNULL(p_LimitPrice, 0), IFNULL(p_OldAmount, 0), IFNULL(p_NewAmount, IFNULL(p_OldAmount, 0)), p_ChangeFormula, IFNULL(p_Type, 2))
GO
CREATE PROCEDURE GS_MachineDetail_Update(p_GljCode varchar(20), p_DetailCode varchar(20), p_NewAmount decimal(18,4), p_ChangeFormula varchar(100), p_Type int)
UPDATE PriceMachineDetail SET NewAmount = IFNULL(p_NewAmount, 0), ChangeFormula = p_ChangeFormula, Type = IFNULL(p_Type, Type)
WHERE GljCode = p_GljCode AND DetailCode = p_DetailCode
GO
CREATE PROCEDURE GS_MachineDetail_Delete(p_GljCode varchar(20), p_DetailCode varchar(100))
DELETE FROM PriceMachineDetail WHERE GljCode = p_GljCode AND DetailCode = p_DetailCode
GO
CREATE PROCEDURE Gs_MachineDetail_Machine2Detail(p_GljCode varchar(20), p_DetailCode varchar(20))
BEGIN
  DECLARE v_amount decimal(18,4);
  SELECT NewAmount INTO v_amount FROM PriceMachineDetail WHERE GljCode = p_GljCode AND DetailCode = p_DetailCode;
  UPDATE PriceMachineDetail x JOIN (SELECT DetailCode, NewAmount FROM PriceMachineDetail WHERE GljCode = p_DetailCode) d ON d.DetailCode = x.DetailCode
  SET x.OldAmount = x.OldAmount + d.NewAmount * v_amount, x.NewAmount = x.NewAmount + d.NewAmount * v_amount WHERE x.GljCode = p_GljCode;
  INSERT INTO PriceMachineDetail (GljCode, DetailCode, Unit, Price, LimitPrice, OldAmount, NewAmount, Type)
  SELECT p_GljCode, d.DetailCode, d.Unit, d.Price, d.LimitPrice, d.NewAmount * v_amount, d.NewAmount * v_amount, d.Type
  FROM PriceMachineDetail d WHERE d.GljCode = p_DetailCode AND NOT EXISTS (SELECT 1 FROM PriceMachineDetail x WHERE x.GljCode = p_GljCode AND x.DetailCode = d.DetailCode);
  DELETE FROM PriceMachineDetail WHERE GljCode = p_GljCode AND DetailCode = p_DetailCode AND EXISTS (SELECT 1 FROM (SELECT GljCode FROM PriceMachineDetail) y WHERE y.GljCode = p_DetailCode);
END
GO
CREATE PROCEDURE GS_PriceMachine_ImportNum(p_NumSortID int)
BEGIN
  UPDATE PriceMachine m JOIN gsfoundation.GljMachineOneNum n ON n.GljCode = m.GljCode AND n.NumSortID = p_NumSortID
  SET m.OneTotol = m.OneTotol / m.OneNum * n.OneNum, m.OneTotolLimit = m.OneTotolLimit / m.OneNum * n.OneNum, m.OneNum = n.OneNum;
  UPDATE PriceMachine SET Price = OneTotol + TwoTotol + ThreeTotol, PriceLimit = OneTotolLimit + TwoTotolLimit + ThreeTotolLimit;
END
GO
CREATE PROCEDURE GS_DFS_selectMachine(p_MaterialCode varchar(20), p_Sort int)
SELECT ID, GljCode AS MaterialCode, MachineCode, Name, Unit, NumberGG, Price, Number, PriceTotol, Sort
FROM PriceMaterialDFSMachine WHERE GljCode = p_MaterialCode AND Sort = p_Sort ORDER BY ID
GO
CREATE PROCEDURE GS_DFS_MachineInsert(INOUT p_id int, p_MaterialCode varchar(20), p_name varchar(20), p_unit varchar(20), p_MachineCode varchar(20),
  p_numberGG decimal(18,4), p_price decimal(18,4), p_number int, p_sort int)
BEGIN
  INSERT INTO PriceMaterialDFSMachine (GljCode, MachineCode, Name, Unit, NumberGG, Price, Number, PriceTotol, Sort)
  VALUES (p_MaterialCode, p_MachineCode, p_name, p_unit, IFNULL(p_numberGG, 0), IFNULL(p_price, 0), IFNULL(p_number, 0), IFNULL(p_price, 0) * IFNULL(p_number, 0), IFNULL(p_sort, 0));
  SET p_id = LAST_INSERT_ID();
END
GO
CREATE PROCEDURE GS_DFS_updateMachine(p_id int, p_number decimal(18,4), p_numberGG decimal(18,4))
UPDATE PriceMaterialDFSMachine SET Number = IFNULL(p_number, 0), NumberGG = IFNULL(p_numberGG, 0), PriceTotol = Price * IFNULL(p_number, 0) WHERE ID = p_id
GO
CREATE PROCEDURE GS_DFS_DeleteMachine(p_id int)
DELETE FROM PriceMaterialDFSMachine WHERE ID = p_id
GO
CREATE PROCEDURE GS_DTree_Select()
SELECT TreeID, TreeCode, GljCode AS MaterialCode, Name, Spell, Unit, BasePriceNumber, BasePrice, SJPercent, Price, IsByHand, Sort
FROM PriceMaterialDFS WHERE Sort = 0 ORDER BY TreeCode
GO
CREATE PROCEDURE GS_DTree_Update(p_price decimal(18,4), p_isbyhand bit)
UPDATE PriceMaterialDFS SET Price = IFNULL(p_price, 0), IsByHand = IFNULL(p_isbyhand, 0) WHERE Sort = 0
GO
CREATE PROCEDURE GS_FSTree_Select(p_Sort int)
SELECT TreeID, TreeCode, GljCode AS MaterialCode, Name, Spell, Unit, BasePriceNumber, BasePrice, Price, SJPercent, baseAndPrice, IsByHand, Sort
FROM PriceMaterialDFS WHERE Sort = p_Sort ORDER BY TreeCode
GO
CREATE PROCEDURE GS_FSTree_Insert(INOUT p_TreeID int, p_Sort int, p_GljCode varchar(20), p_TreeCode varchar(100), p_Level int)
BEGIN
  DECLARE v_unit varchar(20);
  SELECT Unit INTO v_unit FROM PriceMaterial WHERE GljCode = CASE IFNULL(p_Sort, 0) WHEN 0 THEN 'C110010' WHEN 3 THEN 'C110020' ELSE 'C110030' END;
  INSERT INTO PriceMaterialDFS (TreeCode, GljCode, Sort, Unit) VALUES (p_TreeCode, p_GljCode, IFNULL(p_Sort, 0), v_unit);
  SET p_TreeID = LAST_INSERT_ID();
  INSERT INTO PriceMaterialDFSParMain (GljCode, FldEle_ID, FldEle_Para, FldEle_Unit, FldEle_Num, FldEle_Memo, FldEle_SPell, sort)
  SELECT p_GljCode, FldEle_ID, FldEle_Para, FldEle_Unit, FldEle_Num, FldEle_Memo, FldEle_SPell, sort FROM PriceMaterialDFSParMain
  WHERE sort = IFNULL(p_Sort, 0) AND GljCode = CASE IFNULL(p_Sort, 0) WHEN 0 THEN 'C110010' WHEN 3 THEN 'C110020' ELSE 'C110030' END
    AND IFNULL(p_GljCode, '') <> GljCode AND NOT EXISTS (SELECT 1 FROM (SELECT GljCode FROM PriceMaterialDFSParMain) x WHERE x.GljCode = p_GljCode);
END
GO
CREATE PROCEDURE GS_FSTree_Update(p_TreeID int, p_MaterialCode varchar(20), p_Name varchar(100), p_unit varchar(50), p_price decimal(18,4), p_SJPercent decimal(18,4),
  p_BasePriceNumber int, p_basePrice decimal(18,4), p_baseandprice decimal(18,4), p_isbyhand char(1))
UPDATE PriceMaterialDFS SET GljCode = p_MaterialCode, Name = p_Name, Spell = FUN_GETSPELL(p_Name), Unit = p_unit, Price = IFNULL(p_price, 0),
  SJPercent = IFNULL(p_SJPercent, 0), BasePriceNumber = IFNULL(p_BasePriceNumber, 0), BasePrice = IFNULL(p_basePrice, 0), baseAndPrice = IFNULL(p_baseandprice, 0),
  IsByHand = IF(p_isbyhand IN ('1', 'T', 't', 'Y', 'y'), 1, 0)
WHERE TreeID = p_TreeID
GO
CREATE PROCEDURE GS_FSTree_Delete(p_TreeID int)
BEGIN
  DECLARE v_code varchar(100);
  DECLARE v_sort int;
  SELECT TreeCode, Sort INTO v_code, v_sort FROM PriceMaterialDFS WHERE TreeID = p_TreeID;
  DELETE FROM PriceMaterialDFS WHERE Sort = v_sort AND TreeID <> p_TreeID AND LEFT(TreeCode, CHAR_LENGTH(v_code)) = v_code;
  DELETE FROM PriceMaterialDFS WHERE TreeID = p_TreeID;
END
GO
CREATE PROCEDURE GS_FSpar_Select(p_GljCode varchar(20), p_Sort int)
SELECT parID, GljCode, FldEle_ID, FldEle_Para, FldEle_Unit, FldEle_Num, FldEle_Memo, FldEle_SPell, sort
FROM PriceMaterialDFSParMain WHERE GljCode = p_GljCode AND sort = p_Sort ORDER BY FldEle_ID
GO
CREATE PROCEDURE GS_DPar_Update(p_FldEle_Num decimal(18,4), p_parID int)
UPDATE PriceMaterialDFSParMain SET FldEle_Num = IFNULL(p_FldEle_Num, 0) WHERE parID = p_parID
GO
CREATE PROCEDURE GS_WaterFee_SelectTOBasePrice(p_gljcode varchar(20), p_treeid int)
SELECT d.TreeID AS 标示, d.Name AS 价区名称, d.baseAndPrice AS 基价, d.TreeCode FROM PriceMaterialDFS d
WHERE d.Sort = 2 AND d.TreeID <> IFNULL(p_treeid, 0) AND CHAR_LENGTH(d.TreeCode) > 4 ORDER BY d.TreeCode
GO
-- As PrjSTreeCal.computeEndFee: a row without rows under it totals its price and base price, the others the sum of their
-- rows' totals by share; the material takes the top row's total, and the mixes, which take 水, are priced again.
CREATE PROCEDURE GS_ComputeDFS_Sort(p_Sort int)
BEGIN
  UPDATE PriceMaterialDFSParMain p SET p.FldEle_Num = (SELECT IFNULL(SUM(IF(p.FldEle_SPell IN ('_EngineSelfNumber', '_BengNum', '_WindMachineNum'), m.NumberGG * m.Number, m.PriceTotol)), 0)
    FROM PriceMaterialDFSMachine m WHERE m.GljCode = p.GljCode
      AND m.Sort = CASE WHEN p.FldEle_SPell IN ('_EngineSelfNumber', '_EngineTotalFee') THEN 0 WHEN p.FldEle_SPell IN ('_WindMachinefee', '_WindMachineNum') THEN 2 ELSE 1 END)
  WHERE p.sort = p_Sort AND p.FldEle_SPell IN ('_EngineSelfNumber', '_EngineTotalFee', '_BengMachineFee', '_BengNum', '_WindMachinefee', '_WindWaterMachineFee', '_WindMachineNum');
  IF p_Sort = 0 THEN
    UPDATE PriceMaterialDFSParMain p JOIN (SELECT GljCode, IFNULL(b / NULLIF((1 - hl / 100) * (1 - cl / 100), 0), 0) + rn AS net,
        IF(cap = 0, 0, IFNULL(tf / NULLIF(cap * k * (1 - fu / 100) * (1 - chl / 100), 0), 0) + cool + rc) AS eng, dn, en
      FROM (SELECT GljCode, SUM(IF(FldEle_SPell = '_baseDFee', FldEle_Num, 0)) AS b, SUM(IF(FldEle_SPell = '_HighpressLineLost', FldEle_Num, 0)) AS hl,
        SUM(IF(FldEle_SPell = '_Change35KVLost', FldEle_Num, 0)) AS cl, SUM(IF(FldEle_SPell = '_RepareFeeWithoutChanged', FldEle_Num, 0)) AS rn,
        SUM(IF(FldEle_SPell = '_EngineTotalFee', FldEle_Num, 0)) AS tf, SUM(IF(FldEle_SPell = '_EngineSelfNumber', FldEle_Num, 0)) AS cap,
        SUM(IF(FldEle_SPell = '_K', FldEle_Num, 0)) AS k, SUM(IF(FldEle_SPell = '_FactoryUsedNum', FldEle_Num, 0)) AS fu,
        SUM(IF(FldEle_SPell = '_ChangeLost', FldEle_Num, 0)) AS chl, SUM(IF(FldEle_SPell = '_DfeeforCooling', FldEle_Num, 0)) AS cool,
        SUM(IF(FldEle_SPell = '_RepareFeeWithChanged', FldEle_Num, 0)) AS rc, SUM(IF(FldEle_SPell = '_DnetFeeNum', FldEle_Num, 0)) AS dn,
        SUM(IF(FldEle_SPell = '_EngineDFeeNum', FldEle_Num, 0)) AS en FROM PriceMaterialDFSParMain WHERE sort = 0 GROUP BY GljCode) v) d ON d.GljCode = p.GljCode
    SET p.FldEle_Num = CASE p.FldEle_SPell WHEN '_DnetFee' THEN d.net WHEN '_EngineDfee' THEN d.eng ELSE d.net * d.dn / 100 + d.eng * d.en / 100 END
    WHERE p.sort = 0 AND p.FldEle_SPell IN ('_DnetFee', '_EngineDfee', '_DFeeAll');
  ELSEIF p_Sort = 2 THEN
    UPDATE PriceMaterialDFSParMain p JOIN (SELECT GljCode, SUM(IF(FldEle_SPell = '_BengMachineFee', FldEle_Num, 0)) AS fee, SUM(IF(FldEle_SPell = '_BengNum', FldEle_Num, 0)) AS num,
        SUM(IF(FldEle_SPell = '_K', FldEle_Num, 0)) AS k, SUM(IF(FldEle_SPell = '_WaterLostNum', FldEle_Num, 0)) AS lost,
        SUM(IF(FldEle_SPell = '_MachineRepareFee', FldEle_Num, 0)) AS rep FROM PriceMaterialDFSParMain WHERE sort = 2 GROUP BY GljCode) v ON v.GljCode = p.GljCode
    SET p.FldEle_Num = IF(v.num = 0, 0, v.fee / (v.num * IF(v.k = 0, 0.8, v.k)) / (1 - IF(v.lost >= 100, 0, v.lost) / 100) + v.rep)
    WHERE p.sort = 2 AND p.FldEle_SPell = '_WaterFee';
  ELSE
    UPDATE PriceMaterialDFSParMain p JOIN (SELECT GljCode, SUM(IF(FldEle_SPell IN ('_WindMachinefee', '_WindWaterMachineFee'), FldEle_Num, 0)) AS fee,
        SUM(IF(FldEle_SPell = '_WindMachineNum', FldEle_Num, 0)) AS num, SUM(IF(FldEle_SPell = '_K', FldEle_Num, 0)) AS k,
        SUM(IF(FldEle_SPell = '_WindLost', FldEle_Num, 0)) AS lost, SUM(IF(FldEle_SPell IN ('_WindForCoolfee', '_WindmachineRepare'), FldEle_Num, 0)) AS rep
      FROM PriceMaterialDFSParMain WHERE sort = 3 GROUP BY GljCode) v ON v.GljCode = p.GljCode
    SET p.FldEle_Num = IFNULL(v.fee / NULLIF(v.num * 60 * IF(v.k = 0, 0.8, v.k), 0), 0) / (1 - IF(v.lost >= 100, 0, v.lost) / 100) + v.rep
    WHERE p.sort = 3 AND p.FldEle_SPell = '_WindFee';
  END IF;
  UPDATE PriceMaterialDFS r JOIN PriceMaterialDFSParMain p ON p.GljCode = r.GljCode AND p.sort = p_Sort
    AND p.FldEle_SPell = CASE p_Sort WHEN 0 THEN '_DFeeAll' WHEN 2 THEN '_WaterFee' ELSE '_WindFee' END
  SET r.Price = p.FldEle_Num WHERE r.Sort = p_Sort AND r.IsByHand = 0;
  UPDATE PriceMaterialDFS SET baseAndPrice = Price + BasePrice WHERE Sort = p_Sort;
  UPDATE PriceMaterialDFS r SET r.baseAndPrice = IFNULL((SELECT SUM(c.baseAndPrice * c.SJPercent / 100) FROM (SELECT * FROM PriceMaterialDFS) c
    WHERE c.Sort = p_Sort AND CHAR_LENGTH(c.TreeCode) = 12 AND LEFT(c.TreeCode, 8) = r.TreeCode), r.baseAndPrice) WHERE r.Sort = p_Sort AND CHAR_LENGTH(r.TreeCode) = 8;
  UPDATE PriceMaterialDFS r SET r.baseAndPrice = IFNULL((SELECT SUM(c.baseAndPrice * c.SJPercent / 100) FROM (SELECT * FROM PriceMaterialDFS) c
    WHERE c.Sort = p_Sort AND CHAR_LENGTH(c.TreeCode) = 8 AND LEFT(c.TreeCode, 4) = r.TreeCode), r.baseAndPrice) WHERE r.Sort = p_Sort AND CHAR_LENGTH(r.TreeCode) = 4;
  UPDATE PriceMaterial m JOIN PriceMaterialDFS r ON r.GljCode = m.GljCode AND r.Sort = p_Sort AND CHAR_LENGTH(r.TreeCode) = 4 SET m.Price = r.baseAndPrice;
  CALL Gs_Assort_ComputeAllPrice();
END
GO
CREATE PROCEDURE GS_ComputeDFS_D()
CALL GS_ComputeDFS_Sort(0)
GO
CREATE PROCEDURE GS_ComputeDFS_S()
CALL GS_ComputeDFS_Sort(2)
GO
CREATE PROCEDURE GS_ComputeDFS_F()
CALL GS_ComputeDFS_Sort(3)
GO
