INSERT INTO SoftUser (UserName, PassW, Ability, Memo) VALUES ('admin', '21232f297a57a5a743894a0e4a801fc3', 2147483647, '系统管理员')
GO
INSERT INTO FoundationRationSort (RationSort, SortIndex, Name, Memo) VALUES (1, 1, '水利建筑工程概算定额', '示例定额库')
GO
INSERT INTO GljManual (RationSort, GljCode, Name, Spell, Unit, Grade, Price) VALUES
  (1, 'A0001', '工长', 'GZ', '工时', 1, 7.11), (1, 'A0002', '高级工', 'GJG', '工时', 2, 6.61), (1, 'A0003', '中级工', 'ZJG', '工时', 3, 5.62),
  (1, 'A0004', '初级工', 'CJG', '工时', 4, 3.04)
GO
INSERT INTO GljMaterialSort (TreeID, RationSort, TreeCode, Name) VALUES (5, 1, '0002', '材料'), (1, 1, '00020001', '主要材料'), (2, 1, '00020002', '其他材料'),
  (3, 1, '00020005', '油料'), (4, 1, '00020003', '电风水')
GO
INSERT INTO GljMaterial (RationSort, GljCode, TreeID, Name, Spell, Unit, Price, IsMainMaterial) VALUES
  (1, 'C00001', 1, '水泥', 'SN', 't', 300, 1), (1, 'C00002', 1, '钢筋', 'GJ', 't', 3500, 1), (1, 'C00003', 1, '砂', 'S', 'm3', 60, 1),
  (1, 'C00004', 1, '碎石', 'SS', 'm3', 55, 1), (1, 'C00005', 2, '块石', 'KS', 'm3', 50, 0), (1, 'C00006', 3, '柴油', 'CY', 'kg', 4.5, 1),
  (1, 'C00007', 3, '汽油', 'QY', 'kg', 5, 1), (1, 'C110010', 4, '电', 'D', 'kW·h', 0.6, 0), (1, 'C110020', 4, '风', 'F', 'm3', 0.12, 0),
  (1, 'C110030', 4, '水', 'S', 'm3', 0.7, 0)
GO
INSERT INTO GljMachineSort (TreeID, RationSort, TreeCode, Name) VALUES (1, 1, '0001', '土石方机械'), (2, 1, '0002', '混凝土机械'), (3, 1, '0003', '运输机械'),
  (4, 1, '0004', '动力机械')
GO
INSERT INTO GljMachine (RationSort, GljCode, TreeID, Name, Spell, Unit, GGName, GGNumeric, OneTotol, ThreeTotol) VALUES
  (1, 'J1001', 1, '单斗挖掘机', 'DDWJJ', '台时', '液压 斗容(m3)', 1, 35.6, 0), (1, 'J1002', 1, '推土机', 'TTJ', '台时', '功率(kW)', 74, 19.0, 0),
  (1, 'J2001', 2, '混凝土搅拌机', 'HNTJBJ', '台时', '出料(m3)', 0.4, 3.29, 0), (1, 'J3001', 3, '自卸汽车', 'ZXQC', '台时', '载重量(t)', 8, 22.59, 1.2),
  (1, 'J4001', 4, '空气压缩机', 'KQYSJ', '台时', '排气量(m3/min)', 9, 9.32, 0), (1, 'J4002', 4, '离心水泵', 'LXSB', '台时', '功率(kW)', 22, 1.35, 0),
  (1, 'J4003', 4, '柴油发电机', 'CYFDJ', '台时', '功率(kW)', 200, 40.1, 0)
GO
INSERT INTO GljMachineDetail (RationSort, GljCode, DetailCode, Amount, Type) VALUES
  (1, 'J1001', 'A0003', 2.7, 2), (1, 'J1001', 'C00006', 14.9, 2), (1, 'J1002', 'A0003', 2.4, 2), (1, 'J1002', 'C00006', 10.6, 2),
  (1, 'J2001', 'A0003', 1.3, 2), (1, 'J2001', 'C110010', 8.6, 2), (1, 'J3001', 'A0003', 1.3, 2), (1, 'J3001', 'C00006', 10.8, 2),
  (1, 'J4001', 'A0003', 1.3, 2), (1, 'J4001', 'C110010', 46.8, 2), (1, 'J4002', 'A0003', 1.3, 2), (1, 'J4002', 'C110010', 16.8, 2),
  (1, 'J4003', 'A0003', 2.7, 2), (1, 'J4003', 'C00006', 32.4, 2)
