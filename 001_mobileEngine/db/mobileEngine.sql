-- Main database schema of the mobile engine: the mb_* tables and the stored procedures the engine (and the
-- integrator's mb_GetPanics) call on it. Loaded by the SQL Server stand-in at start; also valid on SQL Server.

CREATE TABLE mb_deviceNumber (
  devCellID int IDENTITY(1,1) PRIMARY KEY,
  deviceID varchar(200) NOT NULL,
  clientID int,
  IPaddress varchar(50),
  version varchar(50),
  IMEI varchar(50),
  modifyDate datetime,
  captureDate datetime,
  status varchar(20),
  done int DEFAULT (0),
  userID varchar(200),
  areaID varchar(50),
  vehicleID varchar(50))
GO
CREATE TABLE mb_loginTable (
  logID int IDENTITY(1,1) PRIMARY KEY,
  deviceID varchar(200) NOT NULL,
  userID varchar(200) NOT NULL,
  clientID int,
  areaID varchar(50),
  vehicleID varchar(50),
  status varchar(20),
  loginTime datetime,
  logoutTime datetime,
  done int DEFAULT (0))
GO
-- fileResponseReport reads the client code by ordinal 3 (SELECT *), so column order matters here
CREATE TABLE mb_Responses (
  responseID int IDENTITY(1,1) PRIMARY KEY,
  listenerID varchar(50),
  deviceID varchar(200),
  clientCode int,
  userID varchar(200),
  alarmType varchar(200) NOT NULL DEFAULT (''),
  areaCode varchar(50),
  controlMessage varchar(max) NOT NULL DEFAULT (''),
  addressInfo varchar(max) NOT NULL DEFAULT (''),
  siteInfo varchar(max) NOT NULL DEFAULT (''),
  passwordOptions varchar(max) NOT NULL DEFAULT (''),
  keyHolders varchar(max) NOT NULL DEFAULT (''),
  password varchar(200) NOT NULL DEFAULT (''),
  barcode varchar(100),
  status varchar(30) NOT NULL DEFAULT ('requested'),
  done int DEFAULT (0),
  requestTime datetime,
  transmitTime datetime,
  receivedTime datetime,
  startTime datetime,
  arriveTime datetime,
  arriveLat varchar(50),
  arriveLong varchar(50),
  endTime datetime,
  latitude varchar(50),
  longitude varchar(50),
  report varchar(max),
  retry int DEFAULT (0),
  showPassword varchar(20))
GO
CREATE TABLE mb_ResponsesFindU (
  responseID int IDENTITY(1,1) PRIMARY KEY,
  listenerID varchar(50),
  deviceID varchar(200),
  clientCode int,
  userID varchar(200),
  alarmType varchar(200) NOT NULL DEFAULT (''),
  areaCode varchar(50),
  controlMessage varchar(max) NOT NULL DEFAULT (''),
  addressInfo varchar(max) NOT NULL DEFAULT (''),
  siteInfo varchar(max) NOT NULL DEFAULT (''),
  passwordOptions varchar(max) NOT NULL DEFAULT (''),
  keyHolders varchar(max) NOT NULL DEFAULT (''),
  password varchar(200) NOT NULL DEFAULT (''),
  barcode varchar(100),
  status varchar(30) NOT NULL DEFAULT ('requested'),
  done int DEFAULT (0),
  requestTime datetime,
  transmitTime datetime,
  receivedTime datetime,
  startTime datetime,
  arriveTime datetime,
  arriveLat varchar(50),
  arriveLong varchar(50),
  endTime datetime,
  latitude varchar(50),
  longitude varchar(50),
  report varchar(max),
  retry int DEFAULT (0))
GO
CREATE TABLE mb_deviceExceptions (
  exceptionID int IDENTITY(1,1) PRIMARY KEY,
  status varchar(30),
  responseID int,
  deviceID varchar(200),
  OBNumber varchar(50),
  eventTime datetime,
  latitude varchar(50),
  longitude varchar(50),
  done int DEFAULT (0))
GO
CREATE TABLE mb_Panic (
  panicID int IDENTITY(1,1) PRIMARY KEY,
  userID varchar(200) NOT NULL DEFAULT (''),
  deviceID varchar(200) NOT NULL DEFAULT (''),
  vehicleID varchar(50) NOT NULL DEFAULT (''),
  areaID varchar(50) NOT NULL DEFAULT (''),
  address varchar(max),
  latitude varchar(50) NOT NULL DEFAULT (''),
  longitude varchar(50) NOT NULL DEFAULT (''),
  logDate datetime,
  done int DEFAULT (0))
GO
CREATE TABLE mb_Breaks (
  breakID int IDENTITY(1,1) PRIMARY KEY,
  vehicleID varchar(50),
  userID varchar(200),
  areaID varchar(50),
  deviceID varchar(200),
  status varchar(20),
  requestDate datetime,
  startTime datetime,
  endTime datetime,
  authorisedEnd datetime,
  reason varchar(max),
  timeLimit decimal(9,2),
  done int DEFAULT (0),
  retry int DEFAULT (0))
GO
CREATE TABLE mb_CallMe (
  callMeID int IDENTITY(1,1) PRIMARY KEY,
  deviceID varchar(200),
  requestDate datetime,
  done int DEFAULT (0),
  userID varchar(200),
  vehicleID varchar(50),
  areaID varchar(50))
GO
CREATE TABLE mb_tcpConnections (
  connID int IDENTITY(1,1) PRIMARY KEY,
  deviceID varchar(200),
  lastConn datetime,
  latitude varchar(50) NOT NULL DEFAULT (''),
  longitude varchar(50) NOT NULL DEFAULT (''),
  done int DEFAULT (0))
GO
CREATE TABLE mb_tcpErrors (
  tcpErrorID int IDENTITY(1,1) PRIMARY KEY,
  commType varchar(50),
  tableID int,
  errorMsg varchar(max),
  done int,
  errDate datetime)
GO
CREATE TABLE mb_Messaging (
  msgID int IDENTITY(1,1) PRIMARY KEY,
  fromUserID varchar(200),
  vehicleID varchar(50),
  parentID varchar(50),
  deviceID varchar(200),
  message varchar(max),
  areaID varchar(50),
  sendDate datetime,
  done int DEFAULT (0),
  destination int,
  clientID int,
  discreet bit,
  OBNumber varchar(50))
GO
CREATE TABLE mb_vehicleReports (
  vehicleCheckID int IDENTITY(1,1) PRIMARY KEY,
  vehicleReport varchar(max),
  reportDate datetime,
  clientID int,
  deviceID varchar(200),
  done int DEFAULT (0))
GO
CREATE TABLE mb_ActivityAudit (
  auditID int IDENTITY(1,1) PRIMARY KEY,
  userID varchar(200),
  deviceID varchar(200),
  vehicleID varchar(50),
  activityID int,
  activityValue varchar(255),
  activityDate datetime,
  clientID int,
  tableID int,
  done int)
GO
CREATE TABLE mb_Activity (
  activityID int NOT NULL,
  activityName varchar(200) NOT NULL,
  parentID int NOT NULL DEFAULT (0),
  deviceControl int DEFAULT (0))
GO
CREATE TABLE mb_JobActivity (
  jobID int NOT NULL,
  activityID int NOT NULL,
  activitySequence int,
  iterative int)
GO
CREATE TABLE mb_jobDefinition (
  jobID int NOT NULL,
  jobName varchar(200) NOT NULL,
  UserType varchar(50),
  UserGrade varchar(50))
GO
CREATE TABLE mb_Controls (
  controlID int NOT NULL,
  controlType varchar(50),
  controlName varchar(100),
  controlColor varchar(50),
  controlFont varchar(100),
  controlImage varchar(max),
  defaultX int,
  defaultY int,
  width int,
  height int,
  controlValue varchar(max),
  returnFunction varchar(100),
  returnVal varchar(100),
  returnType varchar(50))
GO
CREATE TABLE mb_ActivityControls (
  activityID int NOT NULL,
  controlID int NOT NULL,
  ActionSequence int)
GO
CREATE TABLE mb_Users (
  userID int IDENTITY(1,1) PRIMARY KEY,
  username varchar(200) NOT NULL,
  password varchar(200),
  clientID int,
  userCategoryID int,
  jobID int,
  firstName varchar(100),
  surname varchar(100),
  langID int,
  email varchar(200),
  enabled bit)
GO
CREATE TABLE mb_Clients (
  clientID int NOT NULL,
  LsnConnString varchar(1000),
  languageID int NOT NULL DEFAULT (1))
GO
CREATE TABLE mb_MobileManagement (
  clientID int NOT NULL,
  NoOfLoginAttempts int)
GO
CREATE TABLE mb_userControl (
  userCategoryID int NOT NULL,
  userCategory varchar(100) NOT NULL)
GO
CREATE TABLE mb_userControlMatrix (
  userCategoryID int NOT NULL,
  activityID int NOT NULL)
GO
CREATE TABLE mb_Reports (
  reportID int NOT NULL,
  reportCode varchar(20),
  reportText varchar(500) NOT NULL,
  ClientID int,
  reportCategory int)
GO
CREATE TABLE mb_LanguageEntries (
  stringID int NOT NULL,
  langID int NOT NULL,
  value nvarchar(1000) NOT NULL)
GO
CREATE TABLE mb_Languages (
  languageID int NOT NULL,
  languageName nvarchar(100) NOT NULL)
GO
-- no column named done: checkForUpdates joins this table with mb_deviceUpdate and names done unqualified
CREATE TABLE mb_Updates (
  updateID int IDENTITY(1,1) PRIMARY KEY,
  updateType varchar(20),
  updateFile varchar(max),
  updateFileName varchar(260),
  keyName varchar(200),
  keyValue varchar(max),
  restart int,
  stringLength int)
GO
CREATE TABLE mb_deviceUpdate (
  devUpdtID int IDENTITY(1,1) PRIMARY KEY,
  updateID int NOT NULL,
  deviceID varchar(200) NOT NULL,
  done int DEFAULT (0),
  accessDate datetime,
  downloadStringLength int)
GO
CREATE TABLE mb_resourceFiles (
  resFileID int IDENTITY(1,1) PRIMARY KEY,
  resFileName varchar(260))
GO
CREATE TABLE mb_resourceFileEntries (
  resID int IDENTITY(1,1) PRIMARY KEY,
  resFileID int,
  resName varchar(200),
  resData varchar(max))
GO
CREATE TABLE mb_resourceFileFUMap (
  responseID int,
  OBNumber varchar(50),
  MapData varchar(max),
  RefreshDate datetime,
  done int DEFAULT (0))
GO
CREATE TABLE mb_UserProfile (
  responseID int,
  deviceID varchar(200),
  OBnumber varchar(50),
  Age varchar(20),
  Gender varchar(100),
  Height varchar(100),
  HairColour varchar(100),
  EyeColour varchar(100),
  Build varchar(100),
  Ethnicity varchar(100),
  Nationality varchar(100),
  Language varchar(100),
  VehicleRegistration varchar(100),
  VehicleMake varchar(100),
  VehicleBodyType varchar(100),
  VehicleColour varchar(100),
  MedicalInstructions varchar(max),
  MedicalSymptoms varchar(max),
  Picture varchar(max),
  done int DEFAULT (0))
GO
CREATE TABLE mb_Documents (
  docID int IDENTITY(1,1) PRIMARY KEY,
  clientID int,
  userID varchar(200),
  docDate datetime,
  docData varchar(max),
  docReference varchar(500),
  docNotes varchar(max),
  docExtension varchar(20),
  imageName varchar(200))
GO
CREATE TABLE mb_Tasks (
  taskID int IDENTITY(1,1) PRIMARY KEY,
  taskType varchar(50),
  tableID int,
  taskDate datetime,
  taskComplete int,
  completeDate datetime)
GO
CREATE TABLE mb_mailTemplates (
  mailID int NOT NULL,
  subject varchar(500) NOT NULL,
  body varchar(max) NOT NULL)
GO
CREATE TABLE mb_Emails (
  userID varchar(200),
  clientID int,
  emailAddress varchar(200) NOT NULL)
GO
CREATE TABLE mb_Appointments (
  apptID int IDENTITY(1,1) PRIMARY KEY,
  userID int,
  deviceID varchar(200),
  apptDate datetime,
  address varchar(max),
  faultType varchar(200),
  jobID int,
  notes varchar(max),
  latitude varchar(50),
  longitude varchar(50),
  barcode varchar(100),
  status varchar(20),
  done int DEFAULT (0),
  custCode varchar(50))
GO
CREATE TABLE mb_testSignal (
  testSignalID int IDENTITY(1,1) PRIMARY KEY,
  deviceID varchar(200),
  notifyID int,
  notifyType varchar(50),
  jobLink int,
  OBnumber varchar(50),
  signalTime varchar(50),
  alarmType varchar(200),
  zone varchar(50),
  zoneDesc varchar(200),
  actualInfo varchar(max),
  rawData varchar(max),
  decoder varchar(100),
  transmitter varchar(100),
  done int DEFAULT (0))
GO
CREATE TABLE mb_ErrorLog (
  errLogID int IDENTITY(1,1) PRIMARY KEY,
  errID int,
  errMessage varchar(max),
  errInnerException varchar(max),
  errStackTrace varchar(max),
  errDate datetime,
  userID varchar(200),
  mobileID varchar(200),
  errCommsServer int,
  extraInfo nvarchar(max))
GO
CREATE TABLE mb_ClientUsers (
  userID varchar(200),
  userPassword varchar(200),
  userType varchar(50),
  userGrade varchar(50),
  userNo int,
  Enabled varchar(10),
  clientID int,
  Updated varchar(1))
GO
CREATE TABLE mb_ClientVehicleAreas (
  division varchar(30),
  subDivision varchar(30),
  mainArea varchar(30),
  subArea varchar(30),
  vehicleCode varchar(10),
  vehicleId int,
  RegNo varchar(20),
  clientID int,
  Updated varchar(1))
GO
-- event log of despatches (USP_AD_AddLHEventLog_1) and of messages for the listener (mb_LogMessageToLSN)
CREATE TABLE mb_EventLog (
  eventID int IDENTITY(1,1) PRIMARY KEY,
  linkID varchar(50),
  eventCode varchar(20),
  eventResult varchar(50),
  deviceID varchar(200),
  eventDate datetime)
GO
-- client 1 (the integrator's clientID) and its listener database, which getListenerInstance hands to login
INSERT INTO mb_Clients (clientID, LsnConnString, languageID) VALUES (1, 'Server=127.0.0.1,14330;Database=Listener;User ID=sa;Password=standin;', 1)
GO

CREATE PROCEDURE getListenerInstance @deviceID varchar(200), @languageID int OUTPUT, @clientID int OUTPUT, @connStr varchar(max) OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  SET @clientID = NULL
  SET @connStr = NULL
  SELECT @clientID = clientID FROM mb_deviceNumber WHERE deviceID = @deviceID
  SELECT @languageID = languageID, @connStr = LsnConnString FROM mb_Clients WHERE clientID = @clientID
END
GO
CREATE PROCEDURE mb_LogError @errID int, @errMessage varchar(max) = NULL, @errInnerException varchar(max) = NULL, @errStackTrace varchar(max) = NULL, @errCommsServer int = 0, @extraInfo nvarchar(max) = NULL
AS
BEGIN
  SET NOCOUNT ON
  INSERT INTO mb_ErrorLog (errID, errMessage, errInnerException, errStackTrace, errCommsServer, extraInfo, errDate)
  VALUES (@errID, @errMessage, @errInnerException, @errStackTrace, @errCommsServer, @extraInfo, getDate())
END
GO
CREATE PROCEDURE mb_LogDeviceError @deviceID nvarchar(200), @userID nvarchar(200), @errMessage nvarchar(max), @inner nvarchar(max), @stack nvarchar(max), @errID int
AS
BEGIN
  SET NOCOUNT ON
  INSERT INTO mb_ErrorLog (errID, errMessage, errInnerException, errStackTrace, errDate, userID, mobileID)
  VALUES (@errID, @errMessage, @inner, @stack, getDate(), @userID, @deviceID)
END
GO
CREATE PROCEDURE mb_LogIn @deviceID nvarchar(200), @userID nvarchar(200), @clientID int
AS
BEGIN
  SET NOCOUNT ON
  UPDATE mb_loginTable SET status = 'Closed', logoutTime = getDate(), done = 0 WHERE deviceID = @deviceID AND logoutTime IS NULL
  INSERT INTO mb_loginTable (deviceID, userID, clientID, loginTime, status, done) VALUES (@deviceID, @userID, @clientID, getDate(), 'Login', 0)
  SELECT CAST(scope_identity() AS int)
END
GO
CREATE PROCEDURE mb_GetDivision @deviceID nvarchar(200), @division nvarchar(30) OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  DECLARE @clientID int
  DECLARE @areaID varchar(50)
  SET @division = ''
  SELECT @clientID = clientID, @areaID = areaID FROM mb_deviceNumber WHERE deviceID = @deviceID
  SELECT @division = ISNULL(division, '') FROM mb_ClientVehicleAreas WHERE clientID = @clientID AND (mainArea = @areaID OR subArea = @areaID)
END
GO
CREATE PROCEDURE mb_ListDevice_New @deviceID nvarchar(200), @cmdType nvarchar(50), @latitude nvarchar(50), @longitude nvarchar(50)
AS
BEGIN
  SET NOCOUNT ON
  IF NOT EXISTS (SELECT connID FROM mb_tcpConnections WHERE deviceID = @deviceID)
    INSERT INTO mb_tcpConnections (deviceID, lastConn, latitude, longitude, done) VALUES (@deviceID, getDate(), ISNULL(@latitude, ''), ISNULL(@longitude, ''), 0)
  UPDATE mb_tcpConnections SET lastConn = getDate(), done = 0 WHERE deviceID = @deviceID
  -- getDeviceUpdate reports "0","0": keep the last real position
  IF @latitude <> '0'
    UPDATE mb_tcpConnections SET latitude = @latitude, longitude = ISNULL(@longitude, '') WHERE deviceID = @deviceID
END
GO
CREATE PROCEDURE mb_GetResponseMsgCluster @responseID int, @outString nvarchar(max) OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  DECLARE @clientID int
  DECLARE @main varchar(max) = ''
  DECLARE @second varchar(max) = ''
  DECLARE @panic varchar(max) = ''
  SET @outString = ''
  SELECT @clientID = clientCode FROM mb_Responses WHERE responseID = @responseID
  SELECT @main = @main + CAST(reportID AS varchar(20)) + ',' + reportText + ';' FROM mb_Reports WHERE reportCategory = 1 AND ClientID = @clientID
  SELECT @second = @second + CAST(reportID AS varchar(20)) + ',' + reportText + ';' FROM mb_Reports WHERE reportCategory = 2 AND ClientID = @clientID
  SELECT @panic = @panic + CAST(reportID AS varchar(20)) + ',' + reportText + ';' FROM mb_Reports WHERE reportCategory = 3 AND ClientID = @clientID
  -- cmd 4 = mobile.Command.Response
  SELECT @outString = '<msg><dvc>' + ISNULL(deviceID, '') + '</dvc><cmd>4</cmd><content>' + CAST(responseID AS varchar(20)) + '|' + controlMessage
    + '|CLIENT: ' + controlMessage + '; ADDRESS: ' + addressInfo + '|' + siteInfo + '|' + passwordOptions + '|' + keyHolders + '|' + alarmType
    + '|' + @main + '|' + @second + '|' + password + '|' + @panic + '</content></msg>'
    FROM mb_Responses WHERE responseID = @responseID
END
GO
CREATE PROCEDURE mb_GetDeviceUpdate @deviceID nvarchar(200)
AS
BEGIN
  SET NOCOUNT ON
  DECLARE @clientID int
  DECLARE @main varchar(max) = ''
  DECLARE @second varchar(max) = ''
  DECLARE @panic varchar(max) = ''
  SELECT @clientID = clientID FROM mb_deviceNumber WHERE deviceID = @deviceID
  SELECT @main = @main + CAST(reportID AS varchar(20)) + ',' + reportText + ';' FROM mb_Reports WHERE reportCategory = 1 AND ClientID = @clientID
  SELECT @second = @second + CAST(reportID AS varchar(20)) + ',' + reportText + ';' FROM mb_Reports WHERE reportCategory = 2 AND ClientID = @clientID
  SELECT @panic = @panic + CAST(reportID AS varchar(20)) + ',' + reportText + ';' FROM mb_Reports WHERE reportCategory = 3 AND ClientID = @clientID
  SELECT '<msg><dvc>' + deviceID + '</dvc><cmd>4</cmd><content>' + CAST(responseID AS varchar(20)) + '|' + controlMessage
    + '|CLIENT: ' + controlMessage + '; ADDRESS: ' + addressInfo + '|' + siteInfo + '|' + passwordOptions + '|' + keyHolders + '|' + alarmType
    + '|' + @main + '|' + @second + '|' + password + '|' + @panic + '</content></msg>' AS msg
    FROM mb_Responses WHERE deviceID = @deviceID AND (status = 'requested' OR status = 'transmitted') AND (done = 0 OR done = 4 OR done = -1)
    AND requestTime > DATEADD(SECOND, -360, getDate())
  UPDATE mb_Responses SET transmitTime = getDate(), done = 0, status = 'transmitted'
    WHERE deviceID = @deviceID AND (status = 'requested' OR status = 'transmitted') AND (done = 0 OR done = 4 OR done = -1)
    AND requestTime > DATEADD(SECOND, -360, getDate())
END
GO
CREATE PROCEDURE USP_AD_AddLHEventLog_1 @LinkId nvarchar(50), @EventCode nvarchar(20), @EventResult nvarchar(50), @DeviceID nvarchar(200)
AS
BEGIN
  SET NOCOUNT ON
  INSERT INTO mb_EventLog (linkID, eventCode, eventResult, deviceID, eventDate) VALUES (@LinkId, @EventCode, @EventResult, @DeviceID, getDate())
END
GO
CREATE PROCEDURE mb_LogMessageToLSN @ResponseID nvarchar(50), @DeviceID nvarchar(200), @Action nvarchar(50)
AS
BEGIN
  SET NOCOUNT ON
  INSERT INTO mb_EventLog (linkID, eventCode, eventResult, deviceID, eventDate) VALUES (@ResponseID, 'LSN', @Action, @DeviceID, getDate())
END
GO
CREATE PROCEDURE mb_LogOut @deviceID nvarchar(200)
AS
BEGIN
  SET NOCOUNT ON
  UPDATE mb_loginTable SET status = 'Closed', logoutTime = getDate(), done = 0 WHERE deviceID = @deviceID AND logoutTime IS NULL
  UPDATE mb_deviceNumber SET status = 'Closed', done = 0 WHERE deviceID = @deviceID
END
GO
CREATE PROCEDURE mb_CancelPanic @deviceID nvarchar(200)
AS
BEGIN
  SET NOCOUNT ON
  UPDATE mb_Panic SET done = 2 WHERE panicID = (SELECT TOP 1 panicID FROM mb_Panic WHERE deviceID = @deviceID ORDER BY panicID DESC)
  UPDATE mb_deviceNumber SET status = 'Open' WHERE deviceID = @deviceID
END
GO
CREATE PROCEDURE mb_SendPanic @deviceID nvarchar(200), @userID nvarchar(200), @vehicleID nvarchar(50), @areaID nvarchar(50), @address nvarchar(max), @latitude nvarchar(50), @longitude nvarchar(50), @panicID int OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  INSERT INTO mb_Panic (userID, deviceID, vehicleID, areaID, address, latitude, longitude, logDate, done)
  VALUES (ISNULL(@userID, ''), ISNULL(@deviceID, ''), ISNULL(@vehicleID, ''), ISNULL(@areaID, ''), @address, ISNULL(@latitude, ''), ISNULL(@longitude, ''), getDate(), 0)
  SET @panicID = scope_identity()
  UPDATE mb_deviceNumber SET status = 'Panic' WHERE deviceID = @deviceID
END
GO
CREATE PROCEDURE mb_UpdatePanicStatus @panicID int, @status nvarchar(20), @latitude nvarchar(50), @longitude nvarchar(50)
AS
BEGIN
  SET NOCOUNT ON
  UPDATE mb_Panic SET latitude = ISNULL(@latitude, ''), longitude = ISNULL(@longitude, ''), logDate = getDate(), done = 0
    WHERE panicID = @panicID AND done <> 2 AND done <> 3 AND done <> -1
END
GO
CREATE PROCEDURE mb_logResponseCall @clientCode nvarchar(20), @listenerID nvarchar(50), @deviceID nvarchar(200), @alarmType nvarchar(200), @controlMsg nvarchar(max),
  @addressInfo nvarchar(max), @siteInfo nvarchar(max), @barcode nvarchar(100), @latitude nvarchar(50), @longitude nvarchar(50), @password nvarchar(200),
  @passwordOptions nvarchar(max), @keyHolders nvarchar(max), @responseID int OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  DECLARE @userID varchar(200)
  DECLARE @areaID varchar(50)
  SET @responseID = -1
  SELECT @userID = userID, @areaID = areaID FROM mb_loginTable WHERE deviceID = @deviceID AND logoutTime IS NULL AND (status = 'Open' OR status = 'response')
  IF @userID IS NULL RETURN
  INSERT INTO mb_Responses (listenerID, deviceID, clientCode, userID, alarmType, areaCode, controlMessage, addressInfo, siteInfo, passwordOptions, keyHolders, password, barcode, status, done, requestTime, latitude, longitude, retry)
  VALUES (@listenerID, @deviceID, CAST(@clientCode AS int), @userID, ISNULL(@alarmType, ''), @areaID, ISNULL(@controlMsg, ''), ISNULL(@addressInfo, ''), ISNULL(@siteInfo, ''),
    ISNULL(@passwordOptions, ''), ISNULL(@keyHolders, ''), ISNULL(@password, ''), @barcode, 'requested', 0, getDate(), @latitude, @longitude, 0)
  SET @responseID = scope_identity()
  UPDATE mb_loginTable SET status = 'response' WHERE deviceID = @deviceID AND logoutTime IS NULL AND status = 'Open'
END
GO
CREATE PROCEDURE mb_logResponseCallFindU @clientCode nvarchar(20), @listenerID nvarchar(50), @deviceID nvarchar(200), @alarmType nvarchar(200), @controlMsg nvarchar(max),
  @addressInfo nvarchar(max), @siteInfo nvarchar(max), @barcode nvarchar(100), @latitude nvarchar(50), @longitude nvarchar(50), @password nvarchar(200),
  @passwordOptions nvarchar(max), @keyHolders nvarchar(max), @responseID int OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  DECLARE @userID varchar(200)
  DECLARE @areaID varchar(50)
  SET @responseID = -1
  SELECT @userID = userID, @areaID = areaID FROM mb_loginTable WHERE deviceID = @deviceID AND logoutTime IS NULL AND (status = 'Open' OR status = 'response')
  IF @userID IS NULL RETURN
  INSERT INTO mb_ResponsesFindU (listenerID, deviceID, clientCode, userID, alarmType, areaCode, controlMessage, addressInfo, siteInfo, passwordOptions, keyHolders, password, barcode, status, done, requestTime, latitude, longitude, retry)
  VALUES (@listenerID, @deviceID, CAST(@clientCode AS int), @userID, ISNULL(@alarmType, ''), @areaID, ISNULL(@controlMsg, ''), ISNULL(@addressInfo, ''), ISNULL(@siteInfo, ''),
    ISNULL(@passwordOptions, ''), ISNULL(@keyHolders, ''), ISNULL(@password, ''), @barcode, 'requested', 0, getDate(), @latitude, @longitude, 0)
  SET @responseID = scope_identity()
  UPDATE mb_loginTable SET status = 'response' WHERE deviceID = @deviceID AND logoutTime IS NULL AND status = 'Open'
END
GO
CREATE PROCEDURE mb_logResponseCall_New @listenerID nvarchar(50), @deviceID nvarchar(200), @alarmType nvarchar(200), @controlMsg nvarchar(max),
  @addressInfo nvarchar(max), @siteInfo nvarchar(max), @barcode nvarchar(100), @latitude nvarchar(50), @longitude nvarchar(50), @password nvarchar(200),
  @passwordOptions nvarchar(max), @keyHolders nvarchar(max), @responseID int OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  DECLARE @userID varchar(200)
  DECLARE @areaID varchar(50)
  DECLARE @clientID int
  SET @responseID = -1
  SELECT @userID = userID, @areaID = areaID, @clientID = clientID FROM mb_loginTable WHERE deviceID = @deviceID AND logoutTime IS NULL AND (status = 'Open' OR status = 'response')
  IF @userID IS NULL RETURN
  INSERT INTO mb_Responses (listenerID, deviceID, clientCode, userID, alarmType, areaCode, controlMessage, addressInfo, siteInfo, passwordOptions, keyHolders, password, barcode, status, done, requestTime, latitude, longitude, retry)
  VALUES (@listenerID, @deviceID, @clientID, @userID, ISNULL(@alarmType, ''), @areaID, ISNULL(@controlMsg, ''), ISNULL(@addressInfo, ''), ISNULL(@siteInfo, ''),
    ISNULL(@passwordOptions, ''), ISNULL(@keyHolders, ''), ISNULL(@password, ''), @barcode, 'requested', 0, getDate(), @latitude, @longitude, 0)
  SET @responseID = scope_identity()
  UPDATE mb_loginTable SET status = 'response' WHERE deviceID = @deviceID AND logoutTime IS NULL AND status = 'Open'
END
GO
CREATE PROCEDURE mb_logResponseCall_NewFindU @listenerID nvarchar(50), @deviceID nvarchar(200), @alarmType nvarchar(200), @controlMsg nvarchar(max),
  @addressInfo nvarchar(max), @siteInfo nvarchar(max), @barcode nvarchar(100), @latitude nvarchar(50), @longitude nvarchar(50), @password nvarchar(200),
  @passwordOptions nvarchar(max), @keyHolders nvarchar(max), @responseID int OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  DECLARE @userID varchar(200)
  DECLARE @areaID varchar(50)
  DECLARE @clientID int
  SET @responseID = -1
  SELECT @userID = userID, @areaID = areaID, @clientID = clientID FROM mb_loginTable WHERE deviceID = @deviceID AND logoutTime IS NULL AND (status = 'Open' OR status = 'response')
  IF @userID IS NULL RETURN
  INSERT INTO mb_ResponsesFindU (listenerID, deviceID, clientCode, userID, alarmType, areaCode, controlMessage, addressInfo, siteInfo, passwordOptions, keyHolders, password, barcode, status, done, requestTime, latitude, longitude, retry)
  VALUES (@listenerID, @deviceID, @clientID, @userID, ISNULL(@alarmType, ''), @areaID, ISNULL(@controlMsg, ''), ISNULL(@addressInfo, ''), ISNULL(@siteInfo, ''),
    ISNULL(@passwordOptions, ''), ISNULL(@keyHolders, ''), ISNULL(@password, ''), @barcode, 'requested', 0, getDate(), @latitude, @longitude, 0)
  SET @responseID = scope_identity()
  UPDATE mb_loginTable SET status = 'response' WHERE deviceID = @deviceID AND logoutTime IS NULL AND status = 'Open'
END
GO
CREATE PROCEDURE mb_logResponseCall_Password @listenerID nvarchar(50), @deviceID nvarchar(200), @alarmType nvarchar(200), @controlMsg nvarchar(max),
  @addressInfo nvarchar(max), @siteInfo nvarchar(max), @barcode nvarchar(100), @latitude nvarchar(50), @longitude nvarchar(50), @password nvarchar(200),
  @passwordOptions nvarchar(max), @keyHolders nvarchar(max), @showpassword nvarchar(20), @responseID int OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  DECLARE @userID varchar(200)
  DECLARE @areaID varchar(50)
  DECLARE @clientID int
  SET @responseID = -1
  SELECT @userID = userID, @areaID = areaID, @clientID = clientID FROM mb_loginTable WHERE deviceID = @deviceID AND logoutTime IS NULL AND (status = 'Open' OR status = 'response')
  IF @userID IS NULL RETURN
  INSERT INTO mb_Responses (listenerID, deviceID, clientCode, userID, alarmType, areaCode, controlMessage, addressInfo, siteInfo, passwordOptions, keyHolders, password, showPassword, barcode, status, done, requestTime, latitude, longitude, retry)
  VALUES (@listenerID, @deviceID, @clientID, @userID, ISNULL(@alarmType, ''), @areaID, ISNULL(@controlMsg, ''), ISNULL(@addressInfo, ''), ISNULL(@siteInfo, ''),
    ISNULL(@passwordOptions, ''), ISNULL(@keyHolders, ''), ISNULL(@password, ''), @showpassword, @barcode, 'requested', 0, getDate(), @latitude, @longitude, 0)
  SET @responseID = scope_identity()
  UPDATE mb_loginTable SET status = 'response' WHERE deviceID = @deviceID AND logoutTime IS NULL AND status = 'Open'
END
GO
CREATE PROCEDURE mb_logArrival @responseID int, @arriveLat nvarchar(50), @arriveLong nvarchar(50), @retStr nvarchar(max) OUTPUT, @retInt int OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  SET @retInt = -1
  SET @retStr = 'The response was not found'
  IF NOT EXISTS (SELECT responseID FROM mb_Responses WHERE responseID = @responseID) RETURN
  UPDATE mb_Responses SET status = 'On client premises', arriveTime = getDate(), arriveLat = @arriveLat, arriveLong = @arriveLong, done = 0 WHERE responseID = @responseID
  SET @retInt = 0
  SET @retStr = 'Arrival logged successfully'
END
GO
CREATE PROCEDURE mb_logArrivalFindU @responseID int, @arriveLat nvarchar(50), @arriveLong nvarchar(50), @retStr nvarchar(max) OUTPUT, @retInt int OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  SET @retInt = -1
  SET @retStr = 'The response was not found'
  IF NOT EXISTS (SELECT responseID FROM mb_ResponsesFindU WHERE responseID = @responseID) RETURN
  UPDATE mb_ResponsesFindU SET status = 'On client premises', arriveTime = getDate(), arriveLat = @arriveLat, arriveLong = @arriveLong, done = 0 WHERE responseID = @responseID
  SET @retInt = 0
  SET @retStr = 'Arrival logged successfully'
END
GO
CREATE PROCEDURE mb_logOutOfAreaArrival_1 @responseID int, @latitude nvarchar(50), @longitude nvarchar(50), @retStr nvarchar(max) OUTPUT, @retInt int OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  SET @retInt = -1
  SET @retStr = 'The response was not found'
  IF NOT EXISTS (SELECT responseID FROM mb_Responses WHERE responseID = @responseID) RETURN
  INSERT INTO mb_deviceExceptions (status, responseID, deviceID, OBNumber, eventTime, latitude, longitude, done)
  SELECT 'OutOfAreaArrival', responseID, deviceID, listenerID, getDate(), @latitude, @longitude, 0 FROM mb_Responses WHERE responseID = @responseID
  SET @retInt = 0
  SET @retStr = 'Out of area arrival logged successfully'
END
GO
CREATE PROCEDURE mb_logDisputeClientAddress_1 @responseID int, @latitude nvarchar(50), @longitude nvarchar(50), @retStr nvarchar(max) OUTPUT, @retInt int OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  SET @retInt = -1
  SET @retStr = 'The response was not found'
  IF NOT EXISTS (SELECT responseID FROM mb_Responses WHERE responseID = @responseID) RETURN
  INSERT INTO mb_deviceExceptions (status, responseID, deviceID, OBNumber, eventTime, latitude, longitude, done)
  SELECT 'DisputeClientAddress', responseID, deviceID, listenerID, getDate(), @latitude, @longitude, 0 FROM mb_Responses WHERE responseID = @responseID
  SET @retInt = 0
  SET @retStr = 'Client address dispute logged successfully'
END
GO
CREATE PROCEDURE mb_logOfficerNotResponding_1 @responseID int, @latitude nvarchar(50), @longitude nvarchar(50), @retStr nvarchar(max) OUTPUT, @retInt int OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  SET @retInt = -1
  SET @retStr = 'The response was not found'
  IF NOT EXISTS (SELECT responseID FROM mb_Responses WHERE responseID = @responseID) RETURN
  INSERT INTO mb_deviceExceptions (status, responseID, deviceID, OBNumber, eventTime, latitude, longitude, done)
  SELECT 'OfficerNotResponding', responseID, deviceID, listenerID, getDate(), @latitude, @longitude, 0 FROM mb_Responses WHERE responseID = @responseID
  SET @retInt = 0
  SET @retStr = 'Officer not responding logged successfully'
END
GO
CREATE PROCEDURE mb_LogOffSiteFeedback @responseID int, @status nvarchar(30), @latitude nvarchar(50), @longitude nvarchar(50), @retStr nvarchar(max) OUTPUT, @retInt int OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  SET @retInt = -1
  SET @retStr = 'The response was not found'
  IF NOT EXISTS (SELECT responseID FROM mb_Responses WHERE responseID = @responseID) RETURN
  INSERT INTO mb_deviceExceptions (status, responseID, deviceID, OBNumber, eventTime, latitude, longitude, done)
  SELECT @status, responseID, deviceID, listenerID, getDate(), @latitude, @longitude, 0 FROM mb_Responses WHERE responseID = @responseID
  SET @retInt = 0
  SET @retStr = 'Feedback logged successfully'
END
GO
CREATE PROCEDURE mb_SendCallMe @deviceID nvarchar(200)
AS
BEGIN
  SET NOCOUNT ON
  INSERT INTO mb_CallMe (deviceID, requestDate, done, userID, vehicleID, areaID)
  SELECT TOP 1 deviceID, getDate(), 0, userID, vehicleID, areaID FROM mb_loginTable WHERE deviceID = @deviceID AND status <> 'Closed' ORDER BY loginTime DESC
END
GO
CREATE PROCEDURE mb_combinedLoginIntoAreaAndVehicle @deviceID nvarchar(200), @areaID nvarchar(50), @vehicleID nvarchar(50), @userID nvarchar(200), @clientID int
AS
BEGIN
  SET NOCOUNT ON
  IF EXISTS (SELECT logID FROM mb_loginTable WHERE areaID = @areaID AND clientID = @clientID AND userID <> @userID AND logoutTime IS NULL AND status <> 'Login')
  BEGIN
    SELECT 0 AS result, 'Another user is already logged into this area. Only one response officer per area is allowed' AS feedback
    RETURN
  END
  IF EXISTS (SELECT logID FROM mb_loginTable WHERE vehicleID = @vehicleID AND clientID = @clientID AND userID <> @userID AND logoutTime IS NULL AND status <> 'Login')
  BEGIN
    SELECT 0 AS result, 'Another user is already logged into this vehicle. Only one response officer per vehicle is allowed' AS feedback
    RETURN
  END
  IF NOT EXISTS (SELECT logID FROM mb_loginTable WHERE deviceID = @deviceID AND userID = @userID AND status = 'Login')
  BEGIN
    SELECT 0 AS result, 'Cannot log you into the system. Please try login again' AS feedback
    RETURN
  END
  UPDATE mb_loginTable SET areaID = @areaID, vehicleID = @vehicleID, status = 'shiftChange' WHERE deviceID = @deviceID AND userID = @userID AND status = 'Login'
  UPDATE mb_deviceNumber SET status = 'shiftChange', userID = @userID, areaID = @areaID, vehicleID = @vehicleID WHERE deviceID = @deviceID
  SELECT 1 AS result, 'You have been logged in successfully' AS feedback
END
GO
CREATE PROCEDURE mb_combinedLoginIntoAreaAndVehicleTomTom @deviceID nvarchar(200), @areaID nvarchar(50), @vehicleID nvarchar(50), @userID nvarchar(200), @clientID int
AS
BEGIN
  SET NOCOUNT ON
  IF EXISTS (SELECT logID FROM mb_loginTable WHERE areaID = @areaID AND clientID = @clientID AND userID <> @userID AND logoutTime IS NULL AND status <> 'Login')
  BEGIN
    SELECT 0 AS result, 'Another user is already logged into this area. Only one response officer per area is allowed' AS feedback
    RETURN
  END
  IF EXISTS (SELECT logID FROM mb_loginTable WHERE vehicleID = @vehicleID AND clientID = @clientID AND userID <> @userID AND logoutTime IS NULL AND status <> 'Login')
  BEGIN
    SELECT 0 AS result, 'Another user is already logged into this vehicle. Only one response officer per vehicle is allowed' AS feedback
    RETURN
  END
  IF NOT EXISTS (SELECT logID FROM mb_loginTable WHERE deviceID = @deviceID AND userID = @userID AND status = 'Login')
  BEGIN
    SELECT 0 AS result, 'Cannot log you into the system. Please try login again' AS feedback
    RETURN
  END
  UPDATE mb_loginTable SET areaID = @areaID, vehicleID = @vehicleID, status = 'shiftChange' WHERE deviceID = @deviceID AND userID = @userID AND status = 'Login'
  UPDATE mb_deviceNumber SET status = 'shiftChange', userID = @userID, areaID = @areaID, vehicleID = @vehicleID WHERE deviceID = @deviceID
  SELECT 1 AS result, 'You have been logged in successfully' AS feedback
END
GO
CREATE PROCEDURE mb_WriteMessage @DeviceID nvarchar(200), @Message nvarchar(max), @ParentID nvarchar(50), @Destination nvarchar(10), @User nvarchar(200),
  @Discreet bit, @OBNumber nvarchar(50), @msgID int OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  DECLARE @clientID int
  DECLARE @vehicleID varchar(50)
  DECLARE @areaID varchar(50)
  SELECT @clientID = clientID FROM mb_deviceNumber WHERE deviceID = @DeviceID
  SELECT @vehicleID = vehicleID, @areaID = areaID FROM mb_loginTable WHERE deviceID = @DeviceID AND logoutTime IS NULL
  INSERT INTO mb_Messaging (fromUserID, vehicleID, parentID, deviceID, message, areaID, sendDate, done, destination, clientID, discreet, OBNumber)
  VALUES (@User, @vehicleID, @ParentID, @DeviceID, @Message, @areaID, getDate(), 0, CAST(@Destination AS int), @clientID, @Discreet, @OBNumber)
  SET @msgID = scope_identity()
END
GO
-- with a sectionID (DownloadFileSegment) updateFile holds only that section, cut as mb_GetSection cuts it
CREATE PROCEDURE mb_GetUpdateDetails @deviceID nvarchar(200), @sectionID int = NULL
AS
BEGIN
  SET NOCOUNT ON
  SELECT mb_Updates.updateID, mb_Updates.updateType, ISNULL(SUBSTRING(mb_Updates.updateFile, (@sectionID - 1) * 20000 + 1, 20000), mb_Updates.updateFile) AS updateFile,
    mb_Updates.updateFileName, mb_Updates.keyName, mb_Updates.keyValue, mb_Updates.restart, mb_Updates.stringLength,
    mb_deviceUpdate.devUpdtID, mb_deviceUpdate.downloadStringLength FROM mb_Updates
    INNER JOIN mb_deviceUpdate ON mb_deviceUpdate.updateID = mb_Updates.updateID
    WHERE mb_deviceUpdate.deviceID = @deviceID AND (mb_deviceUpdate.done = 0 OR mb_deviceUpdate.done = 2)
END
GO
CREATE PROCEDURE mb_GetSpecificUpdate @deviceID nvarchar(200), @updateID int
AS
BEGIN
  SET NOCOUNT ON
  SELECT mb_Updates.*, mb_deviceUpdate.devUpdtID, mb_deviceUpdate.done, mb_deviceUpdate.downloadStringLength FROM mb_Updates
    INNER JOIN mb_deviceUpdate ON mb_deviceUpdate.updateID = mb_Updates.updateID
    WHERE mb_deviceUpdate.deviceID = @deviceID AND mb_Updates.updateID = @updateID
END
GO
-- section n (from 1) of the device's first pending update file: characters (n-1)*20000+1 to n*20000,
-- 20000 being checkForUpdates' batch when downloadBatchSize is not set
CREATE PROCEDURE mb_GetSection @sectionID nvarchar(20), @deviceID nvarchar(200)
AS
BEGIN
  SET NOCOUNT ON
  SELECT TOP 1 SUBSTRING(mb_Updates.updateFile, (CAST(@sectionID AS int) - 1) * 20000 + 1, 20000) FROM mb_Updates INNER JOIN mb_deviceUpdate ON mb_deviceUpdate.updateID = mb_Updates.updateID
    WHERE mb_deviceUpdate.deviceID = @deviceID AND (mb_deviceUpdate.done = 0 OR mb_deviceUpdate.done = 2) ORDER BY mb_deviceUpdate.devUpdtID
END
GO
CREATE PROCEDURE mb_ConfirmUpdateCompleted @deviceID nvarchar(200), @updateID int
AS
BEGIN
  SET NOCOUNT ON
  UPDATE mb_deviceUpdate SET done = 1, accessDate = getDate() WHERE deviceID = @deviceID AND updateID = @updateID
END
GO
CREATE PROCEDURE mb_saveFindUMap @deviceID nvarchar(200), @OBnumber nvarchar(50), @refreshDate datetime, @mapData nvarchar(max)
AS
BEGIN
  SET NOCOUNT ON
  DECLARE @responseID int
  SELECT @responseID = responseID FROM mb_ResponsesFindU WHERE deviceID = @deviceID AND listenerID = @OBnumber
  DELETE FROM mb_resourceFileFUMap WHERE responseID = @responseID
  INSERT INTO mb_resourceFileFUMap (responseID, OBNumber, MapData, RefreshDate, done) VALUES (@responseID, @OBnumber, @mapData, @refreshDate, 0)
END
GO
CREATE PROCEDURE mb_saveUserProfile @deviceID nvarchar(200), @OBnumber nvarchar(50), @Age nvarchar(20), @Gender nvarchar(100), @Height nvarchar(100),
  @HairColour nvarchar(100), @EyeColour nvarchar(100), @Build nvarchar(100), @Ethnicity nvarchar(100), @Nationality nvarchar(100), @Language nvarchar(100),
  @VehicleRegistration nvarchar(100), @VehicleMake nvarchar(100), @VehicleBodyType nvarchar(100), @VehicleColour nvarchar(100),
  @MedicalInstructions nvarchar(max), @MedicalSymptoms nvarchar(max), @Picture nvarchar(max)
AS
BEGIN
  SET NOCOUNT ON
  DECLARE @responseID int
  SELECT @responseID = responseID FROM mb_ResponsesFindU WHERE deviceID = @deviceID AND listenerID = @OBnumber
  DELETE FROM mb_UserProfile WHERE responseID = @responseID
  INSERT INTO mb_UserProfile (responseID, deviceID, OBnumber, Age, Gender, Height, HairColour, EyeColour, Build, Ethnicity, Nationality, Language,
    VehicleRegistration, VehicleMake, VehicleBodyType, VehicleColour, MedicalInstructions, MedicalSymptoms, Picture, done)
  VALUES (@responseID, @deviceID, @OBnumber, @Age, @Gender, @Height, @HairColour, @EyeColour, @Build, @Ethnicity, @Nationality, @Language,
    @VehicleRegistration, @VehicleMake, @VehicleBodyType, @VehicleColour, @MedicalInstructions, @MedicalSymptoms, @Picture, 0)
END
GO
-- one result set only (the caller reads Tables(0)): the client's waiting responses
CREATE PROCEDURE mb_GetWaitingUpdates @clientID int
AS
BEGIN
  SET NOCOUNT ON
  SELECT 'response' AS itemType, status, responseID AS field0, listenerID AS field1, deviceID AS field2, userID AS field3, alarmType AS field4,
    areaCode AS field5, ISNULL(endTime, ISNULL(arriveTime, ISNULL(startTime, transmitTime))) AS field6, arriveLat AS field7, arriveLong AS field8,
    barcode AS field9, report AS field10
    FROM mb_Responses WHERE clientCode = @clientID AND done = 0 AND status <> 'requested' AND status <> 'received'
  UPDATE mb_Responses SET done = 1 WHERE clientCode = @clientID AND done = 0 AND status <> 'requested' AND status <> 'received'
END
GO
CREATE PROCEDURE mb_logoutDeviceNew @areaCode nvarchar(50), @deviceID nvarchar(200)
AS
BEGIN
  SET NOCOUNT ON
  IF EXISTS (SELECT logID FROM mb_loginTable WHERE deviceID = @deviceID AND areaID = @areaCode AND logoutTime IS NULL)
  BEGIN
    UPDATE mb_loginTable SET status = 'Closed', logoutTime = getDate(), done = 0
      WHERE deviceID = @deviceID AND areaID = @areaCode AND logoutTime IS NULL
    UPDATE mb_deviceNumber SET status = 'Closed', areaID = NULL, done = 0 WHERE deviceID = @deviceID
  END
END
GO
-- the caller flags the client's rows 'N' first and deletes those left 'N' afterwards, so a plain insert mirrors the listener
CREATE PROCEDURE mb_UpdateAreasVehicles @division nvarchar(30), @subDivision nvarchar(30), @mainArea nvarchar(30), @subArea nvarchar(30),
  @vehicleCode nvarchar(10), @vehicleId int, @RegNo nvarchar(20), @clientID int
AS
BEGIN
  SET NOCOUNT ON
  INSERT INTO mb_ClientVehicleAreas (division, subDivision, mainArea, subArea, vehicleCode, vehicleId, RegNo, clientID, Updated)
  VALUES (@division, @subDivision, @mainArea, @subArea, @vehicleCode, @vehicleId, @RegNo, @clientID, 'Y')
END
GO
CREATE PROCEDURE mb_UpdateUserCredentials @userID nvarchar(200), @userPassword nvarchar(200), @userType nvarchar(50), @userGrade nvarchar(50),
  @userNo int, @Enabled nvarchar(10), @clientID int
AS
BEGIN
  SET NOCOUNT ON
  INSERT INTO mb_ClientUsers (userID, userPassword, userType, userGrade, userNo, Enabled, clientID, Updated)
  VALUES (@userID, @userPassword, @userType, @userGrade, @userNo, @Enabled, @clientID, 'Y')
END
GO
CREATE PROCEDURE mb_GetResourceFileEntries @resourceFileName nvarchar(260)
AS
BEGIN
  SET NOCOUNT ON
  SELECT mb_resourceFileEntries.resID, mb_resourceFileEntries.resName, mb_resourceFileEntries.resData FROM mb_resourceFileEntries
    INNER JOIN mb_resourceFiles ON mb_resourceFiles.resFileID = mb_resourceFileEntries.resFileID
    WHERE mb_resourceFiles.resFileName = @resourceFileName
END
GO
CREATE PROCEDURE mb_notifyAddressChange @deviceID nvarchar(200), @IPaddress nvarchar(50), @clientID nvarchar(20), @versionNo nvarchar(50), @IMEI nvarchar(50)
AS
BEGIN
  SET NOCOUNT ON
  IF EXISTS (SELECT devCellID FROM mb_deviceNumber WHERE deviceID = @deviceID)
    UPDATE mb_deviceNumber SET IPaddress = @IPaddress, version = @versionNo, IMEI = @IMEI, modifyDate = getDate(), status = 'Closed', done = 0 WHERE deviceID = @deviceID
  ELSE
    INSERT INTO mb_deviceNumber (deviceID, IPaddress, version, IMEI, modifyDate, captureDate, status, done)
    VALUES (@deviceID, @IPaddress, @versionNo, @IMEI, getDate(), getDate(), 'Closed', 0)
  IF @clientID <> ''
    UPDATE mb_deviceNumber SET clientID = CAST(@clientID AS int) WHERE deviceID = @deviceID
  UPDATE mb_loginTable SET status = 'Closed', logoutTime = getDate(), done = 0 WHERE deviceID = @deviceID AND logoutTime IS NULL
  SELECT 1
END
GO
-- the integrator sends breakID 0: the break is found by device, as administerBreak_Old does
CREATE PROCEDURE mb_administerBreak @breakID int, @instruction nvarchar(20), @reason nvarchar(max), @timeLimit decimal(9,2), @deviceID nvarchar(200)
AS
BEGIN
  SET NOCOUNT ON
  IF @instruction = 'allow'
  BEGIN
    IF NOT EXISTS (SELECT breakID FROM mb_Breaks WHERE deviceID = @deviceID AND status = 'requested')
    BEGIN
      SELECT -1
      RETURN
    END
    UPDATE mb_Breaks SET status = 'approved', startTime = getDate(), reason = @reason, timeLimit = @timeLimit,
      authorisedEnd = DATEADD(SECOND, CAST(@timeLimit * 60 AS int), getDate()), done = 0, retry = 0
      WHERE deviceID = @deviceID AND status = 'requested'
    UPDATE mb_loginTable SET status = 'On Break' WHERE deviceID = @deviceID AND status = 'Open'
    UPDATE mb_deviceNumber SET status = 'On Break' WHERE deviceID = @deviceID
    SELECT 0
    RETURN
  END
  IF @instruction = 'decline'
  BEGIN
    IF NOT EXISTS (SELECT breakID FROM mb_Breaks WHERE deviceID = @deviceID AND (status = 'requested' OR status = 'approved'))
    BEGIN
      SELECT -1
      RETURN
    END
    UPDATE mb_Breaks SET status = 'denied', startTime = getDate(), reason = @reason, done = 0, retry = 0
      WHERE breakID = (SELECT TOP 1 breakID FROM mb_Breaks WHERE deviceID = @deviceID AND (status = 'requested' OR status = 'approved') ORDER BY requestDate DESC)
    UPDATE mb_loginTable SET status = 'Open' WHERE deviceID = @deviceID AND status = 'On Break'
    UPDATE mb_deviceNumber SET status = 'Open' WHERE deviceID = @deviceID
    SELECT 0
    RETURN
  END
  SELECT -1
END
GO
CREATE PROCEDURE mb_requestBreak @deviceID nvarchar(200), @action nvarchar(20), @breakID int
AS
BEGIN
  SET NOCOUNT ON
  DECLARE @userID varchar(200) = ''
  DECLARE @vehicleID varchar(50) = ''
  DECLARE @areaID varchar(50) = ''
  IF @action = 'start'
  BEGIN
    SELECT @userID = userID, @vehicleID = ISNULL(vehicleID, ''), @areaID = ISNULL(areaID, '') FROM mb_loginTable WHERE deviceID = @deviceID AND status = 'Open'
    INSERT INTO mb_Breaks (vehicleID, userID, areaID, deviceID, status, requestDate, done, retry) VALUES (@vehicleID, @userID, @areaID, @deviceID, 'requested', getDate(), 0, 0)
    SELECT CAST(scope_identity() AS int)
    RETURN
  END
  IF @action = 'end'
  BEGIN
    UPDATE mb_Breaks SET endTime = getDate(), done = 0, status = 'break ended' WHERE breakID = @breakID
    UPDATE mb_loginTable SET status = 'Open' WHERE deviceID = @deviceID AND status = 'On Break'
    UPDATE mb_deviceNumber SET status = 'Open' WHERE deviceID = @deviceID
    SELECT @breakID
  END
END
GO
CREATE PROCEDURE mb_CancelDispatch @deviceID nvarchar(200), @OBnumber nvarchar(50)
AS
BEGIN
  SET NOCOUNT ON
  IF NOT EXISTS (SELECT responseID FROM mb_Responses WHERE deviceID = @deviceID AND listenerID = @OBnumber AND status <> 'closed')
  BEGIN
    SELECT -1
    RETURN
  END
  UPDATE mb_Responses SET status = 'cancelled', endTime = getDate(), done = 2, retry = 0
    WHERE responseID = (SELECT TOP 1 responseID FROM mb_Responses WHERE deviceID = @deviceID AND listenerID = @OBnumber AND status <> 'closed' ORDER BY requestTime DESC)
  UPDATE mb_loginTable SET status = 'Open' WHERE deviceID = @deviceID AND logoutTime IS NULL AND status = 'response'
  SELECT 1
END
GO
CREATE PROCEDURE mb_CancelDispatchFindU @deviceID nvarchar(200), @OBnumber nvarchar(50)
AS
BEGIN
  SET NOCOUNT ON
  IF NOT EXISTS (SELECT responseID FROM mb_ResponsesFindU WHERE deviceID = @deviceID AND listenerID = @OBnumber AND status <> 'closed')
  BEGIN
    SELECT -1
    RETURN
  END
  UPDATE mb_ResponsesFindU SET status = 'cancelled', endTime = getDate(), done = 2, retry = 0
    WHERE responseID = (SELECT TOP 1 responseID FROM mb_ResponsesFindU WHERE deviceID = @deviceID AND listenerID = @OBnumber AND status <> 'closed' ORDER BY requestTime DESC)
  UPDATE mb_loginTable SET status = 'Open' WHERE deviceID = @deviceID AND logoutTime IS NULL AND status = 'response'
  SELECT 1
END
GO
-- action: 'accept' (en route), 'decline', anything else acknowledges receipt
CREATE PROCEDURE mb_RespondToCall @responseID int, @deviceID nvarchar(200), @action nvarchar(20), @report nvarchar(max), @retStr nvarchar(max) OUTPUT, @retInt int OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  SET @retInt = -1
  SET @retStr = 'The response was not found'
  IF NOT EXISTS (SELECT responseID FROM mb_Responses WHERE responseID = @responseID) RETURN
  SET @retInt = 0
  IF @action = 'accept'
  BEGIN
    UPDATE mb_Responses SET status = 'en route', startTime = getDate(), done = 0 WHERE responseID = @responseID
    UPDATE mb_loginTable SET status = 'response' WHERE deviceID = @deviceID AND logoutTime IS NULL AND status = 'Open'
    SET @retStr = 'The response was accepted'
    RETURN
  END
  IF @action = 'decline'
  BEGIN
    UPDATE mb_Responses SET status = 'declined', report = @report, startTime = getDate(), endTime = getDate(), done = 0 WHERE responseID = @responseID
    UPDATE mb_loginTable SET status = 'Open' WHERE deviceID = @deviceID AND logoutTime IS NULL AND status = 'response'
    SET @retStr = 'The response was declined'
    RETURN
  END
  UPDATE mb_Responses SET status = 'received', receivedTime = getDate(), done = 0 WHERE responseID = @responseID
  SET @retStr = 'The response was received'
END
GO
CREATE PROCEDURE mb_RespondToCallFindU @responseID int, @deviceID nvarchar(200), @action nvarchar(20), @report nvarchar(max), @retStr nvarchar(max) OUTPUT, @retInt int OUTPUT
AS
BEGIN
  SET NOCOUNT ON
  SET @retInt = -1
  SET @retStr = 'The response was not found'
  IF NOT EXISTS (SELECT responseID FROM mb_ResponsesFindU WHERE responseID = @responseID) RETURN
  SET @retInt = 0
  IF @action = 'accept'
  BEGIN
    UPDATE mb_ResponsesFindU SET status = 'en route', startTime = getDate(), done = 0 WHERE responseID = @responseID
    UPDATE mb_loginTable SET status = 'response' WHERE deviceID = @deviceID AND logoutTime IS NULL AND status = 'Open'
    SET @retStr = 'The response was accepted'
    RETURN
  END
  IF @action = 'decline'
  BEGIN
    UPDATE mb_ResponsesFindU SET status = 'declined', report = @report, startTime = getDate(), endTime = getDate(), done = 0 WHERE responseID = @responseID
    UPDATE mb_loginTable SET status = 'Open' WHERE deviceID = @deviceID AND logoutTime IS NULL AND status = 'response'
    SET @retStr = 'The response was declined'
    RETURN
  END
  UPDATE mb_ResponsesFindU SET status = 'received', receivedTime = getDate(), done = 0 WHERE responseID = @responseID
  SET @retStr = 'The response was received'
END
GO
CREATE PROCEDURE mb_ResetDeviceStatus @deviceID nvarchar(200), @newStatus nvarchar(20)
AS
BEGIN
  SET NOCOUNT ON
  IF NOT EXISTS (SELECT logID FROM mb_loginTable WHERE deviceID = @deviceID AND areaID IS NOT NULL AND vehicleID IS NOT NULL AND logoutTime IS NULL AND status <> 'Closed' AND status <> 'Login')
  BEGIN
    SELECT 0 AS result
    RETURN
  END
  UPDATE mb_loginTable SET status = @newStatus
    WHERE deviceID = @deviceID AND areaID IS NOT NULL AND vehicleID IS NOT NULL AND logoutTime IS NULL AND status <> 'Closed' AND status <> 'Login'
  SELECT 1 AS result
END
GO
CREATE PROCEDURE mb_GetPanics @clientID int
AS
BEGIN
  SET NOCOUNT ON
  SELECT panicID, userID, areaID, vehicleID, latitude, longitude, logDate, deviceID, done FROM mb_Panic
    WHERE (done = 0 OR done = 3) AND deviceID IN (SELECT deviceID FROM mb_deviceNumber WHERE clientID = @clientID)
  UPDATE mb_Panic SET done = 1 WHERE (done = 0 OR done = 3) AND deviceID IN (SELECT deviceID FROM mb_deviceNumber WHERE clientID = @clientID)
END
GO
