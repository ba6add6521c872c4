' Applies the start-type changes marked in the frmOptimizeSystemServices tree and shows progress.
' The shared o_frmOptimizeSystemServices must be set before the form loads. A one-shot timer
' counts the changed nodes for the progress bar, walks the tree recursively through
' ServiceManager.SetService, then closes the form. Changing tcpip6 also adjusts the Tcpip6
' DisabledComponents value and keeps the original under the user's configuration key.
Imports Microsoft.Win32
Imports W10MPCL

Public Class frmOptimizeProgress
    Public Shared o_frmOptimizeSystemServices As frmOptimizeSystemServices

    Private o_ServiceManager As ServiceManager = New ServiceManager
    Private Const Tcpip6ParametersKey As String = "SYSTEM\CurrentControlSet\Services\Tcpip6\Parameters"
    Private Const DisabledComponentsValueName As String = "DisabledComponents"
    Private Const IPv6OriginalBackupValueName As String = "IPv6DisabledComponentsOriginal"
    Private Const IPv6OverIPv4DisabledBits As Integer = &H21
    Private Const LegacyDisabledComponentsValue As Integer = &H1

    Private Sub frmOptimizeProgress_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        MultiLanguage()
        SetControlProperty()
        Timer1.Enabled = True
    End Sub

    Private Sub MultiLanguage()
        If W10MPCL.MultiLanguage.CurrentLanguage = W10MPCL.MultiLanguage.LanguageType.zh.ToString Then Exit Sub
        W10MPCL.MultiLanguage.ComponentUpdateLangText(PanelEx1, 545)
    End Sub

    Private Sub SetControlProperty()
        FormSetting.SetFormAllControlsFontSize(Me)
    End Sub

    ''' <summary>
    ''' Disposing the timer first makes this run only once, after Load has let the form appear.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Dispose()
        FormSetting.WaitCursor(True, Me, Nothing)
        With o_frmOptimizeSystemServices
            ProgressBar1.Maximum = .GetChangedItemCounts(o_frmOptimizeSystemServices.atOptimizeService.Nodes)
            ApplyNodeChange(o_frmOptimizeSystemServices.atOptimizeService.Nodes)
        End With
        Me.Close()
    End Sub

    Private Sub ApplyNodeChange(objNC As DevComponents.AdvTree.NodeCollection)
        For Each objNode As DevComponents.AdvTree.Node In objNC
            ' Only nodes whose column 5 holds an odd number are applied, and an empty cell is
            ' skipped. Column 4 gives the service name and column 1 the start-type text.
            If objNode.Cells(5).Text <> "" AndAlso MathClass.IsEven(CInt(objNode.Cells(5).Text)) = False Then
                lblTip.Text = objNode.Text
                ' Lets the label repaint, since the work runs on the UI thread.
                Application.DoEvents()
                o_ServiceManager.SetService(objNode.Cells(4).Text, objNode.Cells(1).Text)
                If objNode.Cells(4).Text.ToLower() = "tcpip6" Then
                    SetIPv6OverIPv4Disabled(objNode.Cells(1).Text = Module_ServiceOperation.StartTypeDisplayText.Disabled)
                End If
                ProgressBar1.Value += 1
                Threading.Thread.Sleep(500)
            End If
            ' Children are visited whether or not the parent was applied.
            If objNode.HasChildNodes = True Then
                ApplyNodeChange(objNode.Nodes)
            End If
        Next
    End Sub

    Private Sub SetIPv6OverIPv4Disabled(disable As Boolean)
        Dim hasBackup As Boolean = OperateRegistry.REG_ValueNameExist(Registry.CurrentUser, configKeyName, IPv6OriginalBackupValueName)
        If disable Then
            Dim hasDisabledComponents As Boolean = OperateRegistry.REG_ValueNameExist(Registry.LocalMachine, Tcpip6ParametersKey, DisabledComponentsValueName)
            Dim originalValue As Integer = If(hasDisabledComponents, OperateRegistry.REG_DWORD_GetValue(Registry.LocalMachine, Tcpip6ParametersKey, DisabledComponentsValueName, 0), 0)
            ' The backup is written only once, so disabling again cannot overwrite the original
            ' with an already ORed value; an absent original is stored as an empty string.
            If Not hasBackup Then
                OperateRegistry.REG_SZ_SetValue(Registry.CurrentUser, configKeyName, IPv6OriginalBackupValueName, If(hasDisabledComponents, originalValue.ToString(), ""), False)
            End If
            ' For example an original of &H10 becomes &H31, and an absent value becomes &H21.
            SetDisabledComponents(originalValue Or IPv6OverIPv4DisabledBits)
        Else
            If hasBackup Then
                Dim originalValue As Integer
                ' An empty backup fails TryParse, meaning no value existed before, so the value is
                ' deleted.
                If Integer.TryParse(OperateRegistry.REG_SZ_GetValue(Registry.CurrentUser, configKeyName, IPv6OriginalBackupValueName, ""), originalValue) Then
                    SetDisabledComponents(originalValue)
                Else
                    OperateRegistry.REG_DeleteValue(Registry.LocalMachine, Tcpip6ParametersKey, DisabledComponentsValueName)
                End If
                OperateRegistry.REG_DeleteValue(Registry.CurrentUser, configKeyName, IPv6OriginalBackupValueName)
            Else
                ' A missing value reads as -2, which matches neither constant, so only exact
                ' values &H1 or &H21 are removed.
                Dim currentValue As Integer = OperateRegistry.REG_DWORD_GetValue(Registry.LocalMachine, Tcpip6ParametersKey, DisabledComponentsValueName, -2)
                If currentValue = LegacyDisabledComponentsValue OrElse currentValue = IPv6OverIPv4DisabledBits Then
                    OperateRegistry.REG_DeleteValue(Registry.LocalMachine, Tcpip6ParametersKey, DisabledComponentsValueName)
                End If
            End If
        End If
    End Sub

    Private Sub SetDisabledComponents(value As Integer)
        OperateRegistry.REG_DWORD_SetValue(Registry.LocalMachine, Tcpip6ParametersKey, DisabledComponentsValueName, value, If(value = -2, -3, -2))
    End Sub
End Class
