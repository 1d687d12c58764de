' Supplies shared styling for Windows Forms context menus: a designer-visible component holds
' appearances, a menu style, a border style, padding and an image size, and a nested ContextMenu
' subclass applies them when it pops up. Each appearance property is backed by a lazily created
' AppearanceHolder. Every holder is bound to the shared Appearances collection and wired to one
' cached change handler. Most setters and sub-object changes only set a dirty flag; the work is
' deferred to popup time. When the nested menu pops up in a non-Custom style, it installs a
' thread-local WH_CALLWNDPROC hook and turns owner drawing on for UltraMenuItem entries, toggling
' it off first if the flag is set. The hook then hands each new popup menu window to
' ContextMenuPopupManager until the menu loop ends, while ResolveAppearance, GetBorderWidth,
' NonClientPaint and DrawBorders turn the settings into colors, border widths and painted frames.
#Region "Imports"
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDock
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Runtime.InteropServices
Imports System.Text
#End Region

Namespace Infragistics.Win.UltraWinDock.Menus

#Region "UltraContextMenuManager Class"

    ''' <summary>
    ''' Component that owns one UltraContextMenu and the styling it is drawn with; it is marked
    ''' Obsolete, so any use of it produces a compiler warning, and it is hidden from the toolbox.
    ''' </summary>
    <ToolboxItem(False), _
     Designer(GetType(Infragistics.Win.UltraWinDock.Menus.Design.UltraContextMenuDesigner)), _
     ToolboxBitmapAttribute(GetType(UltraDockManager), "Menus.UltraContextMenuManager.bmp"), _
     Obsolete("This class is obsolete. The Infragistics.Win.IGContextMenu class is now used to provide office style context menus.")> _
    Public Class UltraContextMenuManager
        Inherits Component
        Implements IUltraLicensedComponent

