CREATE VIEW GS_Glj AS
SELECT GljCode, Name, Unit, Price, LimitPrice, 1 AS GljSort FROM PriceManual
UNION ALL SELECT GljCode, Name, Unit, Price, LimitPrice, 2 FROM PriceMaterial
UNION ALL SELECT GljCode, Name, Unit, Price, PriceLimit, 4 FROM PriceMachine
UNION ALL SELECT AssortCode, Name, Unit, Price, LimitPrice, 256 FROM PriceAssort
UNION ALL SELECT PriceCode, Name, Unit, Price / FUN_GetUnitPreNum(Unit), Price / FUN_GetUnitPreNum(Unit), 16 FROM ProjPrice WHERE PriceSort = 4
GO
