' Parses one startup argument into module-level flags or a stored string, then starts frmMain
' through W10MPCL.FormSetting.
Imports W10MPCL.PublicEnum

Module Module_Main
    Public appTitle As String = My.Application.Info.Title
    Public blnStartOpenOptimizeService As Boolean
    Public blnStartDeleteInvalidItems As Boolean
    Public strStartArg As String = ""
    Sub Main(comArg() As String)
        ' Zero or several arguments leave both flags False and strStartArg empty.
        If comArg.Length = 1 Then
            Select Case comArg(0)
                Case EnumBootArg.StartOptimize.ToString
                    blnStartOpenOptimizeService = True
                Case EnumBootArg.DeleteInvalidRegistryItems.ToString
                    blnStartDeleteInvalidItems = True
                Case Else
                    ' Drops the first character, so "/abc" becomes "abc"; an empty argument makes
                    ' Remove throw.
                    strStartArg = comArg(0).Remove(0, 1)
            End Select
        End If
        If blnStartDeleteInvalidItems Then
            W10MPCL.FormSetting.SubMainStartNotShowOnTaskbar(Of frmMain)()
        Else
            W10MPCL.FormSetting.SubMainStart(Of frmMain)()
        End If
    End Sub
End Module
