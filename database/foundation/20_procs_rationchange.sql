CREATE PROCEDURE PR_Foundation_RationChange_SelectMain()
SELECT RationSort, MainID, Name, Memo FROM RationChangeMain ORDER BY MainID
GO
CREATE PROCEDURE PR_Foundation_RationChange_insertMain(p_RationSort int, INOUT p_mainid int, p_name varchar(200), p_memo varchar(500))
BEGIN
  INSERT INTO RationChangeMain (RationSort, Name, Memo) VALUES (p_RationSort, p_name, p_memo);
  SET p_mainid = LAST_INSERT_ID();
END
GO
CREATE PROCEDURE PR_Foundation_RationChange_updateMain(p_RationSort int, p_mainid int, p_name varchar(200), p_memo varchar(500))
UPDATE RationChangeMain SET RationSort = p_RationSort, Name = p_name, Memo = p_memo WHERE MainID = p_mainid
GO
CREATE PROCEDURE PR_Foundation_RationChange_DelecteMain(p_mainid int)
BEGIN
  DELETE FROM RationChangeDetail WHERE ChangeWayID IN (SELECT ChangeWayID FROM RationChangeWay WHERE MainID = p_mainid);
  DELETE FROM RationChangeWay WHERE MainID = p_mainid;
  DELETE FROM RationChangeRange WHERE MainID = p_mainid;
  DELETE FROM RationChangeMain WHERE MainID = p_mainid;
END
GO
CREATE PROCEDURE PR_Foundation_RationChange_SelectRange(p_mainid int)
SELECT ID, MainID, RationSort, RationCode1, RationCode2 FROM RationChangeRange WHERE MainID = p_mainid ORDER BY ID
GO
CREATE PROCEDURE PR_Foundation_RationChange_insertRange(p_RationSort int, INOUT p_id int, p_RationCode1 varchar(20), p_RationCode2 varchar(20), p_mainid int)
BEGIN
  INSERT INTO RationChangeRange (MainID, RationSort, RationCode1, RationCode2) VALUES (p_mainid, p_RationSort, p_RationCode1, p_RationCode2);
  SET p_id = LAST_INSERT_ID();
END
GO
CREATE PROCEDURE PR_Foundation_RationChange_UpdateRange(p_id int, p_RationCode1 varchar(200), p_RationCode2 varchar(500))
UPDATE RationChangeRange SET RationCode1 = p_RationCode1, RationCode2 = p_RationCode2 WHERE ID = p_id
GO
CREATE PROCEDURE PR_Foundation_RationChange_DeleteRange(p_id int)
DELETE FROM RationChangeRange WHERE ID = p_id
GO
CREATE PROCEDURE PR_Foundation_RationChange_SelectWay(p_mainid int)
SELECT ChangeWayID, MainID, RationSort, WayName, Number FROM RationChangeWay WHERE MainID = p_mainid ORDER BY ChangeWayID
GO
CREATE PROCEDURE PR_Foundation_RationChange_insertWay(p_RationSort int, INOUT p_changewayid int, p_wayname varchar(200), p_number decimal(18,0), p_mainid int)
BEGIN
  INSERT INTO RationChangeWay (MainID, RationSort, WayName, Number) VALUES (p_mainid, p_RationSort, p_wayname, p_number);
  SET p_changewayid = LAST_INSERT_ID();
END
GO
CREATE PROCEDURE PR_Foundation_RationChange_UpdateWay(p_changewayid int, p_wayname varchar(200), p_number decimal(18,0))
UPDATE RationChangeWay SET WayName = p_wayname, Number = p_number WHERE ChangeWayID = p_changewayid
GO
CREATE PROCEDURE PR_Foundation_RationChange_deleteWay(p_changewayid int)
BEGIN
  DELETE FROM RationChangeDetail WHERE ChangeWayID = p_changewayid;
  DELETE FROM RationChangeWay WHERE ChangeWayID = p_changewayid;
END
GO
CREATE PROCEDURE PR_Foundation_RationChange_Selectdetail(p_changewayid int)
SELECT ID, RationSort, ChangeWayID, GljCode, ChangeCode, Number FROM RationChangeDetail WHERE ChangeWayID = p_changewayid ORDER BY ID
GO
CREATE PROCEDURE PR_Foundation_RationChange_Selectinsert(p_RationSort int, INOUT p_id int, p_gljcode varchar(200), p_ChangeCode varchar(50), p_number float, p_ChangeWayID int)
BEGIN
  INSERT INTO RationChangeDetail (ChangeWayID, RationSort, GljCode, ChangeCode, Number) VALUES (p_ChangeWayID, p_RationSort, p_gljcode, p_ChangeCode, p_number);
  SET p_id = LAST_INSERT_ID();
END
GO
CREATE PROCEDURE PR_Foundation_RationChange_Selectupdate(p_id int, p_gljcode varchar(200), p_ChangeCode varchar(50), p_number float)
UPDATE RationChangeDetail SET GljCode = p_gljcode, ChangeCode = p_ChangeCode, Number = p_number WHERE ID = p_id
GO
CREATE PROCEDURE PR_Foundation_RationChange_Selectdelete(p_id int)
DELETE FROM RationChangeDetail WHERE ID = p_id
GO
