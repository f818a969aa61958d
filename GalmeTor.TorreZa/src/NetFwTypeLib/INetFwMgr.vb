' Declares the COM firewall manager as a dual interface. WindowsFirewallAttivo starts here, then
' reads LocalPolicy, CurrentProfile and FirewallEnabled in turn.
Imports System.Runtime.InteropServices

' http://www.microsoft.com/en-us/download/details.aspx?id=6466

Namespace NetFwTypeLib
    <ComImport(), Guid("F7898AF5-CAC4-4632-A2EC-DA06E5111AF2"), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface INetFwMgr
        <DispId(1)> _
        ReadOnly Property LocalPolicy As <MarshalAs(UnmanagedType.Interface)> INetFwPolicy
    End Interface
End Namespace
