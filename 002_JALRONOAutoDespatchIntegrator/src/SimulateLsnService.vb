' Runs as a Windows service that carries work between a local listener database and a
' mobile-responder back end. The back end is reached either through an in-process mobile engine or
' a web-service proxy, chosen by the useWebService setting. OnStart reads configuration, reports
' the running version and starts up to four System.Threading timers; each callback stops its own
' timer, does one pass and re-arms it. The listener poll sends despatches, cancellations, tests,
' messages, breaks and status changes outward and writes each outcome back through DAL, while the
' update and panic polls pull events back as communication objects that processInstruction routes.
' Callbacks run on thread-pool threads, so different callbacks can run at the same time and share
' PubVars, the connection strings and clientID.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports RXUtility

''' <summary>
''' ServiceBase subclass driven by the service control manager: OnStart builds the timers and their
''' callbacks, and OnStop disposes listenerTimer and oTimer before logging the stop.
''' </summary>
Public Class SimulateLsnService
    Inherits System.ServiceProcess.ServiceBase

#Region " Component Designer generated code "

    ''' <summary>
    ''' Only sets the service name through InitializeComponent; all configuration is read later in
    ''' OnStart, so constructing the object reads no settings and touches no database.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Component Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
    End Sub

    'UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components is non-null only when designer components were added; the base Dispose
            ' sits in Finally so it still runs if disposing a component throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Shared Sub Main()
        ' Hands one instance to the service control manager; Run blocks until the service stops,
        ' so Main does not return while the service is running.
        System.ServiceProcess.ServiceBase.Run(New System.ServiceProcess.ServiceBase() {New SimulateLsnService()})
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'SimulateLsnService
        '
        Me.ServiceName = "simulateLsnService"

    End Sub

#End Region

    Private allDone As New ManualResetEvent(False)
    ''' <summary>
    ''' Drives getUpdate. When localListenerServer is true it is created with Timeout.Infinite for
    ''' both due time and period and never fires.
    ''' </summary>
    Private oTimer As Timer
    ''' <summary>
    ''' Drives getPanic_old, under the same localListenerServer switch as oTimer.
    ''' </summary>
    Private panicTimer As Timer
    ''' <summary>
    ''' The only timer created whatever the settings say; it drives checkListener every two seconds.
    ''' </summary>
    Private listenerTimer As Timer
    ''' <summary>
    ''' Created only when getLsnSystemInformation is true, so it stays Nothing otherwise;
    ''' getListenerSystemInformation is its only callback.
    ''' </summary>
    Private updateTimer As Timer

    Public Delegate Sub SetTextCallback(ByVal [text] As String)

    Private extendMode As Boolean = True
    ''' <summary>
    ''' Set in OnStart from the LsnConnString entry and used by QueryExecuter and
    ''' VersionReportToServer; it is Nothing until OnStart has run.
    ''' </summary>
    Dim LsnConnString As String = Nothing
    ''' <summary>
    ''' Connection string for the direct SQL polling in getUpdateInformation, getJobName and
    ''' getPanicInformation_Old.
    ''' </summary>
    Dim mainDBConnString As String = Nothing
    Public queryTimeout As Integer = 60000
    ''' <summary>
    ''' Loaded from the clientID setting in OnStart and used in the startup, version-report and stop
    ''' error reports; most other methods re-read the setting instead of using this field.
    ''' </summary>
    Private clientID As Integer = 0

    Private RXErrorLog() As RXUtility.ErrorLog

    ''' <summary>
    ''' Startup order matters: the connection strings and the web-service switch are set before
    ''' VersionReportToServer runs and before any timer can fire, since the callbacks read them. Any
    ''' exception, such as a missing setting, skips the remaining steps but is caught and logged.
    ''' OnStart then still returns normally, so the service control manager treats the service as
    ''' started, and any timers created before the failure keep running.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        Try

            ' ConnectionStrings(name) returns Nothing for an absent entry, so ToString then throws
            ' and the catch below reports it with clientID still 0.
            LsnConnString = System.Configuration.ConfigurationManager.ConnectionStrings("LsnConnString").ToString()
            mainDBConnString = System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString()

            ' The value is compared without regard to case. Only 'false' selects the in-process
            ' mobile engine; any other text, including an empty value, selects the web service.
            Select Case LCase(System.Configuration.ConfigurationManager.AppSettings("useWebService").ToString)
                Case "true"
                    PubVars.useWebService = True
                Case "false"
                    PubVars.useWebService = False
                Case Else
                    PubVars.useWebService = True
            End Select

            ' The proxy URL is set whichever path is chosen; SendUserProfiletoDB calls the proxy
            ' on both paths.
            PubVars.srv.Url = System.Configuration.ConfigurationManager.AppSettings("webService").ToString

            Select Case UCase(System.Configuration.ConfigurationManager.AppSettings("useWebService").ToString)
                Case "TRUE"
                    PubVars.useWebService = True
                Case "FALSE"
                    PubVars.useWebService = False
                Case Else
                    PubVars.useWebService = True
            End Select

            ' Converting the text to Integer fails for non-numeric input, which stops startup
            ' here; the error report then carries clientID=0.
            clientID = CType(System.Configuration.ConfigurationManager.AppSettings("clientID").ToString, Integer)

            settings.recordLogs = CType(System.Configuration.ConfigurationManager.AppSettings("logger"), Boolean)

            'vesion report to server
            VersionReportToServer()

            Dim getUpdateCB As TimerCallback = New TimerCallback(AddressOf getUpdate)
            ' When localListenerServer is true, the update, panic and system-information timers
            ' are left disarmed with Timeout.Infinite, so only checkListener runs; when it is
            ' false they are armed.
            If CType(System.Configuration.ConfigurationManager.AppSettings("localListenerServer"), Boolean) = True Then
                oTimer = New Timer(getUpdateCB, Nothing, Timeout.Infinite, Timeout.Infinite)
            Else
                ' First tick after 5 s. getUpdate then re-arms the timer with 10 000 ms, so after
                ' the first pass the spacing is about 10 s plus the time a pass takes.
                oTimer = New Timer(getUpdateCB, Nothing, 5000, 5000)
            End If

            '*****SET OLD VERSION OF PANIC QUERIES*****
            Dim oPanicCB As TimerCallback = New TimerCallback(AddressOf getPanic_old)
            ' Same switch for panics. When armed, the panic poll first runs after 5 s, and
            ' getPanic_old keeps a 5 s gap between passes.
            If CType(System.Configuration.ConfigurationManager.AppSettings("localListenerServer"), Boolean) = True Then
                panicTimer = New Timer(oPanicCB, Nothing, Timeout.Infinite, Timeout.Infinite)
            Else
                panicTimer = New Timer(oPanicCB, Nothing, 5000, 5000)
            End If


            ' The system-information report is optional; when this setting is false, updateTimer
            ' is never created.
            If CType(System.Configuration.ConfigurationManager.AppSettings("getLsnSystemInformation"), Boolean) = True Then
                Dim listenerUpdateCB As TimerCallback = New TimerCallback(AddressOf getListenerSystemInformation)
                If CType(System.Configuration.ConfigurationManager.AppSettings("localListenerServer"), Boolean) = True Then
                    updateTimer = New Timer(listenerUpdateCB, Nothing, Timeout.Infinite, Timeout.Infinite)
                Else
                    ' A due time of 0 makes the first report run at once on a pool thread; after
                    ' that it repeats every 300 000 ms, which is 5 minutes.
                    updateTimer = New Timer(listenerUpdateCB, Nothing, 0, 300000)
                End If

            End If
            Dim listenerCB As TimerCallback = New TimerCallback(AddressOf checkListener)
            ' The listener poll first runs after 2 s. checkListener stops the timer during a pass
            ' and re-arms it at 2 s in Finally.
            listenerTimer = New Timer(listenerCB, Nothing, 2000, 2000)

            ' The start banner is wrapped in an Exception so it can be passed to ErrorLog.Log; it
            ' marks a successful start, not an error.
            ErrorLog.Log(New Exception("**********RX.AutoDespatch.Integrator.Service STARTED!**********"), "")
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: OnStart")
            Call errorHandler.logServerError(ex, 2012, "Startup: clientID=" & clientID)
        End Try

    End Sub


    ''' <summary>
    ''' Registers this service's product version, host and listener database through
    ''' USP_LIC_UpdateVersion on the listener connection, once per start. A failure to connect or
    ''' execute is logged and reported, and startup carries on to the timers.
    ''' </summary>
    Private Sub VersionReportToServer()

        ' ProductVersion is read from the version resource of the executing assembly's file.
        Dim appVersion As String = FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly().Location).ProductVersion
        Dim versionDt As DateTime = DateTime.Now
        Dim localIp As String = GetLocalIp()
        Dim localPcName As String = GetPCName()

        Dim db = System.Configuration.ConfigurationManager.ConnectionStrings("LsnConnString").ToString()
        ' The connection string's database, under any of its keywords and in any position. For
        ' "Server=S1;Database=D1;" the result is "D1".
        Dim database As String = New SqlClient.SqlConnectionStringBuilder(db).InitialCatalog

        Dim svr = System.Configuration.ConfigurationManager.ConnectionStrings("LsnConnString").ToString()
        ' The server name is read the same way. For the example above it is "S1".
        Dim server As String = New SqlClient.SqlConnectionStringBuilder(svr).DataSource

        ' Joins the host and the listener location as 'PC [server].[database]'. With machine PC1
        ' and the example string above, this gives 'PC1 [S1].[D1]'.
        Dim appInfo As String = localPcName + " [" + server + "].[" + database + "]"

        ' Using disposes the connection on every exit, including the caught failure path.
        Using conn As SqlClient.SqlConnection = New SqlClient.SqlConnection(LsnConnString)

            Dim command As SqlClient.SqlCommand = New SqlClient.SqlCommand("USP_LIC_UpdateVersion", conn)
            Try
                ' Open sits inside the Try, so an unreachable server is logged and reported rather
                ' than aborting OnStart.
                conn.Open()
                command.CommandType = CommandType.StoredProcedure
                command.Parameters.Add(New SqlClient.SqlParameter("@AppName", "SIMULATELSNSERVICE"))
                command.Parameters.Add(New SqlClient.SqlParameter("@AppInfo", appInfo))
                command.Parameters.Add(New SqlClient.SqlParameter("@AppVersion", appVersion.ToString))
                command.Parameters.Add(New SqlClient.SqlParameter("@VersionDt", versionDt))
                command.Parameters.Add(New SqlClient.SqlParameter("@LocalIp", localIp))
                command.Parameters.Add(New SqlClient.SqlParameter("@LocalPcName", localPcName))

                command.ExecuteNonQuery()

            Catch ex As Exception
                Call ErrorLog.Log(ex, "METHOD: VersionReportToServer")
                Call errorHandler.logServerError(ex, 299701, "Main.cs.RX.Integrator-ExecuteVersionSP(USP_LIC_UpdateVersion)" & clientID)
            End Try
        End Using
    End Sub

#Region "Get LoC IP and PcName"
    ''' <summary>
    ''' Returns the first IPv4 address DNS lists for this host, in the order GetHostEntry gives
    ''' them; IPv6 entries are skipped. If there is none, or the lookup throws, the marker text
    ''' 'NO_IP_ADDRESS' is returned.
    ''' </summary>
    Shared Function GetLocalIp() As String
        Dim localIp As String = "NO_IP_ADDRESS"
        Try
            Dim ipList As New List(Of System.Net.IPAddress)
            Dim ipAddr As Net.IPAddress
            For Each ipAddr In System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName()).AddressList
                If ipAddr.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                    localIp = ipAddr.ToString
                    Exit For
                End If
            Next
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: GetLocalIP")
        End Try

        Return localIp

    End Function


    ''' <summary>
    ''' Returns Environment.MachineName, or 'NO_PC_NAME' if reading it throws.
    ''' </summary>
    Shared Function GetPCName() As String

        Dim localPcName As String = "NO_PC_NAME"

        Try
            localPcName = Environment.MachineName
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: GetPCName")
        End Try

        Return localPcName

    End Function

