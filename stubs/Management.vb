' Stand-in for WMI (System.Management), a Windows service that is not to be had off Windows. It
' holds only what SetPrinterParameters calls. The Win32_Printer instances live in a plain text
' file whose path the environment variable WMI_PRINTERS_FILE names, one printer a line as
' Name|KeepPrintedJobs, for example "Office queue|False". Get reads them; Put writes one
' printer's properties back to its line.
Namespace Global.System.Management

    Public Class ManagementObjectSearcher
        Private ReadOnly className As String

        Public Sub New(ByVal queryString As String)
            ' "SELECT * FROM Win32_Printer": the class is the last word.
            className = queryString.Substring(queryString.LastIndexOf(" "c) + 1)
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim result As New ManagementObjectCollection
            Dim path As String = Environment.GetEnvironmentVariable("WMI_PRINTERS_FILE")
            If className.Equals("Win32_Printer", StringComparison.OrdinalIgnoreCase) AndAlso File.Exists(path) Then
                For Each line As String In File.ReadAllLines(path)
                    If line.Contains("|") Then result.Add(New ManagementObject(path, line))
                Next
            End If
            Return result
        End Function
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
    End Class

    Public Class ManagementObject
        Private ReadOnly path As String

        Public ReadOnly Property Properties As New PropertyDataCollection

        Friend Sub New(ByVal path As String, ByVal line As String)
            Me.path = path
            Properties.Add(New PropertyData("Name", PrinterName(line)))
            Properties.Add(New PropertyData("KeepPrintedJobs", Boolean.Parse(line.Substring(line.LastIndexOf("|"c) + 1))))
        End Sub

        Public Function GetPropertyValue(ByVal propertyName As String) As Object
            Return Properties(propertyName).Value
        End Function

        Public Sub Put()
            Dim name As String = CStr(GetPropertyValue("Name"))
            Dim lines As String() = File.ReadAllLines(path)
            For i As Integer = 0 To lines.Length - 1
                If PrinterName(lines(i)) = name Then
                    lines(i) = name & "|" & GetPropertyValue("KeepPrintedJobs")
                End If
            Next
            File.WriteAllLines(path, lines)
        End Sub

        Private Shared Function PrinterName(ByVal line As String) As String
            Return If(line.Contains("|"), line.Substring(0, line.LastIndexOf("|"c)), Nothing)
        End Function
    End Class

    Public Class PropertyDataCollection
        Inherits ObjectModel.KeyedCollection(Of String, PropertyData)

        Protected Overrides Function GetKeyForItem(ByVal item As PropertyData) As String
            Return item.Name
        End Function
    End Class

    Public Class PropertyData
        Public ReadOnly Property Name As String
        Public Property Value As Object

        Friend Sub New(ByVal name As String, ByVal value As Object)
            Me.Name = name
            Me.Value = value
        End Sub
    End Class

End Namespace
