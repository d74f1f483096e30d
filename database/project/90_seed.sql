INSERT INTO ItemSetup (ItemName, RationSort, VerInfo) VALUES ('', 0, 200706)
GO
INSERT INTO ProjTableYearSetup (YearSum, NodeLevel) VALUES (1, 1)
GO
INSERT INTO ProjMoneyFinalInfor (Id, CaptionPercent, BankMoneyPercent, baseFeeP, PriceDiffFee, IsByhand) VALUES (1, 20, 6, 0, 0, 0)
GO
INSERT INTO ProjTableSort (SortID, SortCode, SortName) VALUES (1, '一', '建筑工程'), (2, '二', '机电设备及安装工程'), (3, '三', '金属结构设备及安装工程'),
  (4, '四', '施工临时工程'), (5, '五', '独立费用')
GO
INSERT INTO ProjTable (SortID, TreeCode, Code, Name, IsSum) VALUES
  (1, '0001', '一', '建筑工程', 0), (1, '00010001', '一', '主体建筑工程', 0), (1, '00010002', '二', '交通工程', 0), (1, '00010003', '三', '房屋建筑工程', 0), (1, '00010004', '四', '其他建筑工程', 0),
  (2, '0001', '二', '机电设备及安装工程', 0), (2, '00010001', '一', '发电设备及安装工程', 0), (2, '00010002', '二', '公用设备及安装工程', 0),
  (3, '0001', '三', '金属结构设备及安装工程', 0), (3, '00010001', '一', '闸门设备及安装工程', 0), (3, '00010002', '二', '启闭设备及安装工程', 0),
  (4, '0001', '四', '施工临时工程', 0), (4, '00010001', '一', '导流工程', 0), (4, '00010002', '二', '施工交通工程', 0), (4, '00010003', '三', '施工房屋建筑工程', 0), (4, '00010004', '四', '其他施工临时工程', 0),
  (5, '0001', '五', '独立费用', 0), (5, '00010001', '一', '建设管理费', 0), (5, '00010002', '二', '生产准备费', 0), (5, '00010003', '三', '科研勘测设计费', 0), (5, '00010004', '四', '其他', 0)
GO
INSERT INTO PriceType (TypeName, SmallOrder) VALUES ('土方工程', 1), ('石方工程', 2), ('混凝土工程', 3), ('钢筋制安工程', 4), ('其他工程', 5)
GO
INSERT INTO PriceManualBase (ID, GljCode, Name, Unit, Hinge, WaterAndRiver) VALUES
  (1, 'A0001', '工长', '元/月', 550, 385), (2, 'A0002', '高级工', '元/月', 500, 350), (3, 'A0003', '中级工', '元/月', 400, 280), (4, 'A0004', '初级工', '元/月', 270, 190)
GO
INSERT INTO PriceManualArea (ID, AreaName, AreaQuotiety) VALUES (1, '一般地区', 0), (2, '一类区', 10), (3, '二类区', 15), (4, '三类区', 20)
GO
INSERT INTO PriceManualAuxiliary (ID, Item, Hinge, WaterAndRiver) VALUES (1, '辅助工资', 15, 12), (2, '夜餐津贴', 3.5, 3.5), (3, '节日加班', 3, 3)
GO
INSERT INTO PriceManualAppend (ID, Item, GzAndAdvance, Cj) VALUES (1, '职工福利基金', 14, 14), (2, '工会经费', 2, 2), (3, '养老保险', 20, 20), (4, '住房公积金', 5, 5)
GO
INSERT INTO PriceManualOther (ID, Name, Value) VALUES (1, '年应工作天数', 251), (2, '日工作时数', 8)
GO
INSERT INTO PriceMaterialDFS (TreeCode, GljCode, Sort, Name, Unit, IsByHand) VALUES
  ('0001', 'C110010', 0, '施工用电', 'kW·h', 0), ('0001', 'C110030', 2, '施工用水', 'm3', 0), ('0001', 'C110020', 3, '施工用风', 'm3', 0)
