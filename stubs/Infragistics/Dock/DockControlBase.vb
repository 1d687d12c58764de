' Stand-in for the control vendor's DockControlBase (Infragistics.Win.UltraWinDock), which is not in the code base:
' the base of the dock manager's controls (docking areas, dockable windows, unpinned tab areas, the autohide
' control). Written from the callers in UltraWinDock: an UltraControlBase owned by a component whose panes' changes
' reach OnSubObjectPropChanged.

Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinDock

    <ToolboxItem(False)> _
    Public MustInherit Class DockControlBase
        Inherits UltraControlBase

        Private _owner As Object

        Public Sub New()
            ' The element is laid out again on each resize.
            Me.SetStyle(ControlStyles.ResizeRedraw, True)
        End Sub

        ''' <summary>The component (the dock manager) that owns the control.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Owner() As Object
            Get
                Return Me._owner
            End Get
            Set(ByVal value As Object)
                If Me._owner Is value Then Return
                Me._owner = value
                Me.OnOwnerChanged()
            End Set
        End Property

        ''' <summary>The child control holding the focus; setting it focuses that control.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property ActiveControl() As Control
            Get
                For Each child As Control In Me.Controls
                    If child.ContainsFocus Then Return child
                Next
                Return Nothing
            End Get
            Set(ByVal value As Control)
                If value IsNot Nothing AndAlso Me.Contains(value) AndAlso value.CanFocus Then value.Focus()
            End Set
        End Property

        ''' <summary>
        ''' A pane's control that is being disposed hides its flyout. Mono still holds the disposed control in place
        ''' and raises its visibility change, which fails on the disposed control: that failure is let pass (the
        ''' control is hidden all the same).
        ''' </summary>
        Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
            If value OrElse Not DockControlBase.HasDisposedDescendant(Me) Then
                MyBase.SetVisibleCore(value)
                Return
            End If
            Try
                MyBase.SetVisibleCore(value)
            Catch ex As ObjectDisposedException
            End Try
        End Sub

        Private Shared Function HasDisposedDescendant(ByVal parent As Control) As Boolean
            For Each child As Control In parent.Controls
                If child.IsDisposed OrElse DockControlBase.HasDisposedDescendant(child) Then Return True
            Next
            Return False
        End Function

        Protected Overridable Sub OnOwnerChanged()
            Me.Invalidate()
        End Sub

        Private _subObjectPropChangeHandler As Infragistics.Shared.SubObjectPropChangeEventHandler

        ''' <summary>The handler hooked to the change notifications of the panes the control shows.</summary>
        Protected ReadOnly Property SubObjectPropChangeHandler() As Infragistics.Shared.SubObjectPropChangeEventHandler
            Get
                If Me._subObjectPropChangeHandler Is Nothing Then
                    Me._subObjectPropChangeHandler = New Infragistics.Shared.SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChangedInternal)
                End If
                Return Me._subObjectPropChangeHandler
            End Get
        End Property

        Private Sub OnSubObjectPropChangedInternal(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            If Me.IsDisposed OrElse Me.Disposing Then Return
            Me.OnSubObjectPropChanged(propChange)
        End Sub

        Protected Overridable Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            If Me.ControlUIElement IsNot Nothing Then Me.ControlUIElement.DirtyChildElements(True)
        End Sub
    End Class

End Namespace
