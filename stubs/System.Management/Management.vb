' A plain stand-in for WMI's System.Management, which Windows serves and Mono does not: only the
' members that HardWare calls. It answers from the Linux machine's own facts, and Nothing where the
' machine gives none, as WMI does for a null property.
Imports System.IO

Public Class ManagementClass
    Private ReadOnly sClass As String

    Public Sub New(ByVal path As String)
        sClass = path
    End Sub

    Public Function GetInstances() As ManagementObjectCollection
        Dim oList As New List(Of ManagementObject)
        Select Case sClass
            Case "Win32_DiskDrive"
                For Each sDisk As String In Directory.GetDirectories("/sys/block")
                    If Directory.Exists(sDisk & "/device") Then
                        oList.Add(New ManagementObject("Model", ReadFact(sDisk & "/device/model")))
                    End If
                Next
            Case "Win32_Processor"
                Dim ids As New List(Of String)
                For Each sBlock As String In File.ReadAllText("/proc/cpuinfo").Split(New String() {vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    Dim facts As New Dictionary(Of String, String)
                    For Each sLine As String In sBlock.Split(vbLf)
                        Dim i As Integer = sLine.IndexOf(":")
                        If i > 0 Then facts(sLine.Substring(0, i).Trim) = sLine.Substring(i + 1).Trim
                    Next
                    If facts.ContainsKey("physical id") AndAlso Not ids.Contains(facts("physical id")) Then
                        ids.Add(facts("physical id"))
                        oList.Add(New ManagementObject("ProcessorId", ProcessorId(facts)))
                    End If
                Next
            Case "Win32_BIOS"
                oList.Add(New ManagementObject("SerialNumber", ReadFact("/sys/class/dmi/id/product_serial")))
            Case "Win32_NetworkAdapterConfiguration"
                ' An adapter with an IP address bound is IP-enabled.
                Dim ipNets As New List(Of String)
                For Each oNet In Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
                    If oNet.GetIPProperties.UnicastAddresses.Count > 0 Then ipNets.Add(oNet.Name)
                Next
                Dim nets As New SortedList(Of Integer, String)
                For Each sNet As String In Directory.GetDirectories("/sys/class/net")
                    If Path.GetFileName(sNet) <> "lo" Then nets.Add(CInt(ReadFact(sNet & "/ifindex")), sNet)
                Next
                For Each sNet As String In nets.Values
                    Dim sMac As String = ReadFact(sNet & "/address")
                    Dim oNet As New ManagementObject("MACAddress", If(sMac Is Nothing, Nothing, sMac.ToUpperInvariant))
                    oNet.Properties.Values("IPEnabled") = New PropertyData With {.Value = ipNets.Contains(Path.GetFileName(sNet))}
                    oList.Add(oNet)
                Next
        End Select
        Return New ManagementObjectCollection(oList)
    End Function

    ' WMI's ProcessorId: CPUID leaf 1's EDX (feature bits) then EAX (signature) in hex, built again from
    ' the flags, family, model and stepping that Linux read from CPUID; Nothing where there are none.
    Private Shared Function ProcessorId(ByVal facts As Dictionary(Of String, String)) As String
        If Not facts.ContainsKey("flags") OrElse Not facts.ContainsKey("cpu family") Then Return Nothing
        Dim edxFlags() As String = {"fpu", "vme", "de", "pse", "tsc", "msr", "pae", "mce", "cx8", "apic", "", "sep",
            "mtrr", "pge", "mca", "cmov", "pat", "pse36", "pn", "clflush", "", "dts", "acpi", "mmx", "fxsr", "sse",
            "sse2", "ss", "ht", "tm", "ia64", "pbe"}
        Dim flags() As String = facts("flags").Split(" "c)
        Dim edx As UInteger = 0
        For i As Integer = 0 To 31
            If edxFlags(i) <> "" AndAlso Array.IndexOf(flags, edxFlags(i)) >= 0 Then edx = edx Or (1UI << i)
        Next
        Dim family As Integer = CInt(facts("cpu family")), model As Integer = CInt(facts("model"))
        Dim eax As Integer = CInt(facts("stepping")) Or ((model And &HF) << 4) Or ((model >> 4) << 16)
        eax = eax Or If(family >= 15, (15 << 8) Or ((family - 15) << 20), family << 8)
        Return edx.ToString("X8") & eax.ToString("X8")
    End Function

    ' A file's trimmed text, or Nothing where the file is missing, unreadable or empty.
    Private Shared Function ReadFact(ByVal sFile As String) As String
        Try
            Dim s As String = File.ReadAllText(sFile).Trim
            Return If(s = "", Nothing, s)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class

Public Class ManagementObjectCollection
    Private ReadOnly oList As List(Of ManagementObject)

    Friend Sub New(ByVal list As List(Of ManagementObject))
        oList = list
    End Sub

    ''' <summary>
    ''' The real ManagementObjectCollection implements IEnumerable and has Count. This one only
    ''' exposes GetEnumerator, which For Each accepts by pattern, so LINQ calls and Count are not
    ''' available on it.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator
        Return oList.GetEnumerator
    End Function
End Class

Public Class ManagementObject
    Public ReadOnly Properties As New PropertyDataCollection

    ''' <summary>
    ''' The real ManagementObject has public constructors that take a WMI path. Here only
    ''' GetInstances creates objects, and each starts with a single property.
    ''' </summary>
    Friend Sub New(ByVal sName As String, ByVal oValue As Object)
        Properties.Values(sName) = New PropertyData With {.Value = oValue}
    End Sub
End Class

Public Class PropertyDataCollection
    Friend ReadOnly Values As New Dictionary(Of String, PropertyData)

    ''' <summary>
    ''' A property name that was never set throws KeyNotFoundException from the dictionary here,
    ''' whereas System.Management throws ManagementException for an unknown property.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal propertyName As String) As PropertyData
        Get
            Return Values(propertyName)
        End Get
    End Property
End Class

Public Class PropertyData
    Public Property Value As Object
End Class
