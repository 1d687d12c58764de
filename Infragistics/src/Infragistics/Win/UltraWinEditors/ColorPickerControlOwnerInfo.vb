#Region "Imports statements"

Imports System
Imports System.Security
Imports System.Drawing
Imports System.Windows.Forms

#End Region

Namespace Infragistics.Win.UltraWinEditors

    ''' <summary>
    ''' An object that 'knows' how to interface with the various decorations of the main 
    ''' editor. This object is implemented as a base class that the specific 
    ''' control owners can derive from and use the services it exposes. 
    ''' </summary>
    Public Class ColorPickerControlOwnerInfo
        Inherits EditorWithTextDropDownControlOwnerBase

#Region "Private Var"
        ''' <summary>
        ''' Only updated when Edit Mode is active.
        ''' </summary>
        Private m_lastKnownGoodDisplayColor As Color = SystemColors.Control
#End Region 'Private Var

#Region "Infrastructure"

        Public Sub New(ByVal control As EditorWithTextDropDownControlBase)
            MyBase.New(control)
        End Sub

#End Region 'Infrastructure

#Region "Private Properties"


        Private Property LastKnownGoodDisplayColor() As Color
            Get
                Return Me.m_lastKnownGoodDisplayColor
            End Get
            Set(ByVal Value As Color)
                ' Writes outside edit mode are silently dropped, so the field keeps its earlier
                ' value, which is SystemColors.Control until the first edit.
                If Me.UltraColorPicker.ControlEditor.IsInEditMode Then
                    Me.m_lastKnownGoodDisplayColor = Value
                End If
            End Set
        End Property

        Private ReadOnly Property UltraColorPicker() As UltraColorPicker
            Get
                ' TryCast gives Nothing when the owned control is not an UltraColorPicker, and the
                ' members here use it unchecked, so this owner needs that control type.
                Return TryCast(Me.GetControl(Me), UltraColorPicker)
            End Get
        End Property

#End Region 'Private Properties

#Region "Methods"
        ''' <summary>
        ''' Reads the control's Color directly and ignores ownerContext.
        ''' </summary>
        Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
            Return Me.UltraColorPicker.Color
        End Function

        ''' <summary>
        ''' Always Color, whatever the ownerContext.
        ''' </summary>
        Public Overrides Function GetDataType(ByVal ownerContext As Object) As Type
            Return GetType(Color)
        End Function

#End Region 'Methods

    End Class
End Namespace
