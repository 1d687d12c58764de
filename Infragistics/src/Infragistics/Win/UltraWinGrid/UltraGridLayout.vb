#Region "Namespaces"
Imports System
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO
Imports Infragistics.Shared
#End Region

Namespace Infragistics.Win.UltraWinGrid
    <Serializable(), TypeConverter(GetType(UltraGridLayout.LayoutTypeConverter))> _
    Partial Public Class UltraGridLayout
        Inherits Infragistics.Shared.KeyedSubObjectBase
        Implements ICloneable, ISelectionStrategyProvider, System.Runtime.Serialization.ISerializable, IImageListProvider, ISupportPresets

#Region "Member Variables"

        Friend Const SUMMARY_FOOTER_SHADE_AMOUNT As Integer = 20
        Private Const LastLayoutAppearanceIndex As Integer = 3

        Private _appearanceHolders() As AppearanceHolder = Nothing
        Private _grid As UltraGridBase = Nothing

        Private overrideObj As UltraGridOverride = Nothing

        Private _bands As BandsCollection = Nothing
        Private loadedBands As BandsSerializer = Nothing

        Private _rows As RowsCollection = Nothing
        Private bandCardViewVersion As Integer = 0


        Private _valuelists As ValueListsCollection = Nothing
        Private _appearances As AppearancesCollection = Nothing

        Private selectionStrategyCell As SelectionStrategyBase = Nothing
        Private selectionStrategyRow As SelectionStrategyBase = Nothing
        Private selectionStrategyGroupByRow As SelectionStrategyBase = Nothing
        Private selectionStrategyColumn As SelectionStrategyBase = Nothing

        Private element As UltraGridUIElement = Nothing

        Friend _scrollbars As Scrollbars

        Private _autoFitStyle As AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.None

        Private _viewStyleImpl As ViewStyleBase = Nothing
        Friend _viewStyle As ViewStyle
        Friend _viewStyleBand As ViewStyleBand

        Private _borderStyle As UIElementBorderStyle
        Private _interBandSpacing As Integer

        Friend _maxColScrollRegions As Integer
        Friend _maxRowScrollRegions As Integer

        Private snaking As Boolean = False
        Friend _rowConnectorColor As Color
        Friend _rowConnectorStyle As RowConnectorStyle
        Friend _tabNavigation As TabNavigation

        Private _borderStyleCaption As UIElementBorderStyle
        Private cachedFontHeight As Integer = 0
        Private cachedBaseFontHeight As Integer = 0
        Private _bandsOverallExtent As Int32
        Private _initializingAllSubItems As Boolean = False
        Private _scrollingColumns As Boolean = False
        Private scrollColIntoViewPending As Boolean = False
        Private _loadedBandsApplied As Boolean = False

        Private _addNewBox As AddNewBox = Nothing
        Private _groupByBox As Infragistics.Win.UltraWinGrid.GroupByBox = Nothing

        Friend synchronizedColListsDirty As Boolean = True

        ' Caption enhancements
        ' This is used as a flag to indicate that the min thumb width needs to
        ' be recalculated
        ' 
        Private textControlPositionDirty As Boolean = False
        ''' <summary>
        ''' The caption content height without the border. A value of 0 means it is computed on the
        ''' next read of CachedCaptionHeight.
        ''' </summary>
        Private _cachedCaptionHeight As Int32
        Private _ignoreDataSourePositionChange As Boolean = False

        Private _scrollableRowCountVersion As Integer = 0

        Private _scrollbarLook As Infragistics.Win.UltraWinScrollBar.ScrollBarLook = Nothing

        Private _autoSizeCursor As System.Windows.Forms.Cursor = Nothing
        Private _rowAutoSizeCursor As System.Windows.Forms.Cursor = Nothing
        Private _lineUpCursor As System.Windows.Forms.Cursor = Nothing
        Private _lineDownCursor As System.Windows.Forms.Cursor = Nothing

        Private _cellChildElementsCacheVersion As Integer = 0
        Private _scrollStyle As ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Deferred

        ' Added ability to skip firing of BeforeRowActivate/AfterRowActivate
        ' events while in CellDataError
        ' 
        Private dontFireCellChangeEvent As Boolean = False
        Private _maxBandDepth As Integer = Infragistics.Win.UltraWinGrid.UltraGridBand.MAX_BAND_DEPTH
        Private maxBandDepthCurrentlyEnforced As Integer = Infragistics.Win.UltraWinGrid.UltraGridBand.MAX_BAND_DEPTH
        Private _editorWithMask As EditorWithMask = Nothing
        Private _editorWithText As EditorWithText = Nothing
        Private _colorPickerEditor As ColorPickerEditor = Nothing
        Private _checkEditor As CheckEditor = Nothing
        Friend checkEditorTriState As CheckEditor = Nothing
        Private _dateTimeEditor As DateTimeEditor = Nothing
        Friend imageRenderer As EmbeddableImageRenderer = Nothing

        ' BR35460 - Declare a reference to the element being edited
        '           that will be used to create a link to it's
        '           parent element that won't change even if
        '           regeneration occurs
        '
        Private embeddableElementBeingEdited As EmbeddableUIElementBase
        Private embeddableElementBeingEdited_RowScrollRegion As RowScrollRegion
        Private embeddableElementBeingEdited_ColScrollRegion As ColScrollRegion

        ' BR35460 - Added flags to be used to get around invalid references
        '           to the cell or row being edited
        '
        Friend cancellingEditOperationFlag As Boolean = False
        Private forceExitEditOperationFlag As Boolean = False

        Private lastHookedEditor As EmbeddableEditorBase = Nothing

        ' BR10486
        ' Keep a reference to the BeforeEnterEditMode event handler 
        ' that will be used to handle the embeddable editors events
        ' In order to be able to properly remove the event handler
        ' from the editor.
        Private embeddableEditor_BeforeEnterEditModeEventHandler As CancelEventHandler = Nothing

        ' BR10486
        ' Keep a reference to the AfterEnterEditMode event handler 
        ' that will be used to handle the embeddable editors events
        ' In order to be able to properly remove the event handler
        ' from the editor.
        Private embeddableEditor_AfterEnterEditModeEventHandler As EventHandler = Nothing

        ' Keep a reference to the BeforeExitEditMode event handler 
        ' that will be used to handle the embeddable editors events
        ' In order to be able to properly remove the event handler
        ' from the editor.
        Private embeddableEditor_BeforeExitEditModeEventHandler As Infragistics.Win.BeforeExitEditModeEventHandler = Nothing

        ' Keep a reference to the AfterExitEditMode event handler 
        ' that will be used to handle the embeddable editors events
        ' In order to be able to properly remove the event handler
        ' from the editor.
        Private embeddableEditor_AfterExitEditModeEventHandler As EventHandler = Nothing

        ' Keep a reference to the BeforeDropdown event handler 
        ' that will be used to handle the embeddable editors events
        ' In order to be able to properly remove the event handler
        ' from the editor.
        Private embeddableEditor_BeforeDropDownEventHandler As CancelEventHandler = Nothing

        ' Keep a reference to the AfterCloseup event handler 
        ' that will be used to handle the embeddable editors events
        ' In order to be able to properly remove the event handler
        ' from the editor.
        Private embeddableEditor_AfterCloseupEventHandler As EventHandler = Nothing

        ' Keep a reference to the KeyDown event handler 
        ' that will be used to handle the embeddable editors events
        ' In order to be able to properly remove the event handler
        ' from the editor.
        Private embeddableEditor_KeyDownEventHandler As KeyEventHandler = Nothing

        ' Keep a reference to the KeyUp event handler 
        ' that will be used to handle the embeddable editors events
        ' In order to be able to properly remove the event handler
        ' from the editor.
        Private embeddableEditor_KeyUpEventHandler As KeyEventHandler = Nothing

        ' Keep a reference to the KeyPress event handler 
        ' that will be used to handle the embeddable editors events
        ' In order to be able to properly remove the event handler
        ' from the editor.
        Private embeddableEditor_KeyPressEventHandler As KeyPressEventHandler = Nothing

        ' Keep a reference to the SelectionChanged event handler 
        ' that will be used to handle the embeddable editors events
        ' In order to be able to properly remove the event handler
        ' from the editor.
        Private embeddableEditor_SelectionChangedEventHandler As EventHandler = Nothing

        Private _priorityScrolling As Boolean = False

        'Added filter images
        Private _filterDropDownButtonImage As Image = Nothing
        Private _filterDropDownButtonImageActive As Image = Nothing
        Private defaultActiveFilterDropDownButtonImage As Image = Nothing


        Private sigmaImage As Image = Nothing
        ' BR08307
        ' Since we now grab the image from the Image Resource, we need
        ' to track this in coordination with the ExportMode, so we don't
        ' inadvertently render the wrong image when generating an image
        ' from the Grid.
        '
        Private _filterDropDownButtonImageFromResource As Image = Nothing
        Private sigmaImageFromResource As Image = Nothing

        Private _cardExpansionImage As Image = Nothing
        Private _cardExpansionImageInverse As Image = Nothing

        Private rowFiltersVersionNumber As Integer = 0

        ' BR03795
        ' We need to be able to suppress the syncing of the selected rows
        ' and active cell to avoid duplicate events getting fired.
        '
        ' Additionally, anywhere we synchronize the active cell and the active
        ' row, in the code, we need to resynchronize the selected rows if
        ' ForceSelect or FullRowSelect = True, since this can change what is
        ' selected.
        '
        Private dontUpdateWhenSelecting As Boolean = False

        ' CellEditor (Enhanced)
        ' 
        Private lastAutoSizeEditEventArgs As CancelableAutoSizeEditEventArgs = Nothing

        ' BR07661
        ' The lastResolvedCell... members are being used to speed up the rendering
        ' of a column with it's cell CellAppearance persisted (ie not virtualized).
        '
        Private lastResolvedCellRow As UltraGridRow = Nothing
        Private lastResolvedCellColumn As UltraGridColumn = Nothing
        ''' <summary>
        ''' Starts as an empty AppearanceData rather than Nothing, so code that reads this cache
        ''' never has to check for Nothing.
        ''' </summary>
        Private lastResolvedCellAppData As AppearanceData = New AppearanceData
        Private lastResolvedCellFlags As AppearancePropFlags = CType(0, AppearancePropFlags)

        Private in_EnsureDataSourceAttached As Boolean = False

        ' BR33655
        ' Stores whether EnsureDataSourceAttached has executed in past. 
        ' Mostly used for derived class to indicate when InitLayout for bands need
        ' to be invoked and whether the EnsureDataSourceAttached has executed at least
        ' once.
        Private dataSourceAttachedAtLeastOnce As Boolean = False

        ' BR17823
        ' Added a way to retain correct appearance settings when loading a layout.
        ' 
        Private _retainRowPropertyCategories As RowPropertyCategories = RowPropertyCategories.None

        ' Row Layout Functionality
        ' Added rowLayoutVersion to indicate row layout version.
        '
        Private _rowLayoutVersion As Int32 = 0

        ' Implemented print and export functionality.
        ' Added IsExportLayout so we have an easy way to tell if the layout is the
        ' export layout.
        '
        Private _isExportLayout As Boolean = False

        ' BR00333
        ' This flag adds the ability to control when a cell can enter
        ' edit mode. This flag is checked in the cells IsAllowedToEnterEditMode
        ' method and will be cleared once the UltraGridBase has cleared out
        ' the ActiveCellInternal reference.
        '
        Private _cellGoingIntoEditMode As UltraGridCell = Nothing

        Friend goingIntoEditModeByMouse As Boolean = False

        Private _useFixedHeaders As Boolean = False
        Private _fixedHeaderOnImage As System.Drawing.Image = Nothing
        Private _fixedHeaderOffImage As System.Drawing.Image = Nothing
        Private _fixedHeaderOnImageFromResource As System.Drawing.Image = Nothing
        Private _fixedHeaderOffImageFromResource As System.Drawing.Image = Nothing
        Private _fixedRowOnImage As System.Drawing.Image = Nothing
        Private _fixedRowOffImage As System.Drawing.Image = Nothing

        ' BR32574
        ' Added a property to control the amount of space between each tick mark of the 
        ' columnScroll bar
        ' 
        Private _columnScrollbarSmallChange As Int32 = ColScrollRegion.HORIZONTAL_SCROLLBAR_SMALL_CHANGE

        ' BR33102
        Private _useScrollWindow As UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.Both

        ' BR33040
        ' Added a property to control whether the last element can be pushed
        ' up through the whole scroll area or just far enough so that the element
        ' is always visible
        ' 
        Private _scrollBounds As ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToLastItem

        '  Added another usage for GrandVerifyVersion. There's an optimization in the
        '  GridUIElement::PositionChildElements methods which checks the scroll positions 
        '  and skips verification if they haven't changed since the last time, but 
        '  apparently there are some uncovered scenarios where optimization had to be 
        '  prevented, by incrementing the GrandVerifyVersion in the UltraGridBase 
        '  AdjustScrollbars function.
        '  
        Private _grandVerifyVersion As Int32 = 0

        Private _extractDataStructureOnly As Boolean = False

        Private _loadStyle As LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.PreloadRows

        'Added for Excel calculations
        Private _calcReference As GridReference = Nothing

        Private calcManagerNotificationsSuspended_Counter As Integer = 0

        Private _storedCellValuesRow As UltraGridRow = Nothing
        Private storedCellValues As Hashtable = Nothing

        Private _dataErrorImageFromResource As Image = Nothing

        ' FixedRowsCollections version to bump indicating that the 
        ' FixedRowsCollection needs to be regenerated for all the bands.
        '
        Private _fixedRowsCollectionsVersion As Integer = 0

        ' filter components.
        '
        Private filterOperatorEditor_AboveOperand As EmbeddableEditorBase = Nothing
        Private filterOperatorEditor_WithOperand As EmbeddableEditorBase = Nothing
        Private _filterOperatorValueListAll As ValueList = Nothing
        Private filterRowComboEditor As EditorWithCombo = Nothing
        Private filterRowTextEditor As EditorWithText = Nothing
        Private _filterClearButtonImageFromResource As Image = Nothing
        Private _filterRowSelectorImageFromResource As Image = Nothing
        Private filterRowCache() As Object = Nothing
        Private Const FILTER_ROW_CACHE_STEP As Integer = 6

        ' BR11788
        '
        Private _newColumnLoadStyle As NewColumnLoadStyle = Infragistics.Win.UltraWinGrid.NewColumnLoadStyle.Show
        Private _newBandLoadStyle As NewBandLoadStyle = Infragistics.Win.UltraWinGrid.NewBandLoadStyle.Show

        ' BR31252
        ' Added a flag to track when we're applying the Loaded Bands. 
        Private _inApplyLoadedBands As Boolean = False

        ' TFS25214
        ' When IsScrolling flag is set to true, we don't want to do any dirtying of 
        ' the scroll count.
        ' 
        Private _isScrolling As Boolean = False

        ' TFS25010
        ' The cached caption height should consider the cell line size of the bands.
        ' Otherwise there will be either extra space below the caption or part of
        ' the caption gets clipped. To invalidate the cached caption height we need
        ' to track when the cell line sizes are changed.
        ' 
        Private _columnHeaderHeightVersionNumber As Int32 = 0

        ' Enhanced Grid Card View
        Private _captionVisible As DefaultableBoolean = DefaultableBoolean.Default

        ' A flag which is true only when we're drawing the grid, together with
        ' a sequence number that is bumped every time the flag is initialized.
        ' 
        Private _drawSequence As Int32 = 1
        ''' <summary>
        ''' Changed only through InitializeDrawingFlag, which also advances _drawSequence on every
        ''' change.
        ''' </summary>
        Private drawing As Boolean = False

        ' Row Virtualization
        '
        Friend lastPaintRect As Rectangle = Rectangle.Empty

        Private multiCastAppearances As Hashtable = Nothing
        Private multicastAppearancePropChangeHandler As Infragistics.Shared.SubObjectPropChangeEventHandler = Nothing
        Friend newColumnLoadStyleOverride As Object = Nothing
        Friend newBandLoadStyleOverride As Object = Nothing

