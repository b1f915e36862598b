Imports System
Imports System.Management '对硬件查询的库 

Public Class HardWare
    '获取硬盘ID   
    Public Shared Function GetDiskId() As String
        ' Each getter reads one property from the first WMI instance it enumerates and returns ""
        ' when the class has no instances. With several disks, only one model is reported.
        Dim drive_class As New ManagementClass("Win32_DiskDrive") '获取物理硬盘的类   
        Dim drive_instance As ManagementObject
        Dim drive_instances As ManagementObjectCollection = drive_class.GetInstances
        For Each drive_instance In drive_instances
            Return CType(drive_instance.Properties("Model").Value, String) '读取型号并返回   
        Next
        Return ""
    End Function

    ' '获取CpuID   
    Public Shared Function GetCpuId() As String
        Dim processor_class As New ManagementClass("Win32_Processor")
        Dim processor_instance As ManagementObject
        Dim processor_instances As ManagementObjectCollection = processor_class.GetInstances
        For Each processor_instance In processor_instances
            ' A null property value converts to Nothing rather than "", so a caller can get
            ' Nothing even when an instance exists.
            Return CType(processor_instance.Properties("ProcessorId").Value, String)

        Next
        Return ""
    End Function

    '获取主板的BIOS的查询
    Public Shared Function GetBiosID() As String
        Dim bios_class As New ManagementClass("Win32_BIOS")
        Dim bios_instances As ManagementObjectCollection = bios_class.GetInstances()
        For Each instance As ManagementObject In bios_instances
            Return CType(instance.Properties("SerialNumber").Value, String)
        Next
        Return ""
    End Function

    ' '网卡的MAC地址的查询   
    Public Shared Function GetMacID() As String
        Dim adapter_class As New ManagementClass("Win32_NetworkAdapterConfiguration")
        Dim adapter_instances As ManagementObjectCollection = adapter_class.GetInstances()
        For Each instance As ManagementObject In adapter_instances
            ' Adapters that are not IP-enabled are skipped, and CBool turns a null flag into
            ' False. The result is the MAC address of the first IP-enabled adapter enumerated.
            If CBool(instance.Properties("IPEnabled").Value) Then
                Return CType(instance.Properties("MACAddress").Value, String)
            End If
        Next
        ' An empty string here means no IP-enabled adapter was found.
        Return ""
    End Function

End Class
