CREATE PROCEDURE GS_ItemSetup_FromFoundation(p_RationSort int)
BEGIN
  UPDATE ItemSetup SET RationSort = p_RationSort;
  INSERT IGNORE INTO PriceManual (GljCode, Name, Spell, Unit, Price, LimitPrice, Grade)
  SELECT GljCode, Name, Spell, Unit, Price, Price, Grade FROM gsfoundation.GljManual WHERE RationSort = p_RationSort;
  INSERT IGNORE INTO PriceMaterial (TreeID, GljCode, Name, Spell, Unit, Price, LimitPrice, IsMainMaterial, Memo)
  SELECT TreeID, GljCode, Name, Spell, Unit, Price, Price, IsMainMaterial,
    CASE GljCode WHEN 'C110010' THEN '电' WHEN 'C110020' THEN '风' WHEN 'C110030' THEN '水' END
  FROM gsfoundation.GljMaterial WHERE RationSort = p_RationSort;
  INSERT IGNORE INTO PriceMachineSort (TreeID, TreeCode, Name) SELECT TreeID, TreeCode, Name FROM gsfoundation.GljMachineSort WHERE RationSort = p_RationSort;
  INSERT IGNORE INTO PriceMachine (TreeID, GljCode, Name, Spell, Unit, GGName, GGNumeric, OneTotol, OneTotolLimit, ThreeTotol, ThreeTotolLimit, Price, PriceLimit)
  SELECT TreeID, GljCode, Name, Spell, Unit, GGName, GGNumeric, OneTotol, OneTotol, ThreeTotol, ThreeTotol, OneTotol + ThreeTotol, OneTotol + ThreeTotol
  FROM gsfoundation.GljMachine WHERE RationSort = p_RationSort;
  INSERT IGNORE INTO PriceMachineDetail (GljCode, DetailCode, Unit, Price, LimitPrice, OldAmount, NewAmount, Type)
  SELECT d.GljCode, d.DetailCode, g.Unit, IFNULL(g.Price, 0), IFNULL(g.LimitPrice, 0), d.Amount, d.Amount, d.Type
  FROM gsfoundation.GljMachineDetail d LEFT JOIN GS_Glj g ON g.GljCode = d.DetailCode WHERE d.RationSort = p_RationSort;
  INSERT IGNORE INTO ItemFetchFeeSort (FeeSortID, FeeSort, CalFormula) SELECT FeeSortID, FeeSort, CalFormula FROM gsfoundation.GljFetchFeeSort WHERE RationSort = p_RationSort;
  INSERT INTO ItemFetchFee (FeeSortID, TreeCode, UserCode, Name, Unit, CalBase, Fee, IsShow)
  SELECT FeeSortID, TreeCode, UserCode, Name, Unit, CalBase, Fee, IsShow FROM gsfoundation.GljFetchFee WHERE RationSort = p_RationSort
    AND NOT EXISTS (SELECT 1 FROM ItemFetchFee);
  INSERT INTO PriceMaterialDFSParMain
  SELECT CASE sort WHEN 0 THEN 'C110010' WHEN 3 THEN 'C110020' ELSE 'C110030' END, FldEle_ID, FldEle_Para, FldEle_Unit, FldEle_Num, FldEle_Memo, FldEle_SPell, sort
  FROM gsfoundation.PriceMaterialDFSparaDetail WHERE NOT EXISTS (SELECT 1 FROM PriceMaterialDFSParMain);
  INSERT IGNORE INTO PriceAssort (AssortCode, Name, Spell, Unit) SELECT GljCode, Name, Spell, Unit FROM gsfoundation.GljAssort WHERE RationSort = p_RationSort;
  INSERT IGNORE INTO PriceAssortDetail (AssortCode, DetailCode, Name, Unit, OldAmount, NewAmount)
  SELECT d.AssortCode, d.DetailCode, m.Name, m.Unit, d.Amount, d.Amount FROM gsfoundation.GljAssortDetail d LEFT JOIN PriceMaterial m ON m.GljCode = d.DetailCode
  WHERE d.RationSort = p_RationSort;
  CALL GS_Machine_ComputeAllPrice();
  CALL Gs_Assort_ComputeAllPrice();
END
GO
