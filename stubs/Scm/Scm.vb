' Stand-in for the Windows service control manager where there is none (Mono): WMI's Win32_Service
' in namespace System.Management, and sc.exe (this assembly). The service database is where Windows
' keeps it, the registry key HKLM\SYSTEM\CurrentControlSet\Services; a service's state lives in
' memory, first taken from its start type.

Namespace System.Management

    Public Class ManagementObjectSearcher
        Implements IDisposable

        Private ReadOnly query As String

        Public Sub New(queryString As String)
            query = queryString
        End Sub

        ''' <summary>
        ''' Runs "select * from Win32_Service", alone or with where name='x' ('' stands for ') or
        ''' where name="x" (\ escapes the next character).
        ''' </summary>
        Public Function [Get]() As ManagementObjectCollection
            Dim match = Regex.Match(query, "^\s*select\s+\*\s+from\s+Win32_Service\s*(?:where\s+name\s*=\s*(?:'((?:[^']|'')*)'|""((?:[^""\\]|\\.)*)"")\s*)?$", RegexOptions.IgnoreCase)
            If Not match.Success Then Throw New ArgumentException("Invalid query", query)
            Dim name As String = Nothing
            If match.Groups(1).Success Then name = match.Groups(1).Value.Replace("''", "'")
            If match.Groups(2).Success Then name = Regex.Replace(match.Groups(2).Value, "\\(.)", "$1")
            Dim result As New ManagementObjectCollection
            For Each service In ServiceDatabase.Names().Where(Function(n) name Is Nothing OrElse n.Equals(name, StringComparison.OrdinalIgnoreCase))
                result.Add(New ManagementObject(If(name, service)))
            Next
            Return result
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
    End Class

    Public Class ManagementObject
        Implements IDisposable

        Private Shared ReadOnly states As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly startModes As String() = {"Boot", "System", "Auto", "Manual", "Disabled"}
        Private Shared ReadOnly startModeArgs As String() = {"Boot", "System", "Automatic", "Manual", "Disabled"}
        Private ReadOnly name As String

        Friend Sub New(name As String)
            Me.name = name
        End Sub

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Using key = ServiceDatabase.Open(name)
                    Select Case propertyName.ToLower
                        Case "name" : Return name
                        Case "displayname" : Return key.GetValue("DisplayName", name)
                        Case "description" : Return key.GetValue("Description")
                        Case "pathname" : Return key.GetValue("ImagePath")
                        Case "startmode" : Return startModes(CInt(key.GetValue("Start")))
                        Case "delayedautostart" : Return CInt(key.GetValue("Start")) = 2 AndAlso CInt(key.GetValue("DelayedAutostart", 0)) = 1
                        Case "state"
                            If Not states.ContainsKey(name) Then states(name) = If(CInt(key.GetValue("Start")) <= 2, "Running", "Stopped")
                            Return states(name)
                    End Select
                End Using
                Throw New ArgumentException("Not found", propertyName)
            End Get
        End Property

        ''' <summary>Win32_Service's methods, with its documented return codes.</summary>
        Public Function InvokeMethod(methodName As String, args As Object()) As Object
            Dim state = CStr(Me("State"))
            Select Case methodName
                Case "StartService"
                    If CStr(Me("StartMode")) = "Disabled" Then Return 14UI
                    If state <> "Stopped" Then Return 10UI
                    state = "Running"
                Case "StopService"
                    If state = "Stopped" Then Return 5UI
                    state = "Stopped"
                Case "PauseService"
                    If state <> "Running" Then Return If(state = "Paused", 24UI, 5UI)
                    state = "Paused"
                Case "ResumeService"
                    If state <> "Paused" Then Return 5UI
                    state = "Running"
                Case "Delete"
                    Registry.LocalMachine.DeleteSubKeyTree(ServiceDatabase.Path & name)
                    states.Remove(name)
                    Return 0UI
                Case "ChangeStartMode"
                    Dim mode = If(args Is Nothing OrElse args.Length = 0, -1, Array.IndexOf(startModeArgs, args(0)))
                    If mode < 0 Then Return 21UI
                    ServiceDatabase.SetStart(name, mode, False)
                    Return 0UI
                Case Else
                    Throw New ArgumentException("Method not found", methodName)
            End Select
            states(name) = state
            Return 0UI
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

Friend Module ServiceDatabase

    Public Const Path As String = "SYSTEM\CurrentControlSet\Services\"

    Public Function Names() As String()
        Using key = Registry.LocalMachine.OpenSubKey(Path)
            Return If(key Is Nothing, New String() {}, key.GetSubKeyNames())
        End Using
    End Function

    Public Function Open(name As String, Optional writable As Boolean = False) As RegistryKey
        Return Registry.LocalMachine.OpenSubKey(Path & name, writable)
    End Function

    Public Sub SetStart(name As String, start As Integer, delayed As Boolean)
        Using key = Open(name, True)
            key.SetValue("Start", start, RegistryValueKind.DWord)
            key.SetValue("DelayedAutostart", If(delayed, 1, 0), RegistryValueKind.DWord)
        End Using
    End Sub

End Module

''' <summary>
''' sc.exe: "config NAME start= TYPE" (or start=TYPE) and "qtriggerinfo NAME". The exit code is 0 or
''' the Windows error.
''' </summary>
Module ScCommand

    Private ReadOnly startArgs As String() = {"boot", "system", "auto", "demand", "disabled", "delayed-auto"}

    Function Main(args As String()) As Integer
        If args.Length < 2 Then Return Usage()
        Using key = ServiceDatabase.Open(args(1))
            If key Is Nothing Then
                Console.WriteLine("[SC] OpenService FAILED 1060:" & vbLf & vbLf & "The specified service does not exist as an installed service.")
                Return 1060
            End If
            Select Case args(0).ToLower
                Case "config"
                    Dim match = Regex.Match(String.Join(" ", args.Skip(2)), "^start=\s*(\S+)$", RegexOptions.IgnoreCase)
                    Dim start = If(match.Success, Array.IndexOf(startArgs, match.Groups(1).Value.ToLower), -1)
                    If start < 0 Then Return Usage()
                    ServiceDatabase.SetStart(args(1), If(start = 5, 2, start), start = 5)
                    Console.WriteLine("[SC] ChangeServiceConfig SUCCESS")
                    Return 0
                Case "qtriggerinfo"
                    Console.WriteLine("[SC] QueryServiceConfig2 SUCCESS" & vbLf & vbLf & "SERVICE_NAME: " & args(1))
                    Using triggers = key.OpenSubKey("TriggerInfo")
                        For Each number In If(triggers?.GetSubKeyNames(), New String() {})
                            Using trigger = triggers.OpenSubKey(number)
                                Console.WriteLine(vbLf & "        " & If(CInt(trigger.GetValue("Action")) = 1, "START SERVICE", "STOP SERVICE"))
                                Console.WriteLine("          TYPE " & CInt(trigger.GetValue("Type")) & " : " & New Guid(CType(trigger.GetValue("GUID"), Byte())).ToString)
                            End Using
                        Next
                    End Using
                    Return 0
            End Select
        End Using
        Return Usage()
    End Function

    Private Function Usage() As Integer
        Console.WriteLine("DESCRIPTION:" & vbLf & "        sc config NAME start= boot|system|auto|demand|disabled|delayed-auto" & vbLf & "        sc qtriggerinfo NAME")
        Return 1639
    End Function

End Module