#End Region


    ''' <summary>
    ''' Disposing a timer stops its future ticks, but a callback already in the middle of a pass
    ''' runs to its end.
    ''' </summary>
    Protected Overrides Sub OnStop()
        Try

            ' If OnStart failed before listenerTimer was created, this call throws and the catch
            ' logs it, so the stop banner is not written.
            listenerTimer.Dispose()
            oTimer.Dispose()
            ErrorLog.Log(New Exception("**********RX.AutoDespatch.Integrator.Service STOPPED!**********"), "")
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: OnStop")
            Call errorHandler.logServerError(ex, 2013, "OnStop: clientID=" & clientID)
        End Try

    End Sub

    ''' <summary>
    ''' Sends the listener's system information from DAL to the back end. The timer is stopped first
    ''' and re-armed in Finally at 300 000 ms, so a slow pass is not joined by a second tick, and
    ''' the next pass starts five minutes after this one ends, even after a failure.
    ''' </summary>
    Private Sub getListenerSystemInformation(ByVal state As Object)
        '*****GET LISTENER SPECIFIC INFORMATION AND SEND TO SERVER******
        Try

            updateTimer.Change(Timeout.Infinite, Timeout.Infinite)
            Dim dal As DAL = New DAL()
            Dim ds As DataSet = New DataSet

            ds = dal.getListenerUpdateInformation

            Dim xml As String = ds.GetXml
            ' With no tables there is nothing to send, and the send is skipped.
            If ds.Tables.Count > 0 Then
                If PubVars.useWebService = False Then
                    Dim m As mobileEngine.mobile = New mobileEngine.mobile
                    ' clientID is read again from configuration on each pass rather than taken
                    ' from the field.
                    m.getListenerSystemInformation(ds, CType(System.Configuration.ConfigurationManager.AppSettings("clientID").ToString, Integer))
                Else
                    PubVars.srv.getListenerSystemInformation(ds, CType(System.Configuration.ConfigurationManager.AppSettings("clientID").ToString, Integer))
                End If
            End If
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: getListenerSystemInformation")
            Call errorHandler.logServerError(ex, 2300, "SimulateLsnService: clientID=" & System.Configuration.ConfigurationManager.AppSettings("clientID").ToString)
        Finally

            updateTimer.Change(300000, 300000)

        End Try

    End Sub

    ''' <summary>
    ''' Polls the listener for this client's pending notifications and hands each to a handler
    ''' chosen by NotifyType. Each handler catches its own errors and writes its own failure status,
    ''' so one bad notification does not stop the rest of the batch. An error in the poll itself is
    ''' reported with the lowest NotifyID of the batch.
    ''' </summary>
    Private Sub checkListener(ByVal state As Object)
        Dim sqlParam As System.Data.SqlClient.SqlParameter
        Dim ds As DataSet = New DataSet
        Dim notifyID = 0
        Dim dal As DAL = New DAL

        Try
            listenerTimer.Change(Timeout.Infinite, Timeout.Infinite)
            '*****GET LISTENER NOTIFICATIONS******
            ds = dal.checkListener(CType(System.Configuration.ConfigurationManager.AppSettings("clientID").ToString, Integer))

            ' A result with no tables means there is nothing pending on this pass.
            If ds.Tables.Count > 0 Then

                Dim drarray() As DataRow
                ' Rows are sorted by NotifyID ascending, so they are handled lowest ID first; IDs
                ' 7, 3 and 5 are handled as 3, 5, 7.
                drarray = ds.Tables("notify").Select(Nothing, "NotifyID ASC")

                If Not drarray Is Nothing Then
                    ' notifyID holds the first, lowest ID, and only for the error report in the
                    ' catch below.
                    notifyID = CType(drarray(0)("NotifyID").ToString, Integer)
                    For n As Integer = 0 To UBound(drarray)
                        Dim notifyType As String = drarray(n)("NotifyType").ToString
                        ' Types not listed here match no case and are skipped without any
                        ' write-back.
                        Select Case notifyType
                            Case "DESPATCH"
                                ' The despatch is sent first, then the user profile for the same
                                ' OB number and device is uploaded. The upload runs even when the
                                ' despatch failed, since sendDespatch catches its own errors.
                                Call sendDespatch(CType(drarray(n)("NotifyID").ToString, Integer), drarray(n)("MobileDevice").ToString, drarray(n)("OBNumber").ToString)
                                Call SendUserProfiletoDB(drarray(n)("OBNumber").ToString, drarray(n)("MobileDevice").ToString)
                            Case "DESPCANCEL"
                                Call cancelDespatch(CType(drarray(n)("NotifyID").ToString, Integer), drarray(n)("MobileDevice").ToString, drarray(n)("OBNumber").ToString)
                            Case "TECHCALL"
                                Call logTechCall(CType(drarray(n)("NotifyID").ToString, Integer))
                            Case "TECHTEST"
                                Call logTest(CType(drarray(n)("NotifyID").ToString, Integer))
                            Case "MESSAGING"
                                Call logMessage(CType(drarray(n)("NotifyID").ToString, Integer), drarray(n)("MobileDevice").ToString)
                            Case "BREAKREQ"
                                Call logBreak(CType(drarray(n)("NotifyID").ToString, Integer), drarray(n)("MobileDevice").ToString)
                            Case "PANIC"
                                Call cancelPanic(CType(drarray(n)("NotifyID").ToString, Integer), drarray(n)("MobileDevice").ToString)
                            Case "STATUS"
                                Call changeDeviceStatus(CType(drarray(n)("NotifyID").ToString, Integer), drarray(n)("MobileDevice").ToString)

                            Case "RESET"
                                Call resetArea(CType(drarray(n)("NotifyID").ToString, Integer), drarray(n)("MobileDevice").ToString)
                        End Select
                    Next
                End If
            End If
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: CheckListener")
            Call errorHandler.logServerError(ex, 2002, "notifyID: " & notifyID)

        Finally
            If Not sqlParam Is Nothing Then
                sqlParam = Nothing
            End If

            If Not IsNothing(ds) Then               'MEMORY LEAK - TABLES WERE NOT BEING RELEASED
                ds.Dispose()
                ds = Nothing
            End If

            ' Re-armed in Finally, so polling resumes two seconds after this pass ends, whether it
            ' succeeded or not.
            listenerTimer.Change(2000, 2000)
        End Try

    End Sub

    ''' <summary>
    ''' Sends each detail row of a DESPATCH notification to the back end as a response call. The
    ''' result is written back to the listener as an UPDATE OB STATUS document: 'logged' when the
    ''' back end returns true, otherwise 'failed' with its message. Before sending, the five
    ''' PasswordFalse values are placed in one of several fixed orders, and the stored password is
    ''' decrypted where that succeeds.
    ''' </summary>
    Private Sub sendDespatch(ByVal notifyID As Integer, ByVal mobileDevice As String, ByVal OBnumber As String)

        Dim ds As DataSet = New DataSet
        Dim m As mobileEngine.mobile = New mobileEngine.mobile()
        Dim dal As DAL = New DAL

        Try
            ' DAL returns the detail rows for this notification and device. A result with no
            ' tables means nothing is sent and no status is written.
            ds = dal.getListenerDetail(notifyID, mobileDevice)
            If ds.Tables.Count > 0 Then
                Dim drarray() As DataRow
                drarray = ds.Tables(0).Select()
                For v As Integer = 0 To UBound(drarray)
                    Dim passwords(4) As String
                    ' Picks one of the fixed orderings by the index RandomNumber returns and
                    ' splits it into five slot numbers.
                    Dim intArray As String() = (New String() {"3,4,0,1,2", "2,1,4,3,0", "1,0,3,4,2", "0,3,4,2,1", "1,4,2,3,0"})(RandomNumber(0, 4)).Split(","c)
                    ' Each ordering is a permutation of 0 to 4, and PasswordFalse(t+1) goes to
                    ' slot intArray(t). With '3,4,0,1,2', PasswordFalse1 lands in slot 3,
                    ' PasswordFalse2 in 4, PasswordFalse3 in 0, PasswordFalse4 in 1 and
                    ' PasswordFalse5 in 2. Slots 0 to 4 then hold False3, False4, False5, False1,
                    ' False2.
                    For t As Integer = 0 To 4
                        Select Case t
                            Case 0
                                passwords(CType(intArray(t), Integer)) = drarray(v)("PasswordFalse1").ToString
                            Case 1
                                passwords(CType(intArray(t), Integer)) = drarray(v)("PasswordFalse2").ToString
                            Case 2
                                passwords(CType(intArray(t), Integer)) = drarray(v)("PasswordFalse3").ToString
                            Case 3
                                passwords(CType(intArray(t), Integer)) = drarray(v)("PasswordFalse4").ToString
                            Case 4
                                passwords(CType(intArray(t), Integer)) = drarray(v)("PasswordFalse5").ToString
                        End Select
                    Next
                    Dim combinedPasswords As String = Nothing
                    For t As Integer = 0 To UBound(passwords)
                        combinedPasswords += passwords(t)
                        If t < UBound(passwords) Then
                            combinedPasswords = combinedPasswords + ";"
                        End If

                    Next


                    Dim ds1 As DataSet = New DataSet

                    'Categorise Key Holders
                    Dim xmlReader As System.Xml.XmlReader

                    ' The KEYHOLDERS column holds a fragment of repeated elements. Wrapping it in
                    ' one root element lets ReadXml parse it, and each repeated element becomes a
                    ' row from which only NAME is kept. An empty column gives no table and no rows.
                    xmlReader = System.Xml.XmlReader.Create(New System.IO.StringReader("<KEYHOLDERS>" + drarray(v)("KEYHOLDERS").ToString + "</KEYHOLDERS>"))

                    ds1.ReadXml(xmlReader)
                    ' With no inferred table, an empty row array is used. The loop below then does
                    ' not run, keyholders stays Nothing, and Nothing is what gets sent.
                    Dim rowKeyholder() As DataRow = If(ds1.Tables.Count > 0, ds1.Tables(0).Select, New DataRow() {})
                    Dim keyholders() As String
                    For r As Integer = 0 To UBound(rowKeyholder)
                        ' The array grows by one element per row with ReDim Preserve; two
                        ' keyholder rows give a two-element array of their NAME values.
                        ReDim Preserve keyholders(r)
                        keyholders(r) = rowKeyholder(r)("NAME").ToString
                    Next

                    ' This local clientID hides the class field and is re-read from configuration
                    ' for every row.
                    Dim clientID As Integer = CType(System.Configuration.ConfigurationManager.AppSettings("clientID").ToString, Integer)

                    Dim remoteSecure As Boolean = False
                    Dim remoteCode As String = Nothing

                    Dim encryptionCheck As String = String.Empty
                    ' If DecryptString returns True, the row's password column is overwritten with
                    ' the decrypted text before it is sent. If it returns False, the stored value
                    ' is sent unchanged.
                    If RXUtility.Crypto.DecryptString("<DECRYPTION_KEY>", drarray(v)("password"), encryptionCheck) = True Then
                        drarray(v)("password") = encryptionCheck
                    End If

                    If PubVars.useWebService = False Then
                        ' The engine call joins the response instructions and the directions with
                        ' '.', and its result's booleanValue and message are read below.
                        With m.logSimpleResponseCall(clientID, drarray(v)("OBNumber").ToString, mobileDevice, drarray(v)("AlarmType").ToString, drarray(v)("Client").ToString, drarray(v)("address").ToString, drarray(v)("ResponseInst").ToString + _
                          "." + drarray(v)("Directions").ToString, drarray(v)("Barcode").ToString, drarray(v)("Latitude").ToString, drarray(v)("Longitude").ToString, drarray(v)("password").ToString, passwords, keyholders)
                            remoteSecure = .booleanValue
                            remoteCode = .message
                        End With
                    Else
                        ' The web-service call joins the same two text fields with no separator
                        ' and also passes the showpassword column.
                        With PubVars.srv.logSimpleResponseCallPassword(clientID, drarray(v)("OBNumber").ToString, mobileDevice, drarray(v)("AlarmType").ToString, drarray(v)("Client").ToString, drarray(v)("address").ToString, drarray(v)("ResponseInst").ToString + _
                          drarray(v)("Directions").ToString, drarray(v)("Barcode").ToString, drarray(v)("Latitude").ToString, drarray(v)("Longitude").ToString, drarray(v)("password").ToString, passwords, keyholders, drarray(v)("showpassword"))
                            remoteSecure = .booleanValue
                            remoteCode = .message
                        End With
                    End If
                    ' False from either path gives a 'failed' document with the back end's message
                    ' as the report; true gives 'logged' with an empty report. Element names here
                    ' are in mixed case, unlike the upper-case failure document built in the
                    ' catch.
                    If remoteSecure = False Then
                        Dim updateDoc = "<DESPATCH>"
                        updateDoc += "<NotifyId>" & drarray(v)("NotifyId").ToString & "</NotifyId>"
                        updateDoc += "<OBNumber>" & drarray(v)("OBNumber").ToString & "</OBNumber>"
                        ' The document's MobileDevice takes the row's DeviceName, while the DAL
                        ' call is keyed by the mobileDevice argument.
                        updateDoc += "<MobileDevice>" & drarray(v)("DeviceName").ToString & "</MobileDevice>"
                        updateDoc += "<Status>failed</Status>"
                        ' SendDate is the current local time rewritten by formatDate as 'dd MMM
                        ' yyyy HH:mm:ss'.
                        updateDoc += "<SendDate>" & formatDate(Now.ToString) & "</SendDate>"
                        updateDoc += "<latitude></latitude>"
                        updateDoc += "<longitude></longitude>"
                        updateDoc += "<barcode></barcode>"
                        updateDoc += "<report>" & remoteCode & "</report></DESPATCH>"
                        Call dal.updateListener(mobileDevice, "UPDATE OB STATUS", updateDoc)
                    Else


                        Dim updateDoc = "<DESPATCH>"
                        updateDoc += "<NotifyId>" & drarray(v)("NotifyId").ToString & "</NotifyId>"
                        updateDoc += "<OBNumber>" & drarray(v)("OBNumber").ToString & "</OBNumber>"
                        updateDoc += "<MobileDevice>" & drarray(v)("DeviceName").ToString & "</MobileDevice>"
                        updateDoc += "<Status>logged</Status>"
                        updateDoc += "<SendDate>" & formatDate(Now.ToString) & "</SendDate>"
                        updateDoc += "<latitude></latitude>"
                        updateDoc += "<longitude></longitude>"
                        updateDoc += "<barcode></barcode>"
                        updateDoc += "<report></report></DESPATCH>"


                        Call dal.updateListener(mobileDevice, "UPDATE OB STATUS", updateDoc)
                    End If
                Next
            End If
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: SendDespatch")
            ' An exception whose message names the missing AlarmType column of NOTIFYDETAIL is
            ' only logged locally. No failure document is written and no server error is raised.
            If InStr(ex.Message, "Column 'AlarmType' does not belong to table NOTIFYDETAIL") > 0 Then
            Else
                ' Any other failure writes a 'failed' document built from the method's arguments,
                ' with the exception message as the report, because the row values may not be
                ' available at this point.
                Dim updateDoc = "<DESPATCH>"
                updateDoc += "<NOTIFYID>" & notifyID & "</NOTIFYID>"
                updateDoc += "<OBNUMBER>" & OBnumber & "</OBNUMBER>"
                updateDoc += "<MOBILEDEVICE>" & mobileDevice & "</MOBILEDEVICE>"
                updateDoc += "<STATUS>failed</STATUS>"
                updateDoc += "<SENDDATE>" & formatDate(Now.ToString) & "</SENDDATE>"
                updateDoc += "<LATITUDE></LATITUDE>"
                updateDoc += "<LONGITUDE></LONGITUDE>"
                updateDoc += "<BARCODE></BARCODE>"
                updateDoc += "<REPORT>" & ex.Message & "</REPORT></DESPATCH>"

                Call dal.updateListener(mobileDevice, "UPDATE OB STATUS", updateDoc)

                Call errorHandler.logServerError(ex, 2000, "deviceID: " & mobileDevice & "; OBnumber: " & OBnumber)
            End If
        Finally
            ' ds and the engine instance are disposed on every path, including after a failure.
            If Not IsNothing(ds) Then
                ds.Dispose()
                ds = Nothing
            End If

            If Not IsNothing(m) Then
                m.Dispose()
                m = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Uploads the user-profile rows DAL returns for an OB number and device. It always calls the
    ''' web-service proxy, even when useWebService is False. Only rows whose table has a PHOTO
    ''' column are sent, each as DeviceID, OBNumber and sixteen profile columns in a fixed order.
    ''' </summary>
    Private Sub SendUserProfiletoDB(ByVal OBNumber As String, ByVal DeviceID As String)

        Try
            Dim dal As DAL = New DAL
            Dim ds As DataSet = dal.getUserProfiletoDB(OBNumber, DeviceID)

            ' A Nothing DataSet skips the upload. A DataSet with no tables throws on Tables(0),
            ' and the catch reports it.
            If Not IsNothing(ds) Then
                Dim drarray() As DataRow
                drarray = ds.Tables(0).Select()

                If drarray.Length > 0 Then
                    For userProfile As Integer = 0 To UBound(drarray)
                        If drarray(userProfile).Table.Columns.Contains("PHOTO") Then
                            ' AGE is passed as the raw column value; every other field is
                            ' converted with ToString.
                            PubVars.srv.uploadUserProfiletoDB(DeviceID, OBNumber, drarray(userProfile)("AGE"), drarray(userProfile)("GENDER").ToString, drarray(userProfile)("HEIGHT").ToString, drarray(userProfile)("HAICOLOUR").ToString, drarray(userProfile)("EYECOLOUR").ToString, drarray(userProfile)("BUILD").ToString, drarray(userProfile)("RACE").ToString, drarray(userProfile)("NATIONALITY").ToString, drarray(userProfile)("LANGUAGE").ToString, drarray(userProfile)("VEHICLEREG").ToString, drarray(userProfile)("VEHICLEMAKE").ToString, drarray(userProfile)("VEHICLEBODYTYPE").ToString, drarray(userProfile)("VEHICLECOLOUR").ToString, drarray(userProfile)("MEDICAL").ToString, drarray(userProfile)("MEDICALSYMPTOMS").ToString, drarray(userProfile)("PHOTO").ToString)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: SendUserProfiletoDB")
            Call errorHandler.logServerError(ex, 127000, "UserProfile error; OBnumber=" & OBNumber & "; deviceID=" & DeviceID)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the back end to cancel each despatch in the notification's detail rows, by OB number
    ''' and DeviceName. It writes 'logged' or 'failed' back to the listener in the same document
    ''' layout sendDespatch uses.
    ''' </summary>
    Private Sub cancelDespatch(ByVal notifyID As Integer, ByVal mobileDevice As String, ByVal OBnumber As String)

        Dim ds As DataSet = New DataSet
        Dim m As mobileEngine.mobile = New mobileEngine.mobile()
        Dim dal As DAL = New DAL

        Try
            ds = dal.getListenerDetail(notifyID, mobileDevice)
            If ds.Tables.Count > 0 Then
                Dim drarray() As DataRow
                drarray = ds.Tables(0).Select(Nothing)
                For v As Integer = 0 To UBound(drarray)
                    Dim remoteSecure As Boolean = False
                    Dim remoteCode As String = Nothing
                    If PubVars.useWebService = False Then
                        With m.cancelDespatch(CType(System.Configuration.ConfigurationManager.AppSettings("clientID").ToString, Integer), drarray(v)("OBNumber").ToString, drarray(v)("DeviceName").ToString)
                            remoteSecure = .booleanValue
                            remoteCode = .message
                        End With
                    Else
                        With PubVars.srv.cancelDespatch(CType(System.Configuration.ConfigurationManager.AppSettings("clientID").ToString, Integer), drarray(v)("OBNumber").ToString, drarray(v)("DeviceName").ToString)
                            remoteSecure = .booleanValue
                            remoteCode = .message
                        End With
                    End If
                    If remoteSecure = False Then
                        Dim updateDoc = "<DESPATCH>"
                        updateDoc += "<NotifyId>" & drarray(v)("NotifyId").ToString & "</NotifyId>"
                        updateDoc += "<OBNumber>" & drarray(v)("OBNumber").ToString & "</OBNumber>"
                        updateDoc += "<MobileDevice>" & drarray(v)("DeviceName").ToString & "</MobileDevice>"
                        updateDoc += "<Status>failed</Status>"
                        updateDoc += "<SendDate>" & formatDate(Now.ToString) & "</SendDate>"
                        updateDoc += "<latitude></latitude>"
                        updateDoc += "<longitude></longitude>"
                        updateDoc += "<barcode></barcode>"
                        updateDoc += "<report>" & remoteCode & "</report></DESPATCH>"
                        Call dal.updateListener(mobileDevice, "UPDATE OB STATUS", updateDoc)
                    Else


                        Dim updateDoc = "<DESPATCH>"
                        updateDoc += "<NotifyId>" & drarray(v)("NotifyId").ToString & "</NotifyId>"
                        updateDoc += "<OBNumber>" & drarray(v)("OBNumber").ToString & "</OBNumber>"
                        updateDoc += "<MobileDevice>" & drarray(v)("DeviceName").ToString & "</MobileDevice>"
                        updateDoc += "<Status>logged</Status>"
                        updateDoc += "<SendDate>" & formatDate(Now.ToString) & "</SendDate>"
                        updateDoc += "<latitude></latitude>"
                        updateDoc += "<longitude></longitude>"
                        updateDoc += "<barcode></barcode>"
                        updateDoc += "<report></report></DESPATCH>"


                        Call dal.updateListener(mobileDevice, "UPDATE OB STATUS", updateDoc)
                    End If

                Next
            End If
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: CancelDespatch")

            Dim updateDoc = "<DESPATCH>"
            updateDoc += "<NotifyId>" & notifyID & "</NotifyId>"
            updateDoc += "<OBNumber>" & OBnumber & "</OBNumber>"
            updateDoc += "<MobileDevice>" & mobileDevice & "</MobileDevice>"
            updateDoc += "<Status>failed</Status>"
            updateDoc += "<SendDate>" & formatDate(Now.ToString) & "</SendDate>"
            updateDoc += "<latitude></latitude>"
            updateDoc += "<longitude></longitude>"
            updateDoc += "<barcode></barcode>"
            updateDoc += "<report>" & ex.Message & "</report></DESPATCH>"


            ' UCase turns the whole failure document into upper case, including element names, the
            ' status and the exception message, so it reads <DESPATCH><NOTIFYID>... with status
            ' FAILED.
            Call dal.updateListener(mobileDevice, "UPDATE OB STATUS", UCase(updateDoc))

            Call errorHandler.logServerError(ex, 2009, "cancelDespatch: deviceID=" & mobileDevice & "; OBNumber=" & OBnumber & "; NotifyID=" & notifyID)
        Finally
            If Not IsNothing(ds) Then
                ds.Dispose()
                ds = Nothing
            End If

            If Not IsNothing(m) Then
                m.Dispose()
                m = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Forwards a TECHCALL notification to the in-process engine whatever useWebService says, then
    ''' records 'logged' or 'failed' through USP_MB_UPDATESERVICESTATUS. The detail comes from
    ''' USP_MB_NOTIFY_DETAILS as XML in an output parameter, which QueryExecuter parses into the
    ''' NOTIFYDETAIL table; only the first row of that table is used.
    ''' </summary>
    Private Sub logTechCall(ByVal jobID As Integer)

        ' apptID, techCallID and deviceID are filled in before the engine call, so the failure
        ' document in the catch can name the job. If the failure comes earlier, they keep 0, 0 and
        ' Nothing.
        Dim apptID As Integer = 0
        Dim techCallID As Integer = 0
        Dim deviceID As String = Nothing
        ' One slot is enough, since each status write sends only @UpdateDoc.
        Dim params(0) As System.Data.SqlClient.SqlParameter
        Dim m As mobileEngine.mobile = New mobileEngine.mobile
        Dim ds As DataSet = New DataSet

        Try
            Dim detailParams(1) As System.Data.SqlClient.SqlParameter
            ' Size -1 makes @ProcOutPut a varchar(max) output parameter, which is the kind
            ' QueryExecuter looks for when it reads back the result XML.
            detailParams(0) = New System.Data.SqlClient.SqlParameter("@ProcOutPut", SqlDbType.VarChar, -1, ParameterDirection.Output, False, 10, 0, "", DataRowVersion.Current, "")
            detailParams(1) = New System.Data.SqlClient.SqlParameter("@NotifyID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, jobID)
            ' If the procedure fails, QueryExecuter returns Nothing. The Tables access below then
            ' throws into the catch, which still records a failed status.
            ds = QueryExecuter("USP_MB_NOTIFY_DETAILS", detailParams)
            Dim dr() As DataRow
            dr = ds.Tables("NOTIFYDETAIL").Select(Nothing)
            If dr.Length > 0 Then
                apptID = CType(dr(0)("notifyID").ToString, Integer)
                techCallID = CType(dr(0)("jobLink").ToString, Integer)
                deviceID = dr(0)("deviceName").ToString()
                ' scheduleDate is parsed with the current culture; text that does not parse
                ' throws, and the job is recorded as failed.
                Dim scheduleDate As Date = CType(dr(0)("scheduleDate").ToString, Date)
                Dim notes As String = Nothing
                ' Notes is read in its own Try, so a detail table without a Notes column sends
                ' Nothing instead of failing the call.
                Try
                    notes = dr(0)("Notes").ToString()
                Catch ex As Exception

                End Try
                With m.logTechCall(dr(0)("deviceName").ToString, scheduleDate, dr(0)("address").ToString, dr(0)("FaultType").ToString, CType(dr(0)("JobLink").ToString, Integer), notes, dr(0)("Latitude").ToString, dr(0)("Longitude").ToString, dr(0)("Barcode").ToString, dr(0)("CustCode").ToString)
                    If Not .booleanValue Then
                        Dim updateDoc = "<TECHCALL>"
                        updateDoc += "<NotifyId>" & dr(0)("NotifyId").ToString & "</NotifyId>"
                        updateDoc += "<JobLink>" & dr(0)("JobLink").ToString & "</JobLink>"
                        updateDoc += "<MobileDevice>" & dr(0)("DeviceName").ToString & "</MobileDevice>"
                        updateDoc += "<Status>failed</Status>"
                        updateDoc += "<SendDate>" & formatDate(Now.ToString) & "</SendDate>"
                        updateDoc += "<latitude></latitude>"
                        updateDoc += "<longitude></longitude>"
                        updateDoc += "<barcode></barcode>"
                        updateDoc += "<report></report></TECHCALL>"

                        ' A new SqlParameter is built for every write, because a parameter already
                        ' added to one command's collection cannot be added to another.
                        params(0) = New System.Data.SqlClient.SqlParameter("@UpdateDoc", SqlDbType.VarChar, -1, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, updateDoc)
                        QueryExecuter("USP_MB_UPDATESERVICESTATUS", params)
                    Else
                        Dim updateDoc = "<TECHCALL>"
                        updateDoc += "<NotifyId>" & dr(0)("NotifyId").ToString & "</NotifyId>"
                        updateDoc += "<JobLink>" & dr(0)("JobLink").ToString & "</JobLink>"
                        updateDoc += "<MobileDevice>" & dr(0)("DeviceName").ToString & "</MobileDevice>"
                        updateDoc += "<Status>logged</Status>"
                        updateDoc += "<SendDate>" & formatDate(Now.ToString) & "</SendDate>"
                        updateDoc += "<latitude></latitude>"
                        updateDoc += "<longitude></longitude>"
                        updateDoc += "<barcode></barcode>"
                        updateDoc += "<report></report></TECHCALL>"

                        params(0) = New System.Data.SqlClient.SqlParameter("@UpdateDoc", SqlDbType.VarChar, -1, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, updateDoc)
                        QueryExecuter("USP_MB_UPDATESERVICESTATUS", params)
                    End If
                End With
            End If
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: LogTechCall")

            Dim updateDoc = "<TECHCALL>"
            updateDoc += "<NotifyId>" & apptID & "</NotifyId>"
            updateDoc += "<JobLink>" & techCallID & "</JobLink>"
            updateDoc += "<MobileDevice>" & deviceID & "</MobileDevice>"
            updateDoc += "<Status>failed</Status>"
            updateDoc += "<SendDate>" & formatDate(Now.ToString) & "</SendDate>"
            updateDoc += "<latitude></latitude>"
            updateDoc += "<longitude></longitude>"
            updateDoc += "<barcode></barcode>"
            updateDoc += "<report></report></TECHCALL>"

            params(0) = New System.Data.SqlClient.SqlParameter("@UpdateDoc", SqlDbType.VarChar, -1, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, updateDoc)
            ' If this failure write also fails, QueryExecuter catches and logs it, so the catch
            ' here goes on to report the original error.
            QueryExecuter("USP_MB_UPDATESERVICESTATUS", params)
            Call errorHandler.logServerError(ex, 2007, "logTechCall: notifyID=" & apptID & ";deviceID=" & deviceID)

        Finally
            If Not IsNothing(ds) Then
                ds.Dispose()
                ds = Nothing
            End If

            If Not IsNothing(m) Then
                m.Dispose()
                m = Nothing
            End If


        End Try
    End Sub

    ''' <summary>
    ''' Sends a TECHTEST notification's detail to the engine's sendTestData and records the outcome
    ''' as a TECHCALL status document through USP_MB_UPDATESERVICESTATUS. Unlike logTechCall, a
    ''' failure here is only logged and reported; no failed status is written.
    ''' </summary>
    Private Sub logTest(ByVal jobID As Integer)

        Dim ds As DataSet = New DataSet
        Dim m As mobileEngine.mobile = New mobileEngine.mobile

        Try
            Dim detailParams(1) As System.Data.SqlClient.SqlParameter
            detailParams(0) = New System.Data.SqlClient.SqlParameter("@ProcOutPut", SqlDbType.VarChar, -1, ParameterDirection.Output, False, 10, 0, "", DataRowVersion.Current, "")
            detailParams(1) = New System.Data.SqlClient.SqlParameter("@NotifyID", SqlDbType.Int, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, jobID)
            ds = QueryExecuter("USP_MB_NOTIFY_DETAILS", detailParams)

            Dim dr() As DataRow
            dr = ds.Tables("NOTIFYDETAIL").Select(Nothing)
            If dr.Length > 0 Then
                ' The eleventh argument is Nothing. Every other value comes from the first
                ' NOTIFYDETAIL row, with notifyID and jobLink converted to Integer.
                With m.sendTestData(dr(0)("deviceName").ToString, CType(dr(0)("notifyID").ToString, Integer), dr(0)("notifyType").ToString, CType(dr(0)("jobLink").ToString, Integer), dr(0)("OBNumber").ToString, dr(0)("signalTime").ToString, dr(0)("alarmType").ToString, dr(0)("zone").ToString, dr(0)("zoneDesc").ToString, dr(0)("actualInfo").ToString, Nothing, dr(0)("decoder").ToString, dr(0)("transmitter").ToString)

                    Dim params(0) As System.Data.SqlClient.SqlParameter
                    If Not .booleanValue Then
                        Dim updateDoc = "<TECHCALL>"
                        updateDoc += "<NotifyId>" & dr(0)("NotifyId").ToString & "</NotifyId>"
                        updateDoc += "<JobLink>" & dr(0)("JobLink").ToString & "</JobLink>"
                        updateDoc += "<MobileDevice>" & dr(0)("DeviceName").ToString & "</MobileDevice>"
                        updateDoc += "<Status>failed</Status>"
                        updateDoc += "<SendDate>" & formatDate(Now.ToString) & "</SendDate>"
                        updateDoc += "<latitude></latitude>"
                        updateDoc += "<longitude></longitude>"
                        updateDoc += "<barcode></barcode>"
                        updateDoc += "<report></report></TECHCALL>"

                        params(0) = New System.Data.SqlClient.SqlParameter("@UpdateDoc", SqlDbType.VarChar, -1, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, updateDoc)
                        QueryExecuter("USP_MB_UPDATESERVICESTATUS", params)
                    Else
                        Dim updateDoc = "<TECHCALL>"
                        updateDoc += "<NotifyId>" & dr(0)("NotifyId").ToString & "</NotifyId>"
                        updateDoc += "<JobLink>" & dr(0)("JobLink").ToString & "</JobLink>"
                        updateDoc += "<MobileDevice>" & dr(0)("DeviceName").ToString & "</MobileDevice>"
                        updateDoc += "<Status>logged</Status>"
                        updateDoc += "<SendDate>" & formatDate(Now.ToString) & "</SendDate>"
                        updateDoc += "<latitude></latitude>"
                        updateDoc += "<longitude></longitude>"
                        updateDoc += "<barcode></barcode>"
                        updateDoc += "<report></report></TECHCALL>"

                        params(0) = New System.Data.SqlClient.SqlParameter("@UpdateDoc", SqlDbType.VarChar, -1, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, updateDoc)
                        QueryExecuter("USP_MB_UPDATESERVICESTATUS", params)
                    End If
                End With
            End If
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: LogTest")
            Call errorHandler.logServerError(ex, 2005, "logTest")

        Finally
            If Not IsNothing(ds) Then
                ds.Dispose()
                ds = Nothing
            End If

            If Not IsNothing(m) Then
                m.Dispose()
                m = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Sends a listener message to a device through insertValues('sendMessage', ...) on the engine
    ''' or the web service, then records the outcome with updateCommunication. Only the first detail
    ''' row is read.
    ''' </summary>
    Private Sub logMessage(ByVal notifyID As Integer, ByVal mobileDevice As String)
        Dim errorText As String = Nothing
        Dim msgStr As String = Nothing
        Dim ds As DataSet = New DataSet
        'LOGS A MESSAGE SENT FROM THE LISTENER
        Dim m As mobileEngine.mobile = New mobileEngine.mobile
        Dim dal As DAL = New DAL
        Try
            ds = dal.getListenerDetail(notifyID, mobileDevice)
            If ds.Tables.Count > 0 Then
                Dim drarray() As DataRow
                drarray = ds.Tables(0).Select()
                ' The five values are positional: device, message text, message ID, the constant 2
                ' and the user code. Option Strict Off lets the integer 2 be stored as the string
                ' '2'.
                Dim querystring(4) As String
                querystring(0) = mobileDevice
                querystring(1) = drarray(0)("MSG").ToString
                querystring(2) = drarray(0)("ID").ToString
                querystring(3) = 2
                querystring(4) = drarray(0)("USERCODE").ToString
                If Not IsDBNull(drarray(0)("msg").ToString) Then
                    Dim msg As String = drarray(0)("msg").ToString
                End If
                Dim msgResult As Boolean = False
                If PubVars.useWebService = False Then
                    With m.insertValues("sendMessage", querystring)
                        msgResult = .booleanValue
                        Dim sendMessage As String = .message
                    End With
                Else
                    With PubVars.srv.insertValues("sendMessage", querystring)
                        msgResult = .booleanValue
                        Dim sendMessage As String = .message
                    End With
                End If

                ' A failure is written under commType 'MESSAGE' and a success under 'MESSAGING'.
                ' updateCommunication passes commType to DAL as the update type, so the two
                ' outcomes go out under different types.
                If msgResult = False Then
                    updateCommunication("MESSAGE", "failed", notifyID, mobileDevice, msgStr, Nothing, Nothing, Nothing, Nothing, Now.ToString, errorText, 0)
                Else
                    updateCommunication("MESSAGING", "success", notifyID, mobileDevice, msgStr, Nothing, Nothing, Nothing, Nothing, Now.ToString, errorText, 0)
                End If
            End If
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: LogMessage")
            Call errorHandler.logServerError(ex, 2006, "logMessage: notifyID=" & notifyID & ";deviceID=" & mobileDevice)
        Finally
            If Not IsNothing(m) Then
                m.Dispose()
                m = Nothing
            End If

            If Not IsNothing(ds) Then
                ds.Dispose()
                ds = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Forwards a break request's status, message and break time for the row's device to
    ''' administerBreak on the engine or the web service. Only the first detail row is used, and the
    ''' call's result is kept in locals only.
    ''' </summary>
    Private Sub logBreak(ByVal notifyID As Integer, ByVal mobileDevice As String)
        Dim ds As DataSet = New DataSet
        Dim m As mobileEngine.mobile = New mobileEngine.mobile
        Dim dal As DAL = New DAL
        Try
            ds = dal.getListenerDetail(notifyID, mobileDevice)
            If ds.Tables.Count > 0 Then
                Dim drarray() As DataRow
                drarray = ds.Tables(0).Select()
                Dim msgResult As Boolean = False

                Dim message As String = Nothing
                If Not IsDBNull(drarray(0)("msg").ToString) Then
                    message = drarray(0)("msg").ToString
                End If
                Dim status As String = drarray(0)("STATUS").ToString
                Dim breakTime As String = drarray(0)("BREAKTIME").ToString
                Dim deviceName As String = drarray(0)("DeviceName").ToString

                If PubVars.useWebService = False Then
                    ' The first argument is the constant 0; status, break time and device name
                    ' come straight from the first detail row.
                    With m.administerBreak(0, drarray(0)("STATUS").ToString, message, drarray(0)("BREAKTIME").ToString, drarray(0)("DeviceName").ToString)
                        msgResult = .booleanValue
                        Dim breakMessage As String = .message
                    End With
                Else
                    With PubVars.srv.administerBreak(0, drarray(0)("STATUS").ToString, message, drarray(0)("BREAKTIME").ToString, drarray(0)("DeviceName").ToString)
                        msgResult = .booleanValue
                        Dim breakMessage As String = .message
                    End With
                End If
            End If
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: LogBreak")
            Call errorHandler.logServerError(ex, 2004, "LogBreak. notifyID=" & notifyID & ";deviceID=" & mobileDevice)

        Finally
            If Not IsNothing(ds) Then
                ds.Dispose()
                ds = Nothing
            End If

            If Not IsNothing(m) Then
                m.Dispose()
                m = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Clears a panic on the back end for the device named in the first detail row. The
    ''' mobileDevice argument is used only for the lookup and the error report.
    ''' </summary>
    Private Sub cancelPanic(ByVal notifyID As Integer, ByVal mobileDevice As String)
        Dim ds As DataSet = New DataSet
        Dim dal As DAL = New DAL
        Dim m As mobileEngine.mobile = New mobileEngine.mobile
        Try
            ds = dal.getListenerDetail(notifyID, mobileDevice)
            If ds.Tables.Count > 0 Then
                Dim drarray() As DataRow
                drarray = ds.Tables(0).Select()
                If PubVars.useWebService = False Then
                    m.cancelPanic(drarray(0)("DeviceName").ToString)
                Else
                    PubVars.srv.cancelPanic(drarray(0)("DeviceName").ToString)
                End If
            End If
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: CancelPanic")
            Call errorHandler.logServerError(ex, 2003, "deviceID: " & mobileDevice & "; notifyID: " & notifyID)

        Finally
            If Not IsNothing(ds) Then
                ds.Dispose()
                ds = Nothing
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Acts only when the first detail row's STATUS is exactly 'MAKEAVAILABLE': it then resets the
    ''' device to 'Open' for this client with the row's area and vehicle codes. Any other status is
    ''' ignored, and nothing is written back.
    ''' </summary>
    Private Sub changeDeviceStatus(ByVal notifyID As Integer, ByVal mobileDevice As String)
        Dim dal As DAL = New DAL
        Dim m As mobileEngine.mobile = New mobileEngine.mobile
        Dim ds As DataSet = New DataSet

        Try
            ds = dal.getListenerDetail(notifyID, mobileDevice)
            If ds.Tables.Count > 0 Then
                Dim drarray() As DataRow
                drarray = ds.Tables(0).Select()
                If drarray.Length > 0 Then
                    If Not IsDBNull(drarray(0)("STATUS").ToString) Then
                        'MAKE AVAILABLE
                        Select Case drarray(0)("STATUS").ToString()
                            Case "MAKEAVAILABLE"
                                If PubVars.useWebService = False Then
                                    m.resetDeviceStatus(drarray(0)("deviceName").ToString(), CType(System.Configuration.ConfigurationManager.AppSettings("clientID").ToString, Integer), "Open", drarray(0)("areaCode").ToString(), drarray(0)("vehicleCode").ToString())
                                Else
                                    PubVars.srv.resetDeviceStatus(drarray(0)("deviceName").ToString(), CType(System.Configuration.ConfigurationManager.AppSettings("clientID").ToString, Integer), "Open", drarray(0)("areaCode").ToString(), drarray(0)("vehicleCode").ToString())
                                End If
                        End Select
                    End If
                End If
            End If
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: ChangeDeviceStatus")
            Call errorHandler.logServerError(ex, 2014, "changeDeviceStatus: notifyID=" & notifyID & "; deviceID=" & mobileDevice)

        Finally
            If Not IsNothing(ds) Then
                ds = Nothing
            End If
            If Not IsNothing(m) Then
                m = Nothing
            End If
            If Not IsNothing(dal) Then
                dal = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Signs the notification's device out of the area named in the detail row.
    ''' </summary>
    Private Sub resetArea(ByVal notifyID As Integer, ByVal mobileDevice As String)
        Dim dal As DAL = New DAL
        Dim m As mobileEngine.mobile = New mobileEngine.mobile
        Dim ds As DataSet = New DataSet

        ' Declared outside the Try so the catch can include the area code in its report. It stays
        ' Nothing if the failure comes before the row is read.
        Dim areaCode As String = Nothing
        Try
            ds = dal.getListenerDetail(notifyID, mobileDevice)
            If ds.Tables.Count > 0 Then
                Dim drarray() As DataRow
                drarray = ds.Tables(0).Select
                If drarray.Length > 0 Then
                    areaCode = drarray(0)("AREACODE").ToString
                    If PubVars.useWebService = False Then
                        ' The engine method is ResetArea and the proxy's is resetArea. Both
                        ' receive the area code and the mobileDevice argument, not the row's
                        ' device name.
                        m.ResetArea(drarray(0)("AREACODE").ToString, mobileDevice)
                    Else
                        PubVars.srv.resetArea(drarray(0)("AREACODE").ToString, mobileDevice)
                    End If
                End If
            End If
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: ResetArea")
            Call errorHandler.logServerError(ex, 60007, "Reset Area : notifyID=" & notifyID & "; deviceID=" & mobileDevice & "; AreaCode=" & areaCode)

        Finally
            If Not IsNothing(ds) Then
                ds = Nothing
            End If
            If Not IsNothing(m) Then
                m = Nothing
            End If
            If Not IsNothing(dal) Then
                dal = Nothing
            End If


        End Try

    End Sub

    ''' <summary>
    ''' Passes a vehicle report to the listener unchanged, as the document of a 'SHIFT CHANGE'
    ''' update for the device.
    ''' </summary>
    Private Sub sendVehicleReport(ByVal reportStr As String, ByVal deviceID As String)
        Try
            Dim dal As DAL = New DAL
            dal.updateListener(deviceID, "SHIFT CHANGE", reportStr)
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: SendVehicleReport")
            Call errorHandler.logServerError(ex, 2008, "sendVehicleReport: deviceID=" & deviceID & "; reportStr=" & reportStr)

        End Try
    End Sub

    ''' <summary>
    ''' Hands a device's IP address to DAL for the listener; a failure is logged and reported, not
    ''' rethrown.
    ''' </summary>
    Private Sub sendIPAddresstoListener(ByVal deviceID As String, ByVal IPAddress As String)
        Try
            Dim dal As DAL = New DAL
            dal.sendIPAddresstoListener(deviceID, IPAddress)
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: SendIpAddressToListener")
            Call errorHandler.logServerError(ex, 20088, "sendIPAddresstoListener: deviceID=" & deviceID & "; IPAddress=" & IPAddress)

        End Try
    End Sub


    ''' <summary>
    ''' Parses the text with Convert.ToDateTime, which uses the current culture, and rewrites it as
    ''' day, abbreviated month name, four-digit year and 24-hour time. Callers pass Now.ToString or
    ''' database values, which are formatted in the same culture. Text that does not parse is
    ''' logged, and Nothing is returned, which leaves date elements empty when concatenated.
    ''' </summary>
    Private Function formatDate(ByVal dateString As String) As String
        Try
            Return System.Convert.ToDateTime(dateString).ToString("dd MMM yyyy HH:mm:ss")
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: FormatDate")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns an integer from min up to but not including max, using a new Random on each call. If
    ''' Next throws, for example when min is greater than max, the error is logged and the function
    ''' falls through to its default return of 0.
    ''' </summary>
    Private Function RandomNumber(ByVal min As Integer,
            ByVal max As Integer) As Integer
        Try
            Return New System.Random().Next(min, max)
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: RandomNumber")
        End Try
    End Function

    ''' <summary>
    ''' Writes a responder's status back to the listener as an UPDATE OB STATUS document. Status and
    ''' report are upper-cased, so 'OutOfAreaArrival' goes out as 'OUTOFAREAARRIVAL', and the
    ''' report's entities stay lower-case. A filed report is stored as its FEEDBACK document and goes
    ''' out once; a decline reason is escaped into the FEEDBACK element.
    ''' </summary>
    Private Sub updateResponseStatus(ByVal notifyID As String, ByVal OBNumber As String, ByVal mobileDevice As String, ByVal status As String, ByVal sendDate As String, ByVal latitude As String, ByVal longitude As String, ByVal barcode As String, ByVal report As String)
        Try

            Dim dal As DAL = New DAL
            Dim reportString As String = "<FEEDBACK>"
            ' In VB an empty string also equals Nothing, so both give the FEEDBACK skeleton with
            ' six empty sections.
            If report = Nothing Then
                reportString += "<ACCESS></ACCESS><COMMS></COMMS><KEYHOLDER></KEYHOLDER><PASSWORD></PASSWORD><REPORTTEXT></REPORTTEXT><REPORTCODE></REPORTCODE></FEEDBACK>"
            ElseIf report.StartsWith("<FEEDBACK>") Then
                reportString = report
            Else
                ' Escape turns markup characters into entities, so a reason 'late & wet' becomes
                ' '<FEEDBACK>late &amp; wet</FEEDBACK>'.
                reportString += System.Security.SecurityElement.Escape(report) & "</FEEDBACK>"
            End If
            Dim updateStr As String = "<DESPATCH>"
            updateStr += "<NOTIFYID>" & notifyID & "</NOTIFYID>"
            updateStr += "<OBNUMBER>" & OBNumber & "</OBNUMBER>"
            updateStr += "<MOBILEDEVICE>" & mobileDevice & "</MOBILEDEVICE>"
            updateStr += "<STATUS>" & UCase(status) & "</STATUS>"
            ' sendDate, latitude, longitude and barcode are inserted as given, without escaping.
            updateStr += "<SENDDATE>" & sendDate & "</SENDDATE>"
            updateStr += "<LATITUDE>" & latitude & "</LATITUDE>"
            updateStr += "<LONGITUDE>" & longitude & "</LONGITUDE>"
            updateStr += "<BARCODE>" & barcode & "</BARCODE>"
            ' UCase alone would turn '&amp;' into '&AMP;', which XML does not define. Continuing
            ' the example above, the regex sends '<FEEDBACK>LATE &amp; WET</FEEDBACK>'.
            updateStr += "<REPORT>" & System.Text.RegularExpressions.Regex.Replace(UCase(reportString), "&[A-Z]+;", Function(m) LCase(m.Value)) & "</REPORT></DESPATCH>"

            dal.updateListener(mobileDevice, "UPDATE OB STATUS", updateStr)

        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: UpdateResponseStatus")
            Call errorHandler.logServerError(ex, 2010, "updateResponseStatus. deviceID=" & mobileDevice & "; notifyID=" & notifyID & "; OBNumber=" & OBNumber)
        End Try
    End Sub

    ''' <summary>
    ''' Given a query or sp and an array of parameters, this function will execute them
    ''' </summary>
    ''' <param name="storedProc">Query or SP Name</param>
    ''' <param name="param">Array of Parameters</param>
    ''' <returns>The XML of the output parameter as a DataSet, or Nothing</returns>
    Public Function QueryExecuter(ByVal storedProc As String, ByVal param() As System.Data.SqlClient.SqlParameter) As DataSet

        '*****UPDATES LISTENER EVENT TO DATABASE*****'
        Dim conn As SqlClient.SqlConnection
        Dim sqlCmd As SqlClient.SqlCommand
        Dim paramErr As String = Nothing

        Try
            'DATABASE CONNECTION
            conn = New SqlClient.SqlConnection
            conn.ConnectionString = LsnConnString
            conn.Open()
            ' -1 means no output parameter was found. When there are several, the loop keeps the
            ' index of the last one.
            Dim outputParam As Integer = -1

            sqlCmd = New SqlClient.SqlCommand

            sqlCmd.CommandText = storedProc
            sqlCmd.CommandType = Data.CommandType.StoredProcedure

            sqlCmd.Connection = conn

            For i As Integer = 0 To UBound(param)
                sqlCmd.Parameters.Add(param(i))
                If param(i).Direction = Data.ParameterDirection.Output Then
                    outputParam = i
                End If
            Next
            ' ExecuteNonQuery is enough, because results come back only through the output
            ' parameter.
            sqlCmd.ExecuteNonQuery()

            If outputParam > -1 Then
                ' A DBNull output means the procedure produced no XML, and Nothing is returned.
                If Not IsDBNull(param(outputParam).Value) Then
                    Dim oDS As DataSet = New DataSet
                    Dim xmlReader As System.Xml.XmlReader
                    ' The output value is read as one XML document, and ReadXml infers a table for
                    ' each repeated element. For USP_MB_NOTIFY_DETAILS this yields the
                    ' NOTIFYDETAIL table that logTechCall and logTest read.
                    xmlReader = System.Xml.XmlReader.Create(New System.IO.StringReader(param(outputParam).Value))
                    oDS.ReadXml(xmlReader)
                    Return oDS
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: QueryExecuter")
            ' Builds 'name: value;' pairs for every parameter for the server error, for example
            ' '@UpdateDoc: <TECHCALL>...;'.
            For i As Integer = 0 To UBound(param)
                paramErr += param(i).ParameterName + ": " + param(i).Value.ToString + ";"
            Next
            Call errorHandler.logServerError(ex, 2001, "Stored Proc: " & storedProc & "; Parameters: " & paramErr)

        Finally
            ' conn is closed and disposed on every path. A DataSet already returned stays usable,
            ' because it holds its data in memory.
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
                conn = Nothing
            End If

            If IsNothing(sqlCmd) = False Then
                sqlCmd.Dispose()
                sqlCmd = Nothing
            End If


        End Try

        ' Reached only through the catch, so every failure returns Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Pulls panic events for this client and turns each into a PANIC communication through
    ''' processInstruction. The in-process path calls getPanicInformation, the stored-procedure
    ''' version. The web path converts the proxy's communication objects into local ones.
    ''' </summary>
    Private Sub getPanic_old(ByVal state As Object)
        '**GET PANIC INFORMATION FROM THE SERVER**'
        Dim err As String
        Dim panic() As communication
        Try
            ' Stopped for the length of the pass, so a slow pass is not joined by another tick.
            panicTimer.Change(Timeout.Infinite, Timeout.Infinite)
            err = Nothing
            If PubVars.useWebService = False Then
                ' getPanicInformation rethrows its errors, so a database failure lands in the
                ' catch below and is reported with code 2011.
                panic = getPanicInformation(CType(System.Configuration.ConfigurationManager.AppSettings("clientID").ToString, Integer), err)
            Else
                Dim list As JALRONO.AutoDespatch.Integrator.WebReference.communication() = PubVars.srv.getPanic(CType(System.Configuration.ConfigurationManager.AppSettings("clientID").ToString, Integer), err)
                If Not list Is Nothing Then
                    For i As Integer = 0 To UBound(list)
                        ReDim Preserve panic(i)
                        ' Copies category, status and values from each proxy object into the local
                        ' communication type that processInstruction expects, growing the array by
                        ' one per item.
                        panic(i) = New communication(list(i).category, list(i).status, list(i).values)
                    Next
                End If
            End If
            If Not panic Is Nothing Then
                For i As Integer = 0 To UBound(panic)
                    processInstruction(panic(i))
                Next
            End If
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: GetPanic_Old")
            Call errorHandler.logServerError(ex, 2011, "getPanic")
        End Try
        ' This sits after the Try rather than in a Finally, but it still runs after a caught
        ' error, re-arming the timer at 5 s.
        panicTimer.Change(5000, 5000)
    End Sub

    ''' <summary>
    ''' Pulls pending update events for this client from the in-process engine or the web service,
    ''' and runs each through processInstruction in the order received.
    ''' </summary>
    Private Sub getUpdate(ByVal state As Object)
        Dim err As String
        Dim instructions() As communication
        '**GET ALL SHORT TERM UPDATE INFORMATION FROM SERVER**'
        Try
            ' Stopped for the length of the pass, so a slow pass is not joined by another tick.
            oTimer.Change(Timeout.Infinite, Timeout.Infinite)
            err = Nothing

            If PubVars.useWebService = False Then
                instructions = getUpdateInformation_New(CType(System.Configuration.ConfigurationManager.AppSettings("clientID").ToString, Integer), err)
            Else
                Dim list As JALRONO.AutoDespatch.Integrator.WebReference.communication() = PubVars.srv.getUpdate(CType(System.Configuration.ConfigurationManager.AppSettings("clientID").ToString, Integer), err)
                If Not list Is Nothing Then
                    For i As Integer = 0 To UBound(list)
                        ReDim Preserve instructions(i)
                        instructions(i) = New communication(list(i).category, list(i).status, list(i).values)
                    Next
                End If
            End If
            If Not instructions Is Nothing Then
                For i As Integer = 0 To UBound(instructions)
                    ' processInstruction catches its own errors, so one bad instruction does not
                    ' stop the rest.
                    processInstruction(instructions(i))
                Next
            End If
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: GetUpdate")
            Call errorHandler.logServerError(ex, 2012, "getUpdate")
        Finally
            ' Re-armed at 10 s in Finally, so the update poll keeps running after any failure.
            oTimer.Change(10000, 10000)

        End Try
    End Sub

    ''' <summary>
    ''' Routes one communication by category and status to the writer that records it. Responses go
    ''' to updateResponseStatus, tech statuses to updateTechStatus and logins to updateLoginStatus.
    ''' Vehicle reports and IP addresses go to DAL, while panics, messages, breaks, call-me requests
    ''' and heartbeats go to updateCommunication. The positional layout of values in each category
    ''' matches the arrays built in getUpdateInformation and the panic readers. An unknown category
    ''' or status falls through with no action, and an index past the end of values or a non-numeric
    ''' ID is caught and reported with code 2015.
    ''' </summary>
    Private Sub processInstruction(ByVal comm As communication)
        Try
            Select Case comm.category
                Case "response"
                    ' Response layout: 0 notify ID, 1 OB number, 2 device, 6 time, 7 latitude, 8
                    ' longitude, 9 barcode, 10 report; slots 3 to 5 are not read here.
                    ' getUpdateInformation fills slot 0 from responseID and slot 1 from
                    ' listenerID.
                    Dim notifyID As String = comm.values(0)
                    Dim OBNumber As String = comm.values(1)
                    Dim mobileDevice As String = comm.values(2)
                    Dim sendDate As String = comm.values(6)
                    Dim latitude As String = comm.values(7)
                    Dim longitude As String = comm.values(8)
                    Dim barcode As String = comm.values(9)
                    Dim report As String = comm.values(10)
                    ' Each listed status is passed on in its own spelling, which
                    ' updateResponseStatus upper-cases; a status not listed is dropped.
                    Select Case comm.status
                        Case "accepted"
                            Call updateResponseStatus(notifyID, OBNumber, mobileDevice, "accepted", sendDate, latitude, longitude, barcode, report)
                        Case "transmitted"
                            Call updateResponseStatus(notifyID, OBNumber, mobileDevice, "transmitted", sendDate, latitude, longitude, barcode, report)
                        Case "received"
                            Call updateResponseStatus(notifyID, OBNumber, mobileDevice, "received", sendDate, latitude, longitude, barcode, report)
                        Case "arrived"
                            Call updateResponseStatus(notifyID, OBNumber, mobileDevice, "arrived", sendDate, latitude, longitude, barcode, report)
                        Case "closed"
                            Call updateResponseStatus(notifyID, OBNumber, mobileDevice, "closed", sendDate, latitude, longitude, barcode, report)
                        Case "incident"
                            Call updateResponseStatus(notifyID, OBNumber, mobileDevice, "incident", sendDate, latitude, longitude, barcode, report)
                        Case "declined"
                            Call updateResponseStatus(notifyID, OBNumber, mobileDevice, "declined", sendDate, latitude, longitude, barcode, report)
                        Case "cancelled"
                            Call updateResponseStatus(notifyID, OBNumber, mobileDevice, "cancelled", sendDate, latitude, longitude, barcode, report)
                        Case "error"
                            Call updateResponseStatus(notifyID, OBNumber, mobileDevice, "error", sendDate, latitude, longitude, barcode, report)
                        Case "OutOfAreaArrival"
                            Call updateResponseStatus(notifyID, OBNumber, mobileDevice, "OutOfAreaArrival", sendDate, latitude, longitude, barcode, report)
                        Case "DisputeClientAddress"
                            Call updateResponseStatus(notifyID, OBNumber, mobileDevice, "DisputeClientAddress", sendDate, latitude, longitude, barcode, report)
                        Case "OfficerNotResponding"
                            Call updateResponseStatus(notifyID, OBNumber, mobileDevice, "OfficerNotResponding", sendDate, latitude, longitude, barcode, report)
                        Case "FeedbackOffsite"
                            Call updateResponseStatus(notifyID, OBNumber, mobileDevice, "FeedbackOffsite", sendDate, latitude, longitude, barcode, report)
                    End Select
                Case "panic"
                    ' Option Strict Off converts values(0) to Integer implicitly; non-numeric text
                    ' throws, and the catch reports it.
                    Dim panicID As Integer = comm.values(0)
                    Dim userID As String = comm.values(1)
                    Dim areaID As String = comm.values(2)
                    Dim vehicleID As String = comm.values(3)
                    Dim latitude As String = comm.values(4)
                    Dim longitude As String = comm.values(5)
                    Dim logDate As String = comm.values(6)
                    Dim deviceID As String = comm.values(7)
                    ' Panic layout: 0 panic ID, 1 user, 2 area, 3 vehicle, 4 latitude, 5
                    ' longitude, 6 log date, 7 device. 'new' and 'closed' are both written under
                    ' commType 'PANIC' with that status.
                    Select Case comm.status
                        Case "new"
                            Call updateCommunication("PANIC", "new", panicID, deviceID, userID, vehicleID, areaID, latitude, longitude, logDate, Nothing, 0)
                        Case "closed"
                            Call updateCommunication("PANIC", "closed", panicID, deviceID, userID, vehicleID, areaID, latitude, longitude, logDate, Nothing, 0)
                    End Select
                Case "message"
                    Select Case comm.status
                        Case "incoming"
                            Dim msgID As Integer = comm.values(0)
                            Dim userCode As String = comm.values(1)
                            Dim vehicleID As String = comm.values(2)
                            Dim sendDate As String = comm.values(3)
                            Dim parentID As Integer = comm.values(4)
                            Dim deviceID As String = comm.values(5)
                            Dim msg As String = comm.values(6)
                            Dim areaID As String = comm.values(7)
                            ' The message text goes into the MSG element, and the status is left
                            ' empty.
                            Call updateCommunication("MESSAGING", Nothing, msgID, deviceID, userCode, vehicleID, areaID, Nothing, Nothing, sendDate, msg, 0)
                    End Select
                Case "break"
                    ' Break layout: 0 break ID, 1 vehicle, 2 area, 3 user, 4 device, 5 date. Both
                    ' 'break ended' and 'ended' are written as ENDED.
                    Dim breakID As Integer = comm.values(0)
                    Dim vehicleID As String = comm.values(1)
                    Dim areaID As String = comm.values(2)
                    Dim userCode As String = comm.values(3)
                    Dim deviceID As String = comm.values(4)
                    Dim sendDate As String = comm.values(5)
                    Select Case comm.status
                        Case "requested"
                            Call updateCommunication("BREAK REQUEST", "REQUEST", breakID, deviceID, userCode, vehicleID, areaID, Nothing, Nothing, sendDate, Nothing, 0)
                        Case "break ended"
                            Call updateCommunication("BREAK REQUEST", "ENDED", breakID, deviceID, userCode, vehicleID, areaID, Nothing, Nothing, sendDate, Nothing, 0)
                        Case "ended"
                            Call updateCommunication("BREAK REQUEST", "ENDED", breakID, deviceID, userCode, vehicleID, areaID, Nothing, Nothing, sendDate, Nothing, 0)
                        Case "overdue"
                            Call updateCommunication("BREAK REQUEST", "OVERDUE", breakID, deviceID, userCode, vehicleID, areaID, Nothing, Nothing, sendDate, Nothing, 0)
                    End Select
                ' TCP and error categories are accepted but produce no action.
                Case "TCP"
                    Select Case comm.status
                        Case "error"
                    End Select
                Case "log"
                    Select Case comm.status
                        Case "login"
                            ' Login values are reordered into updateLoginStatus's parameters: 3
                            ' user, 1 device, 2 area, 4 vehicle, 5 time, 6 job name; values(0),
                            ' the log ID, is not passed. The action text is sent as given, 'login'
                            ' for a login and 'LOGOUT' for a logout.
                            Call updateLoginStatus(comm.values(3), comm.values(1), comm.values(2), comm.values(4), comm.values(5), comm.values(6), "login")
                            settings.recordEvent("Log: login recorded by userID " & comm.values(3), "login")
                        Case "logout"
                            Call updateLoginStatus(comm.values(3), comm.values(1), comm.values(2), comm.values(4), comm.values(5), comm.values(6), "LOGOUT")
                            settings.recordEvent("Log: logout recorded by deviceID " & comm.values(1), "logout")
                    End Select
                Case "tech"
                    Dim apptID As Integer = comm.values(0)
                    Dim jobID As Integer = comm.values(1)
                    Dim deviceID As String = comm.values(2)
                    Dim sendDate As String = comm.values(3)
                    Dim latitude As String = comm.values(4)
                    Dim longitude As String = comm.values(5)
                    Dim report As String = comm.values(6)
                    Dim invoiceAmt As String = comm.values(7)
                    Dim barcode As String = comm.values(8)
                    Select Case comm.status
                        Case "arrived"
                            Call updateTechStatus(apptID, jobID, deviceID, "arrived", sendDate, latitude, longitude, barcode, report, invoiceAmt)
                        Case "testStart"
                            Call updateTechStatus(apptID, jobID, deviceID, "testStart", sendDate, latitude, longitude, barcode, report, invoiceAmt)
                        Case "testStop"
                            Call updateTechStatus(apptID, jobID, deviceID, "testStop", sendDate, latitude, longitude, barcode, report, invoiceAmt)
                        Case "closed"
                            ' 'closed' is recorded as 'completed', which updateTechStatus
                            ' upper-cases to COMPLETED.
                            Call updateTechStatus(apptID, jobID, deviceID, "completed", sendDate, latitude, longitude, barcode, report, invoiceAmt)
                    End Select
                Case "callMe"
                    Dim callMeID As Integer = comm.values(0)
                    Dim deviceID As String = comm.values(1)
                    Dim userID As String = comm.values(2)
                    Dim vehicleID As String = comm.values(3)
                    Dim areaID As String = comm.values(4)
                    Dim requestDate As String = comm.values(5)
                    Dim barcode As String = comm.values(6)
                    Select Case comm.status
                        Case "new"
                            ' values(6), the barcode, goes into updateCommunication's msg argument
                            ' and so lands in the MSG element.
                            Call updateCommunication("CALL ME", "new", callMeID, deviceID, userID, vehicleID, areaID, Nothing, Nothing, requestDate, barcode, 0)
                    End Select
                Case "vehicleReport"
                    Dim vehicleReportID As Integer = comm.values(0)
                    Dim vehicleReport As String = comm.values(1)
                    Dim sendDate As String = comm.values(2)
                    Dim deviceID As String = comm.values(3)
                    Select Case comm.status
                        Case "new"
                            ' Only the report text and the device are used; the ID and date are
                            ' read but not sent.
                            Call sendVehicleReport(vehicleReport, deviceID)
                    End Select
                Case "heartbeat"
                    ' The heartbeat ID is always 0, and values(0) is not read. 'new' and 'offline'
                    ' are both written under HEARTBEAT with the status as received.
                    Dim heartID As Integer = 0
                    Dim deviceID As String = comm.values(1)
                    Dim sendDate As String = comm.values(2)
                    Dim latitude As String = comm.values(3)
                    Dim longitude As String = comm.values(4)
                    Select Case comm.status
                        Case "new"
                            Call updateCommunication("HEARTBEAT", comm.status, heartID, deviceID, Nothing, Nothing, Nothing, latitude, longitude, sendDate, Nothing, 0)
                        Case "offline"
                            Call updateCommunication("HEARTBEAT", comm.status, heartID, deviceID, Nothing, Nothing, Nothing, latitude, longitude, sendDate, Nothing, 0)
                    End Select
                Case "IPAddress"
                    Dim deviceID As String = comm.values(0)
                    Dim IPAddress As String = comm.values(1)
                    Select Case comm.status
                        Case "new"
                            Call sendIPAddresstoListener(deviceID, IPAddress)
                    End Select
                Case "error"
                    Select Case comm.status
                    End Select

            End Select
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: ProcessInstruction")
            Call errorHandler.logServerError(ex, 2015, "ProcessInstruction. Category=" & comm.category)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a COMMUNICATION document and sends it to the listener under commType for the device.
    ''' The device's and user's values are escaped for XML, and Nothing gives an empty element.
    ''' </summary>
    Private Sub updateCommunication(ByVal commType As String, ByVal status As String, ByVal id As Integer, ByVal deviceName As String, ByVal userCode As String, ByVal vehicleCode As String, ByVal areaCode As String, ByVal latitude As String, ByVal longitude As String, ByVal sendDate As String, ByVal msg As String, ByVal breakTime As Integer)
        Try
            Dim dal As DAL = New DAL
            Dim strXML As String = "<COMMUNICATION>"
            strXML += "<COMMTYPE>" & commType & "</COMMTYPE>"
            ' commType, status and sendDate are inserted without escaping.
            strXML += "<STATUS>" & status & "</STATUS>"
            strXML += "<ID>" & id & "</ID>"
            strXML += "<DEVICENAME>" & System.Security.SecurityElement.Escape(deviceName) & "</DEVICENAME>"
            strXML += "<USERCODE>" & System.Security.SecurityElement.Escape(userCode) & "</USERCODE>"
            strXML += "<VEHICLECODE>" & System.Security.SecurityElement.Escape(vehicleCode) & "</VEHICLECODE>"
            strXML += "<AREACODE>" & System.Security.SecurityElement.Escape(areaCode) & "</AREACODE>"
            strXML += "<LATITUDE>" & System.Security.SecurityElement.Escape(latitude) & "</LATITUDE>"
            strXML += "<LONGITUDE>" & System.Security.SecurityElement.Escape(longitude) & "</LONGITUDE>"
            strXML += "<SENDDATE>" & sendDate & "</SENDDATE>"
            strXML += "<MSG>" & System.Security.SecurityElement.Escape(msg) & "</MSG>"
            ' BREAKTIME carries the integer as text; every call in this file passes 0.
            strXML += "<BREAKTIME>" & breakTime & "</BREAKTIME>"
            strXML += "</COMMUNICATION>"
            ' The raw device name and commType go to DAL alongside the finished document.
            dal.updateListener(deviceName, commType, strXML)
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: UpdateCommunication")
            Call errorHandler.logServerError(ex, 2016, "updateCommunication. deviceID=" & deviceName & "; User code=" & userCode & "; commType=" & commType)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a TECHCALL document for a technician's status and writes it through
    ''' USP_MB_UPDATESERVICESTATUS. The whole document is upper-cased before it is sent, so element
    ''' names such as NotifyId become NOTIFYID, and the report, barcode and invoice amount are
    ''' upper-case too. Values are not escaped.
    ''' </summary>
    Private Sub updateTechStatus(ByVal apptID As Integer, ByVal jobID As Integer, ByVal deviceID As String, ByVal status As String, ByVal sendDate As String, ByVal latitude As String, ByVal longitude As String, ByVal barcode As String, ByVal report As String, ByVal invoiceAmt As String)
        Try
            Dim returnStr As String = "<TECHCALL>"
            ' UCase of the integer apptID only converts it to text; 42 becomes '42'.
            returnStr += "<NotifyId>" & UCase(apptID) & "</NotifyId>"
            returnStr += "<JobLink>" & jobID & "</JobLink>"
            returnStr += "<MobileDevice>" & deviceID & "</MobileDevice>"
            returnStr += "<Status>" & UCase(status) & "</Status>"
            returnStr += "<SendDate>" & sendDate & "</SendDate>"
            returnStr += "<latitude>" & latitude & "</latitude>"
            returnStr += "<longitude>" & longitude & "</longitude>"
            returnStr += "<barcode>" & barcode & "</barcode>"
            returnStr += "<report>" & UCase(report) & "</report>"
            returnStr += "<invoiceAmount>" & invoiceAmt & "</invoiceAmount></TECHCALL>"
            Dim params(0) As System.Data.SqlClient.SqlParameter
            params(0) = New System.Data.SqlClient.SqlParameter("@UpdateDoc", SqlDbType.VarChar, -1, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, UCase(returnStr))
            QueryExecuter("USP_MB_UPDATESERVICESTATUS", params)
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: UpdateTechStatus")
            Call errorHandler.logServerError(ex, 2017, "updateTechStatus. ApptID=" & apptID & "; deviceID=" & deviceID)
        End Try
    End Sub


    ''' <summary>
    ''' Records a login or logout, named by logAction, through USP_MB_DEVICELOGIN_1.
    ''' </summary>
    Private Sub updateLoginStatus(ByVal userCode As String, ByVal deviceID As String, ByVal areaCode As String, ByVal vehicleCode As String, ByVal loginTime As String, ByVal jobName As String, ByVal logAction As String)
        Try

            ' The sizes cap the strings SqlClient sends: user 10, area 3, vehicle 4, job name 100
            ' and action 10 characters. Longer input values are cut to these lengths.
            Dim params(6) As System.Data.SqlClient.SqlParameter
            params(0) = New System.Data.SqlClient.SqlParameter("@UserID", SqlDbType.VarChar, 10, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, userCode)
            params(1) = New System.Data.SqlClient.SqlParameter("@DeviceName", SqlDbType.VarChar, 200, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, deviceID)
            params(2) = New System.Data.SqlClient.SqlParameter("@Area", SqlDbType.VarChar, 3, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, areaCode)
            params(3) = New System.Data.SqlClient.SqlParameter("@VehicleCode", SqlDbType.VarChar, 4, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, vehicleCode)
            params(4) = New System.Data.SqlClient.SqlParameter("@LoginTime", SqlDbType.DateTime, 1, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, formatDate(loginTime))
            ' A Nothing job name, as getJobName returns for a user with no job definition, becomes
            ' an empty string.
            params(5) = New System.Data.SqlClient.SqlParameter("@JobName", SqlDbType.VarChar, 100, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, If(jobName, String.Empty))
            params(6) = New System.Data.SqlClient.SqlParameter("@LogAction", SqlDbType.VarChar, 10, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, logAction)

            ' The procedure has no output parameter, so QueryExecuter returns Nothing and nothing
            ' is read back.
            QueryExecuter("USP_MB_DEVICELOGIN_1", params)
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: UpdateLoginStatus")
            Call errorHandler.logServerError(ex, 2018, "updateLoginStatus. DeviceID=" & deviceID)
        End Try
    End Sub


    ''' <summary>
    ''' Asks the in-process engine for pending updates and copies each into the local communication
    ''' type. The clientID argument appears only in the error report; the engine is called with the
    ''' clientID setting. The result is Nothing when the engine returns Nothing or fails before the
    ''' first copy, and getUpdate treats that as no work; items copied before a failure are
    ''' returned.
    ''' </summary>
    Public Function getUpdateInformation_New(ByVal clientID As Integer, ByVal err As String) As communication()
        Dim list As mobileEngine.communication()

        Dim err1 As String = Nothing
        Dim instructions() As communication
        '**GET ALL SHORT TERM UPDATE INFORMATION FROM SERVER**'
        Try

            Dim m As mobileEngine.mobile = New mobileEngine.mobile
            list = m.getUpdate(CType(System.Configuration.ConfigurationManager.AppSettings("clientID").ToString, Integer), err1)

            If Not list Is Nothing Then
                For i As Integer = 0 To UBound(list)
                    ReDim Preserve instructions(i)
                    instructions(i) = New communication(list(i).category, list(i).status, list(i).values)
                Next
            End If

        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: GetUpdateInformation_New")
            Call errorHandler.logServerError(ex, 53000, "getUpdate: clientID=" & clientID)
        End Try
        Return instructions
    End Function

    ''' <summary>
    ''' Polls the main database directly for a client's pending events, in fixed order: responses,
    ''' logins, logouts, messages, break requests and ends, overdue breaks, call-me requests,
    ''' heartbeats, broken TCP links and vehicle reports. Each queued row becomes one communication
    ''' appended to the result and is then marked as handled, so it is not read again. A failure
    ''' inside one section appends an 'error' communication with the message and stack trace, and
    ''' the next section still runs.
    ''' </summary>
    Public Function getUpdateInformation(ByVal clientID As Integer, ByVal err As String) As communication()
        Dim instructions() As communication

        Dim count As Integer = 0
        Dim conn As SqlClient.SqlConnection
        ' conn1 is needed because conn stays busy with each data reader while it reads; the done
        ' updates issued inside the read loops need a connection of their own.
        Dim conn1 As SqlClient.SqlConnection
        Try
            conn = New SqlClient.SqlConnection(mainDBConnString)
            conn1 = New SqlClient.SqlConnection(mainDBConnString)
            Dim reader As SqlClient.SqlDataReader
            Try
                conn.Open()
                conn1.Open()
                'Check Pending Responses
                Try
                    ' Only these seven statuses are read, and only rows for this client not yet
                    ' marked done.
                    Dim responseStr As String = "SELECT * FROM mb_Responses WHERE ((status='en route') OR (status='declined') OR (status='On client premises') OR (status='closed') OR (status='transmitted') OR (status='cancelled') OR (status='incident')) AND " & _
                                                    "(done=0) AND (clientCode=@clientID)"
                    Dim responseCMD As SqlClient.SqlCommand = New SqlClient.SqlCommand(responseStr, conn)
                    responseCMD.Parameters.AddWithValue("@clientID", clientID)
                    reader = responseCMD.ExecuteReader

                    If reader.HasRows = True Then
                        While reader.Read
                            ' Each status becomes a 'response' communication of 11 values, laid
                            ' out as processInstruction reads them. 'en route' is sent as
                            ' 'accepted' and 'On client premises' as 'arrived'. The time in slot 6
                            ' is startTime, arriveTime, endTime or transmitTime, depending on the
                            ' status.
                            Select Case reader.Item("status")
                                Case "en route"
                                    Dim accepted(10) As String
                                    accepted(0) = assignValue(reader, "responseID")
                                    accepted(1) = assignValue(reader, "listenerID")
                                    accepted(2) = assignValue(reader, "deviceID")
                                    accepted(3) = assignValue(reader, "userID")
                                    accepted(4) = assignValue(reader, "alarmType")
                                    accepted(5) = assignValue(reader, "areaCode")
                                    If Not IsDBNull(reader.Item("startTime")) Then
                                        accepted(6) = formatDate(reader.Item("startTime"))
                                    End If
                                    accepted(7) = Nothing
                                    accepted(8) = Nothing
                                    accepted(9) = assignValue(reader, "barcode")
                                    accepted(10) = Nothing
                                    ReDim Preserve instructions(count)
                                    instructions(count) = New communication("response", "accepted", accepted)
                                    count += 1
                                Case "declined"
                                    Dim declined(10) As String
                                    declined(0) = assignValue(reader, "responseID")
                                    declined(1) = assignValue(reader, "listenerID")
                                    declined(2) = assignValue(reader, "deviceID")
                                    declined(3) = assignValue(reader, "userID")
                                    declined(4) = assignValue(reader, "alarmType")
                                    declined(5) = assignValue(reader, "areaCode")
                                    If Not IsDBNull(reader.Item("startTime")) Then
                                        declined(6) = formatDate(reader.Item("startTime"))
                                    End If

                                    declined(7) = Nothing
                                    declined(8) = Nothing
                                    declined(9) = assignValue(reader, "barcode")
                                    declined(10) = Nothing
                                    ReDim Preserve instructions(count)
                                    instructions(count) = New communication("response", "declined", declined)
                                    count += 1
                                Case "On client premises"
                                    Dim arrived(10) As String
                                    arrived(0) = assignValue(reader, "responseID")
                                    arrived(1) = assignValue(reader, "listenerID")
                                    arrived(2) = assignValue(reader, "deviceID")
                                    arrived(3) = assignValue(reader, "userID")
                                    arrived(4) = assignValue(reader, "alarmType")
                                    arrived(5) = assignValue(reader, "areaCode")
                                    If Not IsDBNull(reader.Item("arriveTime")) Then
                                        arrived(6) = formatDate(reader.Item("arriveTime"))
                                    End If
                                    ' Arrived, closed and incident rows carry the arrival
                                    ' coordinates; the other statuses leave slots 7 and 8 as
                                    ' Nothing.
                                    arrived(7) = assignValue(reader, "arriveLat")
                                    arrived(8) = assignValue(reader, "arriveLong")
                                    arrived(9) = assignValue(reader, "barcode")
                                    arrived(10) = Nothing
                                    ReDim Preserve instructions(count)
                                    instructions(count) = New communication("response", "arrived", arrived)
                                    count += 1
                                Case "closed"
                                    Dim closed(10) As String
                                    closed(0) = assignValue(reader, "responseID")
                                    closed(1) = assignValue(reader, "listenerID")
                                    closed(2) = assignValue(reader, "deviceID")
                                    closed(3) = assignValue(reader, "userID")
                                    closed(4) = assignValue(reader, "alarmType")
                                    closed(5) = assignValue(reader, "areaCode")
                                    If Not IsDBNull(reader.Item("endTime")) Then
                                        closed(6) = formatDate(reader.Item("endTime"))
                                    End If
                                    closed(7) = assignValue(reader, "arriveLat")
                                    closed(8) = assignValue(reader, "arriveLong")
                                    closed(9) = assignValue(reader, "barcode")
                                    ' Only closed and incident rows carry report text in slot 10.
                                    closed(10) = assignValue(reader, "report")
                                    ReDim Preserve instructions(count)
                                    instructions(count) = New communication("response", "closed", closed)
                                    count += 1
                                Case "incident"
                                    Dim incident(10) As String
                                    incident(0) = assignValue(reader, "responseID")
                                    incident(1) = assignValue(reader, "listenerID")
                                    incident(2) = assignValue(reader, "deviceID")
                                    incident(3) = assignValue(reader, "userID")
                                    incident(4) = assignValue(reader, "alarmType")
                                    incident(5) = assignValue(reader, "areaCode")
                                    If Not IsDBNull(reader.Item("endTime")) Then
                                        incident(6) = formatDate(reader.Item("endTime"))
                                    End If
                                    incident(7) = assignValue(reader, "arriveLat")
                                    incident(8) = assignValue(reader, "arriveLong")
                                    incident(9) = assignValue(reader, "barcode")
                                    incident(10) = assignValue(reader, "report")
                                    ReDim Preserve instructions(count)
                                    instructions(count) = New communication("response", "incident", incident)
                                    count += 1
                                Case "transmitted"
                                    Dim transmitted(10) As String
                                    transmitted(0) = assignValue(reader, "responseID")
                                    transmitted(1) = assignValue(reader, "listenerID")
                                    transmitted(2) = assignValue(reader, "deviceID")
                                    transmitted(3) = assignValue(reader, "userID")
                                    transmitted(4) = assignValue(reader, "alarmType")
                                    transmitted(5) = assignValue(reader, "areaCode")
                                    If Not IsDBNull(reader.Item("transmitTime")) Then
                                        transmitted(6) = formatDate(reader.Item("transmitTime"))
                                    End If
                                    transmitted(7) = Nothing
                                    transmitted(8) = Nothing
                                    transmitted(9) = assignValue(reader, "barcode")
                                    transmitted(10) = Nothing
                                    ReDim Preserve instructions(count)
                                    instructions(count) = New communication("response", "transmitted", transmitted)
                                    count += 1
                                Case "cancelled"
                                    Dim cancelled(10) As String
                                    cancelled(0) = assignValue(reader, "responseID")
                                    cancelled(1) = assignValue(reader, "listenerID")
                                    cancelled(2) = assignValue(reader, "deviceID")
                                    cancelled(3) = assignValue(reader, "userID")
                                    cancelled(4) = assignValue(reader, "alarmType")
                                    cancelled(5) = assignValue(reader, "areaCode")
                                    If Not IsDBNull(reader.Item("transmitTime")) Then
                                        cancelled(6) = formatDate(reader.Item("transmitTime"))
                                    End If
                                    cancelled(7) = Nothing
                                    cancelled(8) = Nothing
                                    ' A cancelled response carries no barcode.
                                    cancelled(9) = Nothing
                                    cancelled(10) = Nothing
                                    ReDim Preserve instructions(count)
                                    instructions(count) = New communication("response", "cancelled", cancelled)
                                    count += 1
                            End Select
                            ' Each row read is marked done=1 right after it is queued, so the next
                            ' pass does not return it.
                            Dim responseStr2 As String = "UPDATE mb_Responses SET done=1 WHERE responseID=@responseID"
                            Dim responseCMD2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(responseStr2, conn1)
                            responseCMD2.Parameters.AddWithValue("@responseID", reader("responseID"))
                            responseCMD2.ExecuteNonQuery()
                            responseCMD2.Dispose()
                        End While
                    End If
                    responseCMD.Dispose()
                Catch ex As Exception
                    Call ErrorLog.Log(ex, "METHOD: GetUpdateInformation - Check for pending responses")
                    Call errorHandler.logServerError(ex, 77, Nothing)
                    ReDim Preserve instructions(count)
                    ' The error communication carries the message and stack trace as its status
                    ' and has no values; processInstruction's 'error' case takes no action on it.
                    instructions(count) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    count += 1
                    err = ex.Message
                Finally
                    ' Closing the reader frees conn for the next section's query.
                    If Not reader Is Nothing Then reader.Close()
                End Try
                'Check for new login events
                Dim reader2 As SqlClient.SqlDataReader
                Try
                    ' Devices that are Open, have an area and a vehicle, and are not yet done are
                    ' treated as new logins. The two subqueries take loginTime and logID from the
                    ' device's latest login row, ordered by loginTime.
                    Dim logExByUserStr As String = "SELECT a.*, (SELECT TOP 1 loginTime FROM mb_loginTable WHERE deviceID=a.deviceID ORDER BY loginTime DESC) As loginTime, (SELECT TOP 1 logID FROM mb_loginTable with(NOLOCK) WHERE deviceID=a.deviceID ORDER BY loginTime DESC) AS logID FROM mb_deviceNumber a with(NOLOCK) WHERE (a.status='Open') AND (a.areaID Is Not Null) AND (a.vehicleID Is Not NULL) AND (a.clientID=@clientID) AND (a.done=0)"
                    Dim logExByUserCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(logExByUserStr, conn)
                    logExByUserCmd.Parameters.AddWithValue("@clientID", clientID)
                    reader2 = logExByUserCmd.ExecuteReader
                    If reader2.HasRows = True Then
                        While reader2.Read
                            ' Login layout: 0 log ID, 1 device, 2 area, 3 user, 4 vehicle, 5 login
                            ' time, 6 job name.
                            Dim login(6) As String
                            login(0) = assignValue(reader2, "logID")
                            login(1) = assignValue(reader2, "deviceID")
                            login(2) = assignValue(reader2, "areaID")
                            login(3) = assignValue(reader2, "userID")
                            login(4) = assignValue(reader2, "vehicleID")
                            If Not IsDBNull(reader2.Item("loginTime")) Then
                                login(5) = formatDate(reader2.Item("loginTime"))
                            End If
                            If Not IsDBNull(reader2.Item("userID")) Then

                                ' getJobName opens a separate connection for each row, leaving
                                ' conn and conn1 untouched.
                                login(6) = getJobName(reader2.Item("userID"))

                            End If
                            ReDim Preserve instructions(count)
                            instructions(count) = New communication("log", "login", login)
                            count += 1
                            ' Both the login row and the device are marked done=1; the device flag
                            ' is what keeps the device out of this query on the next pass.
                            Dim logStr As String = "UPDATE mb_loginTable SET done=1 WHERE logID=@logID"
                            Dim logCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(logStr, conn1)
                            logCmd.Parameters.AddWithValue("@logID", reader2.Item("logID"))
                            logCmd.ExecuteNonQuery()
                            logCmd.Dispose()
                            logStr = "UPDATE mb_deviceNumber SET done=1 WHERE deviceID=@deviceID"
                            Dim logCmd2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(logStr, conn1)
                            logCmd2.Parameters.AddWithValue("@deviceID", reader2.Item("deviceID"))
                            logCmd2.ExecuteNonQuery()
                            logCmd2.Dispose()
                        End While
                    End If
                    logExByUserCmd.Dispose()
                Catch ex As Exception
                    Call ErrorLog.Log(ex, "METHOD: GetUpdateInfromation - Check for login events")
                    Call errorHandler.logServerError(ex, 82, Nothing)
                    ReDim Preserve instructions(count)
                    instructions(count) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    count += 1
                    err = ex.Message

                Finally
                    If Not reader2 Is Nothing Then reader2.Close()
                End Try
                'Check for Logout events
                Dim reader3 As SqlClient.SqlDataReader
                Try
                    ' Logouts mirror logins but select Closed devices and take logoutTime from the
                    ' latest login row.
                    Dim logoutStr As String = "SELECT a.*, (SELECT TOP 1 logoutTime FROM mb_loginTable with(NOLOCK) WHERE deviceID=a.deviceID ORDER BY loginTime DESC) As logoutTime, (SELECT TOP 1 logID FROM mb_loginTable WITH(NOLOCK) where deviceID=a.deviceID ORDER BY loginTime DESC) As logID FROM mb_deviceNumber a with(NOLOCK) WHERE (a.status='Closed') AND (a.areaID Is Not Null) AND (a.vehicleID Is Not NULL) AND (a.clientID=@clientID) AND (a.done=0)"
                    Dim logoutCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(logoutStr, conn)
                    logoutCmd.Parameters.AddWithValue("@clientID", clientID)
                    reader3 = logoutCmd.ExecuteReader
                    If reader3.HasRows = True Then
                        While reader3.Read
                            Dim logout(6) As String
                            logout(0) = assignValue(reader3, "logID")
                            logout(1) = assignValue(reader3, "deviceID")
                            logout(2) = assignValue(reader3, "areaID")
                            logout(3) = assignValue(reader3, "userID")
                            logout(4) = assignValue(reader3, "vehicleID")
                            If Not IsDBNull(reader3.Item("logoutTime")) Then
                                logout(5) = formatDate(reader3.Item("logoutTime"))
                            End If
                            If Not IsDBNull(reader3.Item("userID")) Then

                                logout(6) = getJobName(reader3.Item("userID"))

                            End If
                            ReDim Preserve instructions(count)
                            instructions(count) = New communication("log", "logout", logout)
                            count += 1
                            Dim logoutStr2 As String = "UPDATE mb_loginTable SET done=1 WHERE logID=@logID"
                            Dim logoutCmd2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(logoutStr2, conn1)
                            logoutCmd2.Parameters.AddWithValue("@logID", reader3.Item("logID"))
                            logoutCmd2.ExecuteNonQuery()
                            logoutCmd2.Dispose()
                            logoutStr2 = "UPDATE mb_deviceNumber SET done=1 WHERE deviceID=@deviceID"
                            Dim logoutCmd3 As SqlClient.SqlCommand = New SqlClient.SqlCommand(logoutStr2, conn1)
                            logoutCmd3.Parameters.AddWithValue("@deviceID", reader3.Item("deviceID"))
                            logoutCmd3.ExecuteNonQuery()
                            logoutCmd3.Dispose()
                        End While
                    End If
                    logoutCmd.Dispose()
                Catch ex As Exception
                    Call ErrorLog.Log(ex, "METHOD: GetUpdateInformation - Check for logout events")
                    Call errorHandler.logServerError(ex, 82, Nothing)
                    ReDim Preserve instructions(count)
                    instructions(count) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    count += 1
                    err = ex.Message
                Finally
                    If Not reader3 Is Nothing Then reader3.Close()
                End Try
                'Check for new messages
                Dim reader4 As SqlClient.SqlDataReader
                Try
                    ' Only messages with destination=1 for this client are read.
                    Dim msgStr As String = "SELECT * FROM mb_Messaging WHERE done=0 AND destination=1 and clientID=@clientID"
                    Dim msgCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(msgStr, conn)
                    msgCmd.Parameters.AddWithValue("@clientID", clientID)
                    reader4 = msgCmd.ExecuteReader
                    If reader4.HasRows = True Then
                        While reader4.Read
                            Dim message(7) As String
                            message(0) = assignValue(reader4, "msgID")
                            message(1) = assignValue(reader4, "fromUserID")
                            message(2) = assignValue(reader4, "vehicleID")
                            If Not IsDBNull(reader4.Item("sendDate")) Then
                                message(3) = formatDate(reader4.Item("sendDate"))
                            End If
                            message(4) = assignValue(reader4, "parentID")
                            message(5) = assignValue(reader4, "deviceID")
                            message(6) = assignValue(reader4, "message")
                            message(7) = assignValue(reader4, "areaID")
                            ReDim Preserve instructions(count)
                            instructions(count) = New communication("message", "incoming", message)
                            count += 1
                            Dim msgStr2 As String = "UPDATE mb_Messaging SET done=1 WHERE msgID=@msgID"
                            Dim msgCmd2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(msgStr2, conn1)
                            msgCmd2.Parameters.AddWithValue("@msgID", reader4.Item("msgID"))
                            msgCmd2.ExecuteNonQuery()
                            msgCmd2.Dispose()
                        End While
                    End If
                    msgCmd.Dispose()
                Catch ex As Exception
                    Call ErrorLog.Log(ex, "METHOD: GetUpdateInformation - Check for any messages")
                    Call errorHandler.logServerError(ex, 79, Nothing)
                    ReDim Preserve instructions(count)
                    instructions(count) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    count += 1
                    err = ex.Message
                Finally
                    If Not reader4 Is Nothing Then reader4.Close()
                End Try
                'Check for Breaks
                Dim reader5 As SqlClient.SqlDataReader
                Try
                    ' Break rows are tied to the client through the device table.
                    Dim breakStr As String = "SELECT mb_Breaks.* FROM mb_Breaks INNER JOIN mb_deviceNumber ON mb_deviceNumber.deviceID = mb_Breaks.deviceID WHERE (mb_Breaks.done=0) and (mb_deviceNumber.clientID=@clientID)"
                    Dim breakCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(breakStr, conn)
                    breakCmd.Parameters.AddWithValue("@clientID", clientID)
                    reader5 = breakCmd.ExecuteReader
                    If reader5.HasRows = True Then
                        ' A third connection, opened only when there are break rows, carries this
                        ' section's done updates.
                        Dim conn3 As SqlClient.SqlConnection = New SqlClient.SqlConnection(mainDBConnString)
                        conn3.Open()
                        While reader5.Read
                            ' Only 'requested' and 'break ended' rows are queued and marked; rows
                            ' with any other status stay at done=0 and are read again on each
                            ' pass. A 'break ended' row is sent with status 'ended' and its
                            ' endTime.
                            Select Case reader5.Item("status")
                                Case "requested"
                                    Dim breakRequest(5) As String
                                    breakRequest(0) = assignValue(reader5, "breakID")
                                    breakRequest(1) = assignValue(reader5, "vehicleID")
                                    breakRequest(2) = assignValue(reader5, "areaID")
                                    breakRequest(3) = assignValue(reader5, "userID")
                                    breakRequest(4) = assignValue(reader5, "deviceID")
                                    If Not IsDBNull(reader5.Item("requestDate")) Then
                                        breakRequest(5) = formatDate(reader5.Item("requestDate"))
                                    End If
                                    ReDim Preserve instructions(count)
                                    instructions(count) = New communication("break", "requested", breakRequest)
                                    count += 1
                                    Dim breakStr2 As String = "UPDATE mb_Breaks SET done=1 WHERE breakID=@breakID"
                                    Dim breakCmd2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(breakStr2, conn3)
                                    breakCmd2.Parameters.AddWithValue("@breakID", reader5.Item("breakID"))
                                    breakCmd2.ExecuteNonQuery()
                                    breakCmd2.Dispose()
                                Case "break ended"
                                    Dim breakRequest(5) As String
                                    breakRequest(0) = assignValue(reader5, "breakID")
                                    breakRequest(1) = assignValue(reader5, "vehicleID")
                                    breakRequest(2) = assignValue(reader5, "areaID")
                                    breakRequest(3) = assignValue(reader5, "userID")
                                    breakRequest(4) = assignValue(reader5, "deviceID")
                                    If Not IsDBNull(reader5.Item("endTime")) Then
                                        breakRequest(5) = formatDate(reader5.Item("endTime"))
                                    End If
                                    ReDim Preserve instructions(count)
                                    instructions(count) = New communication("break", "ended", breakRequest)
                                    count += 1
                                    Dim breakStr2 As String = "UPDATE mb_Breaks SET done=1 WHERE breakID=@breakID"
                                    Dim breakCmd2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(breakStr2, conn3)
                                    breakCmd2.Parameters.AddWithValue("@breakID", reader5.Item("breakID"))
                                    breakCmd2.ExecuteNonQuery()
                                    breakCmd2.Dispose()
                            End Select
                        End While
                        conn3.Close()
                        conn3.Dispose()
                    End If
                    breakCmd.Dispose()
                Catch ex As Exception
                    Call ErrorLog.Log(ex, "METHOD: getUpdateInformation - Check for break requests")
                    Call errorHandler.logServerError(ex, 33, Nothing)
                    ReDim Preserve instructions(count)
                    instructions(count) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    count += 1
                    err = ex.Message
                Finally
                    If Not reader5 Is Nothing Then reader5.Close()
                End Try
                'Check for overdue breaks
                Dim reader6 As SqlClient.SqlDataReader
                Try
                    ' Overdue means approved, no end time, done=2 and the server clock past
                    ' authorisedEnd. Marking the row done=1 means each overdue break is reported
                    ' once.
                    Dim breakStr As String = "SELECT mb_Breaks.* FROM mb_Breaks INNER JOIN mb_deviceNumber ON mb_deviceNumber.deviceID = mb_Breaks.deviceID WHERE (mb_breaks.endTime Is Null) AND (mb_breaks.status='approved') AND (mb_breaks.done=2) AND (getDate() > mb_Breaks.authorisedEnd) AND (mb_devicenumber.clientID = @clientID)"
                    Dim breakCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(breakStr, conn)
                    breakCmd.Parameters.AddWithValue("@clientID", clientID)
                    reader6 = breakCmd.ExecuteReader
                    If reader6.HasRows = True Then
                        While reader6.Read
                            Dim overdue(5) As String
                            overdue(0) = assignValue(reader6, "breakID")
                            overdue(1) = assignValue(reader6, "vehicleID")
                            overdue(2) = assignValue(reader6, "areaID")
                            overdue(3) = assignValue(reader6, "userID")
                            overdue(4) = assignValue(reader6, "deviceID")
                            If Not IsDBNull(reader6.Item("authorisedEnd")) Then
                                overdue(5) = formatDate(reader6.Item("authorisedEnd"))
                            End If
                            Dim breakid As Integer = assignValue(reader6, "breakID")
                            ReDim Preserve instructions(count)
                            instructions(count) = New communication("break", "overdue", overdue)
                            count += 1
                            Dim overdueStr As String = "UPDATE mb_Breaks SET done=1 WHERE breakID=@breakID"
                            Dim overdueCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(overdueStr, conn1)
                            overdueCmd.Parameters.AddWithValue("@breakID", reader6.Item("breakID"))
                            overdueCmd.ExecuteNonQuery()
                            overdueCmd.Dispose()
                        End While
                    End If
                    breakCmd.Dispose()
                Catch ex As Exception
                    Call ErrorLog.Log(ex, "METHOD: GetUpdateInfromation - Check for overdue break requests")
                    Call errorHandler.logServerError(ex, 33, Nothing)
                    ReDim Preserve instructions(count)
                    instructions(count) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    count += 1
                Finally
                    If Not reader6 Is Nothing Then reader6.Close()
                End Try
                'Check for Call Me's
                Dim reader7 As SqlClient.SqlDataReader
                Try
                    Dim callMeStr As String = "SELECT mb_callMe.* FROM mb_CallMe INNER JOIN mb_deviceNumber ON mb_deviceNumber.deviceID = mb_CallMe.deviceID WHERE (mb_CallMe.done=0) AND (mb_deviceNumber.clientID = @clientID)"
                    Dim callMeCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(callMeStr, conn)
                    callMeCmd.Parameters.AddWithValue("@clientID", clientID)
                    reader7 = callMeCmd.ExecuteReader
                    If reader7.HasRows = True Then
                        While reader7.Read
                            Dim callMe(6) As String
                            callMe(0) = assignValue(reader7, "callMeID")
                            callMe(1) = assignValue(reader7, "deviceID")
                            callMe(2) = assignValue(reader7, "userID")
                            callMe(3) = assignValue(reader7, "vehicleID")
                            callMe(4) = assignValue(reader7, "areaID")
                            If Not IsDBNull(reader7.Item("requestDate")) Then
                                callMe(5) = formatDate(reader7.Item("requestDate"))
                            End If
                            ' The barcode slot is left as Nothing for call-me requests.
                            callMe(6) = Nothing
                            ReDim Preserve instructions(count)
                            instructions(count) = New communication("callMe", "new", callMe)
                            count += 1
                            Dim msgStr2 As String = "UPDATE mb_CallMe SET done=1 WHERE callMeID=@callMeID"
                            Dim msgCmd2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(msgStr2, conn1)
                            msgCmd2.Parameters.AddWithValue("@callMeID", reader7.Item("callMeID"))
                            msgCmd2.ExecuteNonQuery()
                            msgCmd2.Dispose()
                        End While
                    End If
                    callMeCmd.Dispose()
                Catch ex As Exception
                    Call ErrorLog.Log(ex, "METHOD: GetUpdateInfromation - Check for call me's")
                    Call errorHandler.logServerError(ex, 33, Nothing)
                    ReDim Preserve instructions(count)
                    instructions(count) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    count += 1
                    err = ex.Message
                Finally
                    If Not reader7 Is Nothing Then reader7.Close()
                End Try
                'Check for Heartbeats
                Dim reader8 As SqlClient.SqlDataReader
                Try
                    ' Heartbeats are connection rows with done=0, and each is marked done=1 after
                    ' it is queued.
                    Dim heartStr As String = "SELECT mb_tcpConnections.* FROM mb_tcpConnections INNER JOIN mb_deviceNumber ON mb_deviceNumber.deviceID = mb_tcpConnections.deviceID WHERE (mb_tcpConnections.done=0) AND (mb_deviceNumber.clientID=@clientID)"
                    Dim heartCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(heartStr, conn)
                    heartCmd.Parameters.AddWithValue("@clientID", clientID)
                    reader8 = heartCmd.ExecuteReader
                    If reader8.HasRows = True Then
                        While reader8.Read
                            Dim heartbeat(4) As String
                            heartbeat(0) = assignValue(reader8, "connID")
                            heartbeat(1) = assignValue(reader8, "deviceID")
                            heartbeat(2) = formatDate(assignValue(reader8, "lastConn"))
                            heartbeat(3) = reader8.Item("latitude")
                            heartbeat(4) = reader8.Item("longitude")
                            ReDim Preserve instructions(count)
                            instructions(count) = New communication("heartbeat", "new", heartbeat)
                            count += 1
                            Dim heartStr2 As String = "UPDATE mb_tcpConnections SET done=1 WHERE connID=@connID"
                            Dim heartCmd2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(heartStr2, conn1)
                            heartCmd2.Parameters.AddWithValue("@connID", reader8.Item("connID"))
                            heartCmd2.ExecuteNonQuery()
                            heartCmd2.Dispose()
                        End While
                    End If
                    heartCmd.Dispose()
                Catch ex As Exception
                    Call ErrorLog.Log(ex, "METHOD: GetUpdateInformation - Check for heatbeats")
                    Call errorHandler.logServerError(ex, 33, Nothing)
                    ReDim Preserve instructions(count)
                    instructions(count) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    count += 1
                    err = ex.Message
                Finally
                    If Not reader8 Is Nothing Then reader8.Close()
                End Try
                'Check for Broken TCP links
                Dim reader9 As SqlClient.SqlDataReader
                Try
                    ' Broken links are connection rows with done=-1. They go out as heartbeat
                    ' 'offline' and are set to -2, a value neither this query nor the heartbeat
                    ' query selects, so each one is reported once.
                    Dim tcpStr As String = "SELECT mb_tcpConnections.* FROM mb_tcpConnections INNER JOIN mb_deviceNumber ON mb_deviceNumber.deviceID = mb_tcpConnections.deviceID WHERE (mb_tcpConnections.done=-1) AND (mb_deviceNumber.clientID=@clientID)"
                    Dim tcpCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(tcpStr, conn)
                    tcpCmd.Parameters.AddWithValue("@clientID", clientID)
                    reader9 = tcpCmd.ExecuteReader
                    If reader9.HasRows = True Then
                        While reader9.Read
                            Dim tcp(4) As String
                            tcp(0) = assignValue(reader9, "connID")
                            tcp(1) = assignValue(reader9, "deviceID")
                            tcp(2) = formatDate(assignValue(reader9, "lastConn"))
                            tcp(3) = reader9.Item("latitude")
                            tcp(4) = reader9.Item("longitude")
                            ReDim Preserve instructions(count)
                            instructions(count) = New communication("heartbeat", "offline", tcp)
                            count += 1
                            Dim tcpStr2 As String = "UPDATE mb_tcpConnections SET done=-2 WHERE connID=@connID"
                            Dim tcpCmd2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(tcpStr2, conn1)
                            tcpCmd2.Parameters.AddWithValue("@connID", reader9.Item("connID"))
                            tcpCmd2.ExecuteNonQuery()
                            tcpCmd2.Dispose()
                        End While
                    End If
                    tcpCmd.Dispose()
                Catch ex As Exception
                    Call ErrorLog.Log(ex, "METHOD: GetUpdateInfromation - Check for broken TCP links")
                    Call errorHandler.logServerError(ex, 33, Nothing)
                    ReDim Preserve instructions(count)
                    instructions(count) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    count += 1
                    err = ex.Message
                Finally
                    If Not reader9 Is Nothing Then reader9.Close()
                End Try
                'Check for New Vehicle Reports
                Dim reader10 As SqlClient.SqlDataReader
                Try
                    ' Vehicle-report layout: 0 check ID, 1 report text, 2 report date, 3 device.
                    Dim vehicleStr As String = "SELECT * FROM mb_vehicleReports WHERE done=0 and clientID=@clientID"
                    Dim vehicleCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(vehicleStr, conn)
                    vehicleCmd.Parameters.AddWithValue("@clientID", clientID)
                    reader10 = vehicleCmd.ExecuteReader
                    If reader10.HasRows = True Then
                        While reader10.Read
                            Dim vehicle(3) As String
                            vehicle(0) = assignValue(reader10, "vehicleCheckID")
                            vehicle(1) = assignValue(reader10, "vehicleReport")
                            If Not IsDBNull(reader10.Item("reportDate")) Then
                                vehicle(2) = formatDate(reader10.Item("reportDate"))
                            End If
                            vehicle(3) = assignValue(reader10, "deviceID")
                            ReDim Preserve instructions(count)
                            instructions(count) = New communication("vehicleReport", "new", vehicle)
                            count += 1
                            Dim vehicleStr2 As String = "UPDATE mb_vehicleReports SET done=1 WHERE vehicleCheckID=@vehicleCheckID"
                            Dim vehicleCmd2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(vehicleStr2, conn1)
                            vehicleCmd2.Parameters.AddWithValue("@vehicleCheckID", reader10.Item("vehicleCheckID"))
                            vehicleCmd2.ExecuteNonQuery()
                            vehicleCmd2.Dispose()
                        End While
                    End If
                    vehicleCmd.Dispose()
                Catch ex As Exception
                    Call ErrorLog.Log(ex, "METHOD: GetUpdateInformation - Check for vehicle reports")
                    Call errorHandler.logServerError(ex, 143, Nothing)
                    ReDim Preserve instructions(count)
                    instructions(count) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    count += 1
                    err = ex.Message
                Finally
                    If Not reader10 Is Nothing Then reader10.Close()
                End Try
            Catch ex As Exception
                ' An error opening either connection ends the poll with a single error
                ' communication.
                Call ErrorLog.Log(ex, "METHOD: GetUpdateInformation")
                Call errorHandler.logServerError(ex, 77, Nothing)
                ReDim Preserve instructions(count)
                instructions(count) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                err = ex.Message
            End Try

        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: GetUpdateInformation")
            Call errorHandler.logServerError(ex, 0, Nothing)
        Finally
            ' Both connections are closed on every path.
            If Not IsNothing(conn) Then
                conn.Close()
                conn.Dispose()
                conn = Nothing
            End If
            If Not IsNothing(conn1) Then
                conn1.Close()
                conn1.Dispose()
                conn1 = Nothing
            End If
        End Try
        Return instructions
    End Function

    ''' <summary>
    ''' Returns a reader column as a String, with DBNull returned as Nothing. Under Option Strict
    ''' Off the Object value is converted implicitly, so 12 becomes '12'. A missing column throws
    ''' inside the Try, is logged, and the function returns its default, Nothing.
    ''' </summary>
    Private Function assignValue(ByVal rd As SqlClient.SqlDataReader, ByVal fieldName As String) As String
        Try
            If Not IsDBNull(rd.Item(fieldName)) Then
                Return rd.Item(fieldName)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: AssignValue")
        End Try
    End Function

    ''' <summary>
    ''' Looks up a user's job name by joining users to job definitions on jobID and taking the first
    ''' row read. With no matching row it returns Nothing, and a Nothing userID is sent as an empty
    ''' string. Any error is logged and reported, and Nothing is returned.
    ''' </summary>
    Public Function getJobName(ByVal userID As String) As String
        Try
            Dim conn2 As SqlClient.SqlConnection = New SqlClient.SqlConnection(mainDBConnString)
            conn2.Open()
            Dim jobNameStr As String = "SELECT * FROM mb_jobDefinition INNER JOIN mb_Users ON mb_Users.jobID = mb_jobDefinition.jobID WHERE mb_Users.userID=@userID"
            Dim jobNameCmd As New SqlClient.SqlCommand(jobNameStr, conn2)
            jobNameCmd.Parameters.AddWithValue("@userID", If(userID, String.Empty))
            Dim reader As SqlClient.SqlDataReader
            Dim jobName As String
            reader = jobNameCmd.ExecuteReader
            If reader.Read() Then
                jobName = reader.Item("jobName")
            End If
            reader.Close()
            jobNameCmd.Dispose()
            conn2.Dispose()
            Return jobName
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: GetJobName")
            Call errorHandler.logServerError(ex, 59, Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs a stored procedure with the given parameters, on connStr or, when connStr is Nothing or
    ''' empty, on the LsnConnString setting; VB's &lt;&gt; treats an empty string as equal to
    ''' Nothing. Nothing is read back, and an error is reported with each parameter written as
    ''' 'name=value'.
    ''' </summary>
    Public Sub ExecuteSP(ByVal storedProc As String, ByVal param() As System.Data.SqlClient.SqlParameter, Optional ByVal connStr As String = Nothing)
        Dim conn As SqlClient.SqlConnection = New SqlClient.SqlConnection
        Try
            If connStr <> Nothing Then
                conn.ConnectionString = connStr
            Else
                conn.ConnectionString = System.Configuration.ConfigurationManager.ConnectionStrings("LsnConnString").ToString()

            End If

            conn.Open()
            Dim sqlCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand

            sqlCmd.CommandText = storedProc
            sqlCmd.CommandType = Data.CommandType.StoredProcedure

            sqlCmd.Connection = conn

            For i As Integer = 0 To UBound(param)
                sqlCmd.Parameters.Add(param(i))
            Next
            sqlCmd.ExecuteNonQuery()
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: ExecuteSP")
            Dim params As String = Nothing
            For i As Integer = 0 To UBound(param)
                params &= param(i).ParameterName + "=" & param(i).Value
            Next
            Call errorHandler.logServerError(ex, 94, "StoredProc:" & storedProc & "; Parameters: " & params)
        Finally
            ' The connection is closed and disposed on every path, including after a failure.
            conn.Close()
            conn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Reads new panics (done=0) and then cancelled panics (done=3) for the client from the main
    ''' database, marking each done=1 on a second connection after queueing it. New ones become
    ''' 'panic'/'new' and cancelled ones 'panic'/'closed', with eight values laid out as
    ''' processInstruction reads them. On error, the panics gathered so far are returned.
    ''' </summary>
    Public Function getPanicInformation_Old(ByVal clientID As Integer, ByVal err As String) As communication()
        Dim panic() As communication
        Try
            Dim connStr As String = mainDBConnString
            Dim conn As SqlClient.SqlConnection = New SqlClient.SqlConnection(connStr)
            conn.Open()
            Dim conn1 As SqlClient.SqlConnection = New SqlClient.SqlConnection(connStr)
            conn1.Open()
            Dim count As Integer = 0
            'Check for new panic events
            Dim reader As SqlClient.SqlDataReader
            Dim panicStr As String = "SELECT mb_Panic.* FROM mb_Panic INNER JOIN mb_deviceNumber ON mb_deviceNumber.deviceID=mb_Panic.deviceID WHERE ((mb_Panic.done=0) AND (mb_deviceNumber.clientID=@clientID))"
            Dim panicCMd As SqlClient.SqlCommand = New SqlClient.SqlCommand(panicStr, conn)
            panicCMd.Parameters.AddWithValue("@clientID", clientID)
            reader = panicCMd.ExecuteReader
            If reader.HasRows() = True Then
                While reader.Read = True
                    Dim panicNew(7) As String
                    panicNew(0) = reader.Item("panicID")
                    panicNew(1) = reader.Item("userID")
                    panicNew(2) = reader.Item("areaID")
                    panicNew(3) = reader.Item("vehicleID")
                    panicNew(4) = reader.Item("latitude")
                    panicNew(5) = reader.Item("longitude")
                    panicNew(6) = formatDate(reader.Item("logDate"))
                    panicNew(7) = reader.Item("deviceID")
                    ReDim Preserve panic(count)
                    panic(count) = New communication("panic", "new", panicNew)
                    count += 1
                    Dim panicStrUpdate As String = "UPDATE mb_Panic SET done=1 WHERE panicID=@panicID"
                    Dim updatePanicCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(panicStrUpdate, conn1)
                    updatePanicCmd.Parameters.AddWithValue("@panicID", reader.Item("panicID"))
                    updatePanicCmd.ExecuteNonQuery()
                    updatePanicCmd.Dispose()
                End While
            End If
            reader.Close()
            panicCMd.Dispose()
            'Check for cancelled panic events
            Dim panicStr2 As String = "SELECT mb_Panic.* FROM mb_Panic INNER JOIN mb_deviceNumber ON mb_deviceNumber.deviceID = mb_Panic.deviceID WHERE (mb_Panic.done=3) AND (mb_deviceNumber.clientID=@clientID)"
            Dim panicCMd2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(panicStr2, conn)
            panicCMd2.Parameters.AddWithValue("@clientID", clientID)
            Dim reader2 As SqlClient.SqlDataReader
            reader2 = panicCMd2.ExecuteReader
            If reader2.HasRows = True Then
                While reader2.Read = True
                    Dim panicCancl(7) As String
                    panicCancl(0) = reader2.Item("panicID")
                    panicCancl(1) = reader2.Item("userID")
                    panicCancl(2) = reader2.Item("areaID")
                    panicCancl(3) = reader2.Item("vehicleID")
                    panicCancl(4) = reader2.Item("latitude")
                    panicCancl(5) = reader2.Item("longitude")
                    panicCancl(6) = formatDate(reader2.Item("logDate"))
                    panicCancl(7) = reader2.Item("deviceID")
                    ReDim Preserve panic(count)
                    panic(count) = New communication("panic", "closed", panicCancl)
                    count += 1
                    Dim panicStrUpdate As String = "UPDATE mb_Panic SET done=1 WHERE panicID=@panicID"
                    Dim updatePanicCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(panicStrUpdate, conn1)
                    updatePanicCmd.Parameters.AddWithValue("@panicID", reader2.Item("panicID"))
                    updatePanicCmd.ExecuteNonQuery()
                    updatePanicCmd.Dispose()

                End While
            End If
            reader2.Close()
            panicCMd2.Dispose()
            conn1.Close()
            conn1.Dispose()
            conn.Close()
            conn.Dispose()
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: GetPanicInformation_Old")
            Call errorHandler.logServerError(ex, 78, Nothing)
            err = ex.Message
        End Try
        Return panic
    End Function

    ''' <summary>
    ''' Fetches the client's panics from the mb_GetPanics stored procedure through Enterprise
    ''' Library, using the default database that DatabaseFactory is configured with. Rows whose done
    ''' column is '0' become 'new' and rows with '3' become 'closed'; any other value is skipped.
    ''' Errors are logged and rethrown to getPanic_old, and this method marks no row as handled
    ''' itself.
    ''' </summary>
    Public Function getPanicInformation(ByVal clientID As Integer, ByVal err As String) As communication()
        Dim panic() As communication
        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Database = Nothing
        Dim dbCommand As System.Data.Common.DbCommand = Nothing
        Dim panicItems As Data.DataSet = New Data.DataSet
        Dim count As Integer = 0
        Try
            db = Microsoft.Practices.EnterpriseLibrary.Data.DatabaseFactory.CreateDatabase()
            dbCommand = db.GetStoredProcCommand("mb_GetPanics")
            ' clientID is sent as a string parameter, so the integer 12 goes as '12'.
            db.AddInParameter(dbCommand, "clientID", DbType.String, clientID)
            panicItems = db.ExecuteDataSet(dbCommand)
            If panicItems.Tables.Count > 0 Then
                Dim drarray() As DataRow
                drarray = panicItems.Tables(0).Select()
                If drarray.Length > 0 Then
                    For panicCount As Integer = 0 To UBound(drarray)
                        Dim panicItem(7) As String
                        panicItem(0) = drarray(panicCount)("panicID").ToString
                        panicItem(1) = drarray(panicCount)("userID").ToString
                        panicItem(2) = drarray(panicCount)("areaID")
                        panicItem(3) = drarray(panicCount)("vehicleID").ToString()
                        panicItem(4) = drarray(panicCount)("latitude").ToString()
                        panicItem(5) = drarray(panicCount)("longitude").ToString()
                        ' logDate passes through formatDate, so the date text sent onward is in
                        ' 'dd MMM yyyy HH:mm:ss' form.
                        panicItem(6) = formatDate(drarray(panicCount)("logDate").ToString)
                        panicItem(7) = drarray(panicCount)("deviceID").ToString
                        Select Case drarray(panicCount)("done").ToString
                            Case "0"
                                ReDim Preserve panic(count)
                                panic(count) = New communication("panic", "new", panicItem)
                                count += 1
                            Case "3"
                                ReDim Preserve panic(count)
                                panic(count) = New communication("panic", "closed", panicItem)
                                count += 1
                        End Select
                    Next
                End If
            End If
        Catch ex As Exception
            Call ErrorLog.Log(ex, "METHOD: GetPanicInformation")
            Throw ex
        Finally
            If Not IsNothing(dbCommand) Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If

            If Not IsNothing(db) Then
                db = Nothing
            End If

        End Try
        ' The result is Nothing when the procedure returns no new or closed rows, and getPanic_old
        ' treats that as no work.
        Return panic
    End Function
End Class
