' Reads, writes, backs up and restores the start triggers of a Windows service through the
' advapi32 service-control API. Each trigger is flattened to a "type|action|subtypeGuid|dataItems"
' string, where dataItems is a comma-joined list of "dataType:base64". Reading fills a native
' buffer and walks its pointer chains; writing rebuilds the same chains in unmanaged memory before
' one ChangeServiceConfig2 call. The backup stores that string list per lowercased service name
' under a key in HKEY_CURRENT_USER, and restore replays it or falls back to
' Module_BackupServices.AddServiceTrigger.
Imports System.Runtime.InteropServices

Module Module_ServiceTrigger

    Private Const SC_MANAGER_CONNECT As Integer = &H1
    Private Const SERVICE_QUERY_CONFIG As Integer = &H1
    Private Const SERVICE_CHANGE_CONFIG As Integer = &H2
    ''' <summary>
    ''' Info level passed to QueryServiceConfig2 and ChangeServiceConfig2 so both calls read or
    ''' write the trigger list.
    ''' </summary>
    Private Const SERVICE_CONFIG_TRIGGER_INFO As Integer = &H8

    ''' <summary>
    ''' 开机自启动触发器配置值，格式： [startType]|[actionType]|[triggerSubtype]|[dataItems]
    ''' </summary>
    Friend Const NetworkOnTrigger As String = "2|1|4f27f2de-14e2-430b-a549-7cd48cbc8245|"

    Friend ReadOnly Property TriggerBackupKey As String
        Get
            ' Registry key that holds one multi-string value per service, named by the lowercased
            ' service name.
            Return Module_BackupServices.configKeyName + "_trigger_backup_key"
        End Get
    End Property

#Region "触发器操作API"
    ''' <summary>
    ''' Field order and IntPtr widths must follow the native layout, because elements are located by
    ''' index times Marshal.SizeOf. On 64-bit this is 32 bytes (4+4+8+4, padding 4, 8), so trigger 2
    ''' starts at offset 64.
    ''' </summary>
    Private Structure SERVICE_TRIGGER
        Public dwTriggerType As Integer
        Public dwAction As Integer
        Public pTriggerSubtype As IntPtr
        Public cDataItems As Integer
        Public pDataItems As IntPtr
    End Structure

    Private Structure SERVICE_TRIGGER_INFO
        Public cTriggers As Integer
        Public pTriggers As IntPtr
        Public pReserved As IntPtr
    End Structure

    Private Structure SERVICE_TRIGGER_SPECIFIC_DATA_ITEM
        Public dwDataType As Integer
        Public cbData As Integer
        Public pData As IntPtr
    End Structure

    <DllImport("advapi32.dll", EntryPoint:="OpenSCManagerW", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Function OpenSCManager(machineName As String, databaseName As String, desiredAccess As Integer) As IntPtr
    End Function

    <DllImport("advapi32.dll", EntryPoint:="OpenServiceW", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Function OpenService(hSCManager As IntPtr, serviceName As String, desiredAccess As Integer) As IntPtr
    End Function

    <DllImport("advapi32.dll", EntryPoint:="QueryServiceConfig2W", SetLastError:=True)>
    Private Function QueryServiceConfig2(hService As IntPtr, infoLevel As Integer, buffer As IntPtr, bufferSize As Integer, ByRef bytesNeeded As Integer) As Boolean
    End Function

    <DllImport("advapi32.dll", EntryPoint:="ChangeServiceConfig2W", SetLastError:=True)>
    Private Function ChangeServiceConfig2(hService As IntPtr, infoLevel As Integer, info As IntPtr) As Boolean
    End Function

    <DllImport("advapi32.dll", EntryPoint:="CloseServiceHandle", SetLastError:=True)>
    Private Function CloseServiceHandle(handle As IntPtr) As Boolean
    End Function
#End Region


#Region "触发器查询"
    ''' <summary>
    ''' 获取指定服务当前的触发器列表，每个触发器序列化为：[startType]|[actionType]|[triggerSubtype]|[dataItems]
    ''' </summary>
    ''' <returns>触发器列表</returns>
    Public Function GetServiceTriggers(serviceName As String) As List(Of String)
        ' Returns Nothing when the manager cannot be opened, so callers can tell a failure from an
        ' empty trigger list.
        Dim hScm = OpenSCManager(Nothing, Nothing, SC_MANAGER_CONNECT)
        If hScm = IntPtr.Zero Then Return Nothing

        Dim hService As IntPtr = IntPtr.Zero
        Dim buffer As IntPtr = IntPtr.Zero
        Try
            hService = OpenService(hScm, serviceName, SERVICE_QUERY_CONFIG)
            If hService = IntPtr.Zero Then Return Nothing

            Dim bytesNeeded As Integer
            ' The first call passes no buffer and is only used to learn the required size in
            ' bytesNeeded; its False result is expected and ignored.
            QueryServiceConfig2(hService, SERVICE_CONFIG_TRIGGER_INFO, IntPtr.Zero, 0, bytesNeeded)
            If bytesNeeded <= 0 Then Return Nothing

            buffer = Marshal.AllocHGlobal(bytesNeeded)
            ' The buffer holds the SERVICE_TRIGGER_INFO header plus the arrays and data it points
            ' to, so every pointer read below stays inside this allocation and is valid only until
            ' it is freed in Finally.
            If Not QueryServiceConfig2(hService, SERVICE_CONFIG_TRIGGER_INFO, buffer, bytesNeeded, bytesNeeded) Then Return Nothing

            Dim triggerInfo As SERVICE_TRIGGER_INFO = Marshal.PtrToStructure(Of SERVICE_TRIGGER_INFO)(buffer)

            Dim triggerSize = Marshal.SizeOf(GetType(SERVICE_TRIGGER))
            Dim itemSize = Marshal.SizeOf(GetType(SERVICE_TRIGGER_SPECIFIC_DATA_ITEM))

            Dim triggerList = New List(Of String)
            ' A service with no triggers has cTriggers 0, so the loop is skipped and an empty list
            ' is returned.
            For i = 0 To triggerInfo.cTriggers - 1
                Dim trigger As SERVICE_TRIGGER = Marshal.PtrToStructure(Of SERVICE_TRIGGER)(IntPtr.Add(triggerInfo.pTriggers, i * triggerSize))

                ' A null subtype pointer serializes as the all-zero GUID.
                Dim triggerSubType = Guid.Empty
                If trigger.pTriggerSubtype <> IntPtr.Zero Then
                    triggerSubType = Marshal.PtrToStructure(Of Guid)(trigger.pTriggerSubtype)
                End If

                Dim dataItemList = New List(Of String)
                For j = 0 To trigger.cDataItems - 1
                    Dim dataItem As SERVICE_TRIGGER_SPECIFIC_DATA_ITEM = Marshal.PtrToStructure(Of SERVICE_TRIGGER_SPECIFIC_DATA_ITEM)(IntPtr.Add(trigger.pDataItems, j * itemSize))

                    ' When cbData is 0 this creates an empty array (upper bound -1), which encodes
                    ' as an empty base64 string after the colon.
                    Dim data = New Byte(dataItem.cbData - 1) {}
                    If dataItem.cbData > 0 Then
                        Marshal.Copy(dataItem.pData, data, 0, dataItem.cbData)
                    End If

                    dataItemList.Add(String.Format("{0}:{1}", dataItem.dwDataType, Convert.ToBase64String(data)))
                Next

                ' With no data items the join is empty, giving a string such as "2|1|<guid>|" that
                ' matches the NetworkOnTrigger format.
                triggerList.Add(String.Format("{0}|{1}|{2}|{3}", trigger.dwTriggerType, trigger.dwAction, triggerSubType, String.Join(",", dataItemList)))
            Next

            Return triggerList
        Catch ex As Exception
            Return Nothing
        Finally
            If buffer <> IntPtr.Zero Then Marshal.FreeHGlobal(buffer)
            If hService <> IntPtr.Zero Then CloseServiceHandle(hService)
            CloseServiceHandle(hScm)
        End Try
    End Function
#End Region


#Region "触发器设置"
    ''' <summary>
    ''' 设置指定服务的触发器，使用触发器列表的值覆盖注册表值
    ''' </summary>
    ''' <param name="serviceName">服务名称</param>
    ''' <param name="triggers">触发器列表，每个触发器序列化为：[startType]|[actionType]|[triggerSubtype]|[dataItems]</param>
    ''' <returns>成功、失败</returns>
    Public Function SetServiceTriggers(serviceName As String, triggers As List(Of String)) As Boolean
        ' An empty list returns False before any API call, so this function cannot clear a
        ' service's triggers.
        If triggers Is Nothing OrElse triggers.Count = 0 Then Return False

        Dim pointerList = New List(Of IntPtr)
        ' Every unmanaged block goes through this helper so the Finally loop frees all of them
        ' after the API call. It allocates at least 1 byte so zero-length data still gets a
        ' non-null pointer.
        Dim alloc = Function(size As Integer) As IntPtr
                        Dim p = Marshal.AllocHGlobal(Math.Max(size, 1))
                        pointerList.Add(p)
                        Return p
                    End Function
        Dim hScm As IntPtr = IntPtr.Zero
        Dim hService As IntPtr = IntPtr.Zero

        Try
            '申请触发器的内存
            Dim triggerSize As Integer = Marshal.SizeOf(GetType(SERVICE_TRIGGER)) '触发器内存大小
            Dim itemSize = Marshal.SizeOf(GetType(SERVICE_TRIGGER_SPECIFIC_DATA_ITEM)) '触发器的数据项内存大小
            Dim triggerPtr = alloc(triggerSize * triggers.Count) '申请一个存放所有触发器的内存地址
            For ti = 0 To triggers.Count - 1
                ' Fields are split on "|", so a GUID or data field containing "|" would change the
                ' count and be rejected.
                Dim trigger = triggers(ti).Split("|"c)
                If trigger.Length <> 4 Then Return False

                Dim subType = alloc(Marshal.SizeOf(GetType(Guid))) '申请触发器类型的内存地址
                ' Guid.Parse throws on a malformed subtype; the Catch turns that into False, and
                ' the Finally still frees what was allocated.
                Marshal.StructureToPtr(Guid.Parse(trigger(2)), subType, False)

                Dim itemList = trigger(3).Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                Dim itemPtr As IntPtr = IntPtr.Zero
                If itemList.Length > 0 Then
                    '申请触发器数据项存放的内存地址
                    itemPtr = alloc(itemSize * itemList.Length) '申请一个存放所有数据项的内存地址
                    For i = 0 To itemList.Length - 1
                        Dim item = itemList(i).Split(":"c)
                        ' Base64 never contains ":", so item(0) is the data type and item(1) the
                        ' payload.
                        Dim data = Convert.FromBase64String(item(1))
                        Dim dataPtr = alloc(data.Length)
                        If data.Length > 0 Then
                            Marshal.Copy(data, 0, dataPtr, data.Length)
                        End If

                        Dim specificDataItem = New SERVICE_TRIGGER_SPECIFIC_DATA_ITEM With {
                            .dwDataType = CInt(item(0)),
                            .cbData = data.Length,
                            .pData = dataPtr
                            }

                        'Marshal.StructureToPtr 会覆盖当前地址的所有数据，必须根据索引向后偏移，不然只更新最后一个数据项
                        Marshal.StructureToPtr(specificDataItem, IntPtr.Add(itemPtr, i * itemSize), False)
                    Next
                End If

                Dim trig = New SERVICE_TRIGGER With {
                    .dwTriggerType = CInt(trigger(0)),
                    .dwAction = CInt(trigger(1)),
                    .pTriggerSubtype = subType,
                    .cDataItems = itemList.Length,
                    .pDataItems = itemPtr
                    }
                'Marshal.StructureToPtr 会覆盖当前地址的所有数据，必须根据索引向后偏移，不然只更新最后一个触发器
                Marshal.StructureToPtr(trig, IntPtr.Add(triggerPtr, ti * triggerSize), False)
            Next

            ' pReserved stays IntPtr.Zero.
            Dim triggerInfo = New SERVICE_TRIGGER_INFO With {
                .cTriggers = triggers.Count,
                .pTriggers = triggerPtr
                }
            '传入给 Windows API
            Dim triggerInfoPtr = alloc(Marshal.SizeOf(GetType(SERVICE_TRIGGER_INFO)))
            Marshal.StructureToPtr(triggerInfo, triggerInfoPtr, False)


            ' Handles are opened only after the whole structure is built, so a parse error never
            ' opens a service handle.
            hScm = OpenSCManager(Nothing, Nothing, SC_MANAGER_CONNECT)
            If hScm = IntPtr.Zero Then Return False

            hService = OpenService(hScm, serviceName, SERVICE_CHANGE_CONFIG)
            If hService = IntPtr.Zero Then Return False

            ' The result of ChangeServiceConfig2 is returned directly. The unmanaged memory is
            ' released afterwards, in the Finally block.
            Return ChangeServiceConfig2(hService, SERVICE_CONFIG_TRIGGER_INFO, triggerInfoPtr)
        Catch ex As Exception
            Return False
        Finally
            If hService <> IntPtr.Zero Then CloseServiceHandle(hService)
            If hScm <> IntPtr.Zero Then CloseServiceHandle(hScm)

            For Each ptr In pointerList
                Marshal.FreeHGlobal(ptr)
            Next
        End Try
    End Function
#End Region


#Region "触发器备份与还原"
    Public Function GetTriggerBackup(serviceName As String) As List(Of String)
        ' Lookup uses the lowercased name, the same key SaveTriggerBackup writes, so differently
        ' cased service names share one backup.
        Return W10MPCL.OperateRegistry.REG_Multi_SZ_GetValue(Microsoft.Win32.Registry.CurrentUser, TriggerBackupKey, serviceName.ToLower, Nothing)
    End Function

    Public Function SaveTriggerBackup(serviceName As String) As Boolean
        ' Nothing here means the query failed, and this is reported as False. An empty list is
        ' treated as success with nothing to store.
        Dim triggers = GetServiceTriggers(serviceName)
        If triggers Is Nothing Then
            Return False
        End If
        If triggers.Count = 0 Then
            Return True
        End If

        ' The comparison ignores case; the single-trigger and existing-backup conditions must both
        ' hold to skip writing.
        If triggers.Count = 1 AndAlso String.Equals(triggers(0), NetworkOnTrigger, StringComparison.OrdinalIgnoreCase) AndAlso GetTriggerBackup(serviceName) IsNot Nothing Then
            '此时触发器是已经设置后的值，已经存在备份值，不覆盖
            Return True
        End If

        W10MPCL.OperateRegistry.REG_Multi_SZ_SetValue(Microsoft.Win32.Registry.CurrentUser, TriggerBackupKey, serviceName.ToLower, triggers)
        Return True
    End Function

    Public Function RestoreServiceTriggers(serviceName As String) As Boolean
        Dim triggers = GetTriggerBackup(serviceName)
        ' With no stored backup, the service is given the trigger from
        ' Module_BackupServices.AddServiceTrigger instead.
        If triggers Is Nothing OrElse triggers.Count = 0 Then
            Return Module_BackupServices.AddServiceTrigger(serviceName)
        End If

        Return SetServiceTriggers(serviceName, triggers)
    End Function
#End Region

End Module