GO
INSERT INTO GljMachineOneNumSort (OneNumSortID, RationSort, OneNumSort) VALUES (1, 1, '一类费用调整系数')
GO
INSERT INTO GljMachineOneNum (NumSortID, GljCode, OneNum) VALUES (1, 'J1001', 1.1), (1, 'J1002', 1.1), (1, 'J3001', 1.05)
GO
INSERT INTO GljConst (Sort, GljCode, Name, Unit) VALUES (1, 'C99001', '其他材料费', '%'), (1, 'C99002', '其他机械费', '%'), (2, 'C99003', '零星材料费', '%')
GO
INSERT INTO FoundationRationChapter (TreeID, RationSort, TreeCode, Name, `Range`, Content) VALUES
  (1, 1, '0001', '第一章 土方开挖工程', '10001-10002', ''), (2, 1, '00010001', '人工挖土方', '10001', '人工挖土;'),
  (3, 1, '00010002', '机械挖土方', '10002', '挖掘机挖土;'), (4, 1, '0004', '第四章 混凝土工程', '40001', ''), (5, 1, '00040001', '混凝土坝', '40001', '混凝土浇筑;')
GO
INSERT INTO FoundationRation (RationSort, RationCode, TreeID, Name, Spell, Unit, NumberSort, Number) VALUES
  (1, '10001', 2, '人工挖一般土方 Ⅰ-Ⅱ类土', 'RGWYBTF', '100m3', '', 1), (1, '10002', 3, '1m3挖掘机挖土', 'WJJWT', '100m3', '', 1),
  (1, '40001', 5, '混凝土坝', 'HNTB', '100m3', '', 1)
GO
INSERT INTO FoundationRationDetail (RationSort, RationCode, DetailCode, Unit, Amount, GljType) VALUES
  (1, '10001', 'A0001', '工时', 1.6, 1), (1, '10001', 'A0004', '工时', 78.2, 1),
  (1, '10002', 'A0001', '工时', 0.2, 1), (1, '10002', 'A0004', '工时', 5.4, 1), (1, '10002', 'J1001', '台时', 1.05, 4), (1, '10002', 'J1002', '台时', 0.53, 4),
  (1, '40001', 'A0001', '工时', 12.7, 1), (1, '40001', 'A0002', '工时', 21.2, 1), (1, '40001', 'A0003', '工时', 259.3, 1), (1, '40001', 'A0004', '工时', 131.7, 1),
  (1, '40001', 'CHNT0001', 'm3', 103, 256), (1, '40001', 'C110030', 'm3', 120, 2), (1, '40001', 'J2001', '台时', 18.9, 4), (1, '40001', 'J3001', '台时', 5.1, 4)
GO
INSERT INTO GljAssortSort (TreeID, RationSort, TreeCode, Name) VALUES (1, 1, '0001', '混凝土配合比'), (2, 1, '00010001', '常态混凝土')
GO
INSERT INTO GljAssort (RationSort, GljCode, TreeID, Name, Spell, Unit, QiangDuDengJi, ShuiNiQiangDu, ShuiHueiBi, JiPei, MaxLiJing, PeiHeBi, ChiQi, ShuiJiaoBi, ShaLv, Capability)
VALUES (1, 'CHNT0001', 2, '混凝土 C20 二级配', 'HNT', 'm3', 'C20', '42.5', '0.55', '二', '40', '1:2.10:3.72', '28', '0.55', '36', ''),
  (1, 'CHNT0002', 2, '混凝土 C25 二级配', 'HNT', 'm3', 'C25', '42.5', '0.50', '二', '40', '1:1.86:3.56', '28', '0.50', '34', '')
GO
INSERT INTO GljAssortDetail (RationSort, AssortCode, DetailCode, Amount) VALUES
  (1, 'CHNT0001', 'C00001', 0.261), (1, 'CHNT0001', 'C00003', 0.50), (1, 'CHNT0001', 'C00004', 0.81), (1, 'CHNT0001', 'C110030', 0.15),
  (1, 'CHNT0002', 'C00001', 0.306), (1, 'CHNT0002', 'C00003', 0.46), (1, 'CHNT0002', 'C00004', 0.82), (1, 'CHNT0002', 'C110030', 0.15)
