Public Class frmInitializing

    Private Sub frmInitializing_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If W10MPCL.MultiLanguage.CurrentLanguage <> W10MPCL.MultiLanguage.LanguageType.zh.ToString Then
            W10MPCL.MultiLanguage.ComponentUpdateLangText(lblMessage, 546)
        End If
    End Sub

End Class
