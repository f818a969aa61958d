Imports NetFwTypeLib
Namespace GalmeTor.TorreZa
Public Class FirewallWrapper

    Private Const CLSID_FIREWALL_MANAGER As String = "{304CE942-6E39-40D8-943A-B913C40C9CD4}"

    ''' <summary>
    ''' Creates the firewall manager COM object by ProgID. TryCast yields Nothing if the object
    ''' lacks INetFwMgr, so callers must check the result.
    ''' </summary>
    Public Shared Function GetFirewallManager() As NetFwTypeLib.INetFwMgr
        Return TryCast(CreateObject("HNetCfg.FwMgr"), NetFwTypeLib.INetFwMgr)
    End Function
End Class
End Namespace
