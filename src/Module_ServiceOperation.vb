' Starts, stops, pauses, resumes or deletes Windows services through WMI, and changes their start
' type by running sc.exe, returning a Chinese status text. ManageService finds the service by name
' with a WQL query. A chosen ServiceMethod is invoked on the matching object and its numeric
' result is translated by GetMethodResult. ServiceMethod.None instead builds an sc config command
' from scStartArg and hands it to LaunchSCCommand. Trigger detection and the hidden-column list
' read the registry through OperateRegistry.
Imports Microsoft.Win32
Imports System.Management
Imports W10MPCL

Module Module_ServiceOperation

#Region "变量"
    Public serviceEnabledIcon As System.Drawing.Image
    Public serviceDisabledIcon As System.Drawing.Image
    Public wmiClassName As String = "Win32_Service"
    Public scFile As String = System.Environment.SystemDirectory & "\sc.exe"

    Public strSystem As String = "System"
    Public strBoot As String = "Boot"
    Public strAutomatic As String = "Automatic"
    Public strManual As String = "Manual"
    Public strDisabled As String = "Disabled"
    Public strTriggerStart As String = "触发器启动"
    Public strDelayedStart As String = "延迟启动"

    ''' <summary>
    ''' Start-type texts that tree cells are compared against; frmOptimizeProgress checks against
    ''' Disabled. Unlike SCCommandStartArgs these are Shared fields, not constants, so they can be
    ''' reassigned at run time.
    ''' </summary>
    Public Structure StartTypeDisplayText
        Public Shared Boot As String = "Boot"
        Public Shared System As String = "System"
        Public Shared Manual As String = "Manual"
        Public Shared Manual_Trigger As String = "Manual_Trigger"
        Public Shared Automatic As String = "Automatic"
        Public Shared Automatic_Delayed As String = "Automatic_Delay"
        Public Shared Automatic_Trigger As String = "Automatic_Trigger"
        Public Shared Automatic_Delay_Trigger As String = "Automatic_Delay_Trigger"
        Public Shared Disabled As String = "Disabled"
    End Structure

    Public Structure SCCommandStartArgs
        Public Const Boot As String = "boot"
        Public Const System As String = "system"
        Public Const Auto As String = "auto"
        Public Const Demand As String = "demand"
        Public Const Disabled As String = "disabled"
        Public Const DelayedAuto As String = "delayed-auto"
    End Structure

    ''' <summary>
    ''' Except for None, each member's name is passed as the WMI method name to InvokeMethod, so
    ''' renaming a member changes which Win32_Service method is called; None selects the sc.exe
    ''' path.
    ''' </summary>
    Public Enum ServiceMethod
        StartService
        StopService
        PauseService
        ResumeService
        Delete
        None
    End Enum

    ''' <summary>
    ''' True when the service key has at least one subkey under TriggerInfo; a null or empty name
    ''' returns False without reading the registry.
    ''' </summary>
    Public Function ServiceHasTriggerFromRegistry(ByVal serviceName As String) As Boolean
        If String.IsNullOrEmpty(serviceName) Then Return False
        Return OperateRegistry.REG_GetSubKeyNames(Registry.LocalMachine, "SYSTEM\CurrentControlSet\Services\" & serviceName & "\TriggerInfo").Count > 0
    End Function

    Public Function GetTrigger(ByVal ServiceName As String) As Boolean
        Return ServiceHasTriggerFromRegistry(ServiceName)
    End Function

    ''' <summary>
    ''' 启动、停止、暂停、恢复、删除服务
    ''' </summary>
    ''' <param name="wmiClass">Win32_Service</param>
    ''' <param name="scStartArg">使用sc.exe设置的服务启动类型参数</param>
    Public Function ManageService(ByVal wmiClass As String, ByVal serviceName As String, Optional ByVal serviceMethod As ServiceMethod = ServiceMethod.None, Optional ByVal scStartArg As String = "") As String
        Try
            Dim strService As String = serviceName.Replace("'", "''") 'SQL语法要求单引号转义
            ' The class name is inserted unescaped, so wmiClass must be a valid WQL class such as
            ' Win32_Service.
            Dim strSQL As String = String.Format("Select * from {0} where name='{1}'", wmiClass, strService)
            Using searcher As ManagementObjectSearcher = New ManagementObjectSearcher(strSQL)
                For Each obj As ManagementObject In searcher.[Get]()
                    Try
                        ' With a method, the first match decides the result; with None, a failed
                        ' sc call falls through to the next match and then to the empty-string
                        ' return.
                        If (serviceMethod <> ServiceMethod.None) Then
                            ' The boxed WMI return value goes through text to Integer; for example
                            ' 2 becomes 拒绝访问.
                            Return GetMethodResult(CInt(obj.InvokeMethod(serviceMethod.ToString(), Nothing).ToString()))
                        Else
                            ' Builds for example config "MyService" start= auto; the quotes keep
                            ' names with spaces intact, and sc.exe needs the space after start=.
                            If LaunchSCCommand(String.Format("config ""{0}"" start= {1}", serviceName, scStartArg)) = True Then
                                Return "成功"
                            End If
                        End If
                    Finally
                        ' Also runs on Return, so each object found is released.
                        obj.Dispose()
                    End Try
                Next
            End Using
        Catch ex As Exception
        End Try
        ' An empty string means no match, a failed sc call or a swallowed exception; callers
        ' cannot tell these apart.
        Return ""
    End Function

    ''' <summary>
    ''' Runs sc.exe without a window, blocks until it exits and treats exit code 0 as success; if
    ''' the process cannot be started, the result is False.
    ''' </summary>
    Private Function LaunchSCCommand(Arguments As String) As Boolean
        Try
            Using process As Process = New Process()
                With process
                    .StartInfo.UseShellExecute = False
                    .StartInfo.RedirectStandardOutput = True
                    .StartInfo.CreateNoWindow = True
                    .StartInfo.FileName = scFile
                    .StartInfo.Arguments = Arguments
                End With
                process.Start()
                process.WaitForExit()
                Return process.ExitCode = 0
            End Using
        Catch ex As Exception
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Maps return codes 0 to 24 to Chinese messages; any other code gets the same text as code 8.
    ''' </summary>
    Private Function GetMethodResult(ByVal ReturnValue As Integer) As String
        Select Case ReturnValue
            Case 0
                Return "成功"
            Case 1
                Return "当前控制代码不支持此请求"
            Case 2
                Return "拒绝访问"
            Case 3
                Return "未知失败"
            Case 4
                Return "路径未找到"
            Case 5
                Return "服务已在运行"
            Case 6
                Return "服务已禁用"
            Case 7
                Return "服务禁止接受控制"
            Case 8
                Return "服务尚未启动"
            Case 9
                Return "服务不响应启动或者控制请求"
            Case 10
                Return "已请求服务停止"
            Case 11
                Return "服务无响应控制函数"
            Case 12
                Return "服务数据库锁定"
            Case 13
                Return "实例已存在"
            Case 14
                Return "无效的服务帐户"
            Case 15
                Return "循环依赖"
            Case 16
                Return "无效的服务名称"
            Case 17
                Return "无效的参数"
            Case 18
                Return "实例访问被拒绝"
            Case 19
                Return "服务正在启动或停止"
            Case 20
                Return "实例未安装"
            Case 21
                Return "服务没有回应"
            Case 22
                Return "未指定唯一名称"
            Case 23
                Return "设置通知状态失败"
            Case 24
                Return "实例为从属实例"
            Case Else
                Return "服务尚未启动"
        End Select
    End Function

    ''' <summary>
    ''' When the stored value exists it is read with no default; otherwise the getter returns the
    ''' description columns as the default list.
    ''' </summary>
    Public Property HiddenColumnNames() As List(Of String)
        Get
            Dim defaultList As List(Of String) = New List(Of String)(New String() {"服务描述", "描述", "Desc"})
            If OperateRegistry.REG_ValueNameExist(Registry.CurrentUser, configKeyName, "HiddenColumnNamesMultiSZ") Then
                Return OperateRegistry.REG_Multi_SZ_GetValue(Registry.CurrentUser, configKeyName, "HiddenColumnNamesMultiSZ", Nothing)
            Else
                Return OperateRegistry.REG_Multi_SZ_GetValue(Registry.CurrentUser, configKeyName, "HiddenColumnNamesMultiSZ", defaultList)
            End If
        End Get
        Set(value As List(Of String))
            OperateRegistry.REG_Multi_SZ_SetValue(Registry.CurrentUser, configKeyName, "HiddenColumnNamesMultiSZ", value)
        End Set
    End Property
#End Region
End Module
