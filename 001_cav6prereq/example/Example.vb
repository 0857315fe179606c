''' <summary>
''' Calls the library's settings functions on a key of its own and prints each result.
''' </summary>
Module Example

    Sub Main()
        Console.WriteLine("set on a missing key: " & cav6_prereq.CaRegSetValue("example", "colour", "blue"))
        Console.WriteLine("read of a missing value: " & cav6_prereq.CaRegGetValue("example", "colour", "none"))
        Console.WriteLine("set: " & cav6_prereq.CaRegSetValue("example", "colour", "blue"))
        Console.WriteLine("read: " & cav6_prereq.CaRegGetValue("example", "colour", "none"))
        Console.WriteLine("delete: " & cav6_prereq.CaRegDeleteKey("", "example"))
        Console.WriteLine("delete again: " & cav6_prereq.CaRegDeleteKey("", "example"))
        ' The firewall manager is a COM object of Windows.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
            Console.WriteLine("firewall enabled: " & cav6_prereq.WindowsFirewallEnabled())
        End If
    End Sub

End Module