#Region "Private Variables And Constants"

        'Private Variables
        Private appearanceHolder As AppearanceHolder = Nothing

        ''' <summary>
        ''' Holders for the per-item appearances; each is created on the first get or set of its
        ''' property and keeps the SubObjectPropChanged handler attached until Dispose.
        ''' </summary>
        Private itemAppearanceHolder As AppearanceHolder = Nothing
        Private checkedAppearanceHolder As AppearanceHolder = Nothing
        Private selectedAppearanceHolder As AppearanceHolder = Nothing

        ''' <summary>
        ''' Created lazily like the item holders; BackgroundAppearance is merged before Appearance
        ''' in ResolveAppearance.
        ''' </summary>
        Private defaultItemAppearanceHolder As AppearanceHolder = Nothing
        Private backgroundAppearanceHolder As AppearanceHolder = Nothing

        ''' <summary>
        ''' Backs the explicit IUltraLicensedComponent.License implementation.
        ''' </summary>
        Private _license As UltraLicense = Nothing
        ''' <summary>
        ''' Cached delegate to OnSubObjectPropChange, built on the first read of
        ''' SubObjectPropChangeHandler and passed to every AddHandler and RemoveHandler on the
        ''' holders.
        ''' </summary>
        Private _subObjectPropChangeHandler As SubObjectPropChangeEventHandler = Nothing

        'Constants
        Friend Const MenuStyleDefault As MenuStyle = MenuStyle.OfficeXP
        ''' <summary>
        ''' Reference value for ImageSize: ShouldSerializeImageSize compares against it and
        ''' ResetImageSize restores it.
        ''' </summary>
        Friend Shared ReadOnly ImageSizeDefault As Drawing.Size
        ''' <summary>
        ''' Also named in the DefaultValue attribute on ShowShortcuts, so the designer treats False
        ''' as the unchanged state.
        ''' </summary>
        Private Const ShowShortcutsDefault As Boolean = False
        ''' <summary>
        ''' -1 is a sentinel meaning no explicit padding; GetBorderWidth replaces it with a
        ''' style-dependent amount, and the padding setters reject anything below it.
        ''' </summary>
        Private Const PaddingDefault As Integer = -1

        'Configurable properties
        Private _menuStyle As MenuStyle = MenuStyleDefault
        ''' <summary>
        ''' Starts equal to ImageSizeDefault, so a new component does not serialize ImageSize.
        ''' </summary>
        Private _imageSize As Drawing.Size = ImageSizeDefault
        ''' <summary>
        ''' Created on the first read of Appearances rather than here, so ShouldSerializeAppearances
        ''' can treat a never-read collection as Nothing.
        ''' </summary>
        Private _appearances As AppearancesCollection = Nothing
        ''' <summary>
        ''' Default defers to HighlightDisableItemsResolved, which picks a value from Style.
        ''' </summary>
        Private _highlightDisableItems As DefaultableBoolean = DefaultableBoolean.Default
        ''' <summary>
        ''' Default defers to BorderStyleResolved, which picks a value from Style and the system
        ''' theme.
        ''' </summary>
        Private _borderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
        Private _showShortcuts As Boolean = ShowShortcutsDefault
        ''' <summary>
        ''' All four padding fields start at the -1 sentinel and are resolved only in
        ''' GetBorderWidth.
        ''' </summary>
        Private _paddingLeft As Integer = PaddingDefault
        Private _paddingRight As Integer = PaddingDefault
        Private _paddingTop As Integer = PaddingDefault
        Private _paddingBottom As Integer = PaddingDefault

        ''' <summary>
        ''' Kept in a field while the hook exists so the garbage collector does not reclaim the
        ''' delegate while native code still holds the callback; it is created once and reused by
        ''' later installs.
        ''' </summary>
        Private hookCallBack As NativeWindowMethods.HookProcCallback = Nothing
        ''' <summary>
        ''' Handle returned by SetWindowsHookEx; IntPtr.Zero means no hook is installed, and
        ''' RemoveHookUnsafe checks that first.
        ''' </summary>
        Private hookHandle As IntPtr = IntPtr.Zero

        ''' <summary>
        ''' Set by DirtyMenuItemSize whenever a styling input changes; UltraContextMenu.OnPopup
        ''' clears it after toggling owner drawing off and on.
        ''' </summary>
        Private dirtyMenus As Boolean = False
        ''' <summary>
        ''' Created lazily by the ContextMenu getter outside design mode; MenuItems returns Nothing
        ''' until then. It is disposed together with this component.
        ''' </summary>
        Private _menu As UltraContextMenu = Nothing

        ''' <summary>
        ''' True between InstallHook and the first WM_ENTERMENULOOP the hook sees; it lets HookProc
        ''' tell the menu loop it was installed for apart from a later one.
        ''' </summary>
        Private pendingMenuLoopInit As Boolean = False

#End Region

#Region "Instance Constructor/Destructor"

        ''' <summary>
        ''' No setup is needed here: the menu, the appearance holders and the Appearances collection
        ''' are all created on first access.
        ''' </summary>
        Public Sub New()
        End Sub

#End Region 'Instance Constructor/Destructor

#Region "IDisposable Implementation"

        ''' <summary>
        ''' RemoveHook runs before the disposing check, so the windows hook is released on both the
        ''' Dispose and the finalizer path. Managed cleanup then disposes the menu and detaches and
        ''' resets each appearance holder that was ever created.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            RemoveHook()

            If disposing = True Then
                If _menu IsNot Nothing Then
                    _menu.Dispose()
                    _menu = Nothing
                End If

                ' The handler is detached before Reset, so any change notification that Reset
                ' raises no longer reaches OnSubObjectPropChange.
                If appearanceHolder IsNot Nothing Then
                    RemoveHandler appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    appearanceHolder.Reset()
                    appearanceHolder = Nothing
                End If

                If backgroundAppearanceHolder IsNot Nothing Then
                    RemoveHandler backgroundAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    backgroundAppearanceHolder.Reset()
                    backgroundAppearanceHolder = Nothing
                End If

                If defaultItemAppearanceHolder IsNot Nothing Then
                    RemoveHandler defaultItemAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    defaultItemAppearanceHolder.Reset()
                    defaultItemAppearanceHolder = Nothing
                End If

                If itemAppearanceHolder IsNot Nothing Then
                    RemoveHandler itemAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    itemAppearanceHolder.Reset()
                    itemAppearanceHolder = Nothing
                End If

                If checkedAppearanceHolder IsNot Nothing Then
                    RemoveHandler checkedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    checkedAppearanceHolder.Reset()
                    checkedAppearanceHolder = Nothing
                End If

                If selectedAppearanceHolder IsNot Nothing Then
                    RemoveHandler selectedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    selectedAppearanceHolder.Reset()
                    selectedAppearanceHolder = Nothing
                End If
            End If

            ' Base Component disposal runs last, after the hook and the owned objects are
            ' released.
            MyBase.Dispose(disposing)
        End Sub

#End Region

#Region "Appearances"

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraContextMenuManager_P_Appearances"), _
        DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Appearances() As AppearancesCollection
            Get
                ' Created with a Nothing argument on the first read; later reads return the same
                ' collection, which every appearance holder uses as its Collection.
                If _appearances Is Nothing Then _appearances = New AppearancesCollection(Nothing)
                Return _appearances
            End Get
        End Property

#Region "ShouldSerializeAppearances"
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeAppearances() As Boolean
            ' Serializes only a collection that exists and holds at least one appearance; a
            ' never-read or emptied collection is left out.
            Return Not Me._appearances Is Nothing AndAlso Me._appearances.Count > 0
        End Function
#End Region 'ShouldSerializeAppearances

#Region "ResetAppearances"
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overridable Sub ResetAppearances()
            ' Clearing keeps the same collection instance, so holders that point at it stay bound
            ' to it.
            If Me._appearances IsNot Nothing Then
                Me._appearances.Clear()
            End If
        End Sub
#End Region 'ResetAppearances

#End Region 'Appearances

#Region "Appearance"

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraContextMenuManager_P_Appearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property Appearance() As AppearanceBase
            Get
                ' Parses as Not ((holder Is Nothing) = False), so the holder is created only while
                ' it is still Nothing, and the new holder gets the shared change handler at once.
                If Not Me.appearanceHolder Is Nothing = False Then
                    Me.appearanceHolder = New AppearanceHolder()
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' Collection is reassigned on every read so the holder resolves against the
                ' current Appearances collection; this also creates that collection if needed.
                Me.appearanceHolder.Collection = Me.Appearances
                Return Me.appearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' Applies the value only when there is no holder yet, the holder has no
                ' appearance, or a different appearance object is passed. Assigning the same
                ' object again does not dirty the menus.
                If Me.appearanceHolder Is Nothing OrElse Not Me.appearanceHolder.HasAppearance OrElse Value IsNot Me.appearanceHolder.Appearance Then
                    If Me.appearanceHolder Is Nothing Then
                        Me.appearanceHolder = New AppearanceHolder()
                        AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.appearanceHolder.Collection = Me.Appearances
                    Me.appearanceHolder.Appearance = Value

                    ' Marks the menus dirty so the next popup reapplies owner drawing.
                    Me.NotifyPropChange()
                End If
            End Set
        End Property

        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                ' Parses as (holder Is Nothing) = False, so it is True only when a holder exists
                ' and holds an appearance; unlike the getter, it never creates the holder.
                Return Me.appearanceHolder Is Nothing = False AndAlso Me.appearanceHolder.HasAppearance
            End Get
        End Property

#Region "ShouldSerializeAppearance"
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializeAppearance() As Boolean
            ' Needs both an assigned appearance and the holder's own serialization check to agree.
            Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
        End Function
#End Region 'ShouldSerializeAppearance

#Region "ResetAppearance"
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppearance()
            ' With no holder or no appearance there is nothing to reset, and the menus are not
            ' dirtied.
            If Not Me.HasAppearance Then
                Return
            End If

            Me.appearanceHolder.Reset()
            Me.NotifyPropChange()
        End Sub
#End Region 'ResetAppearance

#End Region 'Appearance

#Region "ItemAppearance"

        ''' <summary>
        ''' Uses the same lazy holder and change-only setter as Appearance, with its own holder
        ''' field and the same shared handler.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraContextMenuManager_P_ItemAppearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ItemAppearance() As AppearanceBase
            Get
                If Not Me.itemAppearanceHolder Is Nothing = False Then
                    Me.itemAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.itemAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me.itemAppearanceHolder.Collection = Me.Appearances
                Return Me.itemAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                If Me.itemAppearanceHolder Is Nothing OrElse Not Me.itemAppearanceHolder.HasAppearance OrElse Value IsNot Me.itemAppearanceHolder.Appearance Then
                    If Me.itemAppearanceHolder Is Nothing Then
                        Me.itemAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.itemAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.itemAppearanceHolder.Collection = Me.Appearances
                    Me.itemAppearanceHolder.Appearance = Value

                    Me.NotifyPropChange()
                End If
            End Set
        End Property

        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property HasItemAppearance() As Boolean
            Get
                ' True only when the item holder exists and carries an appearance; reading this
                ' never creates the holder.
                Return Me.itemAppearanceHolder Is Nothing = False AndAlso Me.itemAppearanceHolder.HasAppearance
            End Get
        End Property

