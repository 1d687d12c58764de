' Stand-in for the control vendor's UltraExplorerBarKeyActionMapping (Infragistics.Win.UltraWinExplorerBar), which is
' not in the code base. Written from the callers in UltraWinExplorerBar: a key mapped to an explorer bar action in
' the states it requires and disallows, on the suite's KeyActionMappingBase.
Namespace Infragistics.Win.UltraWinExplorerBar

    Public Class UltraExplorerBarKeyActionMapping
        Inherits KeyActionMappingBase

        Public Sub New(ByVal keyCode As Keys, ByVal actionCode As UltraExplorerBarAction, ByVal stateDisallowed As UltraExplorerBarStates, ByVal stateRequired As UltraExplorerBarStates, ByVal specialKeysDisallowed As SpecialKeys, ByVal specialKeysRequired As SpecialKeys)
            MyBase.New(keyCode, actionCode, CLng(stateDisallowed), CLng(stateRequired), specialKeysDisallowed, specialKeysRequired)
        End Sub

        Public Shadows Property ActionCode() As UltraExplorerBarAction
            Get
                Return CType(MyBase.ActionCode, UltraExplorerBarAction)
            End Get
            Set(ByVal value As UltraExplorerBarAction)
                MyBase.ActionCode = value
            End Set
        End Property

        Public Shadows Property StateDisallowed() As UltraExplorerBarStates
            Get
                Return CType(MyBase.StateDisallowed, UltraExplorerBarStates)
            End Get
            Set(ByVal value As UltraExplorerBarStates)
                MyBase.StateDisallowed = CLng(value)
            End Set
        End Property

        Public Shadows Property StateRequired() As UltraExplorerBarStates
            Get
                Return CType(MyBase.StateRequired, UltraExplorerBarStates)
            End Get
            Set(ByVal value As UltraExplorerBarStates)
                MyBase.StateRequired = CLng(value)
            End Set
        End Property
    End Class

End Namespace
