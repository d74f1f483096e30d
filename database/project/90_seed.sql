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
  (1, '0001', '一', '主体建筑工程', 0), (1, '0002', '二', '交通工程', 0), (1, '0003', '三', '房屋建筑工程', 0), (1, '0004', '四', '其他建筑工程', 0),
  (2, '0001', '一', '发电设备及安装工程', 0), (2, '0002', '二', '公用设备及安装工程', 0),
  (3, '0001', '一', '闸门设备及安装工程', 0), (3, '0002', '二', '启闭设备及安装工程', 0),
  (4, '0001', '一', '导流工程', 0), (4, '0002', '二', '施工交通工程', 0), (4, '0003', '三', '施工房屋建筑工程', 0), (4, '0004', '四', '其他施工临时工程', 0),
  (5, '0001', '一', '建设管理费', 0), (5, '0002', '二', '生产准备费', 0), (5, '0003', '三', '科研勘测设计费', 0), (5, '0004', '四', '其他', 0)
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
INSERT INTO ReportSort (TreeCode, Name) VALUES ('0001', '概算表'), ('0002', '单价分析表'), ('0003', '基础单价表'), ('0004', '资金流量表')
GO
INSERT INTO PrjMoneyFinal (TreeID, Code, Name) VALUES (1, '一', '工程部分投资'), (2, '二', '移民和环境投资'), (3, '三', '基本预备费'), (4, '四', '价差预备费'),
  (5, '五', '建设期融资利息'), (6, '六', '总投资')
GO
INSERT INTO ProjMoneyPeopleMove (TreeCode, Code, Name) VALUES ('0001', '一', '农村移民安置补偿费'), ('0002', '二', '集镇迁建补偿费'), ('0003', '三', '专业项目恢复改建补偿费')
GO