#Region "ShouldSerializeItemAppearance"
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializeItemAppearance() As Boolean
            Return Me.HasItemAppearance AndAlso Me.itemAppearanceHolder.ShouldSerialize()
        End Function
#End Region 'ShouldSerializeItemAppearance

#Region "ResetItemAppearance"
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetItemAppearance()
            If Not Me.HasItemAppearance Then
                Return
            End If

            Me.itemAppearanceHolder.Reset()
            Me.NotifyPropChange()
        End Sub
#End Region 'ResetItemAppearance

#End Region 'ItemAppearance

#Region "CheckedAppearance"

        ''' <summary>
        ''' Same holder pattern as ItemAppearance, kept in checkedAppearanceHolder.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraContextMenuManager_P_CheckedAppearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property CheckedAppearance() As AppearanceBase
            Get
                If Not Me.checkedAppearanceHolder Is Nothing = False Then
                    Me.checkedAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.checkedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me.checkedAppearanceHolder.Collection = Me.Appearances
                Return Me.checkedAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                If Me.checkedAppearanceHolder Is Nothing OrElse Not Me.checkedAppearanceHolder.HasAppearance OrElse Value IsNot Me.checkedAppearanceHolder.Appearance Then
                    If Me.checkedAppearanceHolder Is Nothing Then
                        Me.checkedAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.checkedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.checkedAppearanceHolder.Collection = Me.Appearances
                    Me.checkedAppearanceHolder.Appearance = Value

                    Me.NotifyPropChange()
                End If
            End Set
        End Property

        <Browsable(False), _
        System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasCheckedAppearance() As Boolean
            Get
                Return Me.checkedAppearanceHolder Is Nothing = False AndAlso Me.checkedAppearanceHolder.HasAppearance
            End Get
        End Property

#Region "ShouldSerializeCheckedAppearance"
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializeCheckedAppearance() As Boolean
            Return Me.HasCheckedAppearance AndAlso Me.checkedAppearanceHolder.ShouldSerialize()
        End Function
#End Region 'ShouldSerializeCheckedAppearance

#Region "ResetCheckedAppearance"
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetCheckedAppearance()
            ' Returns early when nothing is assigned, so resetting an unused CheckedAppearance
            ' leaves the dirty flag alone.
            If Not Me.HasCheckedAppearance Then
                Return
            End If

            Me.checkedAppearanceHolder.Reset()
            Me.NotifyPropChange()
        End Sub
#End Region 'ResetCheckedAppearance

#End Region 'CheckedAppearance