#End Region


#Region "Public Interface"

#Region "Constructors"

        ''' <summary>
        ''' Reset runs after the base constructor and after the field initializers. So whatever
        ''' Reset assigns overrides the initial values declared above.
        ''' </summary>
        Public Sub New()
            Me.Reset()
        End Sub

        Public Sub New(ByVal key As String)
            ' The keyed constructor passes the key to the base class before Reset, so Reset runs
            ' on an object that already has its key.
            MyBase.New(key)

            Me.Reset()
        End Sub

#End Region ' Constructors

#End Region ' Public Interface

#Region "Drawing, Cursors And Image List"

        '/ <summary>
        '/ Indicates if the grid is currently scrolling
        '/ </summary>
        Friend Property IsScrolling() As Boolean
            Get
                Return Me._isScrolling
            End Get
            Set(ByVal value As Boolean)
                Me._isScrolling = value
            End Set
        End Property

        '/ <summary>
        '/ Returns true while the grid is being drawn
        '/ </summary>
        <Browsable(False)> _
        Public ReadOnly Property IsDrawing() As Boolean
            Get
                Return Me.drawing
            End Get
        End Property

        Friend ReadOnly Property DrawSequence() As Int32
            Get
                Return Me._drawSequence
            End Get
        End Property

        Friend Sub InitializeDrawingFlag(ByVal newState As Boolean)
            ' The sequence is bumped on every call, whether drawing starts or ends. Anything
            ' stamped with the previous DrawSequence is therefore out of date after either
            ' transition.
            Me._drawSequence += 1
            Me.drawing = newState
            If Not newState Then
                ' The bands' draw cache is only cleared once drawing ends, so it stays valid for
                ' the whole duration of one draw.
                Me.Bands.ClearDrawCache()
            End If
        End Sub

        Friend ReadOnly Property AutoSizeCursor() As System.Windows.Forms.Cursor
            Get
                If Me._autoSizeCursor Is Nothing Then
                    ' The cursor is loaded from the manifest resource on first use and then reused
                    ' for the life of the layout. The Windows Forms Cursor reads the stream in its
                    ' constructor, which is why the stream can be closed right after.
                    Dim stream As System.IO.Stream = GetType(UltraGridLayout).Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "AutoSize.cur")
                    ' When the cursor resource is not embedded, a standard cursor is returned instead.
                    If stream Is Nothing Then Return System.Windows.Forms.Cursors.SizeWE
                    Me._autoSizeCursor = New System.Windows.Forms.Cursor(stream)
                    stream.Close()
                End If
                Return Me._autoSizeCursor
            End Get
        End Property

        Friend ReadOnly Property RowAutoSizeCursor() As System.Windows.Forms.Cursor
            Get
                If Me._rowAutoSizeCursor Is Nothing Then
                    Dim stream As System.IO.Stream = GetType(UltraGridLayout).Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "RowAutoSize.cur")
                    ' When the cursor resource is not embedded, a standard cursor is returned instead.
                    If stream Is Nothing Then Return System.Windows.Forms.Cursors.SizeNS
                    Me._rowAutoSizeCursor = New System.Windows.Forms.Cursor(stream)
                    stream.Close()
                End If
                Return Me._rowAutoSizeCursor
            End Get
        End Property

        Friend ReadOnly Property LineDownCursor() As System.Windows.Forms.Cursor
            Get
                If Me._lineDownCursor Is Nothing Then
                    Dim stream As System.IO.Stream = GetType(UltraGridLayout).Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "LineDown.cur")
                    ' When the cursor resource is not embedded, a standard cursor is returned instead.
                    If stream Is Nothing Then Return System.Windows.Forms.Cursors.Default
                    Me._lineDownCursor = New System.Windows.Forms.Cursor(stream)
                    stream.Close()
                End If
                Return Me._lineDownCursor
            End Get
        End Property

        Friend ReadOnly Property LineUpCursor() As System.Windows.Forms.Cursor
            Get
                If Me._lineUpCursor Is Nothing Then
                    Dim stream As System.IO.Stream = GetType(UltraGridLayout).Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "LineUp.cur")
                    ' When the cursor resource is not embedded, a standard cursor is returned instead.
                    If stream Is Nothing Then Return System.Windows.Forms.Cursors.Default
                    Me._lineUpCursor = New System.Windows.Forms.Cursor(stream)
                    stream.Close()
                End If
                Return Me._lineUpCursor
            End Get
        End Property

        Private ReadOnly Property IImageListProvider_ImageList() As System.Windows.Forms.ImageList Implements IImageListProvider.ImageList
            Get
                ' A layout that is not attached to a grid provides no image list. Callers then get
                ' Nothing rather than an exception.
                If Me._grid Is Nothing Then
                    Return Nothing
                End If
                Return Me._grid.ImageList
            End Get
        End Property

