Imports System.Globalization

''' <summary>The optimize screen and its progress dialog on the seeded service database.</summary>
Public Class OptimizeScreenTests
    Inherits ServiceDatabaseTest

    Private Const Tcpip6Parameters As String = "Tcpip6\Parameters"
    Private screen As frmOptimizeSystemServices

    Private Sub Open()
        screen = New frmOptimizeSystemServices
        screen.Show()
    End Sub

    Public Overrides Sub Dispose()
        screen?.Dispose()
        MyBase.Dispose()
    End Sub

    Private Function Group(title As String) As Node
        Return screen.atOptimizeService.Nodes.Cast(Of Node).First(Function(n) n.Text = title)
    End Function

    Private Function Service(name As String) As Node
        Return screen.atOptimizeService.Nodes.Cast(Of Node).SelectMany(Function(g) g.Nodes.Cast(Of Node)).First(Function(n) n.Cells(4).Text = name)
    End Function

    <Fact>
    Public Sub LoadListsTheInstalledServicesInGroupsWithTheirStartTypesAndStates()
        Registry.LocalMachine.DeleteSubKeyTree(ServicesKey & "XblGameSave")
        Registry.LocalMachine.DeleteSubKeyTree(ServicesKey & "xboxgip")
        Open()
        Assert.Equal("Keep Services from Starting with Windows", screen.Text)
        Assert.Equal({"Remote access", "Network", "Updates", "Devices and other"}, screen.atOptimizeService.Nodes.Cast(Of Node).Select(Function(n) n.Text))
        Assert.Equal(CheckState.Indeterminate, Group("Remote access").CheckState)
        Dim rasAuto = Service("RasAuto")
        Assert.Equal("Creates a connection to a remote network whenever a program references a remote name or address.", rasAuto.Text)
        Assert.Equal({"Disabled", "Stopped", "Manual", "RasAuto", "0"}, rasAuto.Cells.Skip(1).Select(Function(c) c.Text))
        Assert.True(rasAuto.Checked)
        Assert.Equal(Color.Red, rasAuto.Style.TextColor)
        Assert.Equal("Manual (Trigger Start)", Service("wuauserv").Cells(1).Text)
        Assert.Equal({"Automatic (Delayed Start)", "Running"}, Service("WaaSMedicSvc").Cells.Skip(1).Take(2).Select(Function(c) c.Text))
        Assert.False(screen.btnXApply.Enabled)
    End Sub

    <Fact>
    Public Sub ChineseUserInterfaceKeepsTheTextsOfTheForm()
        Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("zh-TW")
        Open()
        Assert.Equal("系統避免服務全開機啟動", screen.Text)
        Assert.Equal("遊戲", screen.atOptimizeService.Nodes(0).Text)
    End Sub

    <Fact>
    Public Sub TickingAndUntickingAServiceChangesItsStartTypeAndApplyOnlyWhileItDiffers()
        Open()
        Dim termService = Service("TermService")
        termService.Checked = True
        Assert.Equal("Disabled", termService.Cells(1).Text)
        Assert.Equal(Color.Red, termService.Style.TextColor)
        Assert.True(screen.btnXApply.Enabled)
        termService.Checked = False
        Assert.Equal("Manual", termService.Cells(1).Text)
        Assert.Null(termService.Style)
        Assert.Equal("2", termService.Cells(5).Text)
        Assert.False(screen.btnXApply.Enabled)
    End Sub

    <Fact>
    Public Sub TickingAGroupTicksItsServicesAndTheGroupFollowsItsServices()
        Open()
        Dim remote = Group("Remote access")
        remote.Checked = True
        Assert.All(remote.Nodes.Cast(Of Node), Sub(n) Assert.Equal("Disabled", n.Cells(1).Text))
        Assert.Equal(2, screen.GetChangedItemCounts(screen.atOptimizeService.Nodes))
        Service("TermService").Checked = False
        Assert.Equal(CheckState.Indeterminate, remote.CheckState)
        remote.CheckState = CheckState.Unchecked
        Assert.Equal({"Manual", "Manual", "Manual"}, remote.Nodes.Cast(Of Node).Select(Function(n) n.Cells(1).Text))
        Assert.Equal(1, screen.GetChangedItemCounts(screen.atOptimizeService.Nodes))
    End Sub

    <Fact>
    Public Sub TheToggleButtonExpandsAndCollapsesAllGroups()
        Open()
        screen.sbToggle.PerformClick()
        Assert.True(Group("Gaming").IsExpanded)
        screen.sbToggle.PerformClick()
        Assert.False(Group("Gaming").IsExpanded)
    End Sub

    <Fact>
    Public Sub ApplyChangesStartTypesKeepsAndGivesBackTriggersAndReloads()
        Open()
        Service("wuauserv").Checked = True
        Service("SCardSvr").Checked = False
        screen.btnXApply.PerformClick()
        Assert.Equal(4, ServiceValue("wuauserv", "Start"))
        Assert.Equal({NetworkOnTrigger}, GetTriggerBackup("wuauserv"))
        Assert.Equal(3, ServiceValue("SCardSvr", "Start"))
        Assert.Equal({NetworkOnTrigger}, GetServiceTriggers("SCardSvr"))
        Assert.True(Service("wuauserv").Checked)
        Assert.Equal({"Manual (Trigger Start)", "0"}, {Service("SCardSvr").Cells(1).Text, Service("SCardSvr").Cells(5).Text})
        Assert.False(screen.btnXApply.Enabled)
    End Sub

    <Fact>
    Public Sub RestoreDefaultsAfterTheConfirmationGivesBackTheDefaultStartTypes()
        Open()
        Dim answer As New Timer With {.Interval = 100, .Enabled = True}
        AddHandler answer.Tick, Sub()
                                    Dim box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                                    If box Is Nothing Then Return
                                    answer.Stop()
                                    box.DialogResult = DialogResult.Yes
                                End Sub
        screen.btnXRestore.PerformClick()
        Assert.Equal(3, ServiceValue("RasAuto", "Start"))
        Assert.Equal(3, ServiceValue("SCardSvr", "Start"))
        Assert.Equal(CheckState.Unchecked, Group("Remote access").CheckState)
    End Sub

    <Fact>
    Public Sub CloseClosesTheScreen()
        Open()
        screen.btnXCancel.PerformClick()
        Assert.False(screen.Visible)
    End Sub

    <Fact>
    Public Sub DisablingTcpip6AddsTheTunnelBitsAndEnablingPutsTheOldValueBack()
        SetServiceValue(Tcpip6Parameters, "DisabledComponents", &H10)
        Open()
        Service("Tcpip6").Checked = True
        screen.btnXApply.PerformClick()
        Assert.Equal(&H31, ServiceValue(Tcpip6Parameters, "DisabledComponents"))
        Service("Tcpip6").Checked = False
        screen.btnXApply.PerformClick()
        Assert.Equal(&H10, ServiceValue(Tcpip6Parameters, "DisabledComponents"))
        Assert.False(W10MPCL.OperateRegistry.REG_ValueNameExist(Registry.CurrentUser, configKeyName, "IPv6DisabledComponentsOriginal"))
    End Sub

    <Fact>
    Public Sub EnablingTcpip6RemovesTheValueThatDisablingAdded()
        Open()
        Service("Tcpip6").Checked = True
        screen.btnXApply.PerformClick()
        Assert.Equal(&H21, ServiceValue(Tcpip6Parameters, "DisabledComponents"))
        Service("Tcpip6").Checked = False
        screen.btnXApply.PerformClick()
        Assert.Null(ServiceValue(Tcpip6Parameters, "DisabledComponents"))
    End Sub

    <Theory>
    <InlineData(&H21, False)>
    <InlineData(&H20, True)>
    Public Sub EnablingTcpip6WithoutBackupRemovesOnlyAValueThisCodeWrites(value As Integer, kept As Boolean)
        SetServiceValue("Tcpip6", "Start", 4)
        SetServiceValue(Tcpip6Parameters, "DisabledComponents", value)
        Open()
        Service("Tcpip6").Checked = False
        screen.btnXApply.PerformClick()
        Assert.Equal(kept, ServiceValue(Tcpip6Parameters, "DisabledComponents") IsNot Nothing)
    End Sub

End Class