#Region "SelectedAppearance"

        ''' <summary>
        ''' Same holder pattern again, backed by selectedAppearanceHolder and bound to the shared
        ''' Appearances collection on each access.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraContextMenuManager_P_SelectedAppearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property SelectedAppearance() As AppearanceBase
            Get
                If Not Me.selectedAppearanceHolder Is Nothing = False Then
                    Me.selectedAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.selectedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me.selectedAppearanceHolder.Collection = Me.Appearances
                Return Me.selectedAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                If Me.selectedAppearanceHolder Is Nothing OrElse Not Me.selectedAppearanceHolder.HasAppearance OrElse Value IsNot Me.selectedAppearanceHolder.Appearance Then
                    If Me.selectedAppearanceHolder Is Nothing Then
                        Me.selectedAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.selectedAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.selectedAppearanceHolder.Collection = Me.Appearances
                    Me.selectedAppearanceHolder.Appearance = Value

                    Me.NotifyPropChange()
                End If
            End Set
        End Property

        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property HasSelectedAppearance() As Boolean
            Get
                Return Me.selectedAppearanceHolder Is Nothing = False AndAlso Me.selectedAppearanceHolder.HasAppearance
            End Get
        End Property

#Region "ShouldSerializeSelectedAppearance"
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializeSelectedAppearance() As Boolean
            Return Me.HasSelectedAppearance AndAlso Me.selectedAppearanceHolder.ShouldSerialize()
        End Function
#End Region 'ShouldSerializeSelectedAppearance

#Region "ResetSelectedAppearance"
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetSelectedAppearance()
            If Not Me.HasSelectedAppearance Then
                Return
            End If

            Me.selectedAppearanceHolder.Reset()
            Me.NotifyPropChange()
        End Sub
#End Region 'ResetSelectedAppearance

#End Region 'SelectedAppearance

#Region "DefaultItemAppearance"

        ''' <summary>
        ''' Same holder pattern, backed by defaultItemAppearanceHolder.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraContextMenuManager_P_DefaultItemAppearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property DefaultItemAppearance() As AppearanceBase
            Get
                If Not Me.defaultItemAppearanceHolder Is Nothing = False Then
                    Me.defaultItemAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.defaultItemAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me.defaultItemAppearanceHolder.Collection = Me.Appearances
                Return Me.defaultItemAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                If Me.defaultItemAppearanceHolder Is Nothing OrElse Not Me.defaultItemAppearanceHolder.HasAppearance OrElse Value IsNot Me.defaultItemAppearanceHolder.Appearance Then
                    If Me.defaultItemAppearanceHolder Is Nothing Then
                        Me.defaultItemAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.defaultItemAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.defaultItemAppearanceHolder.Collection = Me.Appearances
                    Me.defaultItemAppearanceHolder.Appearance = Value

                    Me.NotifyPropChange()
                End If
            End Set
        End Property

        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property HasDefaultItemAppearance() As Boolean
            Get
                Return Me.defaultItemAppearanceHolder Is Nothing = False AndAlso Me.defaultItemAppearanceHolder.HasAppearance
            End Get
        End Property

#Region "ShouldSerializeDefaultItemAppearance"
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializeDefaultItemAppearance() As Boolean
            Return Me.HasDefaultItemAppearance AndAlso Me.defaultItemAppearanceHolder.ShouldSerialize()
        End Function
#End Region 'ShouldSerializeDefaultItemAppearance

#Region "ResetDefaultItemAppearance"
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDefaultItemAppearance()
            If Not Me.HasDefaultItemAppearance Then
                Return
            End If

            Me.defaultItemAppearanceHolder.Reset()
            Me.NotifyPropChange()
        End Sub
#End Region 'ResetDefaultItemAppearance

#End Region 'DefaultItemAppearance

#Region "BackgroundAppearance"

        ''' <summary>
        ''' Same holder pattern; ResolveAppearance merges this appearance first, before Appearance.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraContextMenuManager_P_BackgroundAppearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property BackgroundAppearance() As AppearanceBase
            Get
                If Not Me.backgroundAppearanceHolder Is Nothing = False Then
                    Me.backgroundAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.backgroundAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me.backgroundAppearanceHolder.Collection = Me.Appearances
                Return Me.backgroundAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                If Me.backgroundAppearanceHolder Is Nothing OrElse Not Me.backgroundAppearanceHolder.HasAppearance OrElse Value IsNot Me.backgroundAppearanceHolder.Appearance Then
                    If Me.backgroundAppearanceHolder Is Nothing Then
                        Me.backgroundAppearanceHolder = New AppearanceHolder()
                        AddHandler Me.backgroundAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.backgroundAppearanceHolder.Collection = Me.Appearances
                    Me.backgroundAppearanceHolder.Appearance = Value

                    Me.NotifyPropChange()
                End If
            End Set
        End Property

        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property HasBackgroundAppearance() As Boolean
            Get
                Return Me.backgroundAppearanceHolder Is Nothing = False AndAlso Me.backgroundAppearanceHolder.HasAppearance
            End Get
        End Property

#Region "ShouldSerializeBackgroundAppearance"
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializeBackgroundAppearance() As Boolean
            Return Me.HasBackgroundAppearance AndAlso Me.backgroundAppearanceHolder.ShouldSerialize()
        End Function
#End Region 'ShouldSerializeBackgroundAppearance

#Region "ResetBackgroundAppearance"
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetBackgroundAppearance()
            If Not Me.HasBackgroundAppearance Then
                Return
            End If

            Me.backgroundAppearanceHolder.Reset()
            Me.NotifyPropChange()
        End Sub
#End Region 'ResetBackgroundAppearance

#End Region 'BackgroundAppearance

#Region "ImageSize"

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraContextMenuManager_P_ImageSize")> _
        Public Property ImageSize() As Drawing.Size
            Get
                Return Me._imageSize
            End Get
            Set(ByVal Value As Drawing.Size)
                ' An equal size returns before validation and before the menus are marked dirty.
                If Value = Me._imageSize Then
                    Return
                End If

                ' A width or height below zero is rejected and zero is allowed; for example (16,
                ' -1) throws and leaves the old size in place.
                If Value.Width < 0 OrElse Value.Height < 0 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_32"), _
                                                            SR.GetString("LE_V2_Exception_33"))
                End If

                Me._imageSize = Value
                NotifyPropChange()
            End Set
        End Property

#Region "ShouldSerializeImageSize"
        Protected Function ShouldSerializeImageSize() As Boolean
            ' True whenever the size differs from ImageSizeDefault.
            Return Me._imageSize <> ImageSizeDefault
        End Function
#End Region 'ShouldSerializeImageSize

#Region "ResetImageSize"
        Public Sub ResetImageSize()
            ' Goes through the ImageSize setter, so the menus are marked dirty only when the size
            ' actually changes.
            Me.ImageSize = ImageSizeDefault
        End Sub
#End Region 'ResetImageSize

#End Region 'ImageSize

#Region "Style"

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraContextMenuManager_P_Style"), _
        DefaultValue(MenuStyle.OfficeXP)> _
        Public Property [Style]() As MenuStyle
            Get
                Return Me._menuStyle
            End Get
            Set(ByVal value As MenuStyle)
                ' Only a real change dirties the menus; Style feeds the resolved border style, the
                ' highlight default, the padding defaults and the default colors.
                If Me._menuStyle <> value Then
                    Me._menuStyle = value

                    Me.NotifyPropChange()
                End If
            End Set
        End Property

#End Region 'Style

#Region "HighlightDisableItems"

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraContextMenuManager_P_HighlightDisableItems"), _
        DefaultValue(DefaultableBoolean.Default)> _
        Public Property HighlightDisableItems() As DefaultableBoolean
            Get
                Return Me._highlightDisableItems
            End Get
            Set(ByVal Value As DefaultableBoolean)
                ' The value is stored without calling NotifyPropChange, so this setter does not
                ' set the dirty flag.
                If Me._highlightDisableItems <> Value Then
                    Me._highlightDisableItems = Value
                End If
            End Set
        End Property

        <Browsable(False), _
        System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HighlightDisableItemsResolved() As DefaultableBoolean
            Get
                ' An explicit True or False wins; only Default falls through to the style-based
                ' choice.
                If Me._highlightDisableItems <> DefaultableBoolean.Default Then
                    Return Me._highlightDisableItems
                End If

                ' Office2000 and OfficeXP resolve to False; every other style, such as
                ' StandardMenu or Custom, resolves to True.
                Select Case Me.Style
                    Case MenuStyle.Office2000, MenuStyle.OfficeXP
                        Return DefaultableBoolean.False

                    Case Else
                        Return DefaultableBoolean.True

                End Select
            End Get
        End Property

#End Region 'HighlightDisableItems

#Region "ShowShortcuts"

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraContextMenuManager_P_ShowShortcuts"), _
        System.ComponentModel.DefaultValue(ShowShortcutsDefault)> _
        Public Property ShowShortcuts() As Boolean
            Get
                Return Me._showShortcuts
            End Get
            Set(ByVal value As Boolean)
                If Me._showShortcuts <> value Then
                    Me._showShortcuts = value

                    Me.NotifyPropChange()
                End If
            End Set
        End Property

#End Region 'ShowShortcuts

#Region "BorderStyle"

        <LocalizedCategory("LC_Appearance"), _
        DefaultValue(UIElementBorderStyle.Default), _
        LocalizedDescription("LD_UltraContextMenuManager_P_BorderStyle")> _
        Public Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me._borderStyle
            End Get
            Set(ByVal Value As UIElementBorderStyle)
                If Me._borderStyle <> Value Then
                    Me._borderStyle = Value
                    Me.NotifyPropChange()
                End If
            End Set
        End Property

        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
            Get
                ' Explicit styles are returned unchanged; Default is resolved from Style below.
                If Me._borderStyle <> UIElementBorderStyle.Default Then
                    Return Me._borderStyle
                End If

                ' Example: Style Office2000 with BorderStyle Default gives Raised, while OfficeXP
                ' falls to Case Else and gives Solid.
                Select Case Me.Style
                    Case MenuStyle.Custom, MenuStyle.Office2000
                        Return UIElementBorderStyle.Raised

                    Case MenuStyle.StandardMenu
                        ' StandardMenu follows the system look: Solid when visual styles are
                        ' available and the non-client area is themed, Raised otherwise.
                        If OSFeature.Feature.IsPresent(OSFeature.Themes) AndAlso XPThemes.NonClientAreaThemed Then
                            Return UIElementBorderStyle.Solid
                        End If
                        Return UIElementBorderStyle.Raised

                    Case Else
                        Return UIElementBorderStyle.Solid

                End Select
            End Get
        End Property

#End Region 'BorderStyle

#Region "Padding"

#Region "PaddingLeft"

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraContextMenuManager_P_PaddingLeft"), _
        System.ComponentModel.DefaultValue(PaddingDefault)> _
        Public Property PaddingLeft() As Integer
            Get
                Return Me._paddingLeft
            End Get
            Set(ByVal Value As Integer)
                ' A value equal to the current one skips validation and notification. -1 is
                ' accepted and restores the style-dependent default; anything lower throws and
                ' keeps the old value.
                If Me._paddingLeft <> Value Then
                    If Value < -1 Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_34"), Value, SR.GetString("LE_V2_Exception_35"))
                    End If

                    Me._paddingLeft = Value
                    Me.NotifyPropChange()
                End If
            End Set
        End Property

#End Region 'PaddingLeft

#Region "PaddingRight"

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraContextMenuManager_P_PaddingRight"), _
        System.ComponentModel.DefaultValue(PaddingDefault)> _
        Public Property PaddingRight() As Integer
            Get
                Return Me._paddingRight
            End Get
            Set(ByVal Value As Integer)
                ' Same rule as PaddingLeft: -1 means the style default, and lower values throw.
                If Me._paddingRight <> Value Then
                    If Value < -1 Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_34"), Value, SR.GetString("LE_V2_Exception_35"))
                    End If

                    Me._paddingRight = Value
                    Me.NotifyPropChange()
                End If
            End Set
        End Property

#End Region 'PaddingRight

#Region "PaddingTop"

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraContextMenuManager_P_PaddingTop"), _
        System.ComponentModel.DefaultValue(PaddingDefault)> _
        Public Property PaddingTop() As Integer
            Get
                Return Me._paddingTop
            End Get
            Set(ByVal Value As Integer)
                ' Same validation as the other padding sides.
                If Me._paddingTop <> Value Then
                    If Value < -1 Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_34"), Value, SR.GetString("LE_V2_Exception_35"))
                    End If

                    Me._paddingTop = Value
                    Me.NotifyPropChange()
                End If
            End Set
        End Property

#End Region 'PaddingTop

#Region "PaddingBottom"

        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraContextMenuManager_P_PaddingBottom"), _
        System.ComponentModel.DefaultValue(PaddingDefault)> _
        Public Property PaddingBottom() As Integer
            Get
                Return Me._paddingBottom
            End Get
            Set(ByVal Value As Integer)
                ' Same validation as the other padding sides; only a changed, valid value dirties
                ' the menus.
                If Me._paddingBottom <> Value Then
                    If Value < -1 Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_34"), Value, SR.GetString("LE_V2_Exception_35"))
                    End If

                    Me._paddingBottom = Value
                    Me.NotifyPropChange()
                End If
            End Set
        End Property

#End Region 'PaddingBottom

#End Region 'Padding

#Region "SubObjectPropChangeHandler"

        Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
            Get
                ' Built once and cached, so every holder receives the same delegate instance.
                If Me._subObjectPropChangeHandler Is Nothing = True Then
                    Me._subObjectPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChange)
                End If

                Return Me._subObjectPropChangeHandler
            End Get
        End Property

#End Region 'SubObjectPropChangeHander

#Region "MenuItems"

        <LocalizedCategory("LC_Collections"), _
        LocalizedDescription("LD_UltraContextMenuManager_P_MenuItems"), _
        Browsable(True), _
        Editor(GetType(Infragistics.Win.UltraWinDock.Menus.Design.UltraMenuItemCollectionEditor), _
        GetType(System.Drawing.Design.UITypeEditor)), _
        System.ComponentModel.ListBindable(False)> _
        Public Overridable ReadOnly Property MenuItems() As Menu.MenuItemCollection
            Get
                ' Reads the field directly rather than the ContextMenu property, so this never
                ' creates the menu and returns Nothing before one exists.
                If Me._menu Is Nothing Then
                    Return Nothing
                End If

                Return Me._menu.MenuItems
            End Get
        End Property

#Region "ShouldSerializeMenuItems"
        Protected Function ShouldSerializeMenuItems() As Boolean
            ' False when no menu exists or when it has no items.
            Return Me.MenuItems IsNot Nothing AndAlso Me.MenuItems.Count > 0
        End Function
#End Region 'ShouldSerializeMenuItems

#End Region 'MenuItems

#Region "Property Changes"

#Region "OnSubObjectPropChange"
        Protected Overridable Sub OnSubObjectPropChange(ByVal propChangeInfo As PropChangeInfo)
            ' The decision uses the PropChangeInfo returned by FindTrigger(Nothing), not the outer
            ' notification that arrived.
            Dim pci As PropChangeInfo = propChangeInfo.FindTrigger(Nothing)

            ' An appearance change dirties the menus only for FontData or a whole-Appearance
            ' change, and other appearance properties such as colors are ignored here. Any
            ' FontDataPropIds change always dirties them.
            If TypeOf pci.PropId Is AppearancePropIds Then
                Dim propId As AppearancePropIds = DirectCast(pci.PropId, AppearancePropIds)
                Select Case propId
                    Case AppearancePropIds.FontData
                        Me.DirtyMenuItemSize()

                    Case AppearancePropIds.Appearance
                        Me.DirtyMenuItemSize()

                End Select
            ElseIf TypeOf pci.PropId Is FontDataPropIds Then
                Me.DirtyMenuItemSize()
            End If
        End Sub
#End Region 'OnSubObjectPropChange

#Region "NotifyPropChange"
        Protected Overridable Sub NotifyPropChange()
            ' Every setting change reduces to marking the menu items dirty; overrides can add more
            ' work.
            Me.DirtyMenuItemSize()
        End Sub
#End Region 'NotifyPropChange

#Region "DirtyMenuItemSize"
        Protected Friend Overridable Sub DirtyMenuItemSize()
            ' Only records the need; nothing is recalculated until UltraContextMenu.OnPopup sees
            ' the flag.
            Me.dirtyMenus = True
        End Sub
#End Region 'DirtyMenuItemSize

#Region "ToggleOwnerDrawState"
        Private Sub ToggleOwnerDrawState()
            ' In Custom style owner drawing is left as it is, so nothing is toggled.
            If Me.Style = MenuStyle.Custom Then
                Return
            End If

            ' Turns owner drawing off and then on over the whole item tree, so every UltraMenuItem
            ' goes through an OwnerDraw change.
            ResetOwnerDrawState(False, Me.MenuItems)
            ResetOwnerDrawState(True, Me.MenuItems)
        End Sub
#End Region 'ToggleOwnerDrawState

#End Region 'Property Changes

#Region "ResolveAppearance"
        Public Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Background is merged first, then Appearance; both merges receive the same
            ' requestedProps by reference.
            If Me.HasBackgroundAppearance Then Me.BackgroundAppearance.MergeData(appearance, requestedProps)
            If Me.HasAppearance Then Me.Appearance.MergeData(appearance, requestedProps)

            ' Defaults are filled only for properties that are still unset and still requested;
            ' each then clears its flag from requestedProps, so the caller sees it as resolved.
            If appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) = False AndAlso _
                (requestedProps And AppearancePropFlags.BackColor) = AppearancePropFlags.BackColor Then
                ' OfficeXP uses the window color as the default back color; every other style uses
                ' the menu color.
                Select Case Me.Style
                    Case MenuStyle.OfficeXP
                        appearance.BackColor = SystemColors.Window

                    Case Else
                        appearance.BackColor = SystemColors.Menu

                End Select

                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) = False AndAlso _
                (requestedProps And AppearancePropFlags.BorderColor) = AppearancePropFlags.BorderColor Then
                ' OfficeXP borders default to WindowFrame; other styles default to MenuText.
                Select Case Me.Style
                    Case MenuStyle.OfficeXP
                        appearance.BorderColor = SystemColors.WindowFrame

                    Case Else
                        appearance.BorderColor = SystemColors.MenuText

                End Select

                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            If appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) = False AndAlso _
                (requestedProps And AppearancePropFlags.BorderColor3DBase) = AppearancePropFlags.BorderColor3DBase Then

                ' The 3D base copies whatever BackColor holds now, which may be the default filled
                ' in above. For example, with no appearances, Style OfficeXP and both flags
                ' requested, BackColor and BorderColor3DBase both become SystemColors.Window.
                appearance.BorderColor3DBase = appearance.BackColor

                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
            End If
        End Sub
#End Region 'ResolveAppearance

#Region "GetBorderWidth"
        Protected Friend Overridable Function GetBorderWidth() As UIElementBorderWidths
            ' Starts from the widths that the resolved border style needs on all four sides, then
            ' adds the padding.
            Dim widths As UIElementBorderWidths = DrawUtility.CalculateBorderWidths(Me.BorderStyleResolved, Border3DSide.All)

            Dim tempPaddingLeft As Integer = Me.PaddingLeft
            Dim tempPaddingRight As Integer = Me.PaddingRight
            Dim tempPaddingTop As Integer = Me.PaddingTop
            Dim tempPaddingBottom As Integer = Me.PaddingBottom

            ' A padding of -1 is replaced per style: OfficeXP uses 0 left and right and 1 top and
            ' bottom, and every other style uses 1 on each side. Any explicit value of 0 or more
            ' is kept.
            Select Case Me.Style
                Case MenuStyle.OfficeXP
                    tempPaddingLeft = If(tempPaddingLeft = PaddingDefault, 0, tempPaddingLeft)
                    tempPaddingRight = If(tempPaddingRight = PaddingDefault, 0, tempPaddingRight)
                    tempPaddingTop = If(tempPaddingTop = PaddingDefault, 1, tempPaddingTop)
                    tempPaddingBottom = If(tempPaddingBottom = PaddingDefault, 1, tempPaddingBottom)

                Case Else
                    tempPaddingLeft = If(tempPaddingLeft = PaddingDefault, 1, tempPaddingLeft)
                    tempPaddingRight = If(tempPaddingRight = PaddingDefault, 1, tempPaddingRight)
                    tempPaddingTop = If(tempPaddingTop = PaddingDefault, 1, tempPaddingTop)
                    tempPaddingBottom = If(tempPaddingBottom = PaddingDefault, 1, tempPaddingBottom)

            End Select

            ' Example: OfficeXP with PaddingLeft = 4 and the rest at -1 adds 4, 0, 1 and 1 to the
            ' left, right, top and bottom border widths.
            widths.Left += tempPaddingLeft
            widths.Right += tempPaddingRight
            widths.Top += tempPaddingTop
            widths.Bottom += tempPaddingBottom

            Return widths
        End Function
#End Region 'GetBorderWidth

#Region "EraseBackground"
        Protected Friend Overridable Function EraseBackground(ByVal e As PaintEventArgs) As Boolean
            ' Returns True unconditionally; overrides can give a different answer.
            Return True
        End Function
#End Region 'EraseBackground

#Region "NonClientPaint"
        Protected Friend Overridable Function NonClientPaint(ByVal e As PaintEventArgs, ByVal displayRect As Drawing.Rectangle) As Boolean
            ' A fresh AppearanceData is resolved with AllRender requested, so the back and border
            ' colors fall back to the style defaults when no appearance sets them.
            Dim resolvedAppearance As New AppearanceData()
            Dim flags As AppearancePropFlags = AppearancePropFlags.AllRender

            Me.ResolveAppearance(resolvedAppearance, flags)

            ' The background is painted first so the border drawn next sits on top of it.
            DrawUtility.DrawBackColor(Nothing, e.Graphics, resolvedAppearance, displayRect, e.ClipRectangle, True)

            Dim resolvedBorderStyle As UIElementBorderStyle = Me.BorderStyleResolved
            ' flatMode is passed as False, and DrawBorders forwards it to AdjustBorderStyle.
            UltraContextMenuManager.DrawBorders(e.Graphics, resolvedBorderStyle, Border3DSide.All, resolvedAppearance.BorderColor, resolvedAppearance.BorderColor3DBase, displayRect, e.ClipRectangle, False)

            Return True
        End Function
#End Region 'NonClientPaint

#Region "ResetOwnerDrawState"
        ''' <summary>
        ''' Sets OwnerDraw only on UltraMenuItem entries but recurses into the children of every
        ''' item, so Ultra items nested under plain MenuItems are reached too; an empty collection
        ''' ends the recursion.
        ''' </summary>
        Private Sub ResetOwnerDrawState(ByVal value As Boolean, ByVal items As Menu.MenuItemCollection)
            For Each item As MenuItem In items
                If TypeOf item Is UltraMenuItem Then item.OwnerDraw = value
                ResetOwnerDrawState(value, item.MenuItems)
            Next
        End Sub
