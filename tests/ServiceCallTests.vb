''' <summary>The modules' service, trigger and settings calls on the stand-ins.</summary>
Public Class ServiceCallTests
    Inherits ServiceDatabaseTest

    Private Const Wmi As String = "Win32_Service"
    Private Const Guid As String = "50dd5230-ba8a-11d1-bf5d-0000f805f530"

    <Fact>
    Public Sub ManageServiceStartsPausesResumesStopsAndDeletesThroughWmi()
        SetServiceValue("ManagedSvc", "Start", 3)
        For Each method In {Module_ServiceOperation.ServiceMethod.StartService, Module_ServiceOperation.ServiceMethod.PauseService, Module_ServiceOperation.ServiceMethod.ResumeService, Module_ServiceOperation.ServiceMethod.StopService, Module_ServiceOperation.ServiceMethod.Delete}
            Assert.Equal("成功", ManageService(Wmi, "ManagedSvc", method))
        Next
        Assert.Null(Registry.LocalMachine.OpenSubKey(ServicesKey & "ManagedSvc"))
    End Sub

    <Fact>
    Public Sub ManageServiceChangesTheStartTypeThroughScExe()
        Assert.Equal("成功", ManageService(Wmi, "RasMan", , SCCommandStartArgs.DelayedAuto))
        Assert.Equal({2, 1}, {ServiceValue("RasMan", "Start"), ServiceValue("RasMan", "DelayedAutostart")})
        Assert.Equal("", ManageService(Wmi, "RasMan", , "sometimes"))
    End Sub

    <Fact>
    Public Sub ManagerServiceCallsWmiAndChangesTheStartTypeThroughShell()
        SetServiceValue("ManagedSvc", "Start", 3)
        Assert.Null(ManagerService(Wmi, "ManagedSvc", Module_other.ServiceMethod.StartService))
        Assert.Null(ManagerService(Wmi, "ManagedSvc", Module_other.ServiceMethod.StopService))
        Assert.Equal("Status Invalid Parameter", ManagerService(Wmi, "ManagedSvc", Module_other.ServiceMethod.ChangeStartMode))
        Assert.Null(ManagerService(Wmi, "ManagedSvc", Module_other.ServiceMethod.ChangeStartMode, StartTypeCaption.Automatic_Delayed))
        Dim until = Now.AddSeconds(20)
        Do While CInt(ServiceValue("ManagedSvc", "Start")) <> 2 AndAlso Now < until
            Threading.Thread.Sleep(100)
        Loop
        Assert.Equal(1, ServiceValue("ManagedSvc", "DelayedAutostart"))
        Assert.Null(ManagerService(Wmi, "ManagedSvc", Module_other.ServiceMethod.Delete))
        Assert.Null(ServiceValue("ManagedSvc", "Start"))
    End Sub

    <Fact>
    Public Sub StartingADisabledServiceGivesEachTablesTextForCode14()
        Assert.Equal("无效的服务帐户", ManageService(Wmi, "RasAuto", Module_ServiceOperation.ServiceMethod.StartService))
        Assert.Equal("Service Disabled", ManagerService(Wmi, "RasAuto", Module_other.ServiceMethod.StartService))
    End Sub

    <Fact>
    Public Sub BothWqlQuotingsFindANameWithQuotes()
        Const name As String = "O'Brien ""Svc"""
        SetServiceValue(name, "Start", 3)
        Assert.Equal("成功", ManageService(Wmi, name, Module_ServiceOperation.ServiceMethod.StartService))
        Assert.Null(ManagerService(Wmi, name, Module_other.ServiceMethod.StopService))
    End Sub

    <Fact>
    Public Sub AServiceThatDoesNotExistGivesTheCodesEmptyResults()
        Assert.Equal("", ManageService(Wmi, "NoSuchSvc", Module_ServiceOperation.ServiceMethod.StartService))
        Assert.Equal("Unknown Failure", ManagerService(Wmi, "NoSuchSvc", Module_other.ServiceMethod.StartService))
        Assert.Null(GetServiceTriggers("NoSuchSvc"))
        Assert.False(SaveTriggerBackup("NoSuchSvc"))
        Assert.False(SetServiceTriggers("NoSuchSvc", New List(Of String) From {NetworkOnTrigger}))
    End Sub

    <Fact>
    Public Sub GetTriggerFromTheRegistryCountsAnyTriggerAndFromScExeOnlyStartTriggers()
        Assert.True(Module_ServiceOperation.GetTrigger("wuauserv"))
        Assert.True(Module_other.GetTrigger("DeviceInstall"))
        Assert.False(Module_ServiceOperation.GetTrigger("RasMan"))
        Assert.False(Module_other.GetTrigger("RasMan"))
        SetServiceTriggers("RasMan", New List(Of String) From {"20|2|" & Guid & "|"})
        Assert.True(Module_ServiceOperation.GetTrigger("RasMan"))
        Assert.False(Module_other.GetTrigger("RasMan"))
    End Sub

    <Fact>
    Public Sub TriggersWithDataItemsRoundTrip()
        Dim triggers As New List(Of String) From {"1|1|" & Guid & "|2:UwBDAA==,1:", NetworkOnTrigger}
        Assert.True(SetServiceTriggers("RasMan", triggers))
        Assert.Equal(triggers, GetServiceTriggers("RasMan"))
    End Sub

    <Theory>
    <InlineData("1|1|" & Guid)>
    <InlineData("1|1|" & Guid & "|2")>
    Public Sub AMalformedTriggerLineChangesNothing(line As String)
        Assert.False(SetServiceTriggers("wuauserv", New List(Of String) From {line}))
        Assert.Equal({NetworkOnTrigger}, GetServiceTriggers("wuauserv"))
    End Sub

    <Fact>
    Public Sub TheBackupKeepsTheTriggersUntilRestoredOverTheDefaultTrigger()
        Dim original = GetServiceTriggers("DeviceInstall")
        Assert.True(SaveTriggerBackup("DeviceInstall"))
        Assert.Equal(original, GetTriggerBackup("DEVICEINSTALL"))
        Assert.True(AddServiceTrigger("DeviceInstall"))
        Assert.True(SaveTriggerBackup("DeviceInstall"))
        Assert.Equal(original, GetTriggerBackup("DeviceInstall"))
        Assert.True(RestoreServiceTriggers("DeviceInstall"))
        Assert.Equal(original, GetServiceTriggers("DeviceInstall"))
    End Sub

    <Fact>
    Public Sub WithoutTriggersNothingIsBackedUpAndRestoreAddsTheNetworkTrigger()
        Assert.True(SaveTriggerBackup("RasMan"))
        Assert.Null(GetTriggerBackup("RasMan"))
        Assert.True(RestoreServiceTriggers("RasMan"))
        Assert.Equal({NetworkOnTrigger}, GetServiceTriggers("RasMan"))
    End Sub

    <Fact>
    Public Sub DefaultStartTypesFollowThePrefixesFirstThenTheNames()
        Assert.Equal("Manual", GetServiceDefaultStartType("xboxgip"))
        Assert.Equal("Manual (Trigger Start)", GetServiceDefaultStartType("SCardSvr"))
        Assert.Equal("Automatic (Delayed Start)", GetServiceDefaultStartType("WaaSMedicSvc"))
        Assert.Equal("System", GetServiceDefaultStartType("Themes"))
        Assert.Equal("", GetServiceDefaultStartType("Tcpip6"))
    End Sub

    <Fact>
    Public Sub HiddenColumnNamesHaveDefaultsUntilAListIsStoredEvenAnEmptyOne()
        Assert.Equal({"服务描述", "描述", "Desc"}, Module_ServiceOperation.HiddenColumnNames)
        Assert.Equal({"Name", "StartMode", "State"}, Module_other.HiddenColumnNames)
        Module_ServiceOperation.HiddenColumnNames = New List(Of String) From {"State"}
        Module_other.HiddenColumnNames = New List(Of String)
        Assert.Equal({"State"}, Module_ServiceOperation.HiddenColumnNames)
        Assert.Empty(Module_other.HiddenColumnNames)
        Module_ServiceOperation.HiddenColumnNames = New List(Of String)
        Module_other.HiddenColumnNames = New List(Of String) From {"Name"}
        Assert.Empty(Module_ServiceOperation.HiddenColumnNames)
        Assert.Equal({"Name"}, Module_other.HiddenColumnNames)
    End Sub

End Class
