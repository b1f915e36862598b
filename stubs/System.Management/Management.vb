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
                        oList.Add(New ManagementObject("UniqueId", If(facts.ContainsKey("Serial"), facts("Serial"), Nothing)))
                    End If
                Next
            Case "Win32_BIOS"
                oList.Add(New ManagementObject("SerialNumber", ReadFact("/sys/class/dmi/id/product_serial")))
            Case "Win32_NetworkAdapterConfiguration"
                Dim nets As New SortedList(Of Integer, String)
                For Each sNet As String In Directory.GetDirectories("/sys/class/net")
                    If Path.GetFileName(sNet) <> "lo" Then nets.Add(CInt(ReadFact(sNet & "/ifindex")), sNet)
                Next
                For Each sNet As String In nets.Values
                    Dim sMac As String = ReadFact(sNet & "/address")
                    oList.Add(New ManagementObject("MACAddress", If(sMac Is Nothing, Nothing, sMac.ToUpperInvariant)))
                Next
        End Select
        Return New ManagementObjectCollection(oList)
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

    Public Function GetEnumerator() As IEnumerator
        Return oList.GetEnumerator
    End Function
End Class

Public Class ManagementObject
    Public ReadOnly Properties As New PropertyDataCollection

    Friend Sub New(ByVal sName As String, ByVal oValue As Object)
        Properties.Values(sName) = New PropertyData With {.Value = oValue}
    End Sub
End Class

Public Class PropertyDataCollection
    Friend ReadOnly Values As New Dictionary(Of String, PropertyData)

    Default Public ReadOnly Property Item(ByVal propertyName As String) As PropertyData
        Get
            Return Values(propertyName)
        End Get
    End Property
End Class

Public Class PropertyData
    Public Property Value As Object
End Class
