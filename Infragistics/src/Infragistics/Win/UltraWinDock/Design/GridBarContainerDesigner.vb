' Supplies design-time behavior for the dock manager's container controls. When the designer's hit
' test lands on a UI element that a subclass marks active, the base class claims the mouse. It
' relays drag moves and a closing left-button up to the control through IReceiveMouseMessage, and
' subscribes to the shared keyboard hook so key downs reach the control's main element until the
' drag ends. A single right-button click selects the dock manager and opens the designer's
' selection context menu. Child controls are limited to DockableWindow, the grid is never drawn,
' and toolbox drops are refused unless a subclass allows them.
#Region "Imports"

Imports System
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinDock
Imports System.Drawing
Imports System.ComponentModel.Design
Imports Infragistics.Win.UltraWinTabs
Imports System.Windows.Forms.Design
Imports System.Drawing.Design
#End Region ' Imports

Namespace Infragistics.Win.UltraWinDock.Design

#Region "DockableControlDesignerBase Class"

    ' UltraWinDock Design Time improvements
    Public MustInherit Class DockableControlDesignerBase
        Inherits ParentControlDesigner

#Region "Constructors"

        Protected Sub New()
            ' Do Base class initialization.
            MyBase.New()
        End Sub 'New

#End Region ' Constructors

        ''' <summary>
        ''' Each subclass decides which UI element under the client point starts a drag handled by
        ''' the control; GetHitTest asks only once the point is over an element and the manager is
        ''' editable.
        ''' </summary>
        Protected MustOverride Function IsPointActive(ByVal element As UIElement, ByVal pt As Point) As Boolean

#Region "Member Variables"

        ''' <summary>
        ''' Set when GetHitTest hands a drag to the control; while it is set, OnMouseDragMove relays
        ''' moves to the control.
        ''' </summary>
        Private inDrag As Boolean = False
        ''' <summary>
        ''' Guards the subscription to the shared keyboard hook, so the handler is attached at most
        ''' once and removed only when attached.
        ''' </summary>
        Private hooksInstalled As Boolean = False

#End Region ' Member Variables

        ''' <summary>
        ''' The point arrives in screen coordinates and is converted to client coordinates for the
        ''' element hit test. Returning True makes the designer pass the mouse to the control
        ''' instead of starting a designer drag. Inherited controls, disposed controls and a
        ''' read-only inherited dock manager always fall through to the base result.
        ''' </summary>
        Protected Overrides Function GetHitTest(ByVal point As Point) As Boolean
            If Not Me.Inherited Then
                Dim uce As IUltraControlElement = TryCast(Me.Control, IUltraControlElement)

                If uce IsNot Nothing AndAlso Me.Control IsNot Nothing AndAlso Not Me.Control.IsDisposed AndAlso Not Me.Control.Disposing Then

                    Dim pt As Point = Me.Control.PointToClient(point)

                    Dim element As UIElement = uce.MainUIElement

                    If element IsNot Nothing Then
                        element = element.ElementFromPoint(pt)

                        If element IsNot Nothing AndAlso Not Me.IsDockManagerReadOnly AndAlso Me.IsPointActive(element, pt) Then
                            inDrag = True
                            Me.InstallHooks()
                            Return True
                        End If
                    End If
                End If
            End If

            Return MyBase.GetHitTest(point)
        End Function ' GetHitTest

        Protected ReadOnly Property IsInDrag() As Boolean
            Get
                Return inDrag
            End Get
        End Property

        ''' <summary>
        ''' The owning dock manager, or Nothing when the control is not a DockControlBase or its
        ''' owner is another type.
        ''' </summary>
        Friend ReadOnly Property DockManager() As UltraDockManager
            Get
                Dim ctrl As DockControlBase = TryCast(Me.Control, DockControlBase)

                If ctrl IsNot Nothing Then
                    Return TryCast(ctrl.Owner, UltraDockManager)
                End If

                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' True while the manager's drag manager has a pane drag under way or pending;
        ''' OnMouseDragEnd uses it to decide whether a cancel must also cancel that pane drag.
        ''' </summary>
        Private ReadOnly Property IsDraggingPane() As Boolean
            Get
                Dim manager As UltraDockManager = Me.DockManager

                Return manager IsNot Nothing AndAlso _
                    (manager.DragManager.IsDragging OrElse manager.DragManager.IsDragPending)

            End Get
        End Property

        ''' <summary>
        ''' A drag the designer starts itself is not one claimed by GetHitTest, so the flag is
        ''' cleared and moves are not relayed.
        ''' </summary>
        Protected Overrides Sub OnMouseDragBegin(ByVal x As Integer, ByVal y As Integer)
            inDrag = False
            MyBase.OnMouseDragBegin(x, y)
        End Sub

        ''' <summary>
        ''' The hook is removed first, so no key traffic reaches the control after the drag. A
        ''' cancelled drag with a pane drag active cancels that pane drag. Otherwise the control
        ''' gets a synthetic left-button up at the current cursor position, because the arguments
        ''' carry only the cancel flag.
        ''' </summary>
        Protected Overrides Sub OnMouseDragEnd(ByVal cancel As Boolean)
            inDrag = False

            Me.UninstallHooks()

            If cancel AndAlso Me.IsDraggingPane Then
                Me.DockManager.DragManager.CancelDrag()
            Else
                Dim rm As IReceiveMouseMessage = TryCast(Me.Control, IReceiveMouseMessage)

                If rm IsNot Nothing AndAlso Not Me.Control.IsDisposed Then
                    Dim pt As Point = Me.Control.PointToClient(System.Windows.Forms.Control.MousePosition)
                    Dim args As New MouseEventArgs(MouseButtons.Left, 1, pt.X, pt.Y, 0)
                    rm.MouseUp(args)
                End If
            End If

            MyBase.OnMouseDragEnd(cancel)
        End Sub

        ''' <summary>
        ''' Designer drag coordinates are screen based, so they are converted to client space and
        ''' wrapped with the currently pressed buttons and a click count of one.
        ''' </summary>
        Protected Overrides Sub OnMouseDragMove(ByVal x As Integer, ByVal y As Integer)
            If inDrag Then
                Dim rm As IReceiveMouseMessage = TryCast(Me.Control, IReceiveMouseMessage)

                If rm IsNot Nothing AndAlso Not Me.Control.IsDisposed Then
                    Dim pt As Point = Me.Control.PointToClient(New Point(x, y))
                    Dim args As New MouseEventArgs(System.Windows.Forms.Control.MouseButtons, 1, pt.X, pt.Y, 0)
                    rm.MouseMove(args)
                End If
            End If

            MyBase.OnMouseDragMove(x, y)
        End Sub

        ''' <summary>
        ''' Always allows forwarding; OnKeyHookMessage consults it before each relay.
        ''' </summary>
        Protected Function CanForwardKeyMessage(ByVal keyArgs As KeyEventArgs) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Relays hooked key downs to the control's main element, passing the control as the
        ''' source; nothing is relayed when there is no main element.
        ''' </summary>
        Private Sub OnKeyHookMessage(ByVal sender As Object, ByVal e As KeyHookEventArgs)
            Dim uce As IUltraControlElement = TryCast(Me.Control, IUltraControlElement)

            If uce IsNot Nothing AndAlso uce.MainUIElement IsNot Nothing AndAlso Me.CanForwardKeyMessage(e) Then
                uce.MainUIElement.ProcessKeyDown(Me.Control, e)
            End If
        End Sub ' OnKeyHookMessage

        ''' <summary>
        ''' The event is reached through the type name, so it is shared, and the subscription keeps
        ''' this designer reachable until UninstallHooks runs.
        ''' </summary>
        Private Sub InstallHooks()
            If Not Me.hooksInstalled Then
                Me.hooksInstalled = True
                AddHandler KeyboardHookManager.KeyHook, New KeyHookEventHandler(AddressOf Me.OnKeyHookMessage)
            End If
        End Sub

        ''' <summary>
        ''' A fresh delegate still removes the earlier subscription, because delegates compare equal
        ''' by target and method.
        ''' </summary>
        Private Sub UninstallHooks()
            If Me.hooksInstalled Then
                Me.hooksInstalled = False
                RemoveHandler KeyboardHookManager.KeyHook, New KeyHookEventHandler(AddressOf Me.OnKeyHookMessage)
            End If
        End Sub

        ''' <summary>
        ''' Hooks are removed whether or not disposing is True, since the shared event would
        ''' otherwise keep a reference to this designer.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Me.UninstallHooks()

            If disposing AndAlso Me.Control IsNot Nothing Then
                RemoveHandler Me.Control.MouseUp, AddressOf Me.OnMouseUp
            End If

            MyBase.Dispose(disposing)
        End Sub ' Dispose

        Public Overrides Function CanParent(ByVal control As Control) As Boolean
            ' Only DockableWindow objects can be appear in the layout Controls.
            '
            If TypeOf control Is DockableWindow Then
                Return True
            End If

            Return False
        End Function    ' CanParent

        ''' <summary>
        ''' Returning False turns off the designer's drag rectangle for this control.
        ''' </summary>
        Protected Overrides ReadOnly Property EnableDragRect() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Only a single right-button click is handled, and not while a pane drag is active or
        ''' pending or when no manager exists. The click point is turned into screen coordinates,
        ''' the dock manager replaces the current selection, and the selection context menu opens
        ''' there. A missing selection or menu service ends the handler without a menu.
        ''' </summary>
        Private Sub OnMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Right AndAlso e.Clicks = 1 Then
                ' Ignore any mouse up events if we are in a drag.
                '
                If Me.DockManager Is Nothing OrElse Me.DockManager.DragManager.IsDragging OrElse _
                    Me.DockManager.DragManager.IsDragPending Then

                    Return
                End If

                If Me.Control Is Nothing OrElse Me.Control.IsDisposed Then
                    Return
                End If

                Dim screenPoint As Point = Me.Control.PointToScreen(New Point(e.X, e.Y))


                Dim selectionService As ISelectionService = TryCast(Me.GetService(GetType(ISelectionService)), ISelectionService)

                If selectionService Is Nothing Then
                    Return
                End If

                selectionService.SetSelectedComponents(New Object() {Me.DockManager}, SelectionTypes.Replace)

                Dim service As IMenuCommandService = TryCast(Me.GetService(GetType(IMenuCommandService)), IMenuCommandService)

                If service Is Nothing Then
                    Return
                End If

                service.ShowContextMenu(MenuCommands.SelectionMenu, screenPoint.X, screenPoint.Y)
            End If
        End Sub

        ''' <summary>
        ''' The MouseUp subscription added here is removed in Dispose.
        ''' </summary>
        Public Overrides Sub Initialize(ByVal component As IComponent)
            MyBase.Initialize(component)

            If Me.Control IsNot Nothing Then
                AddHandler Me.Control.MouseUp, AddressOf Me.OnMouseUp
            End If

            Me.DrawGrid = False

        End Sub ' Initialize

        Protected Overrides Sub OnDragOver(ByVal de As System.Windows.Forms.DragEventArgs)
            ' Do nothing here, used to show a funky interface, however, we dont need it..
            de.Effect = DragDropEffects.None
        End Sub

        Protected Overrides Sub OnMouseHover()
            ' Don't do anything on mouse hover becuase we do not need to 
            ' forward the mouse messages to the tool window.
            '
        End Sub

        ' Don't draw the grid for this container
        '
        Protected Overrides Property DrawGrid() As Boolean
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)
                MyBase.DrawGrid = value
            End Set
        End Property    ' DrawGrid

        ''' <summary>
        ''' Overridable switch read by CreateToolCore; a derived designer returns True to accept
        ''' toolbox items.
        ''' </summary>
        Protected Overridable ReadOnly Property AllowCreateTool() As Boolean
            Get
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Rejects toolbox drops with NotSupportedException unless AllowCreateTool is True.
        ''' </summary>
        Protected Overrides Function CreateToolCore(ByVal tool As ToolboxItem, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal hasLocation As Boolean, ByVal hasSize As Boolean) As IComponent()

            If Not Me.AllowCreateTool Then
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_71"))
            End If

            Return MyBase.CreateToolCore(tool, x, y, width, height, hasLocation, hasSize)
        End Function
        Friend ReadOnly Property IsInheritedControl() As Boolean
            Get
                Return MyBase.Inherited
            End Get
        End Property
        ''' <summary>
        ''' With no inheritance service the manager is treated as editable, but a control with no
        ''' dock manager counts as read-only. Otherwise the manager's inheritance attribute is
        ''' compared by reference with the shared InheritedReadOnly instance.
        ''' </summary>
        Friend ReadOnly Property IsDockManagerReadOnly() As Boolean
            Get
                Dim inheritanceService As IInheritanceService = _
                    TryCast(Me.GetService(GetType(IInheritanceService)), IInheritanceService)

                If inheritanceService Is Nothing Then
                    Return False
                End If

                Dim manager As UltraDockManager = Me.DockManager

                If manager Is Nothing Then
                    Return True
                End If

                Dim attr As InheritanceAttribute = inheritanceService.GetInheritanceAttribute(manager)

                Return attr Is InheritanceAttribute.InheritedReadOnly
            End Get
        End Property
    End Class   ' DockableControlDesignerBase

    ' UltraWinDock Design Time improvements
    Public Class AutoHideContainerDesigner
        Inherits DockableControlDesignerBase

#Region "Constructors"

        Public Sub New()
            MyBase.New()
        End Sub ' New

#End Region ' Constructors

        ''' <summary>
        ''' Only the auto-hide splitter bar element starts a drag handled by the control.
        ''' </summary>
        Protected Overrides Function IsPointActive(ByVal element As UIElement, ByVal pt As Point) As Boolean
            Return TypeOf element Is AutoHideSplitterUIElement
        End Function

        Public Overrides Function CanParent(ByVal control As Control) As Boolean
            ' Only DockableWindow objects can be appear in the layout Controls.
            '
            If TypeOf control Is DockableWindow Then
                Return True
            End If

            Return False
        End Function    ' CanParent

    End Class   ' AutoHideContainerDesigner

#End Region ' AutoHideContainerDesigner Class

End Namespace
