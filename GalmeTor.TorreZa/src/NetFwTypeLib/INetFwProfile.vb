' Declares the COM firewall profile, bound through IDispatch only, so its FirewallEnabled property
' is reached by DispId 2.
Imports System.Runtime.InteropServices

' http://www.microsoft.com/en-us/download/details.aspx?id=6466

Namespace NetFwTypeLib
    <ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("174A0DDA-E9F9-449D-993B-21AB667CA456")> _
    Public Interface INetFwProfile
        <DispId(2)> _
        Property FirewallEnabled As Boolean
    End Interface
End Namespace
