' RadioGroupItem pairs an arbitrary value with a display description for one radio choice. Both
' setters ignore a write that leaves the item unchanged and otherwise raise Changed through
' ItemChanged. Clone builds a new item that shares the same value object and description string.
Option Strict On

Imports System
Imports System.Drawing.Design
Imports System.ComponentModel

Namespace DevExpress.XtraEditors.Controls

    <TypeConverter("DevExpress.XtraEditors.Design.RadioGroupItemTypeConverter, DevExpress.XtraEditors.Design")> _
    Public Class RadioGroupItem
        Implements ICloneable

        Public Sub New()
            Me.New(Nothing, String.Empty)
        End Sub
        Public Sub New(ByVal value As Object, <LocalizableAttribute(True)> ByVal description As String)
            _value = value
            ' A Nothing description becomes an empty string, so Description and ToString never see
            ' Nothing.
            _description = If(description Is Nothing, String.Empty, description)
        End Sub

        Public Event Changed As EventHandler

        Private _value As Object
        Private _description As String
        <Editor("DevExpress.Utils.Editors.UIObjectEditor, DevExpress.Utils", GetType(UITypeEditor))> _
        Public Overridable Property Value() As Object
            Get
                Return _value
            End Get
            Set(ByVal value As Object)
                ' This uses Is, so it checks for the same reference: two separate boxings of the
                ' integer 5 are different objects, and assigning one over the other still raises
                ' Changed.
                If Me.Value Is value Then
                    Return
                End If
                _value = value
                Me.ItemChanged()
            End Set
        End Property
        <LocalizableAttribute(True)> _
        Public Overridable Property Description() As String
            Get
                Return _description
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then
                    value = String.Empty
                End If
                ' Nothing has already been turned into an empty string, so setting Nothing over an
                ' empty description returns here without raising Changed.
                If Description = value Then
                    Return
                End If
                _description = value
                ItemChanged()
            End Set
        End Property

        Public Overridable Function Clone() As Object Implements ICloneable.Clone
            Return New RadioGroupItem(Value, Description)
        End Function
        Protected Overridable Sub ItemChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Public Overrides Function ToString() As String
            ' With an empty description the base ToString is used, which gives the type name.
            If Description <> String.Empty Then
                Return Description
            End If
            Return MyBase.ToString()
        End Function
    End Class
End Namespace
