-- Stand-in for the alarm listener's database (another program's): the tables and procedures that
-- the mobile engine and the integrator call on it, in their plainest form. Loaded by the SQL Server
-- stand-in as database Listener. A person or a test plays the listener by inserting rows into
-- notify (with the NOTIFYDETAIL document in Detail), ListenerUsers, Vehicle, Areas and UserProfile,
-- and reads what the service wrote back in ListenerUpdates.
CREATE TABLE ListenerUsers (UserNo int IDENTITY(1,1) PRIMARY KEY, userID varchar(20) NOT NULL, userPassword varchar(200) NOT NULL, userType varchar(20) NOT NULL DEFAULT (''), userGrade varchar(20) NOT NULL DEFAULT (''), Division varchar(30) NOT NULL DEFAULT (''), ClientID int NOT NULL, Enabled bit NOT NULL DEFAULT (1))
GO
CREATE TABLE Vehicle (vehicleId int IDENTITY(1,1) PRIMARY KEY, VehicleCode varchar(5) NOT NULL, RegNo varchar(20) NOT NULL, division varchar(30) NOT NULL DEFAULT (''), subDivision varchar(30) NOT NULL DEFAULT (''), mainArea varchar(5) NOT NULL DEFAULT (''), subArea varchar(5) NOT NULL DEFAULT (''))
GO
CREATE TABLE Areas (AreaID varchar(30) NOT NULL, AreaName varchar(100) NOT NULL, ParentID varchar(30) NULL, Category varchar(20) NOT NULL)
GO
CREATE TABLE notify (NotifyID int IDENTITY(1,1) PRIMARY KEY, ClientID int NOT NULL, NotifyType varchar(20) NOT NULL, MobileDevice varchar(200) NOT NULL, OBNumber varchar(50) NOT NULL DEFAULT (''), Detail varchar(max) NOT NULL, Fetched bit NOT NULL DEFAULT (0))
GO
CREATE TABLE UserProfile (OBNumber varchar(50) NOT NULL, MobileDevice varchar(200) NOT NULL, AGE int NOT NULL, GENDER varchar(20), HEIGHT varchar(20), HAICOLOUR varchar(20), EYECOLOUR varchar(20), BUILD varchar(20), RACE varchar(30), NATIONALITY varchar(50), LANGUAGE varchar(50), VEHICLEREG varchar(20), VEHICLEMAKE varchar(50), VEHICLEBODYTYPE varchar(50), VEHICLECOLOUR varchar(30), MEDICAL varchar(500), MEDICALSYMPTOMS varchar(500), PHOTO varchar(max))
GO
CREATE TABLE ListenerUpdates (UpdateID int IDENTITY(1,1) PRIMARY KEY, UpdateType varchar(50) NOT NULL, MobileDevice varchar(200) NULL, UpdateDoc varchar(max) NOT NULL, UpdateTime datetime NOT NULL DEFAULT (getDate()))
GO
CREATE TABLE AppVersions (AppName varchar(50) NOT NULL, AppInfo varchar(200), AppVersion varchar(50), VersionDt datetime, LocalIp varchar(50), LocalPcName varchar(100))
GO
CREATE PROCEDURE mob_ListenerMobileLogin_1 @username varchar(200), @password varchar(200), @outputString varchar(max) OUTPUT, @outputInt int OUTPUT, @division varchar(30) = NULL, @ClientId int
AS
BEGIN
    SET NOCOUNT ON
    IF NOT EXISTS (SELECT UserNo FROM ListenerUsers WHERE userID = @username AND ClientID = @ClientId AND Enabled = 1 AND (ISNULL(@division, '') = '' OR Division = @division))
    BEGIN
        SET @outputInt = -5
        SET @outputString = 'The username is not valid'
        RETURN
    END
    SELECT @outputString = '<user><userID>' + userID + '</userID><userType>' + userType + '</userType><userGrade>' + userGrade + '</userGrade></user>' FROM ListenerUsers WHERE userID = @username AND ClientID = @ClientId AND userPassword = @password
    IF @outputString IS NULL
    BEGIN
        SET @outputInt = -6
        SET @outputString = 'The password is not correct'
        RETURN
    END
    SET @outputInt = 0
END
GO
CREATE PROCEDURE mob_ListenerMobileLogin @username varchar(max), @password varchar(max), @outputString varchar(max) OUTPUT, @outputInt int OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    IF EXISTS (SELECT UserNo FROM ListenerUsers WHERE userID = @username AND userPassword = @password AND Enabled = 1)
    BEGIN
        SET @outputInt = 0
        SET @outputString = 'The password was verified'
    END
    ELSE
    BEGIN
        SET @outputInt = -6
        SET @outputString = 'The username or password is not correct'
    END
END
GO
CREATE PROCEDURE mb_getAreas @areaID varchar(30) = NULL, @outputString varchar(max) OUTPUT, @category varchar(20), @parentID varchar(30) = NULL, @deviceID varchar(200) = NULL
AS
BEGIN
    SET NOCOUNT ON
    SET @outputString = ''
    SELECT @outputString = @outputString + '<area><AreaID>' + AreaID + '</AreaID><AreaName>' + AreaName + '</AreaName></area>' FROM Areas WHERE Category = @category AND (ISNULL(@parentID, '') = '' OR ParentID = @parentID) AND (ISNULL(@areaID, '') = '' OR AreaID = @areaID)
