''' <summary>
''' Reports whether the firewall is on for the current profile: GetFwMgr creates a new firewall
''' manager COM object from a fixed class ID, GetProfile reads that manager's local policy's current
''' profile, and WindowsFirewallEnabled returns that profile's FirewallEnabled flag.
''' </summary>
Public Module cav6_WindowsFirewall

    Private Function GetFwMgr() As NetFwTypeLib.INetFwMgr
        Return DirectCast(Activator.CreateInstance(Type.GetTypeFromCLSID(New Guid("{304CE942-6E39-40D8-943A-B913C40C9CD4}"))), NetFwTypeLib.INetFwMgr)
    End Function

    Private Function GetProfile() As NetFwTypeLib.INetFwProfile
        Dim FwMgr As NetFwTypeLib.INetFwMgr

        FwMgr = GetFwMgr()
        Return FwMgr.LocalPolicy.CurrentProfile
    End Function

    Function WindowsFirewallEnabled() As Boolean
        Dim Profile As NetFwTypeLib.INetFwProfile
        Profile = GetProfile()
        Return Profile.FirewallEnabled
    End Function

End Module
