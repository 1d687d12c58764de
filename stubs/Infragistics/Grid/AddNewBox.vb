' Stand-in for the control vendor's grid class AddNewBox (Infragistics.Win.UltraWinGrid), which is not in the code base.
' Written from the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Class AddNewBox
        Inherits SpecialBoxBase

        Friend Const ADDNEWBTN_BAND_HEIGHT_OFFSET As Integer = 4
        Friend Const ADDNEWBTN_BAND_HEIGHT_OFFSET_COMPACT As Integer = 2
        Friend Const ADDNEWBTN_MIN_SPACING_VERT As Integer = 2

        Private _style As AddNewBoxStyle = AddNewBoxStyle.Standard
        Private _buttonStyle As UIElementButtonStyle = UIElementButtonStyle.Default

        Public Sub New(ByVal layout As UltraGridLayout)
            MyBase.New(layout)
        End Sub

        Public Property Style() As AddNewBoxStyle
            Get
                Return Me._style
            End Get
            Set(ByVal value As AddNewBoxStyle)
                Me._style = value
                Me.NotifyPropChange(PropertyIds.Style)
            End Set
        End Property

        Public Property ButtonStyle() As UIElementButtonStyle
            Get
                Return Me._buttonStyle
            End Get
            Set(ByVal value As UIElementButtonStyle)
                Me._buttonStyle = value
            End Set
        End Property

        Friend ReadOnly Property ButtonStyleResolved() As UIElementButtonStyle
            Get
                Return If(Me._buttonStyle = UIElementButtonStyle.Default, UIElementButtonStyle.Button3D, Me._buttonStyle)
            End Get
        End Property

        ''' <summary>The height of the add-new buttons: a line of the default font with room for the border.</summary>
        Friend ReadOnly Property ButtonHeight() As Integer
            Get
                Return Control.DefaultFont.Height + 6
            End Get
        End Property

        Friend Overrides ReadOnly Property DefaultPrompt() As String
            Get
                Return Nothing
            End Get
        End Property

    End Class

End Namespace
