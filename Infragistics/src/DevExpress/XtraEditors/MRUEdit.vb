' A combo box editor that records each value the user commits. On validation a non-empty value is
' handed to the item collection's Add, which puts it at the top of the list under the collection's
' MRU rules. Typing that matches an item opens the drop-down, and AddingMRUItem subscriptions are
' forwarded to the repository item, whose collection raises the event.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo

Namespace DevExpress.XtraEditors
	Public Class MRUEdit
		Inherits ComboBoxEdit

        ''' <summary>
        ''' Initializes a new instance of the MRUEdit class.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Gets the class name of the current editor.
        ''' </summary>
        <Description("Gets the class name of the current editor.")> _
        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "MRUEdit"
            End Get
        End Property
        ''' <summary>
        ''' Gets an object containing settings specific to the MRU editor.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
         Description("Gets an object containing settings specific to the MRU editor."), _
         Category("Properties") _
        > Public Shadows ReadOnly Property Properties() As RepositoryItemMRUEdit
            Get
                ' TryCast yields Nothing if the base settings object is not a
                ' RepositoryItemMRUEdit.
                Return TryCast(MyBase.Properties, RepositoryItemMRUEdit)
            End Get
        End Property

        Protected Overrides Sub OnValidating(ByVal e As CancelEventArgs)
            MyBase.OnValidating(e)
            ' Nothing is recorded when validation was cancelled, or when the value is Nothing,
            ' DBNull or an empty string, so blanks never enter the list.
            If e.Cancel OrElse EditValue Is Nothing OrElse EditValue Is DBNull.Value _
               OrElse EditValue.Equals(String.Empty) Then Return
            ' The result of Add is ignored, so a duplicate or a cancelled item is silently left
            ' out.
            Properties.Items.Add(EditValue)
        End Sub
        Protected Overrides Sub DoImmediatePopup(ByVal itemIndex As Integer, ByVal key As Char)
            ' An index of -1 means no item matched, and nothing happens; an already open popup is
            ' left as it is.
            If itemIndex <> -1 AndAlso (Not IsPopupOpen) Then
                ShowPopup()
            End If
        End Sub

        ''' <summary>
        ''' Occurs before a new item is added to the MRU editor.
        ''' </summary>
        <Description("Occurs before a new item is added to the MRU editor."), _
         Category("Events")> _
        Public Custom Event AddingMRUItem As AddingMRUItemEventHandler
            AddHandler(ByVal value As AddingMRUItemEventHandler)
                ' Handlers are stored on the repository item, so they are attached where the item
                ' collection raises the event.
                AddHandler Properties.AddingMRUItem, value
            End AddHandler
            RemoveHandler(ByVal value As AddingMRUItemEventHandler)
                RemoveHandler Properties.AddingMRUItem, value
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As AddingMRUItemEventArgs)
            End RaiseEvent
        End Event
    End Class
End Namespace