#End Region 'ResetOwnerDrawState

#Region "InstallHook"
        Private Function InstallHook() As Boolean
            ' Set before the attempt, so the next WM_ENTERMENULOOP is treated as belonging to this
            ' popup.
            Me.pendingMenuLoopInit = True

            Try
                ' Asserts the UnmanagedCode permission, so callers further up the stack need not
                ' hold it for the native hook calls.
                Dim assertPermission As New Security.Permissions.SecurityPermission(Security.Permissions.SecurityPermissionFlag.UnmanagedCode)
                assertPermission.Assert()

                Me.InstallHookUnsafe()

                ' Any exception, including a failed assert, is swallowed and reported as False;
                ' OnPopup ignores the result, so the menu still shows without the hook.
                Return True

            Catch
            End Try

            Return False
        End Function
#End Region 'InstallHook

#Region "RemoveHook"
        Private Sub RemoveHook()
            Try
                ' Uses the same assert-and-swallow pattern as InstallHook; errors during removal
                ' are ignored.
                Dim assertPermission As New Security.Permissions.SecurityPermission(Security.Permissions.SecurityPermissionFlag.UnmanagedCode)
                assertPermission.Assert()

                Me.RemoveHookUnsafe()

            Catch
            End Try
        End Sub
#End Region 'RemoveHook

