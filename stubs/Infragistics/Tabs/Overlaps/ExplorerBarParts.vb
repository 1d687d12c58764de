' Stand-in part of the control vendor's Margins (Infragistics.Win) that the Tabs family calls and the explorer bar's
' stand-ins (stubs/Infragistics/ExplorerBar/CoreParts.vb) hold as well, in the same form: App.vbproj leaves this file
' out when the ExplorerBar family is built. Written from the callers in Infragistics (UltraTabControlBase).

Namespace Infragistics.Win

    Partial Public Class Margins

        Private _forceSerialization As Boolean

        ''' <summary>Serialize the margins even when they hold their defaults (an inherited, read-only control).</summary>
        Friend Property ForceSerialization() As Boolean
            Get
                Return Me._forceSerialization
            End Get
            Set(ByVal value As Boolean)
                Me._forceSerialization = value
            End Set
        End Property
    End Class

End Namespace
