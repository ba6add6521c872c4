''' <summary>
''' Reads and writes registry values by root key, subkey path and value name.
''' </summary>
Public Module OperateRegistry

    Public Function REG_GetSubKeyNames(root As RegistryKey, path As String) As String()
        Using key = root.OpenSubKey(path)
            Return If(key Is Nothing, New String() {}, key.GetSubKeyNames())
        End Using
    End Function

    Public Function REG_ValueNameExist(root As RegistryKey, path As String, name As String) As Boolean
        Using key = root.OpenSubKey(path)
            Return key IsNot Nothing AndAlso key.GetValueNames().Contains(name, StringComparer.OrdinalIgnoreCase)
        End Using
    End Function

    Public Function REG_SZ_GetValue(root As RegistryKey, path As String, name As String, defaultValue As String) As String
        Return CStr(GetValue(root, path, name, defaultValue))
    End Function

    Public Function REG_DWORD_GetValue(root As RegistryKey, path As String, name As String, defaultValue As Integer) As Integer
        Return CInt(GetValue(root, path, name, defaultValue))
    End Function

    ''' <summary>The default only stands for a missing value: a stored empty list is returned empty.</summary>
    Public Function REG_Multi_SZ_GetValue(root As RegistryKey, path As String, name As String, defaultValue As List(Of String)) As List(Of String)
        Dim value = GetValue(root, path, name, Nothing)
        Return If(value Is Nothing, defaultValue, New List(Of String)(CType(value, String())))
    End Function

    Public Sub REG_SZ_SetValue(root As RegistryKey, path As String, name As String, value As String, deleteWhenEmpty As Boolean)
        If deleteWhenEmpty AndAlso String.IsNullOrEmpty(value) Then
            REG_DeleteValue(root, path, name)
        Else
            SetValue(root, path, name, value, RegistryValueKind.String)
        End If
    End Sub

    Public Sub REG_DWORD_SetValue(root As RegistryKey, path As String, name As String, value As Integer, deleteWhenEqual As Integer)
        If value = deleteWhenEqual Then
            REG_DeleteValue(root, path, name)
        Else
            SetValue(root, path, name, value, RegistryValueKind.DWord)
        End If
    End Sub

    Public Sub REG_Multi_SZ_SetValue(root As RegistryKey, path As String, name As String, value As List(Of String))
        SetValue(root, path, name, value.ToArray(), RegistryValueKind.MultiString)
    End Sub

    Public Sub REG_DeleteValue(root As RegistryKey, path As String, name As String)
        Using key = root.OpenSubKey(path, True)
            key?.DeleteValue(name, False)
        End Using
    End Sub

    Private Function GetValue(root As RegistryKey, path As String, name As String, defaultValue As Object) As Object
        Using key = root.OpenSubKey(path)
            Return If(key Is Nothing, defaultValue, key.GetValue(name, defaultValue))
        End Using
    End Function

    Private Sub SetValue(root As RegistryKey, path As String, name As String, value As Object, kind As RegistryValueKind)
        Using key = root.CreateSubKey(path)
            key.SetValue(name, value, kind)
        End Using
    End Sub

End Module
