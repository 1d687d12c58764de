' Holds the manager's configurable settings: the fields behind them, their getters and setters,
' and the designer's ShouldSerialize and Reset pairs for each. Most setters return early on an
' unchanged value, check the input, store it, and then raise NotifyPropChange with the matching
' PropertyIds member. Collection-like settings are created on first read, and each hooks
' SubObjectPropChanged to SubObjectPropChangeHandler, so edits inside them reach this manager. The
' dock area appearance holders link to the shared Appearances collection on every access. The
' Resolved properties choose an image list, image size or shadow flag from the stored settings,
' and some of them defer to MdiParentManager while merged. The DockWithinContainer setter tears
' down the old container completely before it sets up the new one.
#Region "Namespaces"

Imports System.IO
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Runtime.InteropServices
Imports System.ComponentModel.Design
Imports Infragistics.Shared
Imports System.ComponentModel.Design.Serialization
Imports Infragistics.Win.UltraWinToolbars.Design
Imports System.Reflection

#End Region ' Namespaces

Namespace Infragistics.Win.UltraWinToolbars

#Region "Win: UltraToolbarsManager"

    Partial Public Class UltraToolbarsManager
        Inherits UltraComponentControlManagerBase

#Region "Private Vars"

        ' public property storage
        Private _lockToolbars As Boolean
        ''' <summary>
        ''' The setter copies this flag into the font editor whenever that editor exists, so the two
        ''' stay in step. ShouldSerializeShowFontNamesInFont treats True as the default.
        ''' </summary>
        Private _showFontNamesInFont As Boolean
        ''' <summary>
        ''' Only the HideToolbars setter changes this, and only in design mode. ResetHideToolbars
        ''' writes it directly.
        ''' </summary>
        Private _hideToolbars As Boolean
        Private _mdiMergeable As Boolean
        Private _showMenuShadows As DefaultableBoolean
        ''' <summary>
        ''' The FloatingToolbarFadeDelay setter keeps this at zero or above. Zero is the value that
        ''' counts as default for serialization.
        ''' </summary>
        Private _floatingToolbarFadeDelay As Integer
        ''' <summary>
        ''' The setter keeps this at zero or above. 5000 is the value that counts as default for
        ''' serialization.
        ''' </summary>
        Private _showFullMenusDelay As Integer
        ''' <summary>
        ''' Compared against 32 by 32 when deciding whether to serialize. It is returned by the
        ''' resolved size properties when large images are in use.
        ''' </summary>
        Private _imageSizeLarge As Size
        ''' <summary>
        ''' Compared against 16 by 16 when deciding whether to serialize. It is returned by the
        ''' resolved size properties when small images are not chosen.
        ''' </summary>
        Private _imageSizeSmall As Size

        ' AppearanceHolders for non-BasePaneAppearance properties.
        Private _appearances As AppearancesCollection

        ' AppearanceHolders for BasePaneAppearance properties.


        ' private stuff
        Private _eventManager As ToolbarsEventManager
        ''' <summary>
        ''' Created on first read of MergedTools. ResetMergedTools drops it, which means a later
        ''' read builds a new empty one.
        ''' </summary>
        Private _mergedTools As MergedToolsCollection
        Private _optionSets As OptionSetsCollection
        ''' <summary>
        ''' Replaced only through the DockWithinContainer setter, so that the teardown of the old
        ''' container and the setup of the new one run in order.
        ''' </summary>
        Private _dockWithinContainer As Control
        Private _menuSettings As MenuSettings
        ''' <summary>
        ''' When this list is Nothing or has no images and it is the preferred list, the resolved
        ''' image list properties fall back to ImageListLarge.
        ''' </summary>
        Private _imageListSmall As System.Windows.Forms.ImageList
        ''' <summary>
        ''' When this list is Nothing or has no images and it is the preferred list, the resolved
        ''' image list properties fall back to ImageListSmall.
        ''' </summary>
        Private _imageListLarge As System.Windows.Forms.ImageList
        Private _menuAnimationStyle As MenuAnimationStyle
        Private _imageTransparentColor As System.Drawing.Color
        ''' <summary>
        ''' Read by the resolved image and size properties while merged. The MdiParentManager setter
        ''' never writes this field itself.
        ''' </summary>
        Private _mdiParentManager As UltraToolbarsManager
        Private _rightAlignedMenus As DefaultableBoolean
        ''' <summary>
        ''' Stored and returned unchanged by DesignerFlags, with no meaning given to its bits here.
        ''' </summary>
        Private _designerFlags As Integer
        ''' <summary>
        ''' Its DefaultValue attribute is All, so the designer serializes any other combination of
        ''' flags.
        ''' </summary>
        Private _runtimeCustomizationOptions As RuntimeCustomizationOptions

#End Region ' Private Vars

#Region "Appearances"

        ''' <summary>
        ''' Does nothing unless an appearance is present, so resetting an untouched manager raises
        ''' no change notification.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppearance()
            If HasAppearance Then
                Me.appearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.Appearance)
            End If
        End Sub

        ''' <summary>
        ''' Shared collection that the dock area appearance holders resolve against. The getter
        ''' never returns Nothing, because it builds and hooks a new collection whenever the field
        ''' is empty.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraToolbarsManager_P_Appearances")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property Appearances() As AppearancesCollection
            Get
                If Not Me._appearances Is Nothing Then
                    Return Me._appearances
                End If

                ' Hooking the handler right after creation means changes made inside any
                ' appearance of the new collection reach this manager from the start.
                Me._appearances = New AppearancesCollection(Me)
                AddHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                Return Me._appearances
            End Get
            Set(ByVal Value As AppearancesCollection)
                ' Assigning the same instance is a no-op, which avoids detaching and reattaching
                ' the handler for nothing.
                If Value Is Me._appearances Then
                    Return
                End If

                ' The old collection is unhooked before it is replaced, so it stops forwarding its
                ' changes here.
                If Not Me._appearances Is Nothing Then
                    RemoveHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me._appearances = Value

                ' Nothing is accepted. The next read of the getter then creates a fresh
                ' collection.
                If Not Me._appearances Is Nothing Then
                    AddHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
            End Set
        End Property

        ''' <summary>
        ''' Writes the collection only when it exists and holds at least one appearance. A
        ''' collection that was never created, or one that is empty, is left out.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeAppearances() As Boolean
            If Not Me._appearances Is Nothing AndAlso Me._appearances.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Detaches the handler and discards the collection rather than clearing it. No change
        ''' notification is raised, and the next read of Appearances builds an empty one.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overridable Sub ResetAppearances()
            If Not Me._appearances Is Nothing Then
                RemoveHandler Me._appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me._appearances = Nothing
            End If
        End Sub

