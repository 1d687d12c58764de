' Immutable set of values used to update an editor's view info: a read-only flag, bounds, a style,
' the edit value, look-and-feel, and error text. The constructors fix every value once, and the
' properties only read them back.
Imports System.Drawing
Imports DevExpress.LookAndFeel

Namespace DevExpress.XtraEditors.Container
    Public Class UpdateEditorInfoArgs
        ''' <summary>
        ''' Convenience overload that passes an empty string as the error text, so ErrorText is
        ''' never Nothing through this path.
        ''' </summary>
        Public Sub New(ByVal makeReadOnly As Boolean, ByVal bounds As Rectangle, ByVal style As DevExpress.Utils.ViewStyle, ByVal editValue As Object, ByVal lookAndFeel As UserLookAndFeel)
            Me.New(makeReadOnly, bounds, style, editValue, lookAndFeel, "")
        End Sub
        ''' <summary>
        ''' Stores the references as given; the style, value and look-and-feel objects stay shared
        ''' with the caller.
        ''' </summary>
        Public Sub New(ByVal makeReadOnly As Boolean, ByVal bounds As Rectangle, ByVal style As DevExpress.Utils.ViewStyle, ByVal editValue As Object, ByVal lookAndFeel As UserLookAndFeel, ByVal errorText As String)
            Me.makeReadOnly_Renamed = makeReadOnly
            Me.lookAndFeel_Renamed = lookAndFeel
            Me.bounds_Renamed = bounds
            Me.style_Renamed = style
            Me.editValue_Renamed = editValue
            Me.errorText_Renamed = errorText
        End Sub
        ''' <summary>
        ''' The backing fields are assigned only in the constructor, and no member changes them
        ''' afterwards.
        ''' </summary>
        Private errorText_Renamed As String
        Private makeReadOnly_Renamed As Boolean
        Private lookAndFeel_Renamed As UserLookAndFeel
        Private bounds_Renamed As Rectangle
        Private style_Renamed As DevExpress.Utils.ViewStyle
        Private editValue_Renamed As Object
        Public ReadOnly Property ErrorText() As String
            Get
                Return errorText_Renamed
            End Get
        End Property

        ''' <summary>
        ''' When True, the editor is to be shown read-only for this update, whatever its own
        ''' setting.
        ''' </summary>
        Public ReadOnly Property MakeReadOnly() As Boolean
            Get
                Return makeReadOnly_Renamed
            End Get
        End Property

        Public ReadOnly Property LookAndFeel() As UserLookAndFeel
            Get
                Return lookAndFeel_Renamed
            End Get
        End Property

        ''' <summary>
        ''' Rectangle is a value type, so this returns a copy, and changing it leaves the stored
        ''' bounds untouched.
        ''' </summary>
        Public ReadOnly Property Bounds() As Rectangle
            Get
                Return bounds_Renamed
            End Get
        End Property

        Public ReadOnly Property Style() As DevExpress.Utils.ViewStyle
            Get
                Return style_Renamed
            End Get
        End Property

        Public ReadOnly Property EditValue() As Object
            Get
                Return editValue_Renamed
            End Get
        End Property
    End Class
End Namespace
