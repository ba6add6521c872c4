Imports System.Windows.Forms.VisualStyles
Imports DevComponents.AdvTree

''' <summary>
''' Starts the program's window and sets up forms and trees for the screen's DPI.
''' </summary>
Public Module FormSetting

    Public Sub SubMainStart(Of T As {Form, New})()
        Application.EnableVisualStyles()
        Application.Run(New T)
    End Sub

    Public Sub SubMainStartNotShowOnTaskbar(Of T As {Form, New})()
        Application.EnableVisualStyles()
        Dim form As New T
        form.ShowInTaskbar = False
        Application.Run(form)
    End Sub

    ''' <summary>Gives every control the form's font size, keeping its font family and style.</summary>
    Public Sub SetFormAllControlsFontSize(form As Form)
        SetControlsFontSize(form.Controls, form.Font.Size)
    End Sub

    Private Sub SetControlsFontSize(controls As Control.ControlCollection, size As Single)
        For Each control As Control In controls
            control.Font = New Font(control.Font.FontFamily, size, control.Font.Style)
            SetControlsFontSize(control.Controls, size)
        Next
    End Sub

    Public Sub SetAdvTreeColumnWidth(tree As AdvTree)
        Dim scale = DpiScale()
        For Each column In tree.Columns
            column.Width.Absolute = CInt(column.Width.Absolute * scale)
        Next
    End Sub

    Public Sub SetAdvTreeNodeSpacing(tree As AdvTree)
        tree.NodeSpacing = CInt(6 * DpiScale())
    End Sub

    Public Sub SetAdvTreeExpandButtonImages(tree As AdvTree)
        Dim size = CInt(9 * DpiScale())
        tree.ExpandImage = DrawImage(size, Sub(g) DrawExpandButton(g, size, True))
        tree.ExpandImageCollapse = DrawImage(size, Sub(g) DrawExpandButton(g, size, False))
    End Sub

    Public Sub SetAdvTreeCheckboxImages(tree As AdvTree)
        Dim size = CInt(13 * DpiScale())
        tree.CheckBoxImageUnChecked = DrawImage(size, Sub(g) CheckBoxRenderer.DrawCheckBox(g, Point.Empty, CheckBoxState.UncheckedNormal))
        tree.CheckBoxImageChecked = DrawImage(size, Sub(g) CheckBoxRenderer.DrawCheckBox(g, Point.Empty, CheckBoxState.CheckedNormal))
        tree.CheckBoxImageIndeterminate = DrawImage(size, Sub(g) CheckBoxRenderer.DrawCheckBox(g, Point.Empty, CheckBoxState.MixedNormal))
    End Sub

    Public Sub WaitCursor(wait As Boolean, form As Form, control As Control)
        Dim target As Control = If(control, form)
        target.Cursor = If(wait, Cursors.WaitCursor, Cursors.Default)
    End Sub

    Friend Function DpiScale() As Single
        Using g = Graphics.FromHwnd(IntPtr.Zero)
            Return g.DpiX / 96
        End Using
    End Function

    Private Function DrawImage(size As Integer, draw As Action(Of Graphics)) As Image
        Dim image As New Bitmap(size, size)
        Using g = Graphics.FromImage(image)
            draw(g)
        End Using
        Return image
    End Function

    Private Sub DrawExpandButton(g As Graphics, size As Integer, plus As Boolean)
        g.DrawRectangle(Pens.Gray, 0, 0, size - 1, size - 1)
        g.DrawLine(Pens.Black, 2, size \ 2, size - 3, size \ 2)
        If plus Then g.DrawLine(Pens.Black, size \ 2, 2, size \ 2, size - 3)
    End Sub

End Module