#End Region ' Appearances

#Region "Properties"

#Region "Non-BrowsableProperties"

        ''' <summary>
        ''' Hidden from both the property grid and the editor's member list. The value passes
        ''' straight through without validation or notification.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        <Browsable(False)> _
        Public Property DesignerFlags() As Integer
            Get
                Return Me._designerFlags
            End Get
            Set(ByVal Value As Integer)
                Me._designerFlags = Value
            End Set
        End Property


#Region "BasePaneAppearance properties"

        ''' <summary>
        ''' Default appearance for the horizontal dock areas. The holder is created on first use and
        ''' its Collection is reassigned on every get and set, so a collection swapped in through
        ''' the Appearances setter is picked up.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        <LocalizedDescription("LD_UltraToolbarsManager_P_DockAreaAppearance")> _
        Public Property DockAreaAppearance() As AppearanceBase
            Get
                If Me.dockAreaAppearanceHolder Is Nothing Then
                    Me.dockAreaAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.dockAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' Calling the Appearances getter here also forces the shared collection into
                ' existence if it was reset.
                Me.dockAreaAppearanceHolder.Collection = Me.Appearances
                Return Me.dockAreaAppearanceHolder.Appearance
            End Get

            Set(ByVal Value As AppearanceBase)
                ' Returns early only when the holder already has an appearance and it is this same
                ' object. Assigning an object to an empty holder still stores it and still
                ' notifies.
                If Not Me.dockAreaAppearanceHolder Is Nothing AndAlso Me.dockAreaAppearanceHolder.HasAppearance AndAlso Value Is Me.dockAreaAppearanceHolder.Appearance Then
                    Return
                End If

                If Me.dockAreaAppearanceHolder Is Nothing Then
                    Me.dockAreaAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.dockAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me.dockAreaAppearanceHolder.Collection = Me.Appearances
                Me.dockAreaAppearanceHolder.Appearance = Value
                Me.NotifyPropChange(PropertyIds.DockAreaAppearance)
            End Set
        End Property

        ''' <summary>
        ''' Unlike the DockAreaAppearance getter, this check never creates the holder, so reading it
        ''' has no side effects.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property HasDockAreaAppearance() As Boolean
            Get
                Return Not Me.dockAreaAppearanceHolder Is Nothing AndAlso Me.dockAreaAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Both conditions must hold, because a holder with an appearance may still report that it
        ''' has nothing to serialize.
        ''' </summary>
        Protected Function ShouldSerializeDockAreaAppearance() As Boolean
            Return Me.HasDockAreaAppearance AndAlso Me.dockAreaAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Raises DockAreaAppearance only when there was something to reset.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDockAreaAppearance()
            If Me.HasDockAreaAppearance Then
                Me.dockAreaAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.DockAreaAppearance)
            End If
        End Sub

        ''' <summary>
        ''' Provides access to the default vertical dock area appearance.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        <LocalizedDescription("LD_UltraToolbarsManager_P_DockAreaVerticalAppearance")> _
        Public Property DockAreaVerticalAppearance() As AppearanceBase
            Get
                ' Uses the same lazy pattern as DockAreaAppearance, but with its own holder, so
                ' vertical dock areas can differ from horizontal ones while both draw from the
                ' same Appearances collection.
                If Me.dockAreaVerticalAppearanceHolder Is Nothing Then
                    Me.dockAreaVerticalAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.dockAreaVerticalAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me.dockAreaVerticalAppearanceHolder.Collection = Me.Appearances
                Return Me.dockAreaVerticalAppearanceHolder.Appearance
            End Get

            Set(ByVal Value As AppearanceBase)
                ' Same early-exit rule as the horizontal setter: the same object is skipped only
                ' when the holder already has an appearance.
                If Not Me.dockAreaVerticalAppearanceHolder Is Nothing AndAlso Me.dockAreaVerticalAppearanceHolder.HasAppearance AndAlso Value Is Me.dockAreaVerticalAppearanceHolder.Appearance Then
                    Return
                End If

                If Me.dockAreaVerticalAppearanceHolder Is Nothing Then
                    Me.dockAreaVerticalAppearanceHolder = New AppearanceHolder()
                    AddHandler Me.dockAreaVerticalAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me.dockAreaVerticalAppearanceHolder.Collection = Me.Appearances
                Me.dockAreaVerticalAppearanceHolder.Appearance = Value
                Me.NotifyPropChange(PropertyIds.DockAreaVerticalAppearance)
            End Set
        End Property

        ''' <summary>
        ''' Reports a vertical appearance only when the holder exists and has one. It never creates
        ''' the holder.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property HasDockAreaVerticalAppearance() As Boolean
            Get
                Return Not Me.dockAreaVerticalAppearanceHolder Is Nothing AndAlso Me.dockAreaVerticalAppearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Serializes only when an appearance is present and the holder itself reports content to
        ''' write.
        ''' </summary>
        Protected Function ShouldSerializeDockAreaVerticalAppearance() As Boolean
            Return Me.HasDockAreaVerticalAppearance AndAlso Me.dockAreaVerticalAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Raises DockAreaVerticalAppearance only when an appearance was actually present and
        ''' reset.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDockAreaVerticalAppearance()
            If Me.HasDockAreaVerticalAppearance Then
                Me.dockAreaVerticalAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.DockAreaVerticalAppearance)
            End If
        End Sub


