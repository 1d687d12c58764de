' Pairs one key with a tree action and with disallowed and required sets of UltraTreeState and
' SpecialKeys. KeyActionMappingBase receives every value, and this type re-exposes the action and
' states with tree enum types, checking ActionCode when it is assigned.
#If True Then

#Region "Imports Statements"

Imports System

#End Region

Namespace Infragistics.Win.UltraWinTree

    Public Class TreeKeyActionMapping
        Inherits KeyActionMappingBase

#Region "Constructors"

        ''' <summary>
        ''' Nothing here checks actionCode; in this class the IsDefined test sits only in the
        ''' ActionCode setter below.
        ''' </summary>
        Public Sub New(ByVal keyCode As System.Windows.Forms.Keys, ByVal actionCode As UltraTreeAction, ByVal stateDisallowed As UltraTreeState, ByVal stateRequired As UltraTreeState, ByVal specialKeysDisallowed As SpecialKeys, ByVal specialKeysRequired As SpecialKeys)

            MyBase.New(keyCode, actionCode, stateDisallowed, stateRequired, specialKeysDisallowed, specialKeysRequired)

        End Sub 'New

#End Region 'Constructors

#Region "Properties/Indexers/Events"

#Region "ActionCode Property"

        Public Overloads Property ActionCode() As UltraTreeAction
            Get
                Return CType(MyBase.ActionCode, UltraTreeAction)
            End Get
            Set(ByVal value As UltraTreeAction)
                ' An integer cast to UltraTreeAction that matches no named member throws here,
                ' before the base value changes.
                If Not System.Enum.IsDefined(GetType(UltraTreeAction), value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_13"))
                End If
                MyBase.ActionCode = value
            End Set
        End Property

#End Region 'ActionCode Property

#Region "StateDisallowed Property"

        Public Overloads Property StateDisallowed() As UltraTreeState
            Get
                Return CType(MyBase.StateDisallowed, UltraTreeState)
            End Get
            Set(ByVal value As UltraTreeState)
                ' No check here: state masks can be Or-combinations such as InEdit Or
                ' NodeExpandable, and they pass through unchanged.
                MyBase.StateDisallowed = value
            End Set
        End Property

#End Region 'StateDisallowed Property

#Region "StateRequired Property"

        Public Overloads Property StateRequired() As UltraTreeState
            Get
                Return CType(MyBase.StateRequired, UltraTreeState)
            End Get
            Set(ByVal value As UltraTreeState)
                MyBase.StateRequired = value
            End Set
        End Property

#End Region 'StateRequired Property

#End Region 'Properties/Indexers/Events

    End Class

End Namespace

#End If
