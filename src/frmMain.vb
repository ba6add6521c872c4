Public Class frmMain

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = appTitle
        If W10MPCL.MultiLanguage.CurrentLanguage <> W10MPCL.MultiLanguage.LanguageType.zh.ToString Then
            W10MPCL.MultiLanguage.ComponentUpdateLangText(btnOptimizeServices, 542)
        End If

        If blnStartDeleteInvalidItems Then
            Module_BackupServices.DeleteInvalidRegistryItems()
            Close()
        End If
    End Sub

    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If blnStartOpenOptimizeService Then btnOptimizeServices.PerformClick()
    End Sub

    Private Sub btnOptimizeServices_Click(sender As Object, e As EventArgs) Handles btnOptimizeServices.Click
        Using frm As New frmOptimizeSystemServices
            frm.ShowDialog(Me)
        End Using
    End Sub

End Class
