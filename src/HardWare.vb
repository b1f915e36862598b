Imports System
Imports System.Management '对硬件查询的库 

Public Class HardWare
    '获取硬盘ID   
    Public Shared Function GetDiskId() As String
        Dim Temp As String = "" '声明一个变量   
        Dim get_drive As New ManagementClass("Win32_DiskDrive") '获取物理硬盘的类   
        Dim drive_instance As ManagementObject
        Dim driver_inhance_groop As ManagementObjectCollection = get_drive.GetInstances
        For Each drive_instance In driver_inhance_groop
            Temp = CType(drive_instance.Properties("Model").Value, String) '读取型号并返回   
            Return Temp
        Next
        Return Temp
    End Function

    ' '获取CpuID   
    Public Shared Function GetCpuId() As String
        Dim Temp As String = ""
        Dim get_processor As New ManagementClass("Win32_Processor")
        Dim processor_instance As ManagementObject
        Dim processor_groop As ManagementObjectCollection = get_processor.GetInstances
        For Each processor_instance In processor_groop
            Temp = CType(processor_instance.Properties("ProcessorId").Value, String)
            Return Temp

        Next
        Return Temp
    End Function

    '获取主板的BIOS的查询
    Public Shared Function GetBiosID() As String
        Dim Temp As String
        Temp = ""
        Dim get_instance As New ManagementClass("Win32_BIOS")
        Dim get_groop As ManagementObjectCollection = get_instance.GetInstances()
        For Each instance As ManagementObject In get_groop
            Temp = CType(instance.Properties("SerialNumber").Value, String)
            Return Temp
        Next
        Return Temp
    End Function

    ' '网卡的MAC地址的查询   
    Public Shared Function GetMacID() As String
        Dim Temp As String
        Temp = ""
        Dim get_instance As New ManagementClass("Win32_NetworkAdapterConfiguration")
        Dim get_groop As ManagementObjectCollection = get_instance.GetInstances()
        For Each instance As ManagementObject In get_groop
            If CBool(instance.Properties("IPEnabled").Value) Then
                Temp = CType(instance.Properties("MACAddress").Value, String)
                Return Temp
            End If
        Next
        Return Temp
    End Function

End Class
