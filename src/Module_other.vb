' Manages Windows services through WMI and the sc.exe tool. ManagerService looks up a service by
' name in a WMI class and either invokes the method named by ServiceMethod or, when a start-mode
' caption is passed, runs sc.exe config; GetMethodResult then turns the WMI return code into a
' message. GetTrigger asks sc.exe for a service's trigger info, and GetServiceDefaultStartType
' gives a caption from a fixed table of names. The StartTypeCaption strings are shared by the
' caption comparisons in ManagerService and by that table, so they must stay in step.
' HiddenColumnNames keeps a list of column names as a multi-string value in the current user's
' registry.
Imports System.ServiceProcess

Imports W10MPCL.OperateRegistry
Imports W10MPCL.NativeMethods
Imports System.Management
Imports Microsoft.Win32

Module Module_other

    Public serviceEnabledIcon As Image
    Public serviceDisabledIcon As Image
    Public wmiClassName As String = "Win32_Service"

    ''' <summary>
    ''' The full path is built from the system directory, so sc.exe is launched from there rather
    ''' than found through the search path. GetTrigger and ManagerService both use it.
    ''' </summary>
    Public scFile As String = Environment.SystemDirectory & "\sc.exe"

    Public strSystem As String = "System"
    Public strBoot As String = "Boot"
    Public strAutomatic As String = "Automatic"
    Public strManual As String = "Manual"
    Public strDisabled As String = "Disabled"
    Public strTriggerStart As String = "Trigger Start"
    Public strDelayedStart As String = "Delayed Start"
    ''' <summary>
    ''' Each member name is passed as text to InvokeMethod, so it must match a Win32_Service method
    ''' name exactly. Renaming a member changes the WMI call.
    ''' </summary>
    Public Enum ServiceMethod
        StopService
        StartService
        Delete
        ChangeStartMode
    End Enum
    ''' <summary>
    ''' Spellings of each start type as a command-line argument, kept separate from the display
    ''' captions below.
    ''' </summary>
    Public Structure StartType_Arg
        Public Shared Boot As String = "Boot"
        Public Shared System As String = "System"
        Public Shared Auto As String = "Auto"
        Public Shared Manual As String = "Manual"
        Public Shared Disabled As String = "Disabled"
        Public Shared Auto_Delayed As String = "Delayed-Auto"
    End Structure
    ''' <summary>
    ''' Display captions. ManagerService compares its caption argument against Automatic_Delayed and
    ''' Manual, and GetServiceDefaultStartType returns these values, so editing one affects both.
    ''' </summary>
    Public Structure StartTypeCaption
        Public Shared Boot As String = "Boot"
        Public Shared System As String = "System"
        Public Shared Manual As String = "Manual"
        Public Shared Manual_Trigger As String = "Manual (Trigger Start)"
        Public Shared Automatic As String = "Automatic"
        Public Shared Automatic_Delayed As String = "Automatic (Delayed Start)"
        Public Shared Automatic_Trigger As String = "Automatic (Trigger Start)"
        Public Shared Automatic_Delay_Trigger As String = "Automatic (Delayed Start, Trigger Start)"
        Public Shared Disabled As String = "Disabled"
    End Structure
    ''' <summary>
    ''' Runs sc.exe qtriggerinfo for the service and reads its output line by line, returning True
    ''' at the first line that contains START SERVICE. Reaching the end of the output, or any
    ''' exception such as sc.exe failing to start, gives False.
    ''' </summary>
    Public Function GetTrigger(ServiceName As String) As Boolean
        Try
            Using myprocess As New Process
                myprocess.StartInfo.UseShellExecute = False
                myprocess.StartInfo.RedirectStandardOutput = True
                myprocess.StartInfo.CreateNoWindow = True
                myprocess.StartInfo.FileName = scFile

                ' The quotes around the name keep a name that contains spaces as one argument.
                myprocess.StartInfo.Arguments = "qtriggerinfo """ & ServiceName & """"
                myprocess.Start()
                Using myStreamReader As System.IO.StreamReader = myprocess.StandardOutput

                    If Not myStreamReader Is Nothing Then
                        Do While Not myStreamReader.EndOfStream
                            If myStreamReader.ReadLine().Contains("START SERVICE") Then
                                Return True
                            End If
                        Loop
                        myStreamReader.Close()
                    End If
                End Using

                myprocess.Close()
            End Using
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing on success, a message from GetMethodResult when the WMI call fails, and an
    ''' empty string if the query or the call throws.
    ''' </summary>
    Public Function ManagerService(WMIClass As String, ServiceName As String,
                                   ServiceMethod As ServiceMethod,
                                   Optional StartModeOtherLanguages As String = "", Optional StartModeEnglish As String = "") As String
        Try
            Dim returnValue As Integer = -1
            ' The name is escaped so that a quote or backslash in it cannot end the WQL string
            ' early.
            Dim query As New ManagementObjectSearcher("SELECT * FROM " & WMIClass & " WHERE Name=""" & EscapeWql(ServiceName) & """")
            Dim objs As ManagementObjectCollection = query.Get()

            ' With no matching service the loop never runs, returnValue stays -1 and the result is
            ' "Unknown Failure".
            For Each service As ManagementObject In objs
                ' In VB an empty string compares equal to Nothing, so passing "" also takes the
                ' WMI method path.
                If StartModeOtherLanguages = Nothing Then
                    ' InvokeMethod returns the method's numeric result as an object. It is
                    ' converted through its text to an Integer.
                    returnValue = CType(service.InvokeMethod(ServiceMethod.ToString(), Nothing).ToString(), Integer)
                Else
                    ' The Delayed and Manual captions are mapped to sc.exe keywords. Any other
                    ' caption uses StartModeEnglish as the start= value, so "Disabled" gives
                    ' start=Disabled.
                    If StartModeOtherLanguages = StartTypeCaption.Automatic_Delayed Then
                        Shell(scFile & " config """ & ServiceName & """ start=delayed-auto")
                    ElseIf StartModeOtherLanguages = StartTypeCaption.Manual Then
                        Shell(scFile & " config """ & ServiceName & """ start=demand")
                    Else
                        Shell(scFile & " config """ & ServiceName & """ start=" & StartModeEnglish.ToString)
                    End If
                    ' Shell starts sc.exe without waiting, so Nothing is returned before the
                    ' change is applied and its outcome is not checked. Only the first matching
                    ' service gets configured.
                    Return Nothing
                End If
            Next
            Return GetMethodResult(returnValue)
        Catch ex As Exception

        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Null becomes empty. Backslashes are doubled before quotes get a backslash, so the escape
    ''' added for a quote is not doubled again. For example, C:\x becomes C:\\x and x"y becomes
    ''' x\"y.
    ''' </summary>
    Private Function EscapeWql(Value As String) As String
        Return If(Value, "").Replace("\", "\\").Replace("""", "\""")
    End Function
    ''' <summary>
    ''' Maps the Win32_Service method return codes 0 to 24 to messages. A code of 0 gives Nothing,
    ''' meaning success. Any other value, including the -1 that ManagerService starts from, gives
    ''' Unknown Failure.
    ''' </summary>
    Private Function GetMethodResult(ReturnValue As Integer) As String
        Select Case ReturnValue
            Case 0
                Return Nothing
            Case 1
                Return "Not Supported"
            Case 2
                Return "Access Denied"
            Case 3
                Return "Dependent Services Running"
            Case 4
                Return "Invalid Control Code"
            Case 5
                Return "Service Cannot Receive Control Code"
            Case 6
                Return "Service Has Not Been Started"
            Case 7
                Return "Service Request Timeout"
            Case 8
                Return "Unknown Failure"
            Case 9
                Return "Path Not Found"
            Case 10
                Return "Service Already Running"
            Case 11
                Return "Service Database Locked"
            Case 12
                Return "Service Dependency Deleted"
            Case 13
                Return "Service Dependency Failure"
            Case 14
                Return "Service Disabled"
            Case 15
                Return "Service Logon Failed"
            Case 16
                Return "Service Marked For Deletion"
            Case 17
                Return "Service No Thread"
            Case 18
                Return "Status Circular Dependency"
            Case 19
                Return "Status Duplicate Name"
            Case 20
                Return "Status Invalid Name"
            Case 21
                Return "Status Invalid Parameter"
            Case 22
                Return "Status Invalid Service Account"
            Case 23
                Return "Status Service Exists"
            Case 24
                Return "Service Already Paused"
        End Select

        Return "Unknown Failure"
    End Function
    ''' <summary>
    ''' The prefix tests are case-sensitive and run first. So "xboxgip" returns Manual, while
    ''' "XboxGip" misses them and falls through to the case-insensitive exact matches below. It then
    ''' returns an empty string because nothing matches.
    ''' </summary>
    Public Function GetServiceDefaultStartType(ServiceName As String) As String
        If ServiceName.StartsWith("xbox") OrElse ServiceName.StartsWith("Wcmsvc") OrElse ServiceName.StartsWith("Wecsvc") OrElse
            ServiceName.StartsWith("McmSvcHost") Then
            Return StartTypeCaption.Manual
        ElseIf ServiceName.StartsWith("DeviceInstall") OrElse ServiceName.StartsWith("NcbService") OrElse ServiceName.StartsWith("PimIndexMaintenanceSvc") OrElse
             ServiceName.StartsWith("CaptureService") OrElse ServiceName.StartsWith("SCardSvr") Then
            Return StartTypeCaption.Manual_Trigger
        ElseIf ServiceName.StartsWith("XblGameSave") OrElse ServiceName.StartsWith("WEPHOSTSVC") OrElse ServiceName.StartsWith("webthreatdefsvc") Then
            Return StartTypeCaption.Automatic
        ElseIf ServiceName.StartsWith("WaaSMedicSvc") Then
            Return StartTypeCaption.Automatic_Delayed
        End If

        ' Lower-casing makes these exact matches ignore case, which is why every entry is written
        ' in lower case.
        Select Case ServiceName.ToLower
            Case "clr_optimization_v2.0.50727_32",
                 "clr_optimization_v2.0.50727_64",
                 "clr_optimization_v4.0.30319_32",
                 "clr_optimization_v4.0.30319_64"
                Return StartTypeCaption.Disabled

            Case "appidsvc",
                "lltdsvc",
                "rasauto",
                "rasman",
                "sensrsvc",
                 "swprv",
                "winmgmt",
                "wmerrelay",
                "termservice",
                "windefend",
                "wuauserv"
                Return StartTypeCaption.Manual

            Case "aelookupsvc",
                  "appmgmt",
                  "cscservice",
                  "fax",
                  "lanmanserver",
                  "lanmanworkstation",
                  "masssortsvc",
                  "rpclocator",
                  "themes",
                  "upnphost",
                  "hidserv",
                  "wscsvc"
                Return StartTypeCaption.System
            Case "defragsvc"
                Return StartTypeCaption.Automatic
            Case "wpvrrsvc"
                Return StartTypeCaption.Automatic
            Case "wpvcrsvc"
                Return StartTypeCaption.Manual
            Case "uevagentservice"
                Return StartTypeCaption.Disabled
            Case "wpppcore"
                Return StartTypeCaption.Manual
            Case "wpblinkrsvc"
                Return StartTypeCaption.Manual
            Case "icssvc"
                Return StartTypeCaption.Manual
            Case "fdrespub", "fdphost", "ssdpsrv", "upnphostc"
                Return StartTypeCaption.Manual

            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' The getter builds a new default list on each call. The default of Name, StartMode and State
    ''' applies only when the HiddenColunms value does not exist; otherwise the stored list is read
    ''' with Nothing as the fallback.
    ''' </summary>
    Public Property HiddenColumnNames As List(Of String)
        Get
            Dim defaultList As New List(Of String) From {
                "Name",
                "StartMode",
                "State"
            }
            If REG_ValueNameExist(Registry.CurrentUser, Module_BackupServices.configKeyName, "HiddenColunms") Then
                Return REG_Multi_SZ_GetValue(Registry.CurrentUser, Module_BackupServices.configKeyName, "HiddenColunms", Nothing)
            Else
                Return REG_Multi_SZ_GetValue(Registry.CurrentUser, Module_BackupServices.configKeyName, "HiddenColunms", defaultList)
            End If
        End Get
        Set(value As List(Of String))
            ' Writes the whole list back as one multi-string value, replacing whatever was stored.
            REG_Multi_SZ_SetValue(Registry.CurrentUser, Module_BackupServices.configKeyName, "HiddenColunms", value)
        End Set
    End Property

End Module
