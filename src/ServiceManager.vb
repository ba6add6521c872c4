Imports System.Management
Imports DevComponents.AdvTree
Imports W10MPCL

''' <summary>
''' The services that may be kept from starting with Windows, in groups, and the change of their
''' start types.
''' </summary>
Public Class ServiceManager

    ''' <summary>Each group: its title, the title's language id and its services.</summary>
    Private ReadOnly groups As (Title As String, LangId As Integer, Services As String())() = {
        ("遊戲", 547, {"XblGameSave", "xboxgip"}),
        ("遠端存取", 548, {"TermService", "RasAuto", "RasMan"}),
        ("網路", 549, {"fdPHost", "FDResPub", "SSDPSRV", "lltdsvc", "icssvc", "Tcpip6"}),
        ("更新", 550, {"wuauserv", "WaaSMedicSvc"}),
        ("裝置與其他", 551, {"SCardSvr", "CaptureService", "PimIndexMaintenanceSvc", "DeviceInstall", "defragsvc"})}

    ''' <summary>
    ''' Fills the tree with a node for each group, and under it a node for each of its installed
    ''' services with the cells description, start type, state, default start type, name and toggle
    ''' count; a disabled service is checked.
    ''' </summary>
    Public Sub GetOptimizedSystemServices(tree As AdvTree)
        Dim services As New Dictionary(Of String, ManagementObject)(StringComparer.OrdinalIgnoreCase)
        Using searcher As New ManagementObjectSearcher("select * from " & Module_ServiceOperation.wmiClassName)
            For Each service As ManagementObject In searcher.Get()
                services(CStr(service("Name"))) = service
            Next
        End Using

        For Each group In groups
            Dim title = group.Title
            If MultiLanguage.CurrentLanguage <> MultiLanguage.LanguageType.zh.ToString Then MultiLanguage.StringUpdateLangText(title, group.LangId)
            Dim groupNode As New Node(title) With {.CheckBoxVisible = True, .CheckBoxThreeState = True}
            For i = 1 To 5
                groupNode.Cells.Add(New Cell())
            Next

            For Each serviceName In group.Services
                Dim service As ManagementObject = Nothing
                If Not services.TryGetValue(serviceName, service) Then Continue For
                Dim caption = GetStartTypeCaption(serviceName, service)
                Dim defaultCaption = GetServiceDefaultStartType(serviceName)
                Dim node As New Node(CStr(service("Description"))) With {.CheckBoxVisible = True}
                For Each cellText In {caption, CStr(service("State")), If(defaultCaption = "", StartTypeCaption.Manual, defaultCaption), serviceName, "0"}
                    node.Cells.Add(New Cell(cellText))
                Next
                node.Checked = caption = StartTypeCaption.Disabled
                If node.Checked Then
                    node.Image = Module_ServiceOperation.serviceDisabledIcon
                    SetAdvTree.SetNodeAsCriticalElementStyle(node)
                Else
                    node.Image = Module_ServiceOperation.serviceEnabledIcon
                    SetAdvTree.SetNodeAsNormalElementStyle(node)
                End If
                groupNode.Nodes.Add(node)
            Next

            If groupNode.Nodes.Count > 0 Then tree.Nodes.Add(groupNode)
        Next

        For Each service In services.Values
            service.Dispose()
        Next
    End Sub

    Private Function GetStartTypeCaption(serviceName As String, service As ManagementObject) As String
        Dim trigger = Module_ServiceOperation.GetTrigger(serviceName)
        Select Case CStr(service("StartMode"))
            Case "Boot" : Return StartTypeCaption.Boot
            Case "System" : Return StartTypeCaption.System
            Case "Disabled" : Return StartTypeCaption.Disabled
            Case "Manual" : Return If(trigger, StartTypeCaption.Manual_Trigger, StartTypeCaption.Manual)
        End Select
        If CBool(service("DelayedAutoStart")) Then Return If(trigger, StartTypeCaption.Automatic_Delay_Trigger, StartTypeCaption.Automatic_Delayed)
        Return If(trigger, StartTypeCaption.Automatic_Trigger, StartTypeCaption.Automatic)
    End Function

    ''' <summary>
    ''' Gives the service the start type of the caption. Disabling first backs up its triggers; a
    ''' trigger start type gets them back.
    ''' </summary>
    Public Sub SetService(serviceName As String, caption As String)
        Dim startArg As String
        Select Case caption
            Case StartTypeCaption.Disabled
                SaveTriggerBackup(serviceName)
                startArg = SCCommandStartArgs.Disabled
            Case StartTypeCaption.Manual, StartTypeCaption.Manual_Trigger
                startArg = SCCommandStartArgs.Demand
            Case StartTypeCaption.Automatic, StartTypeCaption.Automatic_Trigger
                startArg = SCCommandStartArgs.Auto
            Case StartTypeCaption.Automatic_Delayed, StartTypeCaption.Automatic_Delay_Trigger
                startArg = SCCommandStartArgs.DelayedAuto
            Case StartTypeCaption.System
                startArg = SCCommandStartArgs.System
            Case StartTypeCaption.Boot
                startArg = SCCommandStartArgs.Boot
            Case Else
                Return
        End Select

        ManageService(Module_ServiceOperation.wmiClassName, serviceName, , startArg)
        If {StartTypeCaption.Manual_Trigger, StartTypeCaption.Automatic_Trigger, StartTypeCaption.Automatic_Delay_Trigger}.Contains(caption) Then
            RestoreServiceTriggers(serviceName)
        End If
    End Sub

End Class