#End Region ' Drawing, Cursors And Image List

#Region "Friend Methods"

#Region "GetShadedColor"

        ''' <summary>
        ''' Does nothing when given Nothing or an empty array. Entries that are Nothing are skipped,
        ''' and the rest are disposed in index order. The array itself is not cleared, so the caller
        ''' still holds the disposed references.
        ''' </summary>
        Friend Shared Sub DisposeObjects(ByVal objectsToDispose As IDisposable())
            If Nothing Is objectsToDispose Then Return
            If objectsToDispose.Length = 0 Then Return

            For i As Integer = 0 To objectsToDispose.Length - 1
                If Not Nothing Is objectsToDispose(i) _
                    Then objectsToDispose(i).Dispose()
            Next i
        End Sub

        ''' <summary>
        ''' Subtracts byAmount from each of R, G and B and clamps every channel to 0..255, keeping
        ''' alpha as is. For example, (10, 120, 255) darkened by 20 gives (0, 100, 235). A negative
        ''' amount lightens, which is how LightenColor uses this function.
        ''' </summary>
        Friend Shared Function DarkenColor(ByVal color As System.Drawing.Color, _
            ByVal byAmount As Integer) As System.Drawing.Color

            Return System.Drawing.Color.FromArgb(color.A, _
                Math.Min(255, Math.Max(0, CInt(color.R) - byAmount)), _
                Math.Min(255, Math.Max(0, CInt(color.G) - byAmount)), _
                Math.Min(255, Math.Max(0, CInt(color.B) - byAmount)))

        End Function

        ''' <summary>
        ''' Chooses the direction of the shade so it never clips at white. If adding byAmount would
        ''' push any channel past 255, the color is darkened instead of lightened. For example,
        ''' (250, 100, 100) shaded by 20 gives 270 on red, so the result is darkened to (230, 80,
        ''' 80). (100, 100, 100) shaded by 20 is lightened to (120, 120, 120). Alpha is kept in both
        ''' cases.
        ''' </summary>
        Friend Shared Function GetColorShade(ByVal color As System.Drawing.Color, _
                                        ByVal byAmount As Integer) As System.Drawing.Color
            ' If lightening the color by the amount would push any of its
            ' components past 255, darken it instead; otherwise lighten it.
            '
            If byAmount + color.R > 255 OrElse byAmount + color.B > 255 OrElse byAmount + color.G > 255 Then
                Return DarkenColor(color, byAmount)
            Else
                Return LightenColor(color, byAmount)
            End If
        End Function

#End Region


#End Region ' Friend Methods


#Region "Internal Methods And Properties"

        '/ <summary>
        '/ Indicates if we are scrolling rows or columns
        '/ </summary>
        Friend Property ScrollingColumns() As Boolean
            Get
                Return (Me._scrollingColumns)
            End Get

            Set(ByVal Value As Boolean)
                If Me._scrollingColumns <> Value Then
                    Me._scrollingColumns = Value
                End If
            End Set
        End Property

        '/ <summary>
        '/ True when the properties of all subitems are initialized from the root of this layout
        '/ </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property InitializingAllSubItems() As Boolean
            Get
                Return Me._initializingAllSubItems
            End Get
        End Property

        Friend Property IgnoreDataSourePositionChange() As Boolean
            Get
                Return Me._ignoreDataSourePositionChange
            End Get
            Set(ByVal value As Boolean)
                If Me._ignoreDataSourePositionChange <> value Then
                    Me._ignoreDataSourePositionChange = value
                End If
            End Set
        End Property

        Friend ReadOnly Property HasBackgroundImage() As Boolean
            Get
                If Me.HasAppearance Then
                    Dim img As System.Drawing.Image = Me.Appearance.Data.ImageBackground
                    ' A zero-sized background image counts as having no background image.
                    If img IsNot Nothing AndAlso img.Height > 0 AndAlso img.Width > 0 Then
                        Return True
                    End If
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Returns whether the background image is scrollable
        ''' </summary>
        ''' <remarks>Determines whether or not to scroll the background image off screen or leave it static as
        ''' part of the layout background</remarks>
        Friend Function IsBackgroundScrollable(ByVal vertical As Boolean) As Boolean
            ' Check UseScrollWindow
            If vertical Then
                ' Any UseScrollWindow setting that does not include the requested axis rules out
                ' scrolling the background along that axis.
                If UseScrollWindow <> Infragistics.Win.UltraWinGrid.UseScrollWindow.Both AndAlso _
                   UseScrollWindow <> Infragistics.Win.UltraWinGrid.UseScrollWindow.VerticalOnly Then
                    Return False
                End If
            Else
                If UseScrollWindow <> Infragistics.Win.UltraWinGrid.UseScrollWindow.Both AndAlso _
                 UseScrollWindow <> Infragistics.Win.UltraWinGrid.UseScrollWindow.HorizontalOnly Then
                    Return False
                End If
            End If

            ' Check UseScrollWindow hint
            If Me.DataAreaElement IsNot Nothing AndAlso Me.DataAreaElement.dontUseUseScrollWindow Then
                Return False
            End If

            ' Found no appearance, so there's no background, so nothing to scroll
            If Me.HasAppearance = False Then
                ' True means the background is uniform, so it can be scrolled along with the
                ' content. Without an appearance there is no background to get out of place.
                Return True
            End If

            ' Check for a non-transparent BackColor
            If Me.Appearance.BackColor.IsEmpty = False Then
                ' If the color has any transparency then check if it's also
                ' being blended with a control behind it
                If Me.Appearance.BackColor.A < 255 Then
                    ' A back color that is partly transparent blends with whatever lies behind the
                    ' grid, so it cannot be scrolled as a block.
                    Return False
                End If
            End If

            ' Check for the existence of a background image
            If Me.HasBackgroundImage Then
                ' A background image stays static as part of the layout background, so scrolling
                ' is ruled out.
                Return False
            End If

            ' A foreground image in the Layout element is not checked for since
            ' that is a costly operation.

            ' Check for a gradient
            ' We have to check if it's one of the solid types to see if a BackColor2 is present
            Select Case Me.Appearance.BackGradientStyle
                ' A gradient style other than Default or None only counts as uniform when there is
                ' no second color to blend with.
                Case GradientStyle.Default, GradientStyle.None
                    Return True
                Case Else
                    Return (Me.Appearance.BackColor2 = Color.Empty)
            End Select
        End Function

        ' BR33102
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Property UseScrollWindow() As UseScrollWindow
            Get
                Return Me._useScrollWindow
            End Get
            Set(ByVal value As UseScrollWindow)
                If value <> Me._useScrollWindow Then
                    ' An undefined enum value is only checked when the value changes. It throws
                    ' and leaves the current value unchanged.
                    If [Enum].IsDefined(GetType(UseScrollWindow), value) = False Then
                        Throw New System.ComponentModel.InvalidEnumArgumentException("UseScrollWindow", CInt(value), GetType(UseScrollWindow))
                    End If
                    Me._useScrollWindow = value
                End If
            End Set
        End Property

        '/ <summary>
        '/ Internal routine that returns true if useScrollWindow differs from it's default value
        '/ </summary>
        Friend Function ShouldSerializeUseScrollWindow() As Boolean
            ' Both must stay equal to the field initializer of _useScrollWindow and to
            ' ResetUseScrollWindow. Otherwise the default would be serialized, or a reset would be
            ' serialized as a change.
            Return Not Me._useScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.Both
        End Function

        '/ <summary>
        '/ Internal routine to reset useScrollWindow to it's default value
        '/ </summary>
        Friend Sub ResetUseScrollWindow()
            Me.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.Both
            Return
        End Sub

        '/ <summary>
        '/ Caches the height of the grid's caption element, computed from the caption
        '/ text, the caption font and the caption image, and returns it including the
        '/ thickness of the caption border.
        '/ </summary>
        '/ <remarks>
        '/ <p class="body">If the caption image is aligned vertically at the top or the
        '/ bottom and centered horizontally, the height is the height of the text plus
        '/ padding. Otherwise it is the larger of the text height plus padding and the
        '/ image height.</p>
        '/ <p class="body">A cached value of 0 means that the height is computed again
        '/ the next time this property is read.</p>
        '/ </remarks>
        Friend ReadOnly Property CachedCaptionHeight() As Int32
            Get
                ' A cached value of 0 means "not computed". A caption that really measures 0 (no
                ' text and no image) is therefore measured again on every read. The border
                ' thickness is not part of the cached value; it is added on each read further
                ' down.
                If Me._cachedCaptionHeight = 0 Then

                    ' Resolve the font and image settings that affect the caption height.
                    Dim resolveContext As New ResolveAppearanceContext(GetType(UltraGridLayout), _
                        AppearancePropFlags.FontName Or _
                        AppearancePropFlags.ImageHAlign Or _
                        AppearancePropFlags.ImageVAlign Or _
                        AppearancePropFlags.Image Or _
                        AppearancePropFlags.ImageAlpha Or _
                        AppearancePropFlags.FontBold Or _
                        AppearancePropFlags.FontItalic Or _
                        AppearancePropFlags.FontUnderline Or _
                        AppearancePropFlags.FontStrikeout Or _
                        AppearancePropFlags.FontSize)

                    ' Set the IsCaption member to true so the ResolveAppearance method will 
                    ' properly deal with the vagaries of second chance resolution in Windows 
                    ' Forms picking up the font from the parent object.
                    '
                    resolveContext.IsCaption = True

                    ' Create a size object to store the height of the caption image.
                    '
                    Dim imageSize As New Size(0, 0)

                    ' The layout must be attached to a grid here, because _grid is dereferenced
                    ' without a check. Nothing is the only text value that skips measuring below.
                    Dim captionText As String = Me._grid.Text

                    ' Create a new AppearanceData object to store the appearance we retrieve.
                    '
                    Dim appData As New Infragistics.Win.AppearanceData

                    ' Resolve the appearance.
                    '
                    Me.ResolveAppearance(appData, resolveContext)

                    ' If there's an image, get the size.
                    '
                    If Not appData.Image Is Nothing Then
                        ' appData.Image may be an image or a reference into the grid's ImageList,
                        ' so GetImage resolves it. A result of Nothing leaves the image height at
                        ' 0.
                        Dim captionImage As Image = appData.GetImage(Me.Grid.ImageList)

                        If captionImage IsNot Nothing Then
                            imageSize = captionImage.Size
                            ' One extra pixel is added to the image height, so a 16-pixel image
                            ' counts as 17.
                            imageSize.Height += 1
                        End If
                    End If

                    ' With the image centered above or below the text, a non-null caption text
                    ' replaces the image height with the measured text height plus 4. The image
                    ' height is kept only when the text is Nothing.
                    If (appData.ImageVAlign = VAlign.Top OrElse appData.ImageVAlign = VAlign.Bottom) AndAlso _
                        appData.ImageHAlign = HAlign.Center Then
                        Me._cachedCaptionHeight = imageSize.Height

                        ' The text could be null, in which case the image height is kept.
                        ' 
                        If captionText IsNot Nothing Then
                            '
                            ' First, call the CalculateFontSize function to calculate the caption 
                            ' height. For this calculation, we only want the height of the text 
                            ' so only pass in the appdata and the text.
                            ' 
                            Me._cachedCaptionHeight = Me.CalculateFontSize(appData, captionText).Height

                            ' Next add the height of the padding to the caption height. Since in 
                            ' this scenario only one padding is required we simply add the height 
                            ' of the padding to the caption height.
                            ' 
                            If 0 <> Me._cachedCaptionHeight Then
                                ' 4 pixels of padding are added, but only to a non-zero text
                                ' height, so an empty caption keeps a height of 0.
                                Me._cachedCaptionHeight = Me._cachedCaptionHeight + 4
                            End If
                        End If
                    Else
                        If captionText Is Nothing Then
                            ' There's no caption text, so only the image height counts.
                        Else

                            ' First, call the CalculateFontSize function to calculate the caption 
                            ' height. For this calculation, we only want the height of the text 
                            ' so only pass in the appdata and the text.
                            '
                            Me._cachedCaptionHeight = Me.CalculateFontSize(appData, captionText).Height

                            ' Next, add the height of the padding to the caption height.
                            ' If the caption text is empty then the caption height stays 0 so we
                            ' can hide the caption.
                            '
                            Me._cachedCaptionHeight = If(0 = Me._cachedCaptionHeight, _
                                0, _
                                Me._cachedCaptionHeight + 4)
                        End If

                        '
                        ' If the caption image height is greater than the caption text height
                        ' then set the caption height to the image height. We'll leave the 
                        ' UIElement to sort out the margins and padding.
                        '
                        If imageSize.Height > Me._cachedCaptionHeight Then
                            ' Here the result is the larger of the text-plus-padding height and
                            ' the image height. For example, text 13 high gives 17, and a 16-pixel
                            ' image gives 17, so the cached height is 17. With a caption border of
                            ' thickness 1, the property returns 17 + 2 = 19.
                            Me._cachedCaptionHeight = imageSize.Height
                        End If
                    End If
                End If

                If 0 <> Me._cachedCaptionHeight Then

                    ' Resolve the border width of the caption UIElement and add it to the caption
                    ' height. This gives the UI code the critical information it needs to lay out
                    ' the grid correctly without forcing it to do post processing to resolve the
                    ' appearance of the caption UIElement. That would adversely affect performance.
                    '

                    Return Me._cachedCaptionHeight + (2 * Me.GetBorderThickness(Me.BorderStyleCaption))
                Else
                    Return 0
                End If

            End Get
        End Property

        '/ <summary>
        '/ Returns the active row
        '/ </summary>
        '/ <remarks>
        '/ <p class="body">Active row is always the last clicked on or the last selected row.</p>
        '/ </remarks>
        <Browsable(False), DesignerSerializationVisibility( _
        DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ActiveRow() As UltraGridRow
            Get
                If Me._grid Is Nothing Then
                    Return Nothing
                End If
                Return Me._grid.ActiveRow
            End Get
        End Property

        '/ <summary>
        '/ Returns the active cell
        '/ </summary>
        <Browsable(False), DesignerSerializationVisibility( _
        DesignerSerializationVisibility.Hidden)> _
        Friend ReadOnly Property ActiveCell() As UltraGridCell
            Get
                ' Only an UltraGrid has an active cell. For any other UltraGridBase, or when there
                ' is no grid at all, this returns Nothing.
                Dim gridControl As UltraGrid = TryCast(Me._grid, UltraGrid)
                Return If(gridControl Is Nothing, Nothing, gridControl.ActiveCell)
            End Get
        End Property

        '/ <summary>
        '/ Returns the active row
        '/ </summary>
        Friend ReadOnly Property ActiveRowInternal() As UltraGridRow
            Get
                If Me._grid Is Nothing Then
                    Return Nothing
                End If
                Return Me._grid.ActiveRowInternal
            End Get
        End Property

        '/ <summary>
        '/ Returns the active cell
        '/ </summary>
        Friend ReadOnly Property ActiveCellInternal() As UltraGridCell
            Get
                Dim gridControl As UltraGrid = TryCast(Me._grid, UltraGrid)
                Return If(gridControl Is Nothing, Nothing, gridControl.ActiveCellInternal)
            End Get
        End Property

        '/ <summary>
        '/ Returns the maximum height that the AddNewBox can take up for its whole area
        '/ </summary>
        Friend ReadOnly Property AddNewBoxMaxHeight() As Integer
            Get
                ' A hidden AddNewBox takes no space, and no band is looked at.
                If Me.AddNewBox.Hidden Then
                    Return 0
                End If

                ' This is the prompt string size and the button sizes
                '
                Dim individualHeight As Integer = Me.AddNewBox.PromptSize.Height
                Dim newHeight As Integer = 0

                ' BR01853
                '
                Dim promptBtnHeight As Integer = Me._addNewBox.ButtonHeight + _
                    3 + _
                    2 * Me.GetButtonThickness(Me._addNewBox.ButtonStyleResolved)

                If promptBtnHeight > individualHeight Then
                    individualHeight = promptBtnHeight
                End If

                If Not Me.Bands Is Nothing Then
                    Dim prevBand As UltraGridBand = Nothing

                    If AddNewBoxStyle.Standard = Me._addNewBox.Style Then
                        ' BR02683
                        ' In the standard style the background regions of the buttons
                        ' are connected with each other, so the height of each band's
                        ' button depends on the level of the band before it.
                        '
                        newHeight = Math.Max(Infragistics.Win.UltraWinGrid.AddNewBox.ADDNEWBTN_BAND_HEIGHT_OFFSET, individualHeight - promptBtnHeight) + _
                            Infragistics.Win.UltraWinGrid.AddNewBox.ADDNEWBTN_BAND_HEIGHT_OFFSET
                        Dim currentBandLevel As Integer
                        Dim bandCounter As Integer

                        For bandCounter = 0 To Me.Bands.Count - 1 Step 1
                            ' Hidden bands add no height and never become prevBand. Because of
                            ' this, the level comparison is always against the previous visible
                            ' band.
                            If (Not Me._bands(bandCounter).Hidden) Then

                                ' Header Placement
                                '
                                currentBandLevel = Me._bands(bandCounter).HierarchicalLevel

                                If Nothing Is prevBand Then
                                    ' The first visible band always adds one full button row.
                                    newHeight = newHeight + promptBtnHeight

                                    ' BR04351
                                    ' The AddNewBox isn't always showing only the root level bands.
                                    '
                                ElseIf currentBandLevel <= prevBand.HierarchicalLevel Then
                                    ' A band at the same or a shallower level than the previous
                                    ' visible band starts a new row. That adds a full button row
                                    ' plus the minimum vertical spacing. A deeper band only steps
                                    ' down by the band offset.
                                    newHeight = newHeight + promptBtnHeight + Infragistics.Win.UltraWinGrid.AddNewBox.ADDNEWBTN_MIN_SPACING_VERT
                                Else
                                    newHeight = newHeight + Infragistics.Win.UltraWinGrid.AddNewBox.ADDNEWBTN_BAND_HEIGHT_OFFSET
                                End If
                                prevBand = Me._bands(bandCounter)
                            End If   ' this band is not hidden
                        Next bandCounter
                    Else
                        ' TFS13096
                        ' Compact AddNewBox.
                        ' 

                        newHeight = Math.Max(Infragistics.Win.UltraWinGrid.AddNewBox.ADDNEWBTN_BAND_HEIGHT_OFFSET_COMPACT, individualHeight - promptBtnHeight) + _
                            Infragistics.Win.UltraWinGrid.AddNewBox.ADDNEWBTN_BAND_HEIGHT_OFFSET_COMPACT

                        ' The compact style returns here, ignoring how many bands there are. It
                        ' adds the compact offset once more above and once more below, on top of
                        ' the border.
                        Return Math.Max(individualHeight, newHeight) + 2 * Me.GetBorderThickness(Me._addNewBox.BorderStyle) + _
                            Infragistics.Win.UltraWinGrid.AddNewBox.ADDNEWBTN_BAND_HEIGHT_OFFSET_COMPACT * 2
                    End If
                End If

                ' Reached when the style is standard or when Bands is Nothing. With no bands,
                ' newHeight stays 0 and the result is just individualHeight plus the border on
                ' both sides.
                Return Math.Max(individualHeight, newHeight) + 2 * Me.GetBorderThickness(Me._addNewBox.BorderStyle)
            End Get
        End Property

#Region "GetColorShade"

#End Region ' GetColorShade

        ''' <summary>
        ''' Lightening is darkening by the negated amount, so the clamping in DarkenColor also caps
        ''' each channel at 255. For example, (250, 100, 100) lightened by 20 gives (255, 120, 120).
        ''' </summary>
        Friend Shared Function LightenColor(ByVal color As System.Drawing.Color, _
                                            ByVal byAmount As Integer) As System.Drawing.Color

            Return DarkenColor(color, -byAmount)

        End Function

#End Region ' Internal Methods And Properties

#Region "Private Members And Methods Used To Support Animations"
#End Region
    End Class
End Namespace
