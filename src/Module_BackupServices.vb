Imports Microsoft.Win32

''' <summary>
''' The program's settings key, and the upkeep of the service trigger backups kept beside it.
''' </summary>
Module Module_BackupServices

    ''' <summary>HKCU key of the program's settings.</summary>
    Public configKeyName As String = "Software\ServiceManager"

    ''' <summary>Gives the service the one default trigger, a start when the network is available.</summary>
    Public Function AddServiceTrigger(serviceName As String) As Boolean
        Return SetServiceTriggers(serviceName, New List(Of String) From {NetworkOnTrigger})
    End Function

    ''' <summary>Removes the trigger backups of services that are no longer installed.</summary>
    Public Sub DeleteInvalidRegistryItems()
        Using backups = Registry.CurrentUser.OpenSubKey(TriggerBackupKey, True)
            If backups Is Nothing Then Return
            For Each serviceName In backups.GetValueNames()
                Using service = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\" & serviceName)
                    If service Is Nothing Then backups.DeleteValue(serviceName)
                End Using
            Next
        End Using
    End Sub

End Module
