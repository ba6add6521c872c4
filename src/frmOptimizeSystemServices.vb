Imports DevComponents.AdvTree
Imports W10MPCL

Public Class frmOptimizeSystemServices

    Dim initFinished As Boolean
    Dim o_ServiceManager As New ServiceManager
    Dim restorePrompt As String = "是否真的要復原此頁面的所有設定為出廠預設值?" & vbCrLf & "設定可能需要重新啟動當機才會生效。"

    Private Sub frmOptimizeSystemServices_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' DoEvents lets the initializing window paint before the slow load starts.
        Dim frmInit As New frmInitializing
        frmInit.Show(Me)
        Application.DoEvents()

        MultiLanguage()
        SetControlProperty()

        sbToggle.Tag = "Collapsed"

        ' These columns are hidden but still hold data the code reads: cell 3 is the default mode,
        ' cell 4 the service name and cell 5 the toggle count.
        chDefaultStartMode.Visible = False
        chServiceName.Visible = False
        chCheckCount.Visible = False

        frmOptimizeProgress.o_frmOptimizeSystemServices = Me

        o_ServiceManager.GetOptimizedSystemServices(atOptimizeService)

        ' A group's state comes from its children and is worked out again once per child. A group
        ' with no children keeps whatever state it was loaded with.
        For Each node As Node In atOptimizeService.Nodes
            For Each n As Node In node.Nodes
                SetParentNodeCheckedState(n.Parent)
                Application.DoEvents()
            Next
        Next

        frmInit.Close()

        initFinished = True

    End Sub

    Private Sub MultiLanguage()
        If W10MPCL.MultiLanguage.CurrentLanguage <> W10MPCL.MultiLanguage.LanguageType.zh.ToString Then
            '目前只有正體中文
            W10MPCL.MultiLanguage.ComponentUpdateLangText(Me, 542)
            W10MPCL.MultiLanguage.ComponentUpdateLangText(PanelEx1, 543)
            W10MPCL.MultiLanguage.ComponentUpdateLangText(chServiceDescription, 216)
            W10MPCL.MultiLanguage.ComponentUpdateLangText(chStartupMode, 480)
            W10MPCL.MultiLanguage.ComponentUpdateLangText(chStatus, 413)
            W10MPCL.MultiLanguage.ComponentUpdateLangText(btnXRestore, 495)
            W10MPCL.MultiLanguage.ComponentUpdateLangText(btnXApply, 471)
            W10MPCL.MultiLanguage.ComponentUpdateLangText(btnXCancel, 54)
            ' The restore prompt is replaced before any use, so it follows the language.
            W10MPCL.MultiLanguage.StringUpdateLangText(restorePrompt, 544)
        Else
            '正體中文，不處理。
        End If
    End Sub

    Private Sub SetControlProperty()
        FormSetting.SetFormAllControlsFontSize(Me)

        Dim size As Integer = 16
        Module_ServiceOperation.serviceEnabledIcon = MyClsIcon.GetSystemImageresDLLImageByDPI(227, size)
        Module_ServiceOperation.serviceDisabledIcon = MyClsIcon.GetSystemImageresDLLImageByDPI(207, size)

        FormSetting.SetAdvTreeColumnWidth(atOptimizeService)
        FormSetting.SetAdvTreeNodeSpacing(atOptimizeService)
        FormSetting.SetAdvTreeExpandButtonImages(atOptimizeService)
        FormSetting.SetAdvTreeCheckboxImages(atOptimizeService)

        AddHandler atOptimizeService.NodeClick, AddressOf W10MPCL.SetAdvTree.Event_Advtree_NodeClick_ExpandChildNodes

    End Sub

    Private Sub atOptimizeService_AfterCheck(sender As Object, e As AdvTreeCellEventArgs) Handles atOptimizeService.AfterCheck
        If initFinished = True Then
            ' Only service nodes carry a name in cell 4; group nodes leave it empty, so an empty
            ' name means a group.
            If e.Cell.Parent.Cells(4).Text <> "" Then ' Level 2 Node
                e.Cell.Parent.Cells(5).Text = (CInt(e.Cell.Parent.Cells(5).Text) + 1).ToString
                If e.Cell.CheckState = CheckState.Checked Then ' If Checked 
                    e.Cell.Parent.Cells(1).Text = Module_other.StartTypeCaption.Disabled
                    SetAdvTree.SetNodeAsCriticalElementStyle(e.Cell.Parent)
                Else
                    ' Unchecking puts back the default start mode kept in the hidden cell 3.
                    e.Cell.Parent.Cells(1).Text = e.Cell.Parent.Cells(3).Text ' If Unchecked 
                    SetAdvTree.SetNodeAsNormalElementStyle(e.Cell.Parent)
                End If
                If e.Cell.Parent.Level = 1 Then SetParentNodeCheckedState(e.Cell.Parent.Parent) ' Make sure Level 2 Node Has parent Level 1
            Else ' Level 1 Node
                ' An Indeterminate group leaves its children as they are.
                If e.Cell.Parent.CheckState = CheckState.Checked Then
                    CheckChildNode(e.Cell.Parent.Nodes, True)
                ElseIf e.Cell.Parent.CheckState = CheckState.Unchecked Then
                    CheckChildNode(e.Cell.Parent.Nodes, False)
                End If
            End If

            If e.Cell.Parent.CheckState = CheckState.Checked Then
                e.Cell.Parent.Image = Module_ServiceOperation.serviceDisabledIcon
            Else
                e.Cell.Parent.Image = Module_ServiceOperation.serviceEnabledIcon
            End If

            ' Apply stays enabled only while at least one service differs from its loaded state.
            If GetChangedItemCounts(atOptimizeService.Nodes) > 0 Then btnXApply.Enabled = True Else btnXApply.Enabled = False

        End If
    End Sub

    Private Sub CheckChildNode(Nodes As DevComponents.AdvTree.NodeCollection, Checked As Boolean)
        For Each n As Node In Nodes
            n.Checked = Checked
        Next
    End Sub

    Private Sub SetParentNodeCheckedState(ParentNode As DevComponents.AdvTree.Node)
        Dim numOfCheckedNode As Integer

        ' Clears the flag so that setting the group's CheckState below is ignored by AfterCheck.
        ' Otherwise it would push the state down to the children and add to their toggle counts.
        initFinished = False
        For Each n As Node In ParentNode.Nodes
            If n.CheckState = CheckState.Checked Then numOfCheckedNode += 1
        Next
        If numOfCheckedNode = ParentNode.Nodes.Count Then
            ParentNode.CheckState = CheckState.Checked
            ParentNode.Image = Module_ServiceOperation.serviceDisabledIcon
            SetAdvTree.SetNodeAsCriticalElementStyle(ParentNode)
        ElseIf numOfCheckedNode < ParentNode.Nodes.Count AndAlso numOfCheckedNode > 0 Then
            ParentNode.CheckState = CheckState.Indeterminate
            ParentNode.Image = Module_ServiceOperation.serviceEnabledIcon
            SetAdvTree.SetNodeAsNormalElementStyle(ParentNode)
        ElseIf numOfCheckedNode = 0 Then
            ParentNode.CheckState = CheckState.Unchecked
            ParentNode.Image = Module_ServiceOperation.serviceEnabledIcon
            SetAdvTree.SetNodeAsNormalElementStyle(ParentNode)
        End If
        initFinished = True
    End Sub

    Function GetChangedItemCounts(objNC As NodeCollection) As Integer
        Dim howMany As Integer = 0
        For Each nd As Node In objNC
            ' Cell 5 counts every check toggle on a service, so an odd count means its state now
            ' differs from when it was loaded. Checked then unchecked gives 2, which is even and
            ' not counted.
            If nd.Cells(5).Text <> "" AndAlso MathClass.IsEven(CInt(nd.Cells(5).Text)) = False Then howMany += 1
            If nd.HasChildNodes Then howMany += GetChangedItemCounts(nd.Nodes)
        Next
        Return howMany
    End Function

    Private Sub sbToggle_Click(sender As Object, e As EventArgs) Handles sbToggle.Click
        ' The Tag must hold "Collapsed" or "Expanded"; Load sets its starting value.
        If sbToggle.Tag.ToString = "Collapsed" Then
            sbToggle.Tag = "Expanded"
            atOptimizeService.ExpandAll()
            sbToggle.SymbolSet = DevComponents.DotNetBar.eSymbolSet.Material
            sbToggle.Symbol = ChrW(&HE918) '展開
        Else
            sbToggle.Tag = "Collapsed"
            atOptimizeService.CollapseAll()
            sbToggle.SymbolSet = DevComponents.DotNetBar.eSymbolSet.Material
            sbToggle.Symbol = ChrW(&HE919) '收合
        End If
    End Sub

    Private Sub btnXApply_Click(sender As Object, e As EventArgs) Handles btnXApply.Click

        Dim frm As New frmOptimizeProgress
        frm.ShowDialog()
        Application.DoEvents()

        ' The tree is rebuilt from the services' current state, which resets every toggle count.
        ' The flag stays False so the rebuild is not counted as user changes.
        initFinished = False
        btnXApply.Enabled = False

        atOptimizeService.Nodes.Clear()
        o_ServiceManager.GetOptimizedSystemServices(atOptimizeService)

        For Each node As Node In atOptimizeService.Nodes
            For Each n As Node In node.Nodes
                SetParentNodeCheckedState(n.Parent)
            Next
        Next

        initFinished = True

    End Sub

    Private Sub btnXRestore_Click(sender As Object, e As EventArgs) Handles btnXRestore.Click
        If MessageBox.Show(restorePrompt, appTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then

            For Each nd As Node In atOptimizeService.Nodes
                ' Only groups are unchecked here. Their services change through the AfterCheck
                ' cascade.
                nd.CheckState = CheckState.Unchecked
            Next

            btnXApply.PerformClick()

        End If
    End Sub

    Private Sub btnXCancel_Click(sender As Object, e As EventArgs) Handles btnXCancel.Click
        Me.Close()
    End Sub

End Class