GO
INSERT INTO GljAssortChange (ChangeWayID, RationSort, WayName, isSelect) VALUES (1, 1, '二级配改三级配', 0)
GO
INSERT INTO GljAssortChangeDetail (ChangeWayID, GljCode, ChangeCode, Number) VALUES (1, 'C00001', '*', 0.9)
GO
INSERT INTO GljFetchFeeSort (RationSort, FeeSortID, FeeSort, CalFormula) VALUES
  (1, 1, '建筑工程', '直接费+间接费+利润+材料补差+税金'), (1, 2, '安装工程', '直接费+间接费+利润+材料补差+税金')
GO
INSERT INTO GljFetchFee (RationSort, FeeSortID, TreeCode, UserCode, Name, Unit, CalBase, Fee, IsShow) VALUES
  (1, 1, '0001', '1', '人工费', '', '{人工费}', 100, 1),
  (1, 1, '0002', '2', '材料费', '', '{材料费}', 100, 1),
  (1, 1, '0003', '3', '机械使用费', '', '{机械使用费}', 100, 1),
  (1, 1, '0004', '4', '基本直接费', '', '人工费+材料费+机械使用费', 100, 1),
  (1, 1, '0005', '5', '其他直接费', '%', '基本直接费', 2.5, 1),
  (1, 1, '0006', '6', '直接费', '', '基本直接费+其他直接费', 100, 1),
  (1, 1, '0007', '7', '间接费', '%', '直接费', 8.5, 1),
  (1, 1, '0008', '8', '利润', '%', '直接费+间接费', 7, 1),
  (1, 1, '0009', '9', '材料补差', '', '{价差}', 100, 1),
  (1, 1, '0010', '10', '税金', '%', '直接费+间接费+利润+材料补差', 3.28, 1),
  (1, 2, '0001', '1', '人工费', '', '{人工费}', 100, 1),
  (1, 2, '0002', '2', '材料费', '', '{材料费}', 100, 1),
  (1, 2, '0003', '3', '机械使用费', '', '{机械使用费}', 100, 1),
  (1, 2, '0004', '4', '基本直接费', '', '人工费+材料费+机械使用费', 100, 1),
  (1, 2, '0005', '5', '其他直接费', '%', '基本直接费', 2.5, 1),
  (1, 2, '0006', '6', '直接费', '', '基本直接费+其他直接费', 100, 1),
  (1, 2, '0007', '7', '间接费', '%', '直接费', 75, 1),
  (1, 2, '0008', '8', '利润', '%', '直接费+间接费', 7, 1),
  (1, 2, '0009', '9', '材料补差', '', '{价差}', 100, 1),
  (1, 2, '0010', '10', '税金', '%', '直接费+间接费+利润+材料补差', 3.28, 1)
GO
INSERT INTO RationChangeMain (MainID, RationSort, Name, Memo) VALUES (1, 1, '土类级别调整', '')
GO
INSERT INTO RationChangeRange (MainID, RationSort, RationCode1, RationCode2) VALUES (1, 1, '10001', '10002')
GO
INSERT INTO RationChangeWay (ChangeWayID, MainID, RationSort, WayName, Number, IsSelect) VALUES (1, 1, 1, 'Ⅲ类土', 1, 0)
GO
INSERT INTO RationChangeDetail (ChangeWayID, RationSort, GljCode, ChangeCode, Number) VALUES (1, 1, 'A0004', '*', 1.3)
GO
INSERT INTO PriceMaterialDFSparaDetail (FldEle_ID, FldEle_Para, FldEle_Unit, FldEle_Num, FldEle_Memo, FldEle_SPell, sort) VALUES
  (1, '基本电价', '元/kW·h', 0.55, '', 'JBDJ', 0), (2, '高压输电线路损耗率', '%', 5, '', 'SHL', 0), (3, '供电设施维修摊销费', '元/kW·h', 0.03, '', 'TXF', 0),
  (1, '水泵台时总出水量', 'm3', 1000, '', 'CSL', 2), (2, '能量利用系数', '', 0.8, '', 'XS', 2), (3, '供水损耗率', '%', 8, '', 'SHL', 2),
  (1, '空压机台时总供风量', 'm3', 432, '', 'GFL', 3), (2, '能量利用系数', '', 0.75, '', 'XS', 3), (3, '供风损耗率', '%', 10, '', 'SHL', 3)
