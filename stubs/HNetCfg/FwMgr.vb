Imports System.Runtime.InteropServices
Imports NetFwTypeLib

Namespace HNetCfg
    ''' <summary>
    ''' STAND-IN for the Windows Firewall manager, COM class HNetCfg.FwMgr, which this host lacks.
    ''' It serves the project's NetFwTypeLib interfaces: the local policy's current profile, whose
    ''' FirewallEnabled comes from the setting HNETCFG_FIREWALL_ENABLED of the environment
    ''' ("false" turns the firewall off; on by default).
    ''' </summary>
    <ProgId("HNetCfg.FwMgr"), ComVisible(True)>
    Public Class FwMgr
        Implements INetFwMgr, INetFwPolicy, INetFwProfile

        Public ReadOnly Property LocalPolicy As INetFwPolicy Implements INetFwMgr.LocalPolicy
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property CurrentProfile As INetFwProfile Implements INetFwPolicy.CurrentProfile
            Get
                Return Me
            End Get
        End Property

        Public Property FirewallEnabled As Boolean Implements INetFwProfile.FirewallEnabled
            Get
                Return Not String.Equals(Environment.GetEnvironmentVariable("HNETCFG_FIREWALL_ENABLED"), "false", StringComparison.OrdinalIgnoreCase)
            End Get
            Set(value As Boolean)
                Environment.SetEnvironmentVariable("HNETCFG_FIREWALL_ENABLED", value.ToString())
            End Set
        End Property

    End Class
End Namespace
