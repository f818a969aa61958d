' Declares the COM firewall policy returned by INetFwMgr.LocalPolicy. Its CurrentProfile property
' supplies the profile that WindowsFirewallAttivo checks.
Imports System.Runtime.InteropServices

' http://www.microsoft.com/en-us/download/details.aspx?id=6466

Namespace NetFwTypeLib
    <ComImport(), Guid("D46D2478-9AC9-4008-9DC7-5563CE5536CC"), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface INetFwPolicy
        <DispId(1)> _
        ReadOnly Property CurrentProfile As <MarshalAs(UnmanagedType.Interface)> INetFwProfile
    End Interface
End Namespace
