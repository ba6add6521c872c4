''' <summary>The program's start: no argument, StartOptimize and DeleteInvalidRegistryItems.</summary>
Public Class StartTests
    Inherits ServiceDatabaseTest

    <Fact>
    Public Sub WithoutArgumentTheMainWindowsButtonOpensTheOptimizeScreen()
        Dim groups As New List(Of String)
        RunMain({},
                Function()
                    Dim main = OpenForm(Of frmMain)()
                    Assert.Equal(appTitle, main.Text)
                    main.BeginInvoke(New Action(AddressOf main.btnOptimizeServices.PerformClick))
                    Return True
                End Function,
                CloseOptimizeScreen(groups),
                AddressOf CloseMainWindow)
        Assert.Equal(5, groups.Count)
    End Sub

    <Fact>
    Public Sub StartOptimizeOpensTheOptimizeScreenAtOnce()
        Dim groups As New List(Of String)
        RunMain({"StartOptimize"}, CloseOptimizeScreen(groups), AddressOf CloseMainWindow)
        Assert.Equal({"Gaming", "Remote access", "Network", "Updates", "Devices and other"}, groups)
    End Sub

    <Fact>
    Public Sub DeleteInvalidRegistryItemsRemovesTheBackupsOfServicesNoLongerInstalledAndEnds()
        Using backups = Registry.CurrentUser.CreateSubKey(TriggerBackupKey)
            backups.SetValue("gonesvc", {NetworkOnTrigger})
            backups.SetValue("scardsvr", {NetworkOnTrigger})
        End Using
        RunMain({"DeleteInvalidRegistryItems"})
        Using backups = Registry.CurrentUser.OpenSubKey(TriggerBackupKey)
            Assert.Equal({"scardsvr"}, backups.GetValueNames())
        End Using
    End Sub

    Private Shared Function CloseOptimizeScreen(groups As List(Of String)) As Func(Of Boolean)
        Return Function()
                   Dim screen = OpenForm(Of frmOptimizeSystemServices)()
                   If screen Is Nothing OrElse OpenForm(Of frmInitializing)() IsNot Nothing Then Return False
                   groups.AddRange(screen.atOptimizeService.Nodes.Cast(Of Node).Select(Function(n) n.Text))
                   screen.Close()
                   Return True
               End Function
    End Function

    Private Shared Function CloseMainWindow() As Boolean
        OpenForm(Of frmMain)().Close()
        Return True
    End Function

End Class
