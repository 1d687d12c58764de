' Stand-in for the control vendor's UltraPropertyPageBase (Infragistics.Shared), which is not in the code base: the
' base of a designer's property page control. Written from the callers in Infragistics: the page is given the object it edits,
' then applies or cancels its changes.

Namespace Infragistics.Shared

    Public Class UltraPropertyPageBase
        Inherits System.Windows.Forms.UserControl

        Private _baseObject As Object

        ''' <summary>The object the page edits.</summary>
        Public ReadOnly Property BaseObject() As Object
            Get
                Return Me._baseObject
            End Get
        End Property

        Public Overridable Sub InitializeControl(ByVal baseObject As Object)
            Me._baseObject = baseObject
        End Sub

        ''' <summary>True while the page holds changes not yet applied.</summary>
        Public Property IsDirty() As Boolean

        ''' <summary>Marks the page's changes as applied.</summary>
        Protected Sub Clean()
            Me.IsDirty = False
        End Sub

        Public Overridable Sub ApplyChanges()
        End Sub

        Public Overridable Sub CancelChanges()
        End Sub
    End Class

End Namespace