#Region "InstallHookUnsafe"
        Private Sub InstallHookUnsafe()
            ' An existing hook is removed first, so this component holds at most one hook handle.
            If Me.hookHandle <> IntPtr.Zero Then Me.RemoveHookUnsafe()
            If Me.hookCallBack Is Nothing Then Me.hookCallBack = New NativeWindowMethods.HookProcCallback(AddressOf Me.HookProc)
            ' A module handle of 0 with the current thread id installs a thread-local
            ' WH_CALLWNDPROC hook, which sees messages sent to windows on this thread only.
            Me.hookHandle = NativeWindowMethods.SetWindowsHookEx(NativeWindowMethods.WindowHook.WH_CALLWNDPROC, _
                Me.hookCallBack, 0, AppDomain.GetCurrentThreadId())
        End Sub
#End Region 'InstallHookUnsafe

#Region "RemoveHookUnsafe"
        Private Sub RemoveHookUnsafe()
            ' Repeated calls return here once the handle is zero.
            If Me.hookHandle = IntPtr.Zero Then Return

            NativeWindowMethods.UnhookWindowsHookEx(Me.hookHandle)
            Me.hookHandle = IntPtr.Zero
        End Sub
#End Region 'RemoveHookUnsafe

#Region "HookProc"
        Private Function HookProc(ByVal ncode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
            ' For WH_CALLWNDPROC, lParam points to a CWPSTRUCT that describes the message being
            ' sent.
            Dim cwpstruct As NativeWindowMethods.CWPSTRUCT = DirectCast(Marshal.PtrToStructure(lParam, GetType(NativeWindowMethods.CWPSTRUCT)), NativeWindowMethods.CWPSTRUCT)

            Const WM_CREATE As Integer = &H1
            Const WM_ENTERMENULOOP As Integer = &H211
            Const WM_EXITMENULOOP As Integer = &H212

            Select Case cwpstruct.msg
                Case WM_CREATE
                    ' The buffer holds 40 characters; GetClassName truncates longer class names to
                    ' fit.
                    Dim className As StringBuilder = New StringBuilder(40)
                    NativeWindowMethods.GetClassName(cwpstruct.hWnd, className, className.Capacity)

                    ' #32768 is the system class name of popup menu windows; each such window is
                    ' handed to ContextMenuPopupManager together with this manager.
                    If className.ToString().Trim() = "#32768" Then
                        ContextMenuPopupManager.Subclass(Me, cwpstruct.hWnd)
                    End If

                Case WM_ENTERMENULOOP
                    ' The first menu loop after InstallHook only clears the pending flag. A later
                    ' enter without a fresh install removes the hook, as does WM_EXITMENULOOP, so
                    ' the hook lasts for one menu loop.
                    If Me.pendingMenuLoopInit = True Then
                        Me.pendingMenuLoopInit = False
                    Else
                        Me.RemoveHook()
                    End If

                Case WM_EXITMENULOOP
                    Me.RemoveHook()

            End Select

            ' Every message, handled or not, is passed on to the next hook in the chain.
            Return NativeWindowMethods.CallNextHookEx(Me.hookHandle, ncode, wParam, lParam)
        End Function
#End Region 'HookProc

#Region "DrawBorders"
        Public Shared Sub DrawBorders(ByVal gr As Graphics, _
            ByVal style As UIElementBorderStyle, _
            ByVal sides As Border3DSide, _
            ByVal borderColor As Color, _
            ByVal borderColor3DBase As Color, _
            ByVal rect As Rectangle, _
            ByVal invalidRect As Rectangle, _
            ByVal flatMode As Boolean)

            ' The requested style is first adjusted for flatMode; if it is None or Default after
            ' that, nothing is drawn.
            style = DrawUtility.AdjustBorderStyle(style, flatMode)

            If style = UIElementBorderStyle.None OrElse style = UIElementBorderStyle.Default Then
                Return
            End If

            Select Case style
                Case UIElementBorderStyle.Solid
                    ' The flat styles draw with borderColor; the 3D styles below use
                    ' borderColor3DBase instead.
                    ControlPaint.DrawBorder(gr, rect, borderColor, ButtonBorderStyle.Solid)
                    Exit Select

                Case UIElementBorderStyle.Dashed
                    ControlPaint.DrawBorder(gr, rect, borderColor, ButtonBorderStyle.Dashed)
                    Exit Select

                Case UIElementBorderStyle.Dotted
                    ControlPaint.DrawBorder(gr, rect, borderColor, ButtonBorderStyle.Dotted)
                    Exit Select

                Case UIElementBorderStyle.Raised
                    ' Raised and Inset map to the Outset and Inset styles of ControlPaint, drawn
                    ' on the 3D base color.
                    ControlPaint.DrawBorder(gr, rect, borderColor3DBase, ButtonBorderStyle.Outset)
                    Exit Select

                Case UIElementBorderStyle.Inset
                    ControlPaint.DrawBorder(gr, rect, borderColor3DBase, ButtonBorderStyle.Inset)
                    Exit Select

                Case UIElementBorderStyle.InsetSoft
                    Dim color1 As Color = SystemColors.ControlDark
                    Dim color2 As Color = SystemColors.ControlLightLight
                    Dim style1 As ButtonBorderStyle = ButtonBorderStyle.Solid

                    ' When the base equals SystemColors.Control, the system dark and light-light
                    ' colors are used; any other base is darkened and lightened instead.
                    If borderColor3DBase <> SystemColors.Control Then
                        color1 = ControlPaint.Dark(borderColor3DBase)
                        color2 = ControlPaint.LightLight(borderColor3DBase)
                    End If

                    ' DrawBorder takes left, top, right and bottom in that order, so InsetSoft
                    ' draws dark left and top edges and light right and bottom edges, one pixel
                    ' each.
                    ControlPaint.DrawBorder( _
                        gr, rect, _
                        color1, 1, style1, _
                        color1, 1, style1, _
                        color2, 1, style1, _
                        color2, 1, style1 _
                        )

                    Exit Select

                Case UIElementBorderStyle.RaisedSoft
                    Dim color1 As Color = SystemColors.ControlLightLight
                    Dim color2 As Color = SystemColors.ControlDark
                    Dim style1 As ButtonBorderStyle = ButtonBorderStyle.Solid

                    If borderColor3DBase <> SystemColors.Control Then
                        color1 = ControlPaint.LightLight(borderColor3DBase)
                        color2 = ControlPaint.Dark(borderColor3DBase)
                    End If

                    ' The reverse of InsetSoft: light left and top edges, dark right and bottom
                    ' edges.
                    ControlPaint.DrawBorder( _
                        gr, rect, _
                        color1, 1, style1, _
                        color1, 1, style1, _
                        color2, 1, style1, _
                        color2, 1, style1 _
                        )

                    Exit Select

                Case UIElementBorderStyle.Etched
                    Dim i As Integer

                    ' Two passes: the outer pass is dark on the left and top and light on the
                    ' right and bottom, and the inner pass swaps the colors and shrinks rect by
                    ' one pixel on each side.
                    For i = 0 To 1
                        Dim color1 As Color = SystemColors.ControlDark
                        Dim color2 As Color = SystemColors.ControlLightLight
                        Dim style1 As ButtonBorderStyle = ButtonBorderStyle.Solid

                        If borderColor3DBase <> SystemColors.Control Then
                            color1 = ControlPaint.Dark(borderColor3DBase)
                            color2 = ControlPaint.LightLight(borderColor3DBase)
                        End If

                        If i = 1 Then
                            Dim temp As Color = color1
                            color1 = color2
                            color2 = temp

                            ' rect is passed ByVal, so shrinking it affects only this local copy.
                            rect.Inflate(-1, -1)
                        End If

                        ControlPaint.DrawBorder( _
                            gr, rect, _
                            color1, 1, style1, _
                            color1, 1, style1, _
                            color2, 1, style1, _
                            color2, 1, style1 _
                            )
                    Next

            End Select
        End Sub
#End Region 'DrawBorders

#Region "About"
        <EditorBrowsable(EditorBrowsableState.Never), _
        LocalizedCategory("LC_Design"), _
        ParenthesizePropertyName(True), _
        LocalizedDescription("LD_UltraContextMenuManager_P_About"), _
        DesignOnly(True), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Editor(GetType(AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public ReadOnly Property About() As Object
            Get
                ' Returns no value; the Editor attribute connects the property to
                ' AboutDialogEditor in the designer.
                Return Nothing
            End Get
        End Property
#End Region 'About

#Region "License"

        Private ReadOnly Property License() As UltraLicense Implements IUltraLicensedComponent.License
            Get
                Return Me._license
            End Get
        End Property

#End Region  'License

#Region "ContextMenu"

        <Browsable(False), _
        EditorBrowsable(EditorBrowsableState.Never)> _
        Public Property ContextMenu() As UltraContextMenu
            Get
                ' At run time the menu is created on the first read and owned by this manager. In
                ' design mode this only returns what the field holds, which can be Nothing.
                If Not Me.DesignMode AndAlso Me._menu Is Nothing Then
                    Me._menu = New UltraContextMenu()
                    Me._menu.Owner = Me
                End If
                Return Me._menu
            End Get
            Set(ByVal value As UltraContextMenu)
                ' Stores the menu as given, without setting its Owner.
                Me._menu = value
            End Set
        End Property

#End Region 'ContextMenu

#Region "UltraContextMenu"
        <DesignTimeVisible(False), _
        ToolboxItem(False), _
        ToolboxBitmap(GetType(UltraDockManager), "Menus.UltraContextMenu.bmp"), _
        Obsolete("This class is obsolete. Use the Infragistics.Win.IGContextMenu class instead")> _
        Public Class UltraContextMenu
            Inherits System.Windows.Forms.ContextMenu

            ''' <summary>
            ''' The manager whose styling this menu uses; OnPopup does no extra work while it is
            ''' Nothing.
            ''' </summary>
            Private _owner As UltraContextMenuManager = Nothing

            Public Sub New()
                MyBase.New()
            End Sub

            Public Sub New(ByVal menuItems As MenuItem())
                MyBase.New(menuItems)
            End Sub

            <Browsable(False)> _
            Public Property Owner() As UltraContextMenuManager
                Get
                    Return Me._owner
                End Get
                Set(ByVal Value As UltraContextMenuManager)
                    ' Assigning the current owner changes nothing, and Nothing is refused, so once
                    ' an owner is set it can only be replaced by another manager.
                    If Value Is _owner Then Return

                    If Value Is Nothing Then Throw New NotSupportedException(SR.GetString("LE_V2_Exception_36"))
                    _owner = Value
                End Set
            End Property


            Protected Overrides Sub OnPopup(ByVal e As EventArgs)
                If (Not Me.Owner Is Nothing) Then
                    Dim manager As UltraContextMenuManager = Me.Owner

                    ' Custom style switches owner drawing off for the item tree and installs no
                    ' hook.
                    If manager.Style = MenuStyle.Custom Then
                        manager.ResetOwnerDrawState(False, Me.MenuItems)
                    Else
                        ' The hook is installed before MyBase.OnPopup and before the menu window
                        ' is shown, so the hook can see that window's WM_CREATE.
                        manager.InstallHook()

                        ' A pending change is applied by clearing the flag and toggling owner
                        ' drawing off and on; otherwise owner drawing is only turned on.
                        If manager.dirtyMenus Then
                            manager.dirtyMenus = False
                            manager.ResetOwnerDrawState(False, Me.MenuItems)
                            manager.ResetOwnerDrawState(True, Me.MenuItems)
                        Else
                            manager.ResetOwnerDrawState(True, Me.MenuItems)
                        End If
                    End If
                End If

                ' The base call raises the Popup event after the styling setup.
                MyBase.OnPopup(e)
            End Sub
        End Class

#End Region 'UltraContextMenu

    End Class

#End Region 'UltraContextMenuManager Class

End Namespace
