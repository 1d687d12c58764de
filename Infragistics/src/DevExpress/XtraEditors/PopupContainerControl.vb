' A hidden, non-selectable panel that holds child controls used as the drop-down of a popup
' container editor. It tracks an owning repository item and an owning editor, and OwnerEdit
' reports the editor only while an owning item is set. The public TabStop and Visible setters
' ignore their argument and force False, so only the friend SetVisible can show the panel. Dock is
' hidden from the designer but passes its value through.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors
	''' <summary>
	''' Represents the base control for the PopupContainerEdit control. Serves as a container for child controls.
	''' </summary>
	<ToolboxItem(True)> _
	Public Class PopupContainerControl
        Inherits Panel
        ''' <summary>
        ''' Initializes a new instance of the PopupContainerControl class.
        ''' </summary>
        Public Sub New()
            ' Keeps focus from landing on the panel itself.
            MyBase.SetStyle(ControlStyles.Selectable, False)
            MyBase.BorderStyle = BorderStyle.None
            ' The panel starts hidden and becomes visible only through SetVisible.
            MyBase.Visible = False
            TabStop = False
            Me.fOwnerItem = Nothing
            Me.fOwnerEdit = Nothing
        End Sub


#Region "Owner"
        Private fOwnerItem As RepositoryItemPopupContainerEdit
        Private fOwnerEdit As PopupContainerEdit
        Protected Friend Overridable Property OwnerItem() As RepositoryItemPopupContainerEdit
            Get
                Return fOwnerItem
            End Get
            Set(ByVal value As RepositoryItemPopupContainerEdit)
                ' Assigning the same item returns early, which keeps the current item's link
                ' intact.
                If OwnerItem Is value Then
                    Return
                End If
                Dim oldItem As RepositoryItemPopupContainerEdit = OwnerItem
                ' The field is cleared before the old item's PopupControl is reset, so if that
                ' reset sets this property back to Nothing, the equality check returns at once
                ' instead of repeating the work.
                fOwnerItem = Nothing
                If oldItem IsNot Nothing Then
                    oldItem.PopupControl = Nothing
                End If
                fOwnerItem = value
            End Set
        End Property
        ''' <summary>
        ''' Gets the repository item whose settings are adopted by the currently processed by the PopupContainerControl. 
        ''' </summary>
        <Browsable(False)> _
        Public Overridable ReadOnly Property PopupContainerProperties() As RepositoryItemPopupContainerEdit
            Get
                Return OwnerItem
            End Get
        End Property
        ''' <summary>
        ''' Gets the PopupContainerEdit whose drop-down container is the current PopupContainerControl.
        ''' </summary>
        <Browsable(False)> _
        Public Overridable ReadOnly Property OwnerEdit() As PopupContainerEdit
            Get
                ' While no owning item is set this returns Nothing, even if SetOwnerEdit stored an
                ' editor.
                If OwnerItem Is Nothing Then
                    Return Nothing
                End If
                Return fOwnerEdit
            End Get
        End Property

        Protected Friend Overridable Sub SetOwnerEdit(ByVal newOwnerEdit As PopupContainerEdit)
            Me.fOwnerEdit = newOwnerEdit
        End Sub
#End Region ' Owner
#Region "Hidden Properties"
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public Shadows Property TabStop() As Boolean
            Get
                Return MyBase.TabStop
            End Get
            Set(ByVal value As Boolean)
                ' The value is ignored, so the panel never becomes a tab stop.
                MyBase.TabStop = False
            End Set
        End Property
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Shadows Property Visible() As Boolean
            Get
                Return MyBase.Visible
            End Get
            Set(ByVal value As Boolean)
                ' The value is ignored, so visibility can only be changed through SetVisible.
                MyBase.Visible = False
            End Set
        End Property
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
         Localizable(False)> _
        Public Overrides Property Dock() As DockStyle
            Get
                ' Reads return the value applied to the base panel.
                Return MyBase.Dock
            End Get
            Set(ByVal value As DockStyle)
                ' Unlike TabStop and Visible, Dock passes the given value through.
                MyBase.Dock = value
            End Set
        End Property
        ''' <summary>
        ''' This is the only member of the class that can make the panel visible.
        ''' </summary>
        Protected Friend Overridable Sub SetVisible(ByVal newVisible As Boolean)
            MyBase.Visible = newVisible
        End Sub
#End Region
    End Class

End Namespace
