Imports System.Runtime.InteropServices

Public Class PublicEnum

    ''' <summary>The program's start arguments.</summary>
    Public Enum EnumBootArg
        StartOptimize
        DeleteInvalidRegistryItems
    End Enum

End Class

Public Module MathClass

    Public Function IsEven(value As Integer) As Boolean
        Return value Mod 2 = 0
    End Function

End Module

Public Module MyClsIcon

    ''' <summary>
    ''' The icon at index in the system's imageres.dll, size pixels wide at 96 DPI and scaled to the
    ''' screen's DPI; Nothing when the file has no such icon.
    ''' </summary>
    Public Function GetSystemImageresDLLImageByDPI(index As Integer, size As Integer) As Image
        size = CInt(size * DpiScale())
        Dim icons(0) As IntPtr
        If NativeMethods.PrivateExtractIcons(IO.Path.Combine(Environment.SystemDirectory, "imageres.dll"), index, size, size, icons, Nothing, 1, 0) = 0 OrElse icons(0) = IntPtr.Zero Then Return Nothing
        Try
            Using icon = Drawing.Icon.FromHandle(icons(0))
                Return icon.ToBitmap()
            End Using
        Finally
            NativeMethods.DestroyIcon(icons(0))
        End Try
    End Function

End Module

Public Module NativeMethods

    <DllImport("user32.dll", EntryPoint:="PrivateExtractIconsW", CharSet:=CharSet.Unicode)>
    Public Function PrivateExtractIcons(fileName As String, iconIndex As Integer, width As Integer, height As Integer, icons As IntPtr(), iconIds As Integer(), count As Integer, flags As Integer) As Integer
    End Function

    <DllImport("user32.dll")>
    Public Function DestroyIcon(icon As IntPtr) As Boolean
    End Function

End Module
