#Region "Imports"

Imports System.Runtime.InteropServices

Imports System.ComponentModel
Imports System.ComponentModel.Design

Imports Infragistics.Win.UltraWinTabs
Imports Infragistics.Shared
Imports System.Drawing.Imaging
Imports System.IO
Imports Infragistics.Shared.Serialization
Imports System.Windows.Forms.Design

#End Region ' Imports

Namespace Infragistics.Win.UltraWinTabControl

    ''' <summary>
    ''' Base class for the tab controls.
    ''' </summary>
    <DesignerAttribute(GetType(Infragistics.Win.UltraWinTabControl.Design.UltraTabControlBaseDesigner))> _
    <DefaultProperty("Tabs")> _
    <DefaultEvent("SelectedTabChanged")> _
    Partial Public MustInherit Class UltraTabControlBase
        Inherits UltraControlBase
        Implements IImageListProvider, ISupportInitialize


#Region "Constants"

        Private Const DefaultMaxVisibleTabRows As Integer = 3

        Private Const DefaultMinTabWidth As Integer = 40

        Private Const DefaultTabsPerRow As Integer = 3

        Private Const DefaultAutoSelectDelay As Integer = 250
        Private Const DefaultNavigationStyle As NavigationStyle = UltraWinTabControl.NavigationStyle.Default
        Private Const DefaultMultiRowSelectionStyle As UltraWinTabs.MultiRowSelectionStyle = UltraWinTabs.MultiRowSelectionStyle.DefaultForStyle

        Private Const DefaultScaleImages As Infragistics.Win.ScaleImage = Infragistics.Win.ScaleImage.Always
        Private Const DefaultScrollButtons As TabScrollButtons = TabScrollButtons.Automatic
        Private Const DefaultScrollButtonStyle As UIElementButtonStyle = UIElementButtonStyle.Default
        Private Const DefaultScrollArrowStyle As UltraWinTabs.ScrollArrowStyle = UltraWinTabs.ScrollArrowStyle.Default
        Private Const DefaultScrollButtonTypes As UltraWinTabs.ScrollButtonTypes = UltraWinTabs.ScrollButtonTypes.Default

        Private Const DefaultTabButtonStyle As UIElementButtonStyle = UIElementButtonStyle.Default
        Private Const DefaultTabLayoutStyle As UltraWinTabs.TabLayoutStyle = UltraWinTabs.TabLayoutStyle.SingleRowAutoSize
        Private Const DefaultTabOrientation As UltraWinTabs.TabOrientation = UltraWinTabs.TabOrientation.Default
        Private Const DefaultTextOrientation As UltraWinTabs.TextOrientation = UltraWinTabs.TextOrientation.Default

        Friend Const X_of_X_LiteralHeight As Integer = 15

        Friend Const TabPageNumberUIElementHeight As Integer = 15
        Friend Const TabPageNumberUIElementWidth As Integer = 84
        Friend Const WizardButtonUIElementWidth As Integer = 15

#End Region ' Constants

#Region "Static Members"

        Private Shared DefaultImageSize As Size
        Private Shared DefaultTabPadding As Size

        ' Keys of the events in the Events list.
        '
        Private Shared ReadOnly EVENT_ACTIVETABCHANGING As Object
        Private Shared ReadOnly EVENT_ACTIVETABCHANGED As Object
        Private Shared ReadOnly EVENT_SELECTEDTABCHANGING As Object
        Private Shared ReadOnly EVENT_SELECTEDTABCHANGED As Object
        Private Shared ReadOnly EVENT_TABMOVING As Object
        Private Shared ReadOnly EVENT_TABMOVED As Object
        Private Shared ReadOnly EVENT_TABPAGERESIZED As Object
        Private Shared ReadOnly EVENT_TABSCROLLING As Object
        Private Shared ReadOnly EVENT_TABSCROLLED As Object
        Private Shared ReadOnly EVENT_PERFORMINGACTION As Object
        Private Shared ReadOnly EVENT_PERFORMEDACTION As Object

#End Region ' Static Members

#Region "Instance Members"

        ' Spacing members.
        '
        Private _interRowSpacing As DefaultableInteger
        Private _interTabSpacing As DefaultableInteger
        Private _tabPageMargins As Margins

        Private _visibleTabsWrapper As VisibleTabsCollectionWrapper

        ' Holds the TabManager, the shared logic for the tab controls.
        '
        Private _tabManager As UltraWinTabs.TabManager

        ' The tab provider used by the TabManager.
        '
        Private _tabProvider As TabControlTabProvider

        ' Holds the design time verbs.
        '
        Private designTimeVerbs As DesignTimeVerbsHolder

        Private defaultTabText As String

        ' Variables for calculating the correct literal font height
        Private designTimeLiteralFontHeight As Integer
        Private designTimeLiteralFont As Font

        Private hookedIntoComponentChangeService As Boolean

        Private _initializing As Boolean = False
        Private firstDraw As Boolean = True
        Private _convertingInboxTab As Boolean = False
        Private _sharedControlBeingReparented As Control = Nothing

        ' Page# format string.
        ' 
        Private pageNumberFormatString As String = Nothing

        ' Cached images and their streams, disposed when the control is disposed.
        Private cachedImages(3) As System.Drawing.Image
        Private cachedImageStreams(3) As System.IO.Stream

#End Region ' Instance Members

#Region "Private Vars"

        ' AppearanceHolder maintained by Appearance property
        Private _appearances As AppearancesCollection
        Private appearanceHolder As AppearanceHolder
        Private tabHeaderAreaAppearanceHolder As AppearanceHolder
        Private hotTrackAppearanceHolder As AppearanceHolder
        Private selectedTabAppearanceHolder As AppearanceHolder
        Private activeTabAppearanceHolder As AppearanceHolder
        Private clientAreaAppearanceHolder As AppearanceHolder
        Private scrollButtonAppearanceHolder As AppearanceHolder
        Private scrollTrackAppearanceHolder As AppearanceHolder
        Private tabListButtonAppearanceHolder As AppearanceHolder

        ' Property cache variables
        '
        Private _allowTabMoving As Boolean = False
        Private _autoSelect As Boolean = False
        Private _autoSelectDelay As Integer = DefaultAutoSelectDelay
        Private _eventManager As UltraTabControlEventManager = Nothing
        Private _hotTrack As Boolean = False
        Private _imageSize As Size = DefaultImageSize
        Private _imageList As ImageList = Nothing
        Private _imageTransparentColor As Color = Color.Transparent
        Private _keyActionMappings As UltraTabControlKeyActionMappingsCollection = Nothing
        Private _maxTabWidth As Integer = 0
        Private _minTabWidth As Integer = DefaultMinTabWidth
        Private _maxVisibleTabRows As Integer = DefaultMaxVisibleTabRows
        Private _tabsPerRow As Integer = DefaultTabsPerRow
        Private _scrollTrackExtent As Integer = 0
        Private _navigationStyle As NavigationStyle = DefaultNavigationStyle
        Private _multiRowSelectionStyle As UltraWinTabs.MultiRowSelectionStyle = DefaultMultiRowSelectionStyle
        Private _scaleImages As ScaleImage = Infragistics.Win.ScaleImage.Always
        Private _scrollButtons As TabScrollButtons = DefaultScrollButtons
        Private _scrollButtonStyle As UIElementButtonStyle = DefaultScrollButtonStyle
        Private _scrollArrowStyle As UltraWinTabs.ScrollArrowStyle = DefaultScrollArrowStyle
        Private _scrollButtonTypes As UltraWinTabs.ScrollButtonTypes = DefaultScrollButtonTypes

        ' Cache the initially selected tab.
        ' 
        Private _initialSelectedTab As UltraTab = Nothing

        Private persistedSelectedTab As UltraTab = Nothing

        Private _activeTab As UltraTab = Nothing
        Private _sharedControls As SharedControlsCollection = Nothing

        Private _sharedControlsPage As UltraTabSharedControlsPage = Nothing

        Private _showButtonSeparators As Boolean = False
        Private _showToolTips As Boolean = True
        Private _showPartialTabs As DefaultableBoolean = DefaultableBoolean.Default
        Private _showTabListButton As DefaultableBoolean = DefaultableBoolean.Default
        Private _spaceBeforeTabs As DefaultableInteger = DefaultableInteger.Default
        Private _spaceAfterTabs As DefaultableInteger = DefaultableInteger.Default
        Private _style As UltraTabControlStyle = UltraTabControlStyle.Default
        Private _tabButtonStyle As UIElementButtonStyle = DefaultTabButtonStyle
        Private _tabLayoutStyle As UltraWinTabs.TabLayoutStyle = DefaultTabLayoutStyle
        Private _tabOrientation As UltraWinTabs.TabOrientation = DefaultTabOrientation
        Private _tabPadding As Size = DefaultTabPadding
        Private _tabs As UltraTabsCollection = Nothing

        Private _tabSize As System.Drawing.Size = Size.Empty

        Private _textOrientation As UltraWinTabs.TextOrientation = DefaultTextOrientation
        Private mainElement As UltraTabControlUIElement = Nothing
        Private _useMnemonics As DefaultableBoolean = DefaultableBoolean.Default
        Private delayedInitializePending As Boolean = True

        Private _subObjectPropChangeHandler As SubObjectPropChangeEventHandler = Nothing

        Private _viewStyle As ViewStyle = UltraWinTabControl.ViewStyle.Standard

#End Region ' Private Vars

#Region "Constructor"

        ''' <summary>
        ''' The main element is created first because ControlUIElement returns it, and painting can
        ''' ask for it as soon as the control exists.
        ''' </summary>
        Friend Sub New()
            Me.mainElement = New UltraTabControlUIElement(Me)

            ' AllPaintingInWmPaint and UserPaint make the control draw itself entirely in WM_PAINT
            ' and ignore background erase messages. DoubleBuffer is explicitly turned off.
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            Me.SetStyle(ControlStyles.UserPaint, True)
            Me.SetStyle(ControlStyles.ResizeRedraw, True)
            Me.SetStyle(ControlStyles.DoubleBuffer, False)
            Me.SetStyle(ControlStyles.StandardClick, True)
            Me.SetStyle(ControlStyles.StandardDoubleClick, True)
            ' Lets BackColor take a colour with an alpha below 255.
            Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        End Sub

#End Region ' Constructor

#Region "Properties"

        ''' <summary>
        ''' Exposes the control's ImageList to code that only knows the IImageListProvider
        ''' interface.
        ''' </summary>
        Private ReadOnly Property IImageListProvider_ImageList As ImageList Implements IImageListProvider.ImageList
            Get
                Return Me.imageList
            End Get
        End Property

        ''' <summary>
        ''' Hidden from the property grid and IntelliSense, but still stored on the base control.
        ''' </summary>
        <Browsable(False)> _
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property BackgroundImage As Image
            Get
                Return MyBase.BackgroundImage
            End Get
            Set(ByVal value As Image)
                MyBase.BackgroundImage = value
            End Set
        End Property

        Protected Overrides ReadOnly Property ControlUIElement As ControlUIElementBase
            Get
                Return Me.mainElement
            End Get
        End Property

        ''' <summary>
        ''' A newly dropped control starts at 200 x 100 pixels.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultSize As Size
            Get
                Return New Size(200, 100)
            End Get
        End Property

        ''' <summary>
        ''' Hidden from the designer and never serialized; the value still reaches the base control.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property ForeColor As Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(ByVal value As Color)
                MyBase.ForeColor = value
            End Set
        End Property