GO
INSERT INTO PriceMaterialDFSParMain (GljCode, FldEle_ID, FldEle_Para, FldEle_Unit, FldEle_Num, FldEle_SPell, sort) VALUES
  ('C110010', 1, '基本电价', '元/kW·h', 0.55, '_baseDFee', 0), ('C110010', 2, '高压输电线路损耗率', '%', 5, '_HighpressLineLost', 0),
  ('C110010', 3, '35kV以下变配电设备及配电线路损耗率', '%', 4, '_Change35KVLost', 0), ('C110010', 4, '供电设施维修摊销费(电网)', '元/kW·h', 0.03, '_RepareFeeWithoutChanged', 0),
  ('C110010', 5, '电网电价', '元/kW·h', 0, '_DnetFee', 0), ('C110010', 6, '柴油发电机组组时总费用', '元', 0, '_EngineTotalFee', 0),
  ('C110010', 7, '柴油发电机额定容量之和', 'kW', 0, '_EngineSelfNumber', 0), ('C110010', 8, '发电机出力系数', '', 0.8, '_K', 0),
  ('C110010', 9, '厂用电率', '%', 5, '_FactoryUsedNum', 0), ('C110010', 10, '变配电设备及配电线路损耗率', '%', 6, '_ChangeLost', 0),
  ('C110010', 11, '单位循环冷却水费', '元/kW·h', 0.05, '_DfeeforCooling', 0), ('C110010', 12, '供电设施维修摊销费(自发电)', '元/kW·h', 0.04, '_RepareFeeWithChanged', 0),
  ('C110010', 13, '自发电电价', '元/kW·h', 0, '_EngineDfee', 0), ('C110010', 14, '电网供电比例', '%', 100, '_DnetFeeNum', 0),
  ('C110010', 15, '自发电比例', '%', 0, '_EngineDFeeNum', 0), ('C110010', 16, '综合电价', '元/kW·h', 0, '_DFeeAll', 0),
  ('C110030', 1, '水泵组时总费用', '元', 0, '_BengMachineFee', 2), ('C110030', 2, '水泵额定容量之和', 'm3/h', 0, '_BengNum', 2),
  ('C110030', 3, '能量利用系数', '', 0.8, '_K', 2), ('C110030', 4, '供水损耗率', '%', 8, '_WaterLostNum', 2),
  ('C110030', 5, '供水设施维修摊销费', '元/m3', 0.03, '_MachineRepareFee', 2), ('C110030', 6, '水价', '元/m3', 0, '_WaterFee', 2),
  ('C110020', 1, '空压机组时总费用', '元', 0, '_WindMachinefee', 3), ('C110020', 2, '水泵组时总费用', '元', 0, '_WindWaterMachineFee', 3),
  ('C110020', 3, '空压机额定容量之和', 'm3/min', 0, '_WindMachineNum', 3), ('C110020', 4, '能量利用系数', '', 0.75, '_K', 3),
  ('C110020', 5, '供风损耗率', '%', 10, '_WindLost', 3), ('C110020', 6, '单位循环冷却水费', '元/m3', 0.005, '_WindForCoolfee', 3),
  ('C110020', 7, '供风设施维修摊销费', '元/m3', 0.003, '_WindmachineRepare', 3), ('C110020', 8, '风价', '元/m3', 0, '_WindFee', 3)
GO
INSERT INTO ReportSort (TreeCode, Name) VALUES ('0001', '概算表'), ('0002', '单价分析表'), ('0003', '基础单价表'), ('0004', '资金流量表')
GO
INSERT INTO PrjMoneyFinal (TreeID, Code, Name) VALUES (1, '一', '工程部分投资'), (2, '二', '移民和环境投资'), (3, '三', '基本预备费'), (4, '四', '价差预备费'),
  (5, '五', '建设期融资利息'), (6, '六', '总投资')
GO
INSERT INTO ProjMoneyPeopleMove (TreeCode, Code, Name) VALUES ('0001', '一', '农村移民安置补偿费'), ('0002', '二', '集镇迁建补偿费'), ('0003', '三', '专业项目恢复改建补偿费')
GO