GO
INSERT INTO FoundationRationSort (RationSort, SortIndex, Name, Memo) VALUES (2, 2, '水利建筑工程预算定额', '示例定额库，人工与机械替换为概算定额的')
GO
INSERT INTO GljManual (RationSort, GljCode, Name, Spell, Unit, Grade, Price) VALUES (2, 'B0001', '普工', 'PG', '工时', 4, 3.04)
GO
INSERT INTO GljMachineSort (TreeID, RationSort, TreeCode, Name) VALUES (5, 2, '0001', '土石方机械')
GO
INSERT INTO GljMachine (RationSort, GljCode, TreeID, Name, Spell, Unit, GGName, GGNumeric, OneTotol, ThreeTotol) VALUES
  (2, 'K1002', 5, '推土机', 'TTJ', '台时', '功率(kW)', 74, 19.0, 0)
GO
INSERT INTO FoundationRationChapter (TreeID, RationSort, TreeCode, Name, `Range`, Content) VALUES
  (6, 2, '0001', '第一章 土方工程', '20001', ''), (7, 2, '00010001', '砂石垫层', '20001', '推土机摊铺砂垫层;')
GO
INSERT INTO FoundationRation (RationSort, RationCode, TreeID, Name, Spell, Unit, NumberSort, Number) VALUES (2, '20001', 7, '砂垫层', 'SDC', '100m3', '', 1)
GO
INSERT INTO FoundationRationDetail (RationSort, RationCode, DetailCode, Unit, Amount, GljType) VALUES
  (2, '20001', 'B0001', '工时', 50, 1), (2, '20001', 'C00003', 'm3', 102, 2), (2, '20001', 'K1002', '台时', 2, 4)
GO
INSERT INTO GljReplace (OldRationSort, RationSort, GljCode, GljCodeNew, Number) VALUES (2, 1, 'B0001', 'A0004', 1.2)
GO
INSERT INTO GljMachine (RationSort, GljCode, TreeID, Name, Spell, Unit, GGName, GGNumeric, OneTotol, ThreeTotol) VALUES
  (1, 'J3002', 3, '自卸汽车', 'ZXQC', '台时', '载重量(t)', 12, 30.5, 1.2)
GO
INSERT INTO GljMachineDetail (RationSort, GljCode, DetailCode, Amount, Type) VALUES (1, 'J3002', 'A0003', 1.3, 2), (1, 'J3002', 'C00006', 14.0, 2)
GO
INSERT INTO GljMachineSort (TreeID, RationSort, TreeCode, Name) VALUES (6, 1, '0005', '台时费用')
GO
INSERT INTO GljMachine (RationSort, GljCode, TreeID, Name, Spell, Unit, GGName, GGNumeric, OneTotol, ThreeTotol) VALUES
  (1, 'J9001', 6, '一类费用', 'YLFY', '元', '', 0, 1, 0), (1, 'J9003', 6, '三类费用', 'SLFY', '元', '', 0, 0, 1)
GO
INSERT INTO GljMachineDetail (RationSort, GljCode, DetailCode, Amount, Type) VALUES
  (1, 'J1001', 'J9001', 35.6, 1), (1, 'J1002', 'J9001', 19.0, 1), (1, 'J2001', 'J9001', 3.29, 1), (1, 'J3001', 'J9001', 22.59, 1), (1, 'J3001', 'J9003', 1.2, 3),
  (1, 'J3002', 'J9001', 30.5, 1), (1, 'J3002', 'J9003', 1.2, 3), (1, 'J4001', 'J9001', 9.32, 1), (1, 'J4002', 'J9001', 1.35, 1), (1, 'J4003', 'J9001', 40.1, 1)
GO
INSERT INTO FoundationRationChapter (TreeID, RationSort, TreeCode, Name, `Range`, Content) VALUES
  (8, 1, '00010003', '挖掘机挖装土自卸汽车运输', '10003', '挖掘机挖装自卸汽车运输;')
GO
INSERT INTO FoundationRation (RationSort, RationCode, TreeID, Name, Spell, Unit, NumberSort, Number) VALUES
  (1, '10003', 8, '1m3挖掘机挖装土 自卸汽车运输1km', 'WJJWZT', '100m3', '', 1)
GO
INSERT INTO FoundationRationDetail (RationSort, RationCode, DetailCode, Unit, Amount, GljType, Team) VALUES
  (1, '10003', 'A0004', '工时', 7, 1, NULL), (1, '10003', 'J1001', '台时', 1, 4, NULL),
  (1, '10003', 'J3001', '台时', 9.5, 4, '自卸汽车'), (1, '10003', 'J3002', '台时', 6.5, 4, '自卸汽车')
GO