#End Region ' Properties

#Region "Events"

#Region "Appearance"

        ''' <summary>
        ''' Occurs before the active tab is changed.
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">The <b>ActiveTabChanging</b> event fires when the <see cref="ActiveTab"/> property is about to be changed - either programmatically, or through use interaction with the control.</para>
        ''' <para class="note"><b>Note</b>: By default, the <see cref="ActiveTab"/> and <see cref="SelectedTab"/> properties are the same.</para>
        ''' <seealso cref="ActiveTabChangingEventArgs"/>
        ''' <seealso cref="UltraTabControlBase.ActiveTabChanged"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTabControlBase_E_ActiveTabChanging")> _
        Public Custom Event ActiveTabChanging As ActiveTabChangingEventHandler
            AddHandler(ByVal value As ActiveTabChangingEventHandler)
                Me.Events.AddHandler(UltraTabControlBase.EVENT_ACTIVETABCHANGING, value)
            End AddHandler
            RemoveHandler(ByVal value As ActiveTabChangingEventHandler)
                Me.Events.RemoveHandler(UltraTabControlBase.EVENT_ACTIVETABCHANGING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ActiveTabChangingEventArgs)
                ' Handlers are read from the Events list at raise time, so the result is Nothing
                ' when no handler is attached and the call is skipped.
                Dim handler As ActiveTabChangingEventHandler = CType(Me.Events(UltraTabControlBase.EVENT_ACTIVETABCHANGING), ActiveTabChangingEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Occurs after the active tab changes.
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">The <b>ActiveTabChanged</b> event fires when the <see cref="ActiveTab"/> property has been changed and the UI has been updated to reflect the change.</para>
        ''' <para class="note"><b>Note</b>: By default, the <see cref="ActiveTab"/> and <see cref="SelectedTab"/> properties are the same.</para>
        ''' <seealso cref="ActiveTabChangedEventArgs"/>
        ''' <seealso cref="UltraTabControlBase.ActiveTabChanging"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTabControlBase_E_ActiveTabChanged")> _
        Public Custom Event ActiveTabChanged As ActiveTabChangedEventHandler
            AddHandler(ByVal value As ActiveTabChangedEventHandler)
                Me.Events.AddHandler(UltraTabControlBase.EVENT_ACTIVETABCHANGED, value)
            End AddHandler
            RemoveHandler(ByVal value As ActiveTabChangedEventHandler)
                Me.Events.RemoveHandler(UltraTabControlBase.EVENT_ACTIVETABCHANGED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ActiveTabChangedEventArgs)
                Dim handler As ActiveTabChangedEventHandler = CType(Me.Events(UltraTabControlBase.EVENT_ACTIVETABCHANGED), ActiveTabChangedEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Occurs when a tab control action is being performed.
        ''' </summary>
        ''' <remarks>
        ''' <para  class="body">
        ''' The event occurs as the control is performing an action.  The 
        ''' <see cref="UltraWinTabs.PerformingActionEventArgs">PerformingActionEventArgs</see> 
        ''' object passed to the event handler will specify what action is about to be taken.  
        ''' Setting the <see cref="CancelableEventArgs.Cancel">Cancel</see> property 
        ''' to True will cancel the tab action.
        ''' </para>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTabControlBase_E_PerformingAction")> _
        Public Custom Event PerformingAction As PerformingActionEventHandler
            AddHandler(ByVal value As PerformingActionEventHandler)
                Me.Events.AddHandler(UltraTabControlBase.EVENT_PERFORMINGACTION, value)
            End AddHandler
            RemoveHandler(ByVal value As PerformingActionEventHandler)
                Me.Events.RemoveHandler(UltraTabControlBase.EVENT_PERFORMINGACTION, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As PerformingActionEventArgs)
                Dim handler As PerformingActionEventHandler = CType(Me.Events(UltraTabControlBase.EVENT_PERFORMINGACTION), PerformingActionEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Invoked after any tab control action or operation has executed.
        ''' </summary>
        ''' <remarks>
        ''' <para  class="body">
        ''' The event occurs after the control performed an action.  The
        ''' <see cref="UltraWinTabs.PerformedActionEventArgs">PerformedActionEventArgs</see> 
        ''' object passed to the event handler specifies which action has just been performed.
        ''' </para>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTabControlBase_E_PerformedAction")> _
        Public Custom Event PerformedAction As PerformedActionEventHandler
            AddHandler(ByVal value As PerformedActionEventHandler)
                Me.Events.AddHandler(UltraTabControlBase.EVENT_PERFORMEDACTION, value)
            End AddHandler
            RemoveHandler(ByVal value As PerformedActionEventHandler)
                Me.Events.RemoveHandler(UltraTabControlBase.EVENT_PERFORMEDACTION, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As PerformedActionEventArgs)
                Dim handler As PerformedActionEventHandler = CType(Me.Events(UltraTabControlBase.EVENT_PERFORMEDACTION), PerformedActionEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

#End Region ' Appearance

#Region "Behavior"

        ''' <summary>
        ''' Occurs just before the selected tab changes.  It allows developers to cancel the selection of a tab.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' Occurs before the tab selection is changed.  The <see cref="SelectedTabChangingEventArgs.Tab"/> 
        ''' property on the <see cref="UltraWinTabs.SelectedTabChangingEventArgs">SelectedTabChangingEventArgs</see>
        ''' object passed to the event handler will reference the tab to become the 
        ''' SelectedTab.  Setting the <see cref="CancelableEventArgs.Cancel">Cancel</see> 
        ''' to True will prevent the selected tab from changing to the specified tab.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTabControlBase_E_SelectedTabChanging")> _
        Public Custom Event SelectedTabChanging As SelectedTabChangingEventHandler
            AddHandler(ByVal value As SelectedTabChangingEventHandler)
                Me.Events.AddHandler(UltraTabControlBase.EVENT_SELECTEDTABCHANGING, value)
            End AddHandler
            RemoveHandler(ByVal value As SelectedTabChangingEventHandler)
                Me.Events.RemoveHandler(UltraTabControlBase.EVENT_SELECTEDTABCHANGING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As SelectedTabChangingEventArgs)
                Dim handler As SelectedTabChangingEventHandler = CType(Me.Events(UltraTabControlBase.EVENT_SELECTEDTABCHANGING), SelectedTabChangingEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Occurs after the SelectedTab has changed.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' Occurs after the selected tab has been changed.  The <see cref="SelectedTabChangedEventArgs.PreviousSelectedTab"/>
        ''' property on the <see cref="UltraWinTabs.SelectedTabChangedEventArgs">SelectedTabChangedEventArgs</see>
        ''' object passed to the event handler references the tab that was previously selected.
        ''' </p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTabControlBase_E_SelectedTabChanged")> _
        Public Custom Event SelectedTabChanged As SelectedTabChangedEventHandler
            AddHandler(ByVal value As SelectedTabChangedEventHandler)
                Me.Events.AddHandler(UltraTabControlBase.EVENT_SELECTEDTABCHANGED, value)
            End AddHandler
            RemoveHandler(ByVal value As SelectedTabChangedEventHandler)
                Me.Events.RemoveHandler(UltraTabControlBase.EVENT_SELECTEDTABCHANGED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As SelectedTabChangedEventArgs)
                Dim handler As SelectedTabChangedEventHandler = CType(Me.Events(UltraTabControlBase.EVENT_SELECTEDTABCHANGED), SelectedTabChangedEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Occurs when a tab is about to be moved either through an API call or interactively.
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">The <b>TabMoving</b> event fires when tabs are about to be moved either through an API call or interactively.</para>
        ''' </remarks>
        ''' <seealso cref="TabMovingEventArgs"/>
        ''' <seealso cref="UltraTabControlBase.TabMoved"/>
        <LocalizedDescription("LD_UltraTabControlBase_E_TabMoving")> _
        Public Custom Event TabMoving As TabMovingEventHandler
            AddHandler(ByVal value As TabMovingEventHandler)
                Me.Events.AddHandler(UltraTabControlBase.EVENT_TABMOVING, value)
            End AddHandler
            RemoveHandler(ByVal value As TabMovingEventHandler)
                Me.Events.RemoveHandler(UltraTabControlBase.EVENT_TABMOVING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As TabMovingEventArgs)
                Dim handler As TabMovingEventHandler = CType(Me.Events(UltraTabControlBase.EVENT_TABMOVING), TabMovingEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Occurs after a tab has been moved.
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">The <b>TabMoved</b> event fires after a tab has been moved either through an API call or interactively.</para>
        ''' </remarks>
        ''' <seealso cref="TabMovedEventArgs"/>
        ''' <seealso cref="UltraTabControlBase.TabMoving"/>
        <LocalizedDescription("LD_UltraTabControlBase_E_TabMoved")> _
        Public Custom Event TabMoved As TabMovedEventHandler
            AddHandler(ByVal value As TabMovedEventHandler)
                Me.Events.AddHandler(UltraTabControlBase.EVENT_TABMOVED, value)
            End AddHandler
            RemoveHandler(ByVal value As TabMovedEventHandler)
                Me.Events.RemoveHandler(UltraTabControlBase.EVENT_TABMOVED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As TabMovedEventArgs)
                Dim handler As TabMovedEventHandler = CType(Me.Events(UltraTabControlBase.EVENT_TABMOVED), TabMovedEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Occurs when the tabs are about to be scrolled.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' Occurs when tabs are being scrolled either through the API or interactively.
        ''' See the <see cref="UltraWinTabs.TabScrollingEventArgs">TabScrollingEventArgs</see> object.
        ''' </p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTabControlBase_E_TabScrolling")> _
        Public Custom Event TabScrolling As Infragistics.Win.UltraWinTabs.TabScrollingEventHandler
            AddHandler(ByVal value As Infragistics.Win.UltraWinTabs.TabScrollingEventHandler)
                Me.Events.AddHandler(UltraTabControlBase.EVENT_TABSCROLLING, value)
            End AddHandler
            RemoveHandler(ByVal value As Infragistics.Win.UltraWinTabs.TabScrollingEventHandler)
                Me.Events.RemoveHandler(UltraTabControlBase.EVENT_TABSCROLLING, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTabs.TabScrollingEventArgs)
                Dim handler As Infragistics.Win.UltraWinTabs.TabScrollingEventHandler = CType(Me.Events(UltraTabControlBase.EVENT_TABSCROLLING), Infragistics.Win.UltraWinTabs.TabScrollingEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Occurs after the tabs have scrolled.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' Occurs when tabs have been scrolled either through the API or interactively.
        ''' </p>
        ''' <seealso cref="Infragistics.Win.UltraWinTabs.TabScrolledEventArgs"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTabControlBase_E_TabScrolled")> _
        Public Custom Event TabScrolled As Infragistics.Win.UltraWinTabs.TabScrolledEventHandler
            AddHandler(ByVal value As Infragistics.Win.UltraWinTabs.TabScrolledEventHandler)
                Me.Events.AddHandler(UltraTabControlBase.EVENT_TABSCROLLED, value)
            End AddHandler
            RemoveHandler(ByVal value As Infragistics.Win.UltraWinTabs.TabScrolledEventHandler)
                Me.Events.RemoveHandler(UltraTabControlBase.EVENT_TABSCROLLED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTabs.TabScrolledEventArgs)
                Dim handler As Infragistics.Win.UltraWinTabs.TabScrolledEventHandler = CType(Me.Events(UltraTabControlBase.EVENT_TABSCROLLED), Infragistics.Win.UltraWinTabs.TabScrolledEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Occurs when a TabPage is resized.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' The <b>TabPageResized</b> event fires when a TabPage is resized.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraTabControlBase_E_TabPageResized")> _
        Public Custom Event TabPageResized As TabPageResizedEventHandler
            AddHandler(ByVal value As TabPageResizedEventHandler)
                Me.Events.AddHandler(UltraTabControlBase.EVENT_TABPAGERESIZED, value)
            End AddHandler
            RemoveHandler(ByVal value As TabPageResizedEventHandler)
                Me.Events.RemoveHandler(UltraTabControlBase.EVENT_TABPAGERESIZED, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As TabPageResizedEventArgs)
                Dim handler As TabPageResizedEventHandler = CType(Me.Events(UltraTabControlBase.EVENT_TABPAGERESIZED), TabPageResizedEventHandler)
                If handler IsNot Nothing Then handler.Invoke(sender, e)
            End RaiseEvent
        End Event

#End Region ' Behavior

#Region "Control and Manager Data"

        ''' <summary>
        ''' Handles the TabManager.SelectedTabItemChanging event.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e">A TabManager.SelectedTabItemChangingEventArgs.</param>
        Private Sub OnManagerSelectedTabItemChanging(ByVal sender As Object, ByVal e As UltraWinTabs.TabManager.SelectedTabItemChangingEventArgs)
            ' Make the new tab the active tab and cancel if it could not be activated.
            '
            If Not e.TabItem Is Nothing Then
                ' Selection follows activation. The ActiveTab setter may refuse the tab. A TabItem
                ' that is not an UltraTab casts to Nothing and can never match either.
                Me.ActiveTab = TryCast(e.TabItem, UltraTab)

                ' If activation did not take the new tab, the change is cancelled here, before
                ' SelectedTabChanging is raised, so handlers never see this attempt.
                If Me.ActiveTab IsNot e.TabItem Then
                    e.Cancel = True
                    Return
                End If
            End If

            ' A bound tab strip that is synchronizing with its position
            ' does not let the event args cancel the change.
            '
            Dim canFirePositionChanged As Boolean = True

            ' Only a bound UltraTabStripControl that is inside its own position change gets this
            ' treatment. Every other control honours Cancel.
            If Me.IsBound Then
                Dim strip As UltraTabStripControl = TryCast(Me, UltraTabStripControl)

                If strip IsNot Nothing AndAlso strip.InPositionChanged Then
                    canFirePositionChanged = False
                End If
            End If

            ' The event is still raised when canFirePositionChanged is False, but a Cancel set by
            ' handlers is then ignored.
            Dim args As New SelectedTabChangingEventArgs(TryCast(e.TabItem, UltraTab))
            ' RaiseEvent may skip the event when the event manager will not fire it. The args then
            ' keep Cancel False and the change proceeds.
            Me.RaiseEvent(UltraTabControlEventId.SelectedTabChanging, args)

            e.Cancel = args.Cancel AndAlso canFirePositionChanged
        End Sub

#Region "OnManagerSelectedItemChanged"

        Private Sub OnManagerSelectedTabItemChanged(ByVal sender As Object, ByVal e As UltraWinTabs.TabManager.SelectedTabItemChangedEventArgs)

            Dim previousTab As UltraTab = TryCast(e.PreviousSelectedTabItem, UltraTab)
            Dim element As UltraTabPageControl = Nothing
            Dim activeElement As UltraTabPageControl = Nothing
            Dim args As SelectedTabChangedEventArgs = Nothing

            ' Cache the active control.
            Dim activeControl As Control = Me.GetActiveControl()

            Try
                Dim newTab As UltraTab = TryCast(e.TabItem, UltraTab)

                ' The field is set directly, so no ActiveTabChanging or ActiveTabChanged event is
                ' raised from here.
                Me._activeTab = newTab

                ' Need to reposition the SharedControlsHost too.
                '
                Dim pageRect As Rectangle = Me.TabPageRect
                ' Runs for every control type, including tab strips, so the shared controls page
                ' always tracks the current page rectangle.
                Me.ResizeTabPage(Me._sharedControlsPage, pageRect)

                If TypeOf Me Is UltraTabStripControl Then

                    ' A bound tab strip synchronizes its position with the selected tab.
                    If Me.IsBound = True Then
                        Dim strip As UltraTabStripControl = TryCast(Me, UltraTabStripControl)

                        If Not strip Is Nothing Then
                            ' A bound strip moves its data position to match the new tab. Pages
                            ' are not swapped for strips.
                            strip.SyncPositionWithSelectedTab()
                        End If
                    End If
                Else
                    ' Set redraw to false so no flicker happens.
                    '
                    Me.SetRedraw(False, Me)

                    If previousTab IsNot Nothing Then

                        ' Get the previously selected tab page
                        '
                        element = previousTab.TabPage
                    End If

                    If newTab IsNot Nothing Then

                        ' Get the newly selected tab page
                        '
                        activeElement = newTab.TabPage
                    End If

                    ' Set redraw to false so no flicker happens.
                    '
                    If element IsNot Nothing Then
                        Me.SetRedraw(False, element)
                    End If
                    If activeElement IsNot Nothing Then
                        Me.SetRedraw(False, activeElement)
                    End If

                    ' Update the regions for the tab page.
                    '
                    If previousTab IsNot Nothing Then
                        ' Both the old and new pages are sized to the same rectangle before
                        ' visibility changes.
                        Me.ResizeTabPage(previousTab.TabPage, pageRect)
                    End If
                    If newTab IsNot Nothing Then
                        Me.ResizeTabPage(newTab.TabPage, pageRect)
                    End If

                    ' The previously selected page no longer holds the shared controls.
                    '
                    If Not element Is Nothing Then
                        ' The flag is cleared on the old page before ReparentSharedControls runs,
                        ' so that call does not treat the old page as still holding them.
                        element.HasReparentedSharedControls = False
                    End If

                    ' Reparent the shared controls.
                    '
                    Me.ReparentSharedControls()
                End If

                ' In design mode page visibility is left alone and args stays Nothing, so
                ' SelectedTabChanged is not raised at design time.
                If Not Me.DesignMode Then
                    If activeElement IsNot Nothing Then
                        ' The new page is shown before the old one is hidden, so there is no
                        ' moment where neither page is visible.
                        activeElement.Visible = True
                    End If

                    ' The new tab may be Nothing.
                    '
                    If TypeOf Me Is UltraTabStripControl AndAlso Not newTab Is Nothing Then
                        ' For a strip, the shared controls page takes the Enabled state of the
                        ' selected tab. It is left unchanged when the new tab is Nothing.
                        Me.SharedControlsPage.Enabled = newTab.Enabled
                    End If

                    If element IsNot Nothing Then
                        element.Visible = False
                    End If

                    ' Create the args to raise the SelectedTabChanged event.
                    '
                    args = New SelectedTabChangedEventArgs(TryCast(e.TabItem, UltraTab), TryCast(e.PreviousSelectedTabItem, UltraTab))
                End If
            Finally
                ' Runs whether or not the swap succeeded, so the tab elements are rebuilt for the
                ' new selection.
                Me.mainElement.DirtyChildElements(True)

                If Not TypeOf Me Is UltraTabStripControl Then

                    ' At runtime the old page has just been hidden. Only in design mode, where it
                    ' stays visible, is its redraw switched back on here.
                    If Me.DesignMode AndAlso element IsNot Nothing Then
                        Me.SetRedraw(True, element)
                    End If

                    Me.SetRedraw(True, Me)

                    If Me._sharedControlsPage IsNot Nothing AndAlso Not Me.DesignMode Then
                        ' At runtime the shared controls page is shown only when there is no new
                        ' page to display, for example when the new tab is Nothing.
                        Me._sharedControlsPage.Visible = activeElement Is Nothing
                    End If

                    ' Redraw is restored on whichever surface is now showing: the new tab page, or
                    ' else the shared controls page.
                    If activeElement IsNot Nothing Then
                        Me.SetRedraw(True, activeElement)
                    ElseIf Me.SharedControlsPage IsNot Nothing Then
                        Me.SetRedraw(True, Me.SharedControlsPage)
                    End If
                End If

                If args IsNot Nothing Then
                    ' Focus is restored before SelectedTabChanged is raised, so handlers see the
                    ' focus already moved back. This only happens when a new page exists.
                    If Not activeControl Is Nothing AndAlso Not activeElement Is Nothing Then
                        Me.ReactivateControlIfVisible(activeControl)
                    End If

                    Me.RaiseEvent(UltraTabControlEventId.SelectedTabChanged, args)
                End If

                ' Once the Client rect changes we need to reset the active region
                '
                If MyBase.IsHandleCreated Then
                    ' Control.BeginInvoke needs a window handle, so the region update is posted
                    ' only once the handle exists. It then runs after the current message
                    ' completes.
                    MyBase.BeginInvoke(New MethodInvoker(AddressOf Me.SetTabPageRegion))
                End If

                ' Accessibility clients receive -1 when no tab is selected.
                Me.AccessibilityNotifyClientsInternal(AccessibleEvents.Selection, If(Me.SelectedTab IsNot Nothing, Me.SelectedTab.VisibleIndex, -1))
            End Try
        End Sub

#End Region ' OnManagerSelectedItemChanged

        Private Sub OnManagerTabItemMoving(ByVal sender As Object, ByVal e As UltraWinTabs.TabManager.TabItemMovingEventArgs)
            ' A Cancel set by TabMoving handlers is copied back to the manager, which then does
            ' not perform the move.
            Dim args As New TabMovingEventArgs(TryCast(e.TabItem, UltraTab), TryCast(e.RelativeTab, UltraTab), e.RelativePosition)
            Me.RaiseEvent(UltraTabControlEventId.TabMoving, args)
            e.Cancel = args.Cancel
        End Sub

        Private Sub OnManagerTabItemMoved(ByVal sender As Object, ByVal e As UltraWinTabs.TabManager.TabItemMovedEventArgs)
            ' Outside design mode this handler does not call Reposition. It only raises TabMoved.
            Dim transaction As DesignerTransaction

            If Me.DesignMode Then
                transaction = Nothing

                Try
                    ' Start the undo/redo transaction.
                    transaction = Me.CreateTransaction(SR.GetString("MoveTabTransaction"))

                    ' Called after the transaction is opened, so it falls inside the same undoable
                    ' unit as the move.
                    Me.NotifyDesignEnvironmentOfChange()

                    ' Reposition the tabs.
                    CType(e.TabItem, UltraTab).Reposition(TryCast(e.RelativeTab, UltraTab), e.RelativePosition)

                    ' End the transaction.
                    If transaction IsNot Nothing Then
                        transaction.Commit()
                    End If
                Catch
                    ' On failure the transaction is rolled back and the exception rethrown with
                    ' its stack intact. TabMoved is then not raised.
                    If Not transaction Is Nothing Then
                        transaction.Cancel()
                    End If
                    Throw
                End Try
            End If

            ' Raised in both design mode and runtime, after any design-time repositioning has been
            ' committed.
            Dim args As New TabMovedEventArgs(TryCast(e.TabItem, UltraTab), TryCast(e.RelativeTab, UltraTab), e.RelativePosition)
            Me.RaiseEvent(UltraTabControlEventId.TabMoved, args)
        End Sub

        Private Sub OnManagerTabScrolling(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTabs.TabScrollingEventArgs)
            Me.RaiseEvent(UltraTabControlEventId.TabScrolling, e)
        End Sub

        Private Sub OnManagerTabScrolled(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTabs.TabScrolledEventArgs)
            Me.RaiseEvent(UltraTabControlEventId.TabScrolled, e)
        End Sub

#End Region 'Control and Manager

#End Region ' Events

#Region "Methods"

#Region "Initialization And Disposal"

#Region "Initialization"

        ''' <summary>
        ''' Marks the start of a designer or code initialization batch. A selected tab persisted by
        ''' an earlier batch is cleared so it cannot carry over.
        ''' </summary>
        Private Sub System_ComponentModel_ISupportInitialize_BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            ' From this point on we are initializing
            '
            Me._initializing = True
            Me.delayedInitializePending = True

            ' When BeginInit() is called we reset the persistedSelectedTab to null
            Me.persistedSelectedTab = Nothing

            Me.OnBeginInit()
        End Sub

        Private Sub System_ComponentModel_ISupportInitialize_EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            ' We are no longer initializing
            '
            Me._initializing = False

            ' Nothing unless this control is an UltraTabStripControl.
            Dim _self As UltraTabStripControl = TryCast(Me, UltraTabStripControl)

            If Me.DesignMode Then
                ' The component change service is hooked only in design mode, and only once
                ' initialization has ended.
                Me.HookComponentChangeService()
            End If

            ' If this control has already been created we can do what we need
            ' now.
            '
            If Me.IsHandleCreated Then
                ' Without a handle nothing is posted here, and delayedInitializePending stays True
                ' from BeginInit.
                Me.BeginInvoke(New MethodInvoker(AddressOf Me.PerformDelayedInitialize))
            End If

            If Me.DesignMode Then
                ' We only want to force serialization if we are an inherited member.
                Dim inheritance As InheritanceAttribute = Utilities.GetInheritanceAttribute(Me)

                ' TabPageMargins is forced to serialize only when this control is an inherited
                ' member of the form being designed. Otherwise it follows its normal rule.
                Me.TabPageMargins.ForceSerialization = inheritance IsNot Nothing AndAlso inheritance.InheritanceLevel = InheritanceLevel.Inherited
            End If

            ' Derived controls get OnEndInit after initializing is cleared and after the delayed
            ' initialization has been queued.
            Me.OnEndInit()

            ' A bound strip checks its binding manager only at runtime and only with a handle, and
            ' does it after the current message via BeginInvoke.
            If Not _self Is Nothing AndAlso Not Me.DesignMode AndAlso Me.IsBound AndAlso Me.IsHandleCreated Then
                _self.BeginInvoke(New MethodInvoker(AddressOf _self.VerifyBindingManagerInitialized))
            End If
        End Sub

#End Region ' Initialization

#Region "Disposal"

        ''' <summary>
        ''' Everything in the If block runs only for an explicit Dispose, not during finalization.
        ''' The base class is always called last.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If (disposing) Then
                ' The component change service is unhooked first, so no design-time notification
                ' reaches the control while it is being torn down.
                Me.UnhookComponentChangeService()

                ' The collection is only released here, not disposed.
                If Not Me.sharedControls Is Nothing Then
                    Me._sharedControls = Nothing
                End If

                If Not Me.designTimeLiteralFont Is Nothing Then
                    Me.designTimeLiteralFont.Dispose()
                    Me.designTimeLiteralFont = Nothing
                End If

                If Not Me.mainElement Is Nothing Then
                    Me.mainElement.Dispose()
                    Me.mainElement = Nothing
                End If

                If Not Me.appearanceHolder Is Nothing Then
                    ' The handler is removed before Reset, so any change notification that Reset
                    ' raises does not reach this disposing control.
                    RemoveHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me.appearanceHolder.Reset()
                    Me.appearanceHolder = Nothing
                End If

                If Not Me.activeTabAppearanceHolder Is Nothing Then
                    RemoveHandler Me.activeTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me.activeTabAppearanceHolder.Reset()
                    Me.activeTabAppearanceHolder = Nothing
                End If

                If Not Me.clientAreaAppearanceHolder Is Nothing Then
                    RemoveHandler Me.clientAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me.clientAreaAppearanceHolder.Reset()
                    Me.clientAreaAppearanceHolder = Nothing
                End If

                If Not Me.selectedTabAppearanceHolder Is Nothing Then
                    RemoveHandler Me.selectedTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me.selectedTabAppearanceHolder.Reset()
                    Me.selectedTabAppearanceHolder = Nothing
                End If

                If Not Me.hotTrackAppearanceHolder Is Nothing Then
                    RemoveHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me.hotTrackAppearanceHolder.Reset()
                    Me.hotTrackAppearanceHolder = Nothing
                End If

                If Not Me.tabHeaderAreaAppearanceHolder Is Nothing Then
                    RemoveHandler Me.tabHeaderAreaAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me.tabHeaderAreaAppearanceHolder.Reset()
                    Me.tabHeaderAreaAppearanceHolder = Nothing
                End If

                ' Release the cached images and their streams.
                '
                For i As Integer = 0 To 4 - 1
                    If Not cachedImages(i) Is Nothing Then
                        ' An image loaded with Image.FromStream needs its stream open for the
                        ' image's whole lifetime. The image is therefore disposed before its
                        ' stream is closed.
                        cachedImages(i).Dispose()
                        cachedImages(i) = Nothing
                    End If

                    If Not cachedImageStreams(i) Is Nothing Then
                        cachedImageStreams(i).Close()
                        cachedImageStreams(i) = Nothing
                    End If
                Next

                If Not Me._tabManager Is Nothing Then
                    ' Manager events are unhooked before the manager is disposed, so disposal
                    ' cannot call back into this control.
                    RemoveHandler Me._tabManager.SelectedTabItemChanged, AddressOf Me.OnManagerSelectedTabItemChanged
                    RemoveHandler Me._tabManager.SelectedTabItemChanging, AddressOf Me.OnManagerSelectedTabItemChanging
                    RemoveHandler Me._tabManager.TabItemMoved, AddressOf Me.OnManagerTabItemMoved
                    RemoveHandler Me._tabManager.TabItemMoving, AddressOf Me.OnManagerTabItemMoving
                    RemoveHandler Me._tabManager.TabScrolled, AddressOf Me.OnManagerTabScrolled
                    RemoveHandler Me._tabManager.TabScrolling, AddressOf Me.OnManagerTabScrolling

                    Me._tabManager.Dispose()
                    Me._tabManager = Nothing

                    ' The provider is only released with the manager.
                    Me._tabProvider = Nothing
                End If
            End If

            ' Call Dispose on base
            MyBase.Dispose(disposing)
        End Sub

#End Region ' Disposal

#End Region ' Initialization And Disposal

#Region "Updating"

        Public Overrides Sub EndUpdate(ByVal invalidate As Boolean)
            MyBase.EndUpdate(invalidate)

            ' Tab pages are repositioned after the base class finishes the update, so layout
            ' skipped during the update is applied once.
            Me.PositionTabPages(True)
        End Sub

#End Region ' Updating

#Region "Protected"

        Protected Overrides Function CreateControlsInstance() As Control.ControlCollection
            ' Child controls added to this control go through a custom collection rather than the
            ' standard one.
            Return New UltraTabControlBase.UltraTabControlCollection(Me)
        End Function

        ''' <summary>
        ''' Raises the <see cref="ActiveTabChanging"/> event.
        ''' </summary>
        ''' <param name="e">Event parameters. You can use the <see cref="CancelableEventArgs.Cancel"/> property to prevent the <see cref="ActiveTab"/> from being changed.</param>
        ''' <remarks>
        ''' <para class="body">This event is primarily intended to be used when <see cref="ActiveTab"/> is different than <see cref="SelectedTab"/>.</para>
        ''' </remarks>
        ''' <exception cref="System.ArgumentException">e is Nothing.</exception>
        ''' <seealso cref="ActiveTabChanging"/>
        ''' <seealso cref="UltraTabControlBase.OnActiveTabChanged"/> 
        Protected Overridable Sub OnActiveTabChanging(ByVal e As ActiveTabChangingEventArgs)
            ' Every On method rejects Nothing. [RaiseEvent] uses TryCast, so args of the wrong
            ' type arrive here as Nothing and cause an ArgumentException.
            If e Is Nothing Then Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))

            Dim handler As ActiveTabChangingEventHandler = CType(Events(UltraTabControlBase.EVENT_ACTIVETABCHANGING), ActiveTabChangingEventHandler)

            If handler IsNot Nothing Then handler.Invoke(Me, e)
        End Sub

        ''' <summary>
        ''' Raises the <see cref="ActiveTabChanged"/> event.
        ''' </summary>
        ''' <param name="e">Event parameters.</param>
        ''' <remarks>
        ''' <para class="body">This event is primarily intended to be used when <see cref="ActiveTab"/> is different than <see cref="SelectedTab"/>.</para>
        ''' </remarks>
        ''' <exception cref="System.ArgumentException">e is Nothing.</exception>
        ''' <seealso cref="ActiveTabChanged"/>
        ''' <seealso cref="UltraTabControlBase.OnActiveTabChanging"/> 
        Protected Overridable Sub OnActiveTabChanged(ByVal e As ActiveTabChangedEventArgs)
            If e Is Nothing Then Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))

            Dim handler As ActiveTabChangedEventHandler = CType(Events(UltraTabControlBase.EVENT_ACTIVETABCHANGED), ActiveTabChangedEventHandler)

            If handler IsNot Nothing Then handler.Invoke(Me, e)
        End Sub

        ''' <summary>
        ''' Raises the <see cref="PerformingAction"/> event
        ''' </summary>
        ''' <param name="e">Event parameters.</param>
        ''' <remarks>
        ''' <para class="body">This event can be cancelled by setting the <see cref="CancelableEventArgs.Cancel"/> property of <b>e</b> to <b>True</b>.</para>
        ''' </remarks>
        ''' <exception cref="System.ArgumentException">e is Nothing.</exception>
        ''' <seealso cref="UltraTabControlBase.OnPerformedAction"/>
        Protected Overridable Sub OnPerformingAction(ByVal e As PerformingActionEventArgs)
            If e Is Nothing Then Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))

            Dim handler As PerformingActionEventHandler = CType(Events(UltraTabControlBase.EVENT_PERFORMINGACTION), PerformingActionEventHandler)

            If handler IsNot Nothing Then handler.Invoke(Me, e)
        End Sub

        ''' <summary>
        ''' Raises the <see cref="PerformedAction"/> event.
        ''' </summary>
        ''' <param name="e">Event parameters.</param>
        ''' <exception cref="System.ArgumentException">e is Nothing.</exception>
        ''' <seealso cref="UltraTabControlBase.OnPerformingAction"/>
        Protected Overridable Sub OnPerformedAction(ByVal e As PerformedActionEventArgs)
            If e Is Nothing Then Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))

            Dim handler As PerformedActionEventHandler = CType(Events(UltraTabControlBase.EVENT_PERFORMEDACTION), PerformedActionEventHandler)

            If handler IsNot Nothing Then handler.Invoke(Me, e)
        End Sub

        ''' <summary>
        ''' Raises the <see cref="SelectedTabChanging"/> event.
        ''' </summary>
        ''' <param name="e">Event parameters.</param>
        ''' <remarks>
        ''' You can cancel the selection of the tab by setting cancel property to true.
        ''' </remarks>
        ''' <exception cref="System.ArgumentException">e is Nothing.</exception>
        ''' <seealso cref="UltraTabControlBase.OnSelectedTabChanged"/>
        Protected Overridable Sub OnSelectedTabChanging(ByVal e As SelectedTabChangingEventArgs)
            ' Validate the parameter.
            '
            If e Is Nothing Then Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))

            Dim handler As SelectedTabChangingEventHandler = CType(Me.Events(UltraTabControlBase.EVENT_SELECTEDTABCHANGING), SelectedTabChangingEventHandler)

            If handler IsNot Nothing Then
                handler(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Raises the <see cref="SelectedTabChanged"/> event.
        ''' </summary>
        ''' <param name="e">Event parameters.</param>
        ''' <exception cref="System.ArgumentException">e is Nothing.</exception>
        ''' <seealso cref="UltraTabControlBase.SelectedTabChanging"/>
        Protected Overridable Sub OnSelectedTabChanged(ByVal e As SelectedTabChangedEventArgs)
            ' Validate the parameter.
            '
            If e Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))
            End If

            Dim handler As SelectedTabChangedEventHandler

            handler = CType(Me.Events(UltraTabControlBase.EVENT_SELECTEDTABCHANGED), SelectedTabChangedEventHandler)

            If handler IsNot Nothing Then
                handler(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Raises the <see cref="TabMoving"/> event.
        ''' </summary>
        ''' <param name="e">Event parameters.</param>
        ''' <exception cref="System.ArgumentException">e is Nothing.</exception>
        ''' <seealso cref="UltraTabControlBase.OnTabMoved"/>
        Protected Overridable Sub OnTabMoving(ByVal e As TabMovingEventArgs)
            ' Validate the parameter.
            '
            If e Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))
            End If

            Dim handler As TabMovingEventHandler = CType(Events(UltraTabControlBase.EVENT_TABMOVING), TabMovingEventHandler)

            If handler IsNot Nothing Then
                handler.Invoke(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Raises the <see cref="TabMoved"/> event.
        ''' </summary>
        ''' <param name="e">Event parameters.</param>
        ''' <exception cref="System.ArgumentException">e is Nothing.</exception>
        ''' <seealso cref="UltraTabControlBase.OnTabMoving"/>
        Protected Overridable Sub OnTabMoved(ByVal e As TabMovedEventArgs)
            ' Validate the parameter.
            '
            If e Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))
            End If

            Dim handler As TabMovedEventHandler = CType(Events(UltraTabControlBase.EVENT_TABMOVED), TabMovedEventHandler)

            If handler IsNot Nothing Then
                handler.Invoke(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Raises the <see cref="TabPageResized"/> event.
        ''' </summary>
        ''' <param name="e">Event parameters.</param>
        ''' <exception cref="System.ArgumentException">e is Nothing.</exception>
        Protected Overridable Sub OnTabPageResized(ByVal e As TabPageResizedEventArgs)
            ' Validate the parameter.

            If e Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))
            End If

            Dim handler As TabPageResizedEventHandler

            handler = CType(Me.Events(UltraTabControlBase.EVENT_TABPAGERESIZED), TabPageResizedEventHandler)

            If Not (handler Is Nothing) Then
                handler(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Raises the <see cref="TabScrolling"/> event.
        ''' </summary>
        ''' <param name="e">Event parameters.</param>
        ''' <exception cref="System.ArgumentException">e is Nothing.</exception>
        ''' <seealso cref="UltraTabControlBase.OnTabScrolled"/> 
        Protected Overridable Sub OnTabScrolling(ByVal e As Infragistics.Win.UltraWinTabs.TabScrollingEventArgs)

            Dim handler As Infragistics.Win.UltraWinTabs.TabScrollingEventHandler

            ' Validate the parameter.
            '
            If e Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))
            End If

            handler = CType(Me.Events(UltraTabControlBase.EVENT_TABSCROLLING), Infragistics.Win.UltraWinTabs.TabScrollingEventHandler)

            If handler IsNot Nothing Then
                handler(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Raises the <see cref="TabScrolled"/> event.
        ''' </summary>
        ''' <param name="e">Event parameters.</param>
        ''' <exception cref="System.ArgumentException">e is Nothing.</exception>
        ''' <seealso cref="UltraTabControlBase.OnTabScrolling"/>
        Protected Overridable Sub OnTabScrolled(ByVal e As Infragistics.Win.UltraWinTabs.TabScrolledEventArgs)

            Dim handler As Infragistics.Win.UltraWinTabs.TabScrolledEventHandler

            ' Validate the parameter.
            '
            If e Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))
            End If

            handler = CType(Me.Events(UltraTabControlBase.EVENT_TABSCROLLED), Infragistics.Win.UltraWinTabs.TabScrolledEventHandler)

            If handler IsNot Nothing Then
                handler(Me, e)
            End If
        End Sub

#End Region ' Protected

#Region "Private/Internal"

        ''' <summary>
        ''' The brackets let this Friend method use the name of the keyword. Me.RaiseEvent(id, e)
        ''' calls this method, not the RaiseEvent blocks of the custom events.
        ''' </summary>
        Friend Sub [RaiseEvent](ByVal id As UltraTabControlEventId, ByVal e As EventArgs)
            ' The event manager decides first. An event that may not fire is dropped without any
            ' other check.
            If Not Me.EventManager.CanFireEvent(id) Then
                Return
            End If

            ' Ids outside UltraTabControlEventId are ignored silently, not rejected.
            If Not [Enum].IsDefined(GetType(UltraTabControlEventId), id) Then
                Return
            End If

            ' The in-progress count is raised before dispatch and lowered in Finally, so it stays
            ' balanced even when a handler throws.
            Me.EventManager.IncrementInProgress(id)

            Try
                ' Each event is raised through its overridable On method.
                '
                Select Case id
                    Case UltraTabControlEventId.ActiveTabChanged
                        Me.OnActiveTabChanged(TryCast(e, ActiveTabChangedEventArgs))
                    Case UltraTabControlEventId.ActiveTabChanging
                        Me.OnActiveTabChanging(TryCast(e, ActiveTabChangingEventArgs))
                    Case UltraTabControlEventId.PerformingAction
                        Me.OnPerformingAction(TryCast(e, PerformingActionEventArgs))
                    Case UltraTabControlEventId.PerformedAction
                        Me.OnPerformedAction(TryCast(e, PerformedActionEventArgs))
                    Case UltraTabControlEventId.SelectedTabChanged
                        Me.OnSelectedTabChanged(TryCast(e, SelectedTabChangedEventArgs))
                    Case UltraTabControlEventId.SelectedTabChanging
                        Me.OnSelectedTabChanging(TryCast(e, SelectedTabChangingEventArgs))
                    Case UltraTabControlEventId.TabDataInitialized
                        ' TabDataInitialized applies only to tab strips. For other controls the
                        ' Return still runs the Finally block, so the count is decremented.
                        If TypeOf Me Is UltraTabStripControl Then
                            CType(Me, UltraTabStripControl).RaiseTabDataInitialized(TryCast(e, TabDataInitializedEventArgs))
                        Else
                            Return
                        End If
                    Case UltraTabControlEventId.TabMoved
                        Me.OnTabMoved(TryCast(e, TabMovedEventArgs))
                    Case UltraTabControlEventId.TabMoving
                        Me.OnTabMoving(TryCast(e, TabMovingEventArgs))
                    Case UltraTabControlEventId.TabPageResized
                        Me.OnTabPageResized(TryCast(e, TabPageResizedEventArgs))
                    Case UltraTabControlEventId.TabScrolled
                        Me.OnTabScrolled(TryCast(e, Infragistics.Win.UltraWinTabs.TabScrolledEventArgs))
                    Case UltraTabControlEventId.TabScrolling
                        Me.OnTabScrolling(TryCast(e, Infragistics.Win.UltraWinTabs.TabScrollingEventArgs))
                    Case UltraTabControlEventId.MouseEnterElement
                        ' Mouse element events go straight to the base class implementations.
                        MyBase.OnMouseEnterElement(TryCast(e, UIElementEventArgs))
                    Case UltraTabControlEventId.MouseLeaveElement
                        MyBase.OnMouseLeaveElement(TryCast(e, UIElementEventArgs))
                End Select
            Finally
                ' Always paired with the increment above. Any new exit from the Try must keep this
                ' pairing.
                Me.EventManager.DecrementInProgress(id)
            End Try
        End Sub

#End Region 'Private/Internal

#End Region ' Methods

    End Class
End Namespace
