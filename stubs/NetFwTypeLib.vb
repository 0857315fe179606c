' Stand-in for NetFwTypeLib, the Windows Firewall's COM type library, which is not to be had off
' Windows. It declares only what cav6_WindowsFirewall.vb calls; the firewall manager itself is a
' COM object of Windows, so nothing here implements these interfaces.
Namespace Global.NetFwTypeLib

    Public Interface INetFwMgr
        ReadOnly Property LocalPolicy As INetFwPolicy
    End Interface

    Public Interface INetFwPolicy
        ReadOnly Property CurrentProfile As INetFwProfile
    End Interface

    Public Interface INetFwProfile
        ReadOnly Property FirewallEnabled As Boolean
    End Interface

End Namespace
