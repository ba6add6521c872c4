' Stand-in for the DevComponents DotNetBar panel, button, symbol box and styles, which no package
' registry serves. PanelEx paints its Text; colour scheme parts, borders and symbols are only kept.
Namespace DevComponents.DotNetBar

    Public Enum eDotNetBarStyle
        StyleManagerControlled
    End Enum

    Public Enum eColorSchemePart
        BarBackground
        BarBackground2
        BarDockedBorder
        BarText
        PanelBackground
        PanelBackground2
        PanelBorder
        PanelText
    End Enum

    Public Enum eBorderType
        None
        SingleLine
    End Enum

    Public Enum eBorderSide
        None
        Bottom
    End Enum

    Public Enum eButtonColor
        OrangeWithBackground
    End Enum

    Public Enum eCornerType
        Square
    End Enum

    Public Enum eSymbolSet
        Material
    End Enum

    Public Class ElementStyle
        Public Property Name As String
        Public Property [Class] As String
        Public Property CornerType As eCornerType
        Public Property TextColor As Color
        Public Property Alignment As StringAlignment
        Public Property Border As eBorderType
        Public Property BorderSide As eBorderSide
        Public Property GradientAngle As Integer
        Public ReadOnly Property BackColor1 As New StyleColor
        Public ReadOnly Property BackColor2 As New StyleColor
        Public ReadOnly Property BorderColor As New StyleColor
        Public ReadOnly Property ForeColor As New StyleColor
    End Class

    Public Class StyleColor
        Public Property ColorSchemePart As eColorSchemePart
    End Class

    Public Class PanelEx
        Inherits Panel

        Public Property CanvasColor As Color
        Public Property ColorSchemeStyle As eDotNetBarStyle
        Public Property DisabledBackColor As Color
        Public ReadOnly Property Style As New ElementStyle

        Public Sub New()
            ResizeRedraw = True
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim align = {TextFormatFlags.Left, TextFormatFlags.HorizontalCenter, TextFormatFlags.Right}(Style.Alignment)
            TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, ForeColor, align Or TextFormatFlags.VerticalCenter)
        End Sub
    End Class

    Public Class ButtonX
        Inherits Button

        Public Property ColorTable As eButtonColor
        Public Property Style As eDotNetBarStyle
    End Class

End Namespace

Namespace DevComponents.DotNetBar.Controls

    Public Class SymbolBox
        Inherits Button

        Public ReadOnly Property BackgroundStyle As New ElementStyle
        Public Property Symbol As String
        Public Property SymbolSet As eSymbolSet
    End Class

End Namespace
