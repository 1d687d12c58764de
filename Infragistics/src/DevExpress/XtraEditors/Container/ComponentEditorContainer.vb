' Base component that hosts in-place editors. It owns a helper that the subclass supplies, passes
' repository access through to that helper, counts nested initialization, and republishes editor
' keyboard notifications as its own events. Keyboard calls arrive through the IEditorContainer
' members and pass to the overridable Raise methods, which invoke handlers stored in the
' component's Events list under shared key objects. BeginInit and EndInit are meant to be paired.
' The first BeginInit runs OnFirstInit, and OnEndInit runs only when the outermost EndInit brings
' the counter back to zero. Dispose releases the helper and clears the tooltip controller.
Imports System.Data.Common
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository


Namespace DevExpress.XtraEditors.Container
    <ToolboxItem(False)> _
    Public MustInherit Class ComponentEditorContainer
        Inherits Component
        Implements ISupportInitialize, IEditorContainer
        ''' <summary>
        ''' Nesting depth of BeginInit/EndInit calls, and IsLoading is true while it is nonzero; for
        ''' example, two BeginInit calls raise it to 2, and OnEndInit waits until two EndInit calls
        ''' bring it back to 0.
        ''' </summary>
        Protected fInitializing As Integer = 0
        ''' <summary>
        ''' Stays True until the first BeginInit, so OnFirstInit runs at most once per instance
        ''' however many init cycles follow.
        ''' </summary>
        Private _firstInit As Boolean = True
        ''' <summary>
        ''' Built during construction by the subclass's CreateHelper; EditorHelper always returns
        ''' this same instance, and Dispose releases it.
        ''' </summary>
        Private _editorHelper As ContainerHelper = CreateHelper()
        Private _toolTipController As DevExpress.Utils.ToolTipController = Nothing
        Protected MustOverride Function CreateHelper() As ComponentEditorContainerHelper
        <DefaultValue(CStr(Nothing))> _
        <Description("Gets or sets the component that controls the behavior and appearance of hints displayed for the container component's visual elements.")> _
        Public Property ToolTipController() As DevExpress.Utils.ToolTipController
            Get
                Return Me._toolTipController
            End Get
            Set(ByVal value As DevExpress.Utils.ToolTipController)
                ' This is a reference comparison, so assigning the controller that is already set
                ' raises no change notification.
                If ToolTipController Is value Then Return
                ' The notification runs before the field is updated, so inside
                ' OnChangeToolTipController the property still returns the old controller.
                OnChangeToolTipController(ToolTipController, value)
                Me._toolTipController = value
            End Set
        End Property
        Public Function GetToolTipController() As DevExpress.Utils.ToolTipController
            ' Falls back to the shared default controller, so callers need not handle the
            ' unassigned case themselves.
            If ToolTipController Is Nothing Then Return DevExpress.Utils.ToolTipController.DefaultController
            Return ToolTipController
        End Function
        Protected Overridable Sub OnChangeToolTipController(ByVal old As DevExpress.Utils.ToolTipController, ByVal newController As DevExpress.Utils.ToolTipController)
        End Sub
        Protected ReadOnly Property EditorHelper() As ContainerHelper
            Get
                Return _editorHelper
            End Get
        End Property
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If EditorHelper IsNot Nothing Then
                    EditorHelper.Dispose()
                End If
                ' Clearing through the property setter rather than the field lets
                ' OnChangeToolTipController see the release, unless the controller was already
                ' Nothing.
                ToolTipController = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

        <BrowsableAttribute(False), _
         DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
        Public Overridable ReadOnly Property RepositoryItems() As RepositoryItemCollection Implements IRepositoryItemsSupport.RepositoryItems
            Get
                ' The collection is hidden from the designer and not serialized; its contents live
                ' in the helper.
                Return EditorHelper.RepositoryItems
            End Get
        End Property

        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible), Description("Gets or sets the external editors repository."), DefaultValue(CStr(Nothing))> _
        Public Property ExternalRepository() As PersistentRepository Implements IRepositoryItemsSupport.ExternalRepository
            Get
                Return EditorHelper.ExternalRepository
            End Get
            Set(ByVal value As PersistentRepository)
                EditorHelper.ExternalRepository = value
            End Set
        End Property

        ''' <summary>
        ''' Each BeginInit clears loadFired, so IsInitialized reads False again until OnLoaded runs
        ''' after this init cycle ends.
        ''' </summary>
        Public Overridable Sub BeginInit() Implements ISupportInitialize.BeginInit
            If _firstInit Then
                _firstInit = False
                OnFirstInit()
            End If
            loadFired = False
            fInitializing += 1
        End Sub

        <Browsable(False)> _
        Public Overridable ReadOnly Property IsLoading() As Boolean
            Get
                Return fInitializing <> 0
            End Get
        End Property
        ''' <summary>
        ''' Only the EndInit that matches the outermost BeginInit triggers OnEndInit; inner pairs
        ''' only adjust the counter.
        ''' </summary>
        Public Overridable Sub EndInit() Implements ISupportInitialize.EndInit
            fInitializing -= 1
            If fInitializing = 0 Then
                OnEndInit()
            End If
        End Sub
        Protected Overridable Sub OnFirstInit()
        End Sub
        Protected Overridable Sub OnEndInit()
        End Sub
        Private loadFired As Boolean = False
        Protected Overridable ReadOnly Property IsInitialized() As Boolean
            Get
                Return loadFired
            End Get
        End Property
        Protected Overridable Sub OnLoaded()
            ' Marks the container as loaded only outside initialization and only once per cycle;
            ' calls made while loading, or after the flag is set, do nothing.
            If IsLoading OrElse IsInitialized Then Return
            loadFired = True
        End Sub

        ''' <summary>
        ''' Handlers are kept in the component's shared Events list under a static key, so an event
        ''' with no subscribers takes no per-instance field.
        ''' </summary>
        <Category("ContainerEvents")> _
        Public Custom Event EditorKeyDown As KeyEventHandler
            AddHandler(ByVal value As KeyEventHandler)
                MyBase.Events.AddHandler(_editorKeyDown, value)
            End AddHandler
            RemoveHandler(ByVal value As KeyEventHandler)
                MyBase.Events.RemoveHandler(_editorKeyDown, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As KeyEventArgs)
                ' This RaiseEvent block forwards whatever sender it is given, unlike
                ' RaiseEditorKeyDown, which always passes the container.
                Dim handler As KeyEventHandler = CType(Events(_editorKeyDown), KeyEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event
        ''' <summary>
        ''' Subclasses can override this to filter or pre-process keys; handlers receive the
        ''' container, not the editor, as sender.
        ''' </summary>
        Protected Friend Overridable Sub RaiseEditorKeyDown(ByVal e As KeyEventArgs)
            Dim handler As KeyEventHandler = CType(Events(_editorKeyDown), KeyEventHandler)
            If handler IsNot Nothing Then handler(Me, e)
        End Sub
        ''' <summary>
        ''' Used only for its identity as the lookup key in Events; one object is shared by all
        ''' instances.
        ''' </summary>
        Private Shared ReadOnly _editorKeyDown As New Object()

        <Category("ContainerEvents")> _
        Public Custom Event EditorKeyUp As KeyEventHandler
            AddHandler(ByVal value As KeyEventHandler)
                MyBase.Events.AddHandler(_editorKeyUp, value)
            End AddHandler
            RemoveHandler(ByVal value As KeyEventHandler)
                MyBase.Events.RemoveHandler(_editorKeyUp, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As KeyEventArgs)
                Dim handler As KeyEventHandler = CType(Events(_editorKeyUp), KeyEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event
        Protected Friend Overridable Sub RaiseEditorKeyUp(ByVal e As KeyEventArgs)
            Dim handler As KeyEventHandler = CType(Events(_editorKeyUp), KeyEventHandler)
            If handler IsNot Nothing Then handler(Me, e)
        End Sub
        Private Shared ReadOnly _editorKeyUp As New Object()

        <Category("ContainerEvents")> _
        Public Custom Event EditorKeyPress As KeyPressEventHandler
            AddHandler(ByVal value As KeyPressEventHandler)
                MyBase.Events.AddHandler(_editorKeyPress, value)
            End AddHandler
            RemoveHandler(ByVal value As KeyPressEventHandler)
                MyBase.Events.RemoveHandler(_editorKeyPress, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As KeyPressEventArgs)
                Dim handler As KeyPressEventHandler = CType(Events(_editorKeyPress), KeyPressEventHandler)
                If handler IsNot Nothing Then handler(sender, e)
            End RaiseEvent
        End Event
        Protected Friend Overridable Sub RaiseEditorKeyPress(ByVal e As KeyPressEventArgs)
            Dim handler As KeyPressEventHandler = CType(Events(_editorKeyPress), KeyPressEventHandler)
            If handler IsNot Nothing Then handler(Me, e)
        End Sub
        Private Shared ReadOnly _editorKeyPress As New Object()
        ''' <summary>
        ''' This is a private explicit implementation, so editors reach it only through
        ''' IEditorContainer, and it routes into the overridable Raise method.
        ''' </summary>
        Private Sub OnEditorKeyDown(ByVal e As KeyEventArgs) Implements IEditorContainer.OnEditorKeyDown
            RaiseEditorKeyDown(e)
        End Sub

        Private Sub OnEditorKeyUp(ByVal e As KeyEventArgs) Implements IEditorContainer.OnEditorKeyUp
            RaiseEditorKeyUp(e)
        End Sub

        Private Sub OnEditorKeyPress(ByVal e As KeyPressEventArgs) Implements IEditorContainer.OnEditorKeyPress
            RaiseEditorKeyPress(e)
        End Sub

        ''' <summary>
        ''' Showing and hiding editors need no container-level work here.
        ''' </summary>
        Private Sub OnShowEditor(ByVal editor As BaseEdit) Implements IEditorContainer.OnShowEditor

        End Sub

        Private Sub OnHideEditor(ByVal editor As BaseEdit) Implements IEditorContainer.OnHideEditor

        End Sub

        Private Sub OnRequireHideEditor() Implements IEditorContainer.OnRequireHideEditor
            ' The base RaiseRequireHideEditor does nothing, so the request has effect only when a
            ' subclass overrides it.
            RaiseRequireHideEditor()
        End Sub
        Protected Overridable Sub RaiseRequireHideEditor()
        End Sub
    End Class
End Namespace