#End Region ' BasePaneAppearance properties

#End Region ' Non-BrowsableProperties

#Region "Public Properties"

        ''' <summary>
        ''' Sets the control the manager docks into. Teardown of the old container always finishes
        ''' before setup of the new one begins, and docking areas are built only once the manager is
        ''' Initialized.
        ''' </summary>
        <LocalizedCategory("LC_Behavior")> _
        <TypeConverter(GetType(Design.DockWithinContainerConverter))> _
        <LocalizedDescription("LD_UltraToolbarsManager_P_DockWithinContainer")> _
        Public Property DockWithinContainer() As Control
            Get
                Return Me._dockWithinContainer
            End Get

            Set(ByVal Value As Control)
                ' Reassigning the same control returns before any teardown, so the docking areas
                ' aren't destroyed and rebuilt.
                If Value Is Me._dockWithinContainer Then
                    Return
                End If

                ' Checked before anything else, including for Nothing, so a container set on an
                ' ancestor form can't be changed or cleared through this property.
                If Me.containerSetOnAncestorForm Then
                    Throw New NotSupportedException(SR.GetString("LE_V2_Exception_112"))
                End If

                ' Clearing the container skips this check, because Nothing can't conflict with
                ' another manager.
                If Not Value Is Nothing Then
                    ' this method verifies that the given dockcontainer isn't already
                    ' managed by another manager (including unmerged mdi parent's)
                    Try
                        ' When the check fails in design mode, the exception is swallowed and the
                        ' old container stays in place. At run time the same exception is
                        ' rethrown.
                        Me.VerifyNotAlreadyManaged(Value)
                    Catch
                        ' silently fail .. problem: if we throw the exception here. vs (for some users)
                        ' leaves the value in the prop grid.
                        If Me.DesignMode Then
                            Return
                        Else
                            Throw
                        End If
                    End Try
                End If

                ' Clean current dockWithinContainer if there is one
                ' 
                If Not Me._dockWithinContainer Is Nothing Then
                    ' Edit mode is forced to end only at run time, before events are unhooked and
                    ' the docking areas are destroyed.
                    If Not Me.DesignMode Then
                        Me.ForceExitEditMode()
                    End If
                    Me.UnhookFormEvents()
                    Me.DestroyDockingAreas()
                    Me.UnregisterDockWithinContainer()

                    ' The old reference is cleared before setup runs, so nothing after this point
                    ' still points at the old container.
                    Me._dockWithinContainer = Nothing
                End If

                ' Apply new dockWithinContainer if there is one
                ' 
                Me.InitializeDockWithinContainer(Value)

                ' Before initialization, only InitializeDockWithinContainer runs. The fill control
                ' check, dock area creation and toolbar placement are left for later, and they are
                ' skipped entirely when the container is cleared.
                If Me.Initialized AndAlso Not Value Is Nothing Then
                    Me.CheckForFillControl(Value)
                    Me.CreateDockingAreas(Value)
                    Me.InitializeDockAreaToolbars()
                End If

                ' Runs whether the container was set or cleared, using whichever form FindForm
                ' returns now.
                Me.CheckIfMdiClientSubclasserNeeded(Me.FindForm())

                ' Notification comes after the new container is fully set up, so listeners see the
                ' finished state.
                Me.NotifyPropChange(PropertyIds.DockWithinContainer)

                ' The message filter follows the new value: it is added for a container and
                ' removed when the container is cleared.
                If Not Value Is Nothing Then
                    Me.AddMessageFilter()
                Else
                    Me.RemoveMessageFilter()
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeDockWithinContainer() As Boolean
            ' Nothing is the only default, so any assigned container is written out.
            Return Not Me._dockWithinContainer Is Nothing
        End Function

        ''' <summary>
        ''' Resets the <see cref="DockWithinContainer"/> property back to (none).
        ''' </summary>
        ''' <seealso cref="DockWithinContainer"/>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDockWithinContainer()
            ' Goes through the setter, so clearing runs the full teardown and removes the message
            ' filter.
            If Not Me._dockWithinContainer Is Nothing Then
                Me.DockWithinContainer = Nothing
            End If
        End Sub


        ''' <summary>
        ''' Returns the ToolbarsEventManager instance.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property EventManager() As ToolbarsEventManager
            Get
                ' Created on first read and handed this manager. Every later read returns the same
                ' instance.
                If Me._eventManager Is Nothing Then
                    Me._eventManager = New ToolbarsEventManager(Me)
                End If

                Return Me._eventManager
            End Get
        End Property


        ''' <summary>
        ''' Zero or more. A negative value throws ArgumentOutOfRangeException before anything is
        ''' stored.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraToolbarsManager_P_FloatingToolbarFadeDelay")> _
        Public Property FloatingToolbarFadeDelay() As Integer
            Get
                Return Me._floatingToolbarFadeDelay
            End Get
            Set(ByVal Value As Integer)
                If Value = Me._floatingToolbarFadeDelay Then
                    Return
                End If

                ' An unchanged value has already returned, so this range check applies only to new
                ' values. For example, -1 throws, while 0 and 250 are accepted.
                If Value < 0 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_97"), SR.GetString("LE_V2_Exception_98"))
                End If

                Me._floatingToolbarFadeDelay = Value

                Me.NotifyPropChange(PropertyIds.FloatingToolbarFadeDelay)

                ' Runs after the value is stored and announced, so the timer check sees the new
                ' delay.
                Me.CheckFloatingToolbarFadeTimerState()
            End Set
        End Property

        Protected Friend Function ShouldSerializeFloatingToolbarFadeDelay() As Boolean
            ' Zero counts as the default. A delay of 0 is not serialized, while 250 is.
            Return Not Me._floatingToolbarFadeDelay = 0
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetFloatingToolbarFadeDelay()
            ' Goes through the setter, so the notification and the timer check both run.
            Me.FloatingToolbarFadeDelay = 0
        End Sub


        ''' <summary>
        ''' Hidden from the property grid and the editor's member list, but still serialized. It
        ''' takes effect only while the designer is active.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_P_HideToolbars")> _
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Property HideToolbars() As Boolean
            Get
                Return Me._hideToolbars
            End Get
            Set(ByVal Value As Boolean)
                ' Outside design mode, assignments are ignored without any error and the getter
                ' keeps returning the old value.
                If Value <> Me._hideToolbars AndAlso Me.DesignMode Then

                    Me._hideToolbars = Value

                    ' update visibility of all toolbars
                    Me.EvaluateToolbarVisibility()

                    ' flag the form As being dirty
                    Dim cs As IComponentChangeService = TryCast(Me.GetService(GetType(IComponentChangeService)), IComponentChangeService)
                    If Not cs Is Nothing Then
                        ' Passing Nothing for the member and for both values reports that the
                        ' component changed as a whole.
                        cs.OnComponentChanged(Me, Nothing, Nothing, Nothing)
                    End If
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overridable Sub ResetHideToolbars()
            ' Writes the field directly. Toolbar visibility is not re-evaluated, and no change is
            ' reported.
            Me._hideToolbars = False
        End Sub

        ''' <summary>
        ''' Returns or sets the imagelist to use for the 16x16 images for tools.
        ''' </summary>
        ''' <remarks>
        ''' The images from this imagelist are used when the bar is shown
        ''' using a small image style.
        ''' </remarks>
        <LocalizedDescription("LD_UltraToolbarsManager_P_ImageListSmall")> _
        <LocalizedCategory("LC_Behavior")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ImageListSmall() As System.Windows.Forms.ImageList
            Get
                Return Me._imageListSmall
            End Get
            Set(ByVal Value As System.Windows.Forms.ImageList)
                ' Reassigning the same list returns early and raises no notification.
                If Value Is Me._imageListSmall Then
                    Return
                End If
                Me._imageListSmall = Value

                Me.NotifyPropChange(PropertyIds.ImageListSmall)
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeImageListSmall() As Boolean
            ' Any assigned list is serialized. Nothing is the only default.
            Return Not Me._imageListSmall Is Nothing
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overridable Sub ResetImageListSmall()
            ' Writes the field directly, without raising ImageListSmall.
            Me._imageListSmall = Nothing
        End Sub

        ''' <summary>
        ''' Returns or sets the imagelist to use for the 32x32 images for tools.
        ''' </summary>
        ''' <remarks>
        ''' The images from this imagelist are used when the bar is shown
        ''' using a large image style.
        ''' </remarks>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraToolbarsManager_P_ImageListLarge")> _
        Public Property ImageListLarge() As System.Windows.Forms.ImageList
            Get
                Return Me._imageListLarge
            End Get
            Set(ByVal Value As System.Windows.Forms.ImageList)
                ' Reassigning the same list returns early and raises no notification.
                If Value Is Me._imageListLarge Then
                    Return
                End If

                Me._imageListLarge = Value

                Me.NotifyPropChange(PropertyIds.ImageListLarge)
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeImageListLarge() As Boolean
            ' Any assigned list is serialized. Nothing is the only default.
            Return Not Me._imageListLarge Is Nothing
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overridable Sub ResetImageListLarge()
            ' Writes the field directly, without raising ImageListLarge.
            Me._imageListLarge = Nothing
        End Sub


        ''' <summary>
        ''' Picks the list for menu images. The preferred list is used only when it exists and holds
        ''' at least one image; otherwise the other list is returned, even if that one is Nothing.
        ''' For example, with large menu images chosen and an empty ImageListLarge, ImageListSmall
        ''' is returned.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property ImageListMenuResolved() As System.Windows.Forms.ImageList
            Get

                ' While merged into a parent, the parent's UseLargeImagesOnMenu decides large or
                ' small, but the lists returned are still this manager's own.
                If Not Me.MdiParentManager Is Nothing AndAlso Me.IsMdiMerged Then

                    If Me.MdiParentManager.UseLargeImagesOnMenu Then
                        ' A large list that is Nothing or has zero images falls back to the small
                        ' list, which is returned unchecked.
                        If Not Me.ImageListLarge Is Nothing AndAlso Me.ImageListLarge.Images.Count > 0 Then
                            Return Me.ImageListLarge
                        Else
                            Return Me.ImageListSmall
                        End If
                    Else
                        ' A small list that is Nothing or has zero images falls back to the large
                        ' list, which is returned unchecked.
                        If Not Me.ImageListSmall Is Nothing AndAlso Me.ImageListSmall.Images.Count > 0 Then
                            Return Me.ImageListSmall
                        Else
                            Return Me.ImageListLarge
                        End If
                    End If
                End If

                ' When not merged, this manager's own UseLargeImagesOnMenu decides, with the same
                ' fallback between the two lists.
                If Me.UseLargeImagesOnMenu Then
                    If Not Me.ImageListLarge Is Nothing AndAlso Me.ImageListLarge.Images.Count > 0 Then
                        Return Me.ImageListLarge
                    Else
                        Return Me.ImageListSmall
                    End If
                Else
                    If Not Me.ImageListSmall Is Nothing AndAlso Me.ImageListSmall.Images.Count > 0 Then
                        Return Me.ImageListSmall
                    Else
                        Return Me.ImageListLarge
                    End If
                End If
            End Get
        End Property


        ''' <summary>
        ''' Picks the list for toolbar images by the same rules as ImageListMenuResolved, keyed on
        ''' UseLargeImagesOnToolbar instead.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property ImageListToolbarResolved() As System.Windows.Forms.ImageList
            Get
                ' While merged, the parent's toolbar setting decides large or small, but the lists
                ' returned are this manager's own.
                If Not Me.MdiParentManager Is Nothing AndAlso Me.IsMdiMerged Then
                    If Me.MdiParentManager.UseLargeImagesOnToolbar Then
                        If Not Me.ImageListLarge Is Nothing AndAlso Me.ImageListLarge.Images.Count > 0 Then
                            Return Me.ImageListLarge
                        Else
                            Return Me.ImageListSmall
                        End If
                    Else
                        If Not Me.ImageListSmall Is Nothing AndAlso Me.ImageListSmall.Images.Count > 0 Then
                            Return Me.ImageListSmall
                        Else
                            Return Me.ImageListLarge
                        End If
                    End If
                End If

                ' When not merged, this manager's UseLargeImagesOnToolbar decides. An empty
                ' preferred list falls back to the other one.
                If Me.UseLargeImagesOnToolbar Then
                    If Not Me.ImageListLarge Is Nothing AndAlso Me.ImageListLarge.Images.Count > 0 Then
                        Return Me.ImageListLarge
                    Else
                        Return Me.ImageListSmall
                    End If
                Else
                    If Not Me.ImageListSmall Is Nothing AndAlso Me.ImageListSmall.Images.Count > 0 Then
                        Return Me.ImageListSmall
                    Else
                        Return Me.ImageListLarge
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Specifies the size of the 32 x 32 image.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Setting this property to a non-square size allows you to 
        ''' specify image size of rectangular images if desired. </p>
        ''' <seealso cref="ImageListLarge"/>
        ''' <seealso cref="ImageListSmall"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraToolbarsManager_P_ImageSizeLarge")> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property ImageSizeLarge() As Size
            Get
                Return Me._imageSizeLarge
            End Get
            Set(ByVal Value As Size)
                ' Size is compared by width and height, so 32 by 24 counts as a change from 32 by
                ' 32.
                If Value = Me._imageSizeLarge Then
                    Return
                End If

                Me._imageSizeLarge = Value

                Me.NotifyPropChange(PropertyIds.ImageSizeLarge)
            End Set
        End Property

        Protected Friend Function ShouldSerializeImageSizeLarge() As Boolean
            ' 32 by 32 is the default. For example, 32 by 24 is serialized, while 32 by 32 is not.
            Return Me._imageSizeLarge <> New Size(32, 32)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetImageSizeLarge()
            ' Goes through the setter, so ImageSizeLarge is raised if the size actually changes.
            Me.ImageSizeLarge = New Size(32, 32)
        End Sub


        ''' <summary>
        ''' Specifies the size of the 16x16 images.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Setting this property to a non-square size allows you to 
        ''' specify image size of rectangular images if desired. </p>
        ''' <seealso cref="ImageListLarge"/>
        ''' <seealso cref="ImageListSmall"/>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraToolbarsManager_P_ImageSizeSmall")> _
        Public Property ImageSizeSmall() As Size
            Get
                Return Me._imageSizeSmall
            End Get
            Set(ByVal Value As Size)
                ' An equal width and height returns early without notification.
                If Value = Me._imageSizeSmall Then
                    Return
                End If

                Me._imageSizeSmall = Value

                Me.NotifyPropChange(PropertyIds.ImageSizeSmall)
            End Set
        End Property

        Protected Friend Function ShouldSerializeImageSizeSmall() As Boolean
            ' 16 by 16 is the default. Any other size, such as 16 by 20, is serialized.
            Return Me._imageSizeSmall <> New Size(16, 16)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetImageSizeSmall()
            ' Goes through the setter, so ImageSizeSmall is raised if the size actually changes.
            Me.ImageSizeSmall = New Size(16, 16)
        End Sub

        ''' <summary>
        ''' Unlike ImageListMenuResolved, a merged manager takes the parent's whole resolved size,
        ''' not just its large-or-small choice. The call repeats up the chain if the parent is
        ''' itself merged.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property ImageSizeMenuResolved() As Size
            Get
                If Not Me.MdiParentManager Is Nothing AndAlso Me.IsMdiMerged Then
                    Return Me.MdiParentManager.ImageSizeMenuResolved
                End If

                ' When not merged, large images select ImageSizeLarge. Otherwise ImageSizeSmall is
                ' returned, with no check on the image lists.
                If Me.UseLargeImagesOnMenu Then
                    Return Me.ImageSizeLarge
                Else
                    Return Me.ImageSizeSmall
                End If
            End Get
        End Property

        ''' <summary>
        ''' While merged, this returns the parent's resolved toolbar size. Otherwise it returns the
        ''' large or small size, depending on UseLargeImagesOnToolbar.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ImageSizeToolbarResolved() As Size
            Get
                If Not Me.MdiParentManager Is Nothing AndAlso Me.IsMdiMerged Then
                    Return Me.MdiParentManager.ImageSizeToolbarResolved
                End If

                If Me.UseLargeImagesOnToolbar Then
                    Return Me.ImageSizeLarge
                Else
                    Return Me.ImageSizeSmall
                End If
            End Get
        End Property


        ''' <summary>
        ''' Specifies the transparent color for images.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Setting this property to a value allows you to 
        ''' specify the color to be treated as transparent when images are displayed.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraToolbarsManager_P_ImageTransparentColor")> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property ImageTransparentColor() As System.Drawing.Color
            Get
                Return Me._imageTransparentColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                ' Color equality also compares the known-color state, so a color built from ARGB
                ' values matching Transparent counts as a change.
                If Value = Me._imageTransparentColor Then
                    Return
                End If

                Me._imageTransparentColor = Value

                Me.NotifyPropChange(PropertyIds.ImageTransparentColor)
            End Set
        End Property

        Protected Friend Function ShouldSerializeImageTransparentColor() As Boolean
            ' Color.Transparent counts as the default. Any other color, including one built from
            ' equal ARGB values, is serialized.
            Return Me._imageTransparentColor <> Color.Transparent
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetImageTransparentColor()
            ' Goes through the setter, so ImageTransparentColor is raised when the stored color
            ' differs.
            Me.ImageTransparentColor = Color.Transparent
        End Sub

        ''' <summary>
        ''' Specifies whether toolbars are Locked in design mode
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Tools programatically added are always addable regardless
        ''' of the setting of this property.</p>
        ''' <p class="body">The default is False, meaning that tools are addable at design time.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraToolbarsManager_P_LockToolbars")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property LockToolbars() As Boolean
            Get
                Return Me._lockToolbars
            End Get
            Set(ByVal Value As Boolean)
                ' Unchanged values return early, so repeated assignments raise no notification.
                If Value = Me._lockToolbars Then
                    Return
                End If

                Me._lockToolbars = Value

                Me.NotifyPropChange(PropertyIds.LockToolbars)
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetLockToolbars()
            ' Goes through the setter. There is no ShouldSerialize method here, so serialization
            ' follows the designer's own rules for this property.
            Me.LockToolbars = False
        End Sub


        ''' <summary>
        ''' Once the manager is Initialized and has been merged at least once, this can't be
        ''' changed. Before initialization, for example while the designer is loading, any change is
        ''' accepted.
        ''' </summary>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraToolbarsManager_P_MdiMergeable")> _
        Public Property MdiMergeable() As Boolean
            Get
                Return Me._mdiMergeable
            End Get
            Set(ByVal Value As Boolean)
                If Value = Me._mdiMergeable Then
                    Return
                End If

                ' Both conditions are needed, so a manager that was never merged can still change
                ' this at run time.
                If Me.Initialized AndAlso Me.hasBeenMergedAtLeastOnce Then
                    Throw New InvalidOperationException(SR.GetString("LER_Exception_14"))
                End If

                Me._mdiMergeable = Value

                Me.NotifyPropChange(PropertyIds.MdiMergeable)
            End Set
        End Property

        Protected Function ShouldSerializeMdiMergeable() As Boolean
            ' True counts as the default, so only False is serialized.
            Dim defaultMergeable As Boolean = True
            Return Not Me._mdiMergeable = defaultMergeable
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMdiMergeable()
            ' Goes through the setter, so this throws if the manager is initialized and has
            ' already been merged.
            Me.MdiMergeable = True
        End Sub

        ''' <summary>
        ''' The manager of the active mdi child form.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property MdiParentManager() As UltraToolbarsManager
            Get
                ' The field is never written in this setter. It reflects what was stored
                ' elsewhere.
                Return Me._mdiParentManager
            End Get
            Set(ByVal Value As UltraToolbarsManager)
                If Value Is Me._mdiParentManager Then
                    Return
                End If

                ' A manager can't be its own parent.
                If Value Is Me Then
                    Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_119"))
                End If

                ' A mergeable manager can't have a parent manager. This check runs even when Value
                ' is Nothing.
                If Me._mdiMergeable Then
                    Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_118"))
                End If

                If Not Me._mdiParentManager Is Nothing Then
                    ' We should not get into a situation where we have one mdi parent manager
                    ' for different sets of manager objects. This does not meet the requirements
                    ' for MDI merging.
                    If Me._mdiParentManager.MdiMergeable Then
                        Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_118"))
                    End If

                    ' The old parent stops treating this manager as its active child before the
                    ' new parent takes it.
                    Me._mdiParentManager.ActiveMdiChildManager = Nothing
                End If

                If Not Value Is Nothing Then
                    ' Assigning Nothing only detaches from the old parent. A non-Nothing value
                    ' makes this manager the new parent's active child.
                    Value.ActiveMdiChildManager = Me
                End If
            End Set
        End Property

        ''' <summary>
        ''' Specifies the animation style of the menus.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">This applies to when menus become visible, and currently applies
        ''' to popup menus. (e.g., recent file list or MDI child list).</p>
        ''' <seealso cref="MenuAnimationStyle"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraToolbarsManager_P_MenuAnimationStyle")> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property MenuAnimationStyle() As MenuAnimationStyle
            Get
                Return Me._menuAnimationStyle
            End Get
            Set(ByVal Value As MenuAnimationStyle)
                ' Unchanged values return before validation.
                If Value = Me._menuAnimationStyle Then
                    Return
                End If

                ' Values that aren't declared members of MenuAnimationStyle, such as an
                ' out-of-range number cast to the type, throw before anything is stored.
                If Not [Enum].IsDefined(GetType(MenuAnimationStyle), Value) Then
                    Throw New InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_99"))
                End If

                Me._menuAnimationStyle = Value

                Me.NotifyPropChange(PropertyIds.MenuAnimationStyle)
            End Set
        End Property

        Protected Friend Function ShouldSerializeMenuAnimationStyle() As Boolean
            ' None counts as the default. Any other defined style is serialized.
            Return Me._menuAnimationStyle <> MenuAnimationStyle.None
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMenuAnimationStyle()
            ' Goes through the setter, so the notification fires if the style changes.
            Me.MenuAnimationStyle = MenuAnimationStyle.None
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        <LocalizedCategory("LC_Data")> _
        <LocalizedDescription("LD_UltraToolbarsManager_P_MenuSettings")> _
        Public ReadOnly Property MenuSettings() As MenuSettings
            Get
                ' Created on first read and hooked so that its changes reach this manager. Later
                ' reads return the same object.
                If Me._menuSettings Is Nothing Then
                    Me._menuSettings = New MenuSettings(Me)
                    AddHandler Me._menuSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._menuSettings
            End Get
        End Property

        Protected Function ShouldSerializeMenuSettings() As Boolean
            ' Reading through the getter first guarantees that the field exists before
            ' ForceSerialization is read from it.
            Return Me.MenuSettings.ShouldSerialize() OrElse Me._menuSettings.ForceSerialization
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMenuSettings()
            ' Checks the field rather than the property, so resetting never creates settings that
            ' weren't there.
            If Me._menuSettings IsNot Nothing Then
                Me._menuSettings.Reset()
            End If
        End Sub

        ''' <summary>
        ''' Contains tools that were merged into this manager.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        <Browsable(False)> _
        <LocalizedCategory("LC_Data")> _
        <LocalizedDescription("LD_UltraToolbarsManager_P_MergedTools")> _
        Public ReadOnly Property MergedTools() As MergedToolsCollection
            Get
                ' Created on first read and hooked to SubObjectPropChangeHandler. ResetMergedTools
                ' clears the field so that this runs again.
                If Me._mergedTools Is Nothing Then
                    Me._mergedTools = New MergedToolsCollection(Me)

                    AddHandler Me._mergedTools.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._mergedTools
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeMergedTools() As Boolean
            ' Written only when the collection exists and holds at least one tool.
            If Not Me._mergedTools Is Nothing AndAlso Me._mergedTools.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overridable Sub ResetMergedTools()
            ' Detaches the handler and discards the collection. No change notification is raised.
            If Not Me._mergedTools Is Nothing Then
                RemoveHandler Me._mergedTools.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me._mergedTools = Nothing
            End If
        End Sub

        ''' <summary>
        ''' A collection of <see cref="OptionSet"/> objects shared by various tools in the tool collection.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">For instance, RadioButtonTool have GroupName properties. Two or more RadioButtonTool can
        ''' set their GroupName properties to the Key of an OptionSet. At runtime, one of RadioButtonTool is pushed in by the user 
        ''' the rest get unchecked just like if they belonged to the same group name.</p>
        ''' <seealso cref="OptionSet"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraToolbarsManager_P_OptionSets")> _
        <LocalizedCategory("LC_Data")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        <Editor(GetType(Design.OptionSetsCollectionTypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public ReadOnly Property OptionSets() As OptionSetsCollection
            Get
                ' Created on first read and hooked to SubObjectPropChangeHandler. ResetOptionSets
                ' keeps this object and changes only its contents.
                If Me._optionSets Is Nothing Then
                    Me._optionSets = New OptionSetsCollection(Me)

                    AddHandler Me._optionSets.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._optionSets
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeOptionSets() As Boolean
            ' Written only when the collection exists and holds at least one option set.
            If Not Me._optionSets Is Nothing AndAlso Me._optionSets.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overridable Sub ResetOptionSets()
            ' Unlike ResetMergedTools, the collection object and its handler are kept. Only its
            ' items are removed.
            If Not Me._optionSets Is Nothing Then

                'If we are in the designer, then only remove the optionsets collection that were
                'not inherited.
                If DesignMode AndAlso hasInheritedOptionSets Then
                    Dim i As Integer = 0
                    While i < _optionSets.Count
                        If Not _optionSets(i).Inherited Then
                            _optionSets.RemoveAt(i)
                            ' RemoveAt shifts the later items down, so the index is stepped back
                            ' to examine the item now at this position. For example, with
                            ' inherited A, own B and own C, index 1 removes B, stays at 1, then
                            ' removes C, leaving only A.
                            i -= 1
                        End If
                        i += 1
                    End While
                Else
                    Me._optionSets.Clear()
                End If


            End If
        End Sub

        ''' <summary>
        ''' The DefaultValue attribute, rather than a ShouldSerialize method, tells the designer
        ''' that Default is not written out.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbarsManager_P_RightAlignedMenus")> _
        <LocalizedCategory("LC_Behavior")> _
        <DefaultValue(DefaultableBoolean.Default)> _
        Public Property RightAlignedMenus() As DefaultableBoolean
            Get
                Return Me._rightAlignedMenus
            End Get
            Set(ByVal Value As DefaultableBoolean)
                If Value = Me._rightAlignedMenus Then
                    Return
                End If

                Me._rightAlignedMenus = Value

                ' Raised only for an actual change, because equal values returned above.
                Me.NotifyPropChange(PropertyIds.RightAlignedMenus)
            End Set
        End Property

        ''' <summary>
        ''' Edited as combinable flags. Its DefaultValue of All means the designer writes out only
        ''' other combinations.
        ''' </summary>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraToolbarsManager_P_RuntimeCustomizationOptions")> _
        <Editor(GetType(Infragistics.Win.Design.FlagsEnumUITypeEditor), GetType(UITypeEditor))> _
        <DefaultValue(RuntimeCustomizationOptions.All)> _
        Public Property RuntimeCustomizationOptions() As RuntimeCustomizationOptions
            Get
                Return Me._runtimeCustomizationOptions
            End Get
            Set(ByVal value As RuntimeCustomizationOptions)
                ' An unchanged combination of flags exits without notification.
                If value = _runtimeCustomizationOptions Then
                    Exit Property
                End If

                _runtimeCustomizationOptions = value
                Me.NotifyPropChange(PropertyIds.RuntimeCustomizationOptions)
            End Set
        End Property

        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraToolbarsManager_P_ShowFontNamesInFont")> _
        Public Property ShowFontNamesInFont() As Boolean
            Get
                Return Me._showFontNamesInFont
            End Get
            Set(ByVal Value As Boolean)
                If Value = Me._showFontNamesInFont Then
                    Return
                End If

                Me._showFontNamesInFont = Value

                ' The font editor is updated only if it already exists.
                If Not Me.fontEditor Is Nothing Then
                    Me.fontEditor.ShowFontNamesInFont = Value
                End If

                ' Notification is raised after both the field and any existing font editor hold
                ' the new value.
                Me.NotifyPropChange(PropertyIds.ShowFontNamesInFont)
            End Set
        End Property

        Protected Function ShouldSerializeShowFontNamesInFont() As Boolean
            ' True counts as the default, so only False is serialized.
            Dim defaultShowFontNamesInFont As Boolean = True
            Return Not Me._showFontNamesInFont = defaultShowFontNamesInFont
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetShowFontNamesInFont()
            ' Goes through the setter, so an existing font editor is updated too.
            Me.ShowFontNamesInFont = True
        End Sub

        <LocalizedDescription("LD_UltraToolbarsManager_P_ShowFullMenusDelay")> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property ShowFullMenusDelay() As Integer
            Get
                Return Me._showFullMenusDelay
            End Get
            Set(ByVal Value As Integer)

                ' Unchanged values return before the range check.
                If Value = Me._showFullMenusDelay Then
                    Return
                End If

                ' A negative delay throws before anything is stored. Zero is accepted.
                If Value < 0 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_V2_Exception_100"), SR.GetString("LE_V2_Exception_98"))
                End If

                Me._showFullMenusDelay = Value

                Me.NotifyPropChange(PropertyIds.ShowFullMenusDelay)

            End Set
        End Property

        Protected Friend Function ShouldSerializeShowFullMenusDelay() As Boolean
            ' 5000 counts as the default. For example, 3000 is serialized, while 5000 is not.
            Return Not Me._showFullMenusDelay = 5000
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetShowFullMenusDelay()
            ' Goes through the setter, so ShowFullMenusDelay is raised if the value actually
            ' changes.
            Me.ShowFullMenusDelay = 5000
        End Sub

        <LocalizedCategory("LC_Appearance")> _
        <LocalizedDescription("LD_UltraToolbarsManager_P_ShowMenuShadows")> _
        Public Property ShowMenuShadows() As DefaultableBoolean
            Get
                Return Me._showMenuShadows
            End Get
            Set(ByVal Value As DefaultableBoolean)
                ' Unchanged values return early and raise no notification.
                If Value = Me._showMenuShadows Then
                    Return
                End If

                Me._showMenuShadows = Value

                Me.NotifyPropChange(PropertyIds.ShowMenuShadows)
            End Set
        End Property

        Protected Function ShouldSerializeShowMenuShadows() As Boolean
            ' Only True or False are written. Default is not.
            Return Not Me._showMenuShadows = DefaultableBoolean.Default
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetShowMenuShadows()
            ' Goes through the setter, so ShowMenuShadows is raised if an explicit value was set.
            Me.ShowMenuShadows = DefaultableBoolean.Default
        End Sub

        ''' <summary>
        ''' Reduces the tri-state setting to a flag the menus can use.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property ShowMenuShadowsResolved() As Boolean
            Get
                ' During customization, shadows are always off, whatever the setting.
                If Me.Customizing Then
                    Return False
                End If

                ' An explicit True or False wins. For example, True gives shadows with any style.
                If Me._showMenuShadows <> DefaultableBoolean.Default Then
                    Return Me._showMenuShadows = DefaultableBoolean.True
                Else
                    ' With Default, shadows are on only for the XP, 2003 and VS2005 group of
                    ' styles, excluding VisualStudio2005 itself. So Default with Style set to
                    ' VisualStudio2005 resolves to False.
                    Return Me.IsXpOr2003OrVS2005Style AndAlso Me.Style <> ToolbarStyle.VisualStudio2005
                End If
            End Get
        End Property


#End Region ' Public Properties

#End Region ' Properties

    End Class

#End Region ' Ultra: UltraToolbarsManager


End Namespace