END
GO
CREATE PROCEDURE mb_getVehicles @vehicleCode varchar(5) = NULL, @workingArea varchar(5) = NULL, @outputString varchar(max) OUTPUT, @deviceID varchar(200) = NULL
AS
BEGIN
    SET NOCOUNT ON
    SET @outputString = ''
    SELECT @outputString = @outputString + '<vehicle><vc>' + VehicleCode + '</vc><RegNo>' + RegNo + '</RegNo></vehicle>' FROM Vehicle WHERE (ISNULL(@vehicleCode, '') = '' OR VehicleCode = @vehicleCode) AND (ISNULL(@workingArea, '') = '' OR mainArea = @workingArea OR subArea = @workingArea)
END
GO
CREATE PROCEDURE mb_getVehicles_1 @vehicleCode varchar(5) = NULL, @workingArea varchar(5) = NULL, @outputString varchar(max) OUTPUT, @deviceID varchar(200) = NULL, @Division varchar(30) = NULL
AS
BEGIN
    SET NOCOUNT ON
    SET @outputString = ''
    SELECT @outputString = @outputString + '<vehicle><vc>' + VehicleCode + '</vc><RegNo>' + RegNo + '</RegNo></vehicle>' FROM Vehicle WHERE (ISNULL(@vehicleCode, '') = '' OR VehicleCode = @vehicleCode) AND (ISNULL(@workingArea, '') = '' OR mainArea = @workingArea OR subArea = @workingArea) AND (ISNULL(@Division, '') = '' OR division = @Division)
END
GO
CREATE PROCEDURE USP_MB_GETNOTIFICATIONS @ClientID int
AS
BEGIN
    SET NOCOUNT ON
    DECLARE @last int
    SELECT @last = MAX(NotifyID) FROM notify WHERE ClientID = @ClientID AND Fetched = 0
    SELECT NotifyID, NotifyType, MobileDevice, OBNumber FROM notify WHERE ClientID = @ClientID AND Fetched = 0 AND NotifyID <= @last ORDER BY NotifyID
    UPDATE notify SET Fetched = 1 WHERE ClientID = @ClientID AND Fetched = 0 AND NotifyID <= @last
END
GO
CREATE PROCEDURE USP_MB_NOTIFY_DETAILS @ProcOutPut varchar(max) OUTPUT, @NotifyID int
AS
BEGIN
    SET NOCOUNT ON
    SELECT @ProcOutPut = Detail FROM notify WHERE NotifyID = @NotifyID
END
GO
CREATE PROCEDURE USP_MB_GETUSERPROFILE @OBNumber varchar(50), @MobileDevice varchar(200)
AS
BEGIN
    SET NOCOUNT ON
    SELECT AGE, GENDER, HEIGHT, HAICOLOUR, EYECOLOUR, BUILD, RACE, NATIONALITY, LANGUAGE, VEHICLEREG, VEHICLEMAKE, VEHICLEBODYTYPE, VEHICLECOLOUR, MEDICAL, MEDICALSYMPTOMS, PHOTO FROM UserProfile WHERE OBNumber = @OBNumber AND MobileDevice = @MobileDevice
END
GO
CREATE PROCEDURE USP_MB_GETSYSTEMINFORMATION
AS
BEGIN
    SET NOCOUNT ON
    SELECT userID, userPassword, userType, userGrade, UserNo, Enabled FROM ListenerUsers
    SELECT division, subDivision, mainArea, subArea, VehicleCode AS vehicleCode, vehicleId, RegNo FROM Vehicle
END
GO
CREATE PROCEDURE USP_MB_UPDATEOBSTATUS @UpdateDoc varchar(max)
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO ListenerUpdates (UpdateType, UpdateDoc) VALUES ('UPDATE OB STATUS', @UpdateDoc)
END
GO
CREATE PROCEDURE USP_MB_UPDATESERVICESTATUS @UpdateDoc varchar(max)
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO ListenerUpdates (UpdateType, UpdateDoc) VALUES ('SERVICE STATUS', @UpdateDoc)
END
GO
CREATE PROCEDURE USP_MB_UPDATECOMMUNICATION @MobileDevice varchar(200), @UpdateType varchar(50), @UpdateDoc varchar(max)
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO ListenerUpdates (UpdateType, MobileDevice, UpdateDoc) VALUES (@UpdateType, @MobileDevice, @UpdateDoc)
END
GO
CREATE PROCEDURE USP_MB_UPDATEIPADDRESS @MobileDevice varchar(200), @IPAddress varchar(50)
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO ListenerUpdates (UpdateType, MobileDevice, UpdateDoc) VALUES ('IP ADDRESS', @MobileDevice, @IPAddress)
END
GO
CREATE PROCEDURE USP_MB_DEVICELOGIN_1 @UserID varchar(10), @DeviceName varchar(200), @Area varchar(3), @VehicleCode varchar(4), @LoginTime datetime = NULL, @JobName varchar(100), @LogAction varchar(10)
AS
BEGIN
    SET NOCOUNT ON
    INSERT INTO ListenerUpdates (UpdateType, MobileDevice, UpdateDoc) VALUES (UPPER(@LogAction), @DeviceName, @UserID + '|' + @Area + '|' + @VehicleCode + '|' + ISNULL(CONVERT(varchar(30), @LoginTime, 120), '') + '|' + @JobName)
END
GO
CREATE PROCEDURE USP_LIC_UpdateVersion @AppName varchar(50), @AppInfo varchar(200), @AppVersion varchar(50), @VersionDt datetime, @LocalIp varchar(50), @LocalPcName varchar(100)
AS
BEGIN
    SET NOCOUNT ON
    DELETE FROM AppVersions WHERE AppName = @AppName AND AppInfo = @AppInfo
    INSERT INTO AppVersions (AppName, AppInfo, AppVersion, VersionDt, LocalIp, LocalPcName) VALUES (@AppName, @AppInfo, @AppVersion, @VersionDt, @LocalIp, @LocalPcName)
END
GO
