Imports System.Globalization
Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Gives each test a fresh copy of the seed service database, no settings or trigger backups, and
''' an English user interface. The test command points HOME at a folder of the tests' own. A test
''' whose windows are still open after a minute has them closed, so that it fails instead of hanging.
''' </summary>
Public MustInherit Class ServiceDatabaseTest
    Implements IDisposable

    Protected Const ServicesKey As String = "SYSTEM\CurrentControlSet\Services\"
    Private Shared ReadOnly database As String = Path.Combine(Path.GetTempPath(), "servicemanager-tests-" & Process.GetCurrentProcess().Id)
    Private Shared ReadOnly seed As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "registry")

    Private ReadOnly watchdog As New Threading.Timer(Sub(state) CloseOpenForms(), Nothing, 60000, Threading.Timeout.Infinite)

    Protected Sub New()
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", database)
        If Directory.Exists(database) Then Directory.Delete(database, True)
        FileIO.FileSystem.CopyDirectory(seed, database)
        Registry.CurrentUser.DeleteSubKeyTree(configKeyName, False)
        Registry.CurrentUser.DeleteSubKeyTree(TriggerBackupKey, False)
        Threading.Thread.CurrentThread.CurrentUICulture = CultureInfo.InvariantCulture
        blnStartOpenOptimizeService = False
        blnStartDeleteInvalidItems = False
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        watchdog.Dispose()
    End Sub

    Protected Shared Function ServiceValue(serviceName As String, valueName As String) As Object
        Using key = Registry.LocalMachine.OpenSubKey(ServicesKey & serviceName)
            Return key?.GetValue(valueName)
        End Using
    End Function

    Protected Shared Sub SetServiceValue(serviceName As String, valueName As String, value As Object)
        Using key = Registry.LocalMachine.CreateSubKey(ServicesKey & serviceName)
            key.SetValue(valueName, value)
        End Using
    End Sub

    ''' <summary>Runs the program's Main; every 50 ms the next step runs, until it returns True.
    ''' A step that opens a modal window posts its click, so that the steps go on inside it.</summary>
    Protected Shared Sub RunMain(args As String(), ParamArray steps As Func(Of Boolean)())
        Dim pending = steps.ToList()
        Using timer As New Timer With {.Interval = 50, .Enabled = True}
            AddHandler timer.Tick, Sub()
                                       If pending.Count = 0 Then Return
                                       Dim current = pending(0)
                                       pending.RemoveAt(0)
                                       If Not current() Then pending.Insert(0, current)
                                   End Sub
            Module_Main.Main(args)
        End Using
        Assert.Empty(pending)
    End Sub

    Private Shared Sub CloseOpenForms()
        For Each form In Application.OpenForms.Cast(Of Form).ToList()
            form.BeginInvoke(New Action(AddressOf form.Close))
        Next
    End Sub

    Protected Shared Function OpenForm(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().FirstOrDefault()
    End Function

End Class
