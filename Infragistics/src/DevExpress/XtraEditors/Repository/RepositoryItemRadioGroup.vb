' Holds the settings of a radio group editor: its item collection, glyph alignment, column count
' and SelectedIndexChanged handlers. Any change to the items, the alignment or the columns ends in
' OnPropertiesChanged; for the items this happens through the CollectionChanged subscription made
' in the constructor. Assign copies these settings from another RepositoryItemRadioGroup inside a
' BeginUpdate/EndUpdate pair. SelectedIndexChanged handlers live in the base Events list under one
' shared key.
Imports System
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing.Design

Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Drawing

Namespace DevExpress.XtraEditors.Repository
    Public Class RepositoryItemRadioGroup
        Inherits RepositoryItem
        Public Sub New()
            ' The field initializer for _items has already run when this line executes, so the
            ' collection exists to subscribe to.
            AddHandler _items.CollectionChanged, AddressOf OnItems_CollectionChanged
        End Sub

        Public Overrides Sub Assign(ByVal item As RepositoryItem)
            Dim source As RepositoryItemRadioGroup = TryCast(item, RepositoryItemRadioGroup)
            BeginUpdate()
            Try
                MyBase.Assign(item)
                ' A source of another repository type copies only the base settings.
                If source Is Nothing Then
                    Return
                End If
                _glyphAlignment = source.GlyphAlignment
                ' The backing fields are written directly, skipping the setters and their
                ' OnPropertiesChanged calls.
                _columns = source.Columns
                Items.Assign(source.Items)
            Finally
                EndUpdate()
            End Try
            ' The source's handler delegate is added to this item's list, so handlers attached to
            ' the source also fire here. This runs after the Finally block, outside the update
            ' batch.
            Events.AddHandler(selectedIndexChangedKey, source.Events(selectedIndexChangedKey))
        End Sub
        Protected Overridable Function CreateItemCollection() As RadioGroupItemCollection
            Return New RadioGroupItemCollection()
        End Function
        Protected Overridable Sub OnItems_CollectionChanged(ByVal sender As Object, ByVal e As System.ComponentModel.CollectionChangeEventArgs)
            OnPropertiesChanged()
        End Sub
        ''' <summary>
        ''' Returns the item itself, so a call chain that includes '.Properties' still resolves. It
        ''' is hidden from the designer and editor browsing and marked obsolete.
        ''' </summary>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), ObsoleteAttribute("You should remove the 'Properties.' string from the call!"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overloads ReadOnly Property Properties() As RepositoryItemRadioGroup
            Get
                Return Me
            End Get
        End Property

        <Browsable(False)> _
        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "RadioGroup"
            End Get
        End Property

        ''' <summary>
        ''' Always False; this shadows the base property and is hidden from the designer.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Shadows ReadOnly Property AutoHeight() As Boolean
            Get
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Content serialization makes the designer write the items into this read-only collection
        ''' instead of assigning a new one.
        ''' </summary>
        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), Editor("System.Windows.Forms.Design.CollectionEditor, System.Design", GetType(System.Drawing.Design.UITypeEditor))> _
        Public ReadOnly Property Items() As RadioGroupItemCollection
            Get
                Return _items
            End Get
        End Property
        ''' <summary>
        ''' Created through the overridable factory during field initialization, so an override runs
        ''' before any subclass constructor body.
        ''' </summary>
        Private _items As RadioGroupItemCollection = CreateItemCollection()
        <DefaultValue(DevExpress.Utils.HorzAlignment.Near)> _
        Public Property GlyphAlignment() As HorzAlignment
            Get
                Return _glyphAlignment
            End Get
            Set(ByVal value As HorzAlignment)
                If GlyphAlignment = value Then
                    Return
                End If
                _glyphAlignment = value
                OnPropertiesChanged()
            End Set
        End Property
        Private _glyphAlignment As HorzAlignment = HorzAlignment.Near

        <DefaultValue(0)> _
        Public Property Columns() As Integer
            Get
                Return _columns
            End Get
            Set(ByVal value As Integer)
                ' Negative values are clamped, so -3 is stored as 0, and an unchanged value raises
                ' no notification.
                If value < 0 Then
                    value = 0
                End If
                If Columns = value Then
                    Return
                End If
                _columns = value
                OnPropertiesChanged()
            End Set
        End Property
        Private _columns As Integer = 0


        ''' <summary>
        ''' A single key object serves all instances; each instance keeps its own handlers under it
        ''' in its Events list.
        ''' </summary>
        Private Shared ReadOnly selectedIndexChangedKey As New Object()
        <Category("Events")> _
        Public Custom Event SelectedIndexChanged As EventHandler
            AddHandler(ByVal value As EventHandler)
                MyBase.Events.AddHandler(selectedIndexChangedKey, value)
            End AddHandler
            RemoveHandler(ByVal value As EventHandler)
                MyBase.Events.RemoveHandler(selectedIndexChangedKey, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
                Dim handler As EventHandler = CType(MyBase.Events(selectedIndexChangedKey), EventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Handlers receive GetEventSender() as the sender, not necessarily this repository item.
        ''' </summary>
        Protected Friend Overridable Sub RaiseSelectedIndexChanged()
            Dim handler As EventHandler = CType(Events(selectedIndexChangedKey), EventHandler)
            If handler IsNot Nothing Then handler(GetEventSender(), EventArgs.Empty)
        End Sub
    End Class
End Namespace
