' Stand-in for the control vendor's common types in Infragistics.Win (enums, interfaces, delegates, event args,
' licence helper, resource module parts), which are not in the code base. Written from the callers in Infragistics;
' only the members they use.
Imports System.ComponentModel

Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default]
        [True]
        [False]
    End Enum

    Public Enum UIElementBorderStyle
        [Default]
        None
        Solid
        Dotted
        Dashed
        Inset
        InsetSoft
        Raised
        RaisedSoft
        Etched
        Rounded1
        Rounded4
        TwoColor
        WindowsVista
    End Enum

    Public Enum UIElementButtonStyle
        [Default]
        Button
        Button3D
        Button3DOld
        Borderless
        Flat
        FlatBorderless
        PopupBorderless
        PopupSoft
        PopupSoftBorderless
        WindowsXPCommandButton
        OfficeXPToolbarButton
        Office2003ToolbarButton
        Office2007RibbonButton
        VisualStudio2005Button
        ButtonSoft
        Button3DOldStyle = Button3DOld
    End Enum

    <Flags()> _
    Public Enum UIElementButtonState
        Normal = 0
        MouseOver = 1
        MouseDown = 2
        MouseDownAndOver = MouseOver Or MouseDown
        StateButtonDown = 4
        Pressed = 8
        Indeterminate = 16
        Inactive = 32
        None = 0
        ' The mouse is over the (flat) button: drawn highlighted.
        Hot = MouseOver
    End Enum

    Public Enum UIElementButtonType
        PushButton
        Toggle
    End Enum

    Public Enum TextPlacement
        LeftOfImage
        RightOfImage
        AboveImage
        BelowImage
        [Default]
    End Enum

    Public Enum ScaleImage
        Never
        OnlyWhenNeeded
        Always
    End Enum

    <Flags()> _
    Public Enum SpinButtonTypes
        None = 0
        NextOrPreviousItem = 1
        NextOrPreviousPage = 2
        FirstOrLast = 4
    End Enum

    Public Enum AlphaBlendMode
        Optimized
        Standard
        Disabled
    End Enum

    Public Enum DropDownListAlignment
        Left
        Right
        Center
    End Enum

    Public Enum DropDownPosition
        BelowExclusionRect
        AboveExclusionRect
        LeftOfExclusionRect
        RightOfExclusionRect
        AlignLeft
        AlignRight
        Auto
        Below_LeftAlign
    End Enum

    Public Enum ValueListSortStyle
        None
        Ascending
        Descending
        AscendingByValue
        DescendingByValue
    End Enum

    Public Enum ValueListDisplayStyle
        [Default]
        DisplayText
        DataValue
        Picture
        DisplayTextAndPicture
        DataValueAndPicture
    End Enum

    <Flags()> _
    Public Enum SpecialKeys
        Shift = 1
        Ctrl = 2
        Alt = 4
        AltCtrl = Alt Or Ctrl
        ShiftAlt = Shift Or Alt
        ShiftCtrl = Shift Or Ctrl
        All = Shift Or Ctrl Or Alt
        None = 0
        AltShift = Alt Or Shift
    End Enum

    <Flags()> _
    Public Enum SoundFlags
        Synchronous = 0
        Asynchronous = 1
    End Enum

    Public Enum SoundEvents
        Asterisk
        Exclamation
        [Exit]
        Hand
        Question
        Start
    End Enum

    Public Enum EmbeddableElementDisplayStyle
        [Default]
        Standard
        Office2000
        OfficeXP
        Office2003
        VisualStudio2005
    End Enum

    Public Enum DrawPhase
        BeforeDrawElement
        BeforeDrawBackColor
        BeforeDrawImageBackground
        BeforeDrawImage
        BeforeDrawBorders
        BeforeDrawForeground
        BeforeDrawChildElements
        BeforeDrawFocus
        AfterDrawElement
    End Enum

    Public Enum KeyEventType
        KeyDown
        KeyUp
        NC_KEYDOWN
        NC_KEYUP
    End Enum

    ''' <summary>Action code paired with the state bits it needs and must not have, and the key that fires it.</summary>
    Public MustInherit Class KeyActionMappingBase
        Private ReadOnly _keyCode As Keys
        Private _actionCode As [Enum]
        Private _stateDisallowed As Long
        Private _stateRequired As Long
        Private ReadOnly _specialKeysDisallowed As SpecialKeys
        Private ReadOnly _specialKeysRequired As SpecialKeys
        Private _byPassTrailingActions As Boolean

        Protected Sub New(ByVal keyCode As Keys, ByVal actionCode As [Enum], ByVal stateDisallowed As Long, ByVal stateRequired As Long, ByVal specialKeysDisallowed As SpecialKeys, ByVal specialKeysRequired As SpecialKeys)
            Me._keyCode = keyCode
            Me._actionCode = actionCode
            Me._stateDisallowed = stateDisallowed
            Me._stateRequired = stateRequired
            Me._specialKeysDisallowed = specialKeysDisallowed
            Me._specialKeysRequired = specialKeysRequired
        End Sub

        Public ReadOnly Property KeyCode() As Keys
            Get
                Return Me._keyCode
            End Get
        End Property

        Public ReadOnly Property ActionCodeBase() As [Enum]
            Get
                Return Me._actionCode
            End Get
        End Property

        Public Property ActionCode() As [Enum]
            Get
                Return Me._actionCode
            End Get
            Set(ByVal value As [Enum])
                Me._actionCode = value
            End Set
        End Property

        Public Property StateDisallowed() As Long
            Get
                Return Me._stateDisallowed
            End Get
            Set(ByVal value As Long)
                Me._stateDisallowed = value
            End Set
        End Property

        Public Property StateRequired() As Long
            Get
                Return Me._stateRequired
            End Get
            Set(ByVal value As Long)
                Me._stateRequired = value
            End Set
        End Property

        Public Property ByPassTrailingActions() As Boolean
            Get
                Return Me._byPassTrailingActions
            End Get
            Set(ByVal value As Boolean)
                Me._byPassTrailingActions = value
            End Set
        End Property

        ''' <summary>The key matches, every required state bit and special key is present, and none disallowed is.</summary>
        Public Overridable Function DoesMappingApply(ByVal keyCode As Keys, ByVal state As Long, ByVal specialKeys As SpecialKeys) As Boolean
            If keyCode <> Me._keyCode Then Return False
            If (state And Me._stateRequired) <> Me._stateRequired Then Return False
            If (state And Me._stateDisallowed) <> 0 Then Return False
            If (specialKeys And Me._specialKeysRequired) <> Me._specialKeysRequired Then Return False
            If (specialKeys And Me._specialKeysDisallowed) <> 0 Then Return False
            Return True
        End Function
    End Class

    Public Interface IImageListProvider
        ReadOnly Property ImageList() As ImageList
    End Interface

    Public Interface IButtonDrawStateSource
        ReadOnly Property ButtonDrawState() As ButtonState
        ReadOnly Property CheckState() As CheckState
        ReadOnly Property ElementButtonState() As UIElementButtonState
    End Interface

    Public Interface ISelectionManager
        Function ActivateItem(ByVal item As Infragistics.Shared.ISelectableItem) As Boolean
        Sub ClearInitialSelection()
        Sub DoDragScrollHorizontal(ByVal timerInterval As Integer)
        Sub DoDragScrollVertical(ByVal timerInterval As Integer)
        Function DoesDragNeedScrollHorizontal(ByVal mouseLocation As Point, ByRef timerInterval As Integer) As Boolean
        Function DoesDragNeedScrollVertical(ByVal mouseLocation As Point, ByRef timerInterval As Integer) As Boolean
        Sub EnterSnakingMode(ByVal item As Infragistics.Shared.ISelectableItem)
        Function GetControl() As Control
        Function GetPivotItem(ByVal item As Infragistics.Shared.ISelectableItem) As Infragistics.Shared.ISelectableItem
        Function GetSelectionStrategy(ByVal item As Infragistics.Shared.ISelectableItem) As ISelectionStrategy
        Function IsItemSelectableWithCurrentSelection(ByVal item As Infragistics.Shared.ISelectableItem) As Boolean
        Function IsMaxSelectedItemsExceeded(ByVal item As Infragistics.Shared.ISelectableItem) As Boolean
        Function ItemNearestPoint(ByVal point As Point, ByVal lastItem As Infragistics.Shared.ISelectableItem) As Infragistics.Shared.ISelectableItem
        Sub OnDragEnd(ByVal cancelled As Boolean)
        Sub OnDragMove(ByRef msginfo As MouseMessageInfo)
        Function OnDragStart(ByVal item As Infragistics.Shared.ISelectableItem, ByVal mousePosition As Point) As Boolean
        Sub OnMouseUp(ByRef msginfo As MouseMessageInfo)
        Function SelectItem(ByVal item As Infragistics.Shared.ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean
        Function SelectRange(ByVal item As Infragistics.Shared.ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean
        Sub SetInitialSelection(ByVal item As Infragistics.Shared.ISelectableItem)
        Sub SetPivotItem(ByVal item As Infragistics.Shared.ISelectableItem, ByVal isRangeSelect As Boolean)
        Sub TranslateItem(ByRef item As Infragistics.Shared.ISelectableItem)
        Function UnselectItem(ByVal item As Infragistics.Shared.ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean
        Function UnselectRange(ByVal item As Infragistics.Shared.ISelectableItem, ByVal clearExistingSelection As Boolean) As Boolean
    End Interface

    Public Interface IUIElementDrawFilter
        Function GetPhasesToFilter(ByRef drawParams As UIElementDrawParams) As DrawPhase()
        Function DrawElement(ByVal drawPhase As DrawPhase, ByRef drawParams As UIElementDrawParams) As Boolean
    End Interface

    Public Interface IUIElementCreationFilter
        Sub AfterCreateChildElements(ByVal parent As UIElement)
        Function BeforeCreateChildElements(ByVal parent As UIElement) As Boolean
    End Interface

    Public Interface IUIElementCursorFilter
        Function BeforeSetCursor(ByVal element As UIElement) As Cursor
    End Interface

    Public Interface IDrawString
        Sub DrawString(ByVal graphics As Graphics, ByVal text As String, ByVal font As Font, ByVal brush As Brush, ByVal rect As RectangleF, ByVal format As StringFormat)
        Function Measure(ByVal graphics As Graphics, ByVal font As Font, ByVal format As StringFormat, ByVal text As String) As Size
    End Interface

    Public Interface IUltraControl
        ReadOnly Property SelectionManager() As ISelectionManager
        ReadOnly Property IsFlatMode() As Boolean
        ReadOnly Property SupportThemes() As Boolean
        ReadOnly Property DefaultCursor() As Cursor
        Sub FireMouseEnterElement(ByVal e As UIElementEventArgs)
        Sub FireMouseLeaveElement(ByVal e As UIElementEventArgs)
        ReadOnly Property DrawFilter() As IUIElementDrawFilter
        ReadOnly Property DrawString() As IDrawString
        ReadOnly Property CreationFilter() As IUIElementCreationFilter
        ReadOnly Property CursorFilter() As IUIElementCursorFilter
    End Interface

    Public Interface IUltraControlElement
        ReadOnly Property MainUIElement() As ControlUIElementBase
    End Interface

    Public Interface IUIElementProvider
        Function GetBorderSides(ByVal element As UIElement) As Border3DSide
        Function GetBorderStyle(ByVal element As UIElement) As UIElementBorderStyle
        Function GetCursor(ByVal element As UIElement) As Cursor
        Sub InitElementAppearance(ByVal element As UIElement, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
    End Interface

    Public Interface IUIElementTextProvider
        Inherits IUIElementProvider
        Function GetText(ByVal element As DependentTextUIElement) As String
        Function IsMultiLine(ByVal element As DependentTextUIElement) As Boolean
        Function WrapText(ByVal element As DependentTextUIElement) As Boolean
        Function IsVertical(ByVal element As DependentTextUIElement) As Boolean
        Sub GetTextPadding(ByVal element As DependentTextUIElement, ByRef padding As Size)
        Sub AdjustTextDisplayRect(ByVal element As DependentTextUIElement, ByRef displayRect As Rectangle)
        Function HotkeyPrefix(ByVal element As DependentTextUIElement) As System.Drawing.Text.HotkeyPrefix
    End Interface

    Public Interface IUIElementImageAndTextProvider
        Sub AdjustImageDisplayRect(ByVal element As ImageAndTextUIElement, ByRef displayRect As Rectangle)
        Sub AdjustTextDisplayRect(ByVal element As ImageAndTextUIElement, ByRef displayRect As Rectangle)
        Function GetImage(ByVal element As ImageAndTextUIElement) As Image
        Function GetImagePadding(ByVal element As ImageAndTextUIElement) As Size
        Function GetPadding(ByVal element As ImageAndTextUIElement) As Size
        Function GetScaledImageSize(ByVal element As ImageAndTextUIElement) As Size
        Function GetText(ByVal element As ImageAndTextUIElement) As String
        Function GetTextPadding(ByVal element As ImageAndTextUIElement) As Size
        Function GetTextPlacement(ByVal element As ImageAndTextUIElement) As TextPlacement
        Function HotkeyPrefix(ByVal element As ImageAndTextUIElement) As System.Drawing.Text.HotkeyPrefix
        Function IsMultiLine(ByVal element As ImageAndTextUIElement) As Boolean
        Function IsVertical(ByVal element As ImageAndTextUIElement) As Boolean
        Function ReserveShadowSpace(ByVal element As ImageAndTextUIElement) As Boolean
        Function RotateText(ByVal element As ImageAndTextUIElement) As Boolean
        Function ScaleImage(ByVal element As ImageAndTextUIElement) As ScaleImage
        Function ShadowImage(ByVal element As ImageAndTextUIElement) As Boolean
        Function UseTextPlacement(ByVal element As ImageAndTextUIElement) As Boolean
        Function WrapText(ByVal element As ImageAndTextUIElement) As Boolean
    End Interface

    Public Interface IValueListOwner
        ReadOnly Property Control() As Control
        ReadOnly Property SizeOfImages() As Size
        Sub OnCloseUp()
        Sub ResolveValueListAppearance(ByRef appData As AppearanceData, ByVal flags As AppearancePropFlags)
        ReadOnly Property EditControl() As Control
        ReadOnly Property ImageList() As ImageList
        ReadOnly Property IsDropDownList() As Boolean
        ReadOnly Property ValueLists() As ValueListsCollection
        Sub OnListGotFocus()
        Sub OnSelectedItemChanged()
        Sub OnSelectionChangeCommitted()
    End Interface

    Public Interface IValueList
        Sub Activate(ByVal owner As IValueListOwner)
        Sub DeActivate(ByVal owner As IValueListOwner)
        Sub CloseUp()
        Function DropDown(ByVal cellAreaInScreenCoords As Rectangle, ByVal index As Integer, ByVal text As String) As Boolean
        Function GetText(ByVal dataValue As Object, ByRef index As Integer) As String
        Function GetText(ByVal index As Integer) As String
        Function GetValue(ByVal index As Integer) As Object
        Function GetValue(ByVal text As String, ByRef index As Integer) As Object
        Function GetValue(ByVal text As String, ByRef index As Integer, ByVal beginAtIndex As Integer, ByVal [partial] As Boolean) As Object
        ReadOnly Property IsDroppedDown() As Boolean
        ReadOnly Property ItemCount() As Integer
        Sub MoveFirstItemLastItem(ByVal last As Boolean)
        Sub MoveNextItemPreviousItem(ByVal previous As Boolean)
        Sub ResolveItemAppearance(ByVal itemIndex As Integer, ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)
        Sub ScrollPageUpPageDown(ByVal pageUp As Boolean)
        Property SelectedItemIndex() As Integer
        ReadOnly Property ShouldDisplayImage() As Boolean
        ReadOnly Property ShouldDisplayText() As Boolean
        ReadOnly Property SortByValue() As Boolean
    End Interface

    Public Interface IMRUListProvider
        ReadOnly Property SupportsMRUList() As Boolean
        ReadOnly Property MRUList() As IList
    End Interface

    Public Interface IPopupItem
        Sub Show(ByVal info As PopupInfo)
        Sub Close()
        ReadOnly Property IsDisplayed() As Boolean
        ReadOnly Property SourceControl() As Control
        Event Closed As EventHandler
    End Interface

    Public Interface IPopupItemProvider
        Function GetPopupItem(ByVal key As String) As IPopupItem
        Function GetPopupList() As String()
        Function VerifyPopupItemKey(ByVal key As String) As String
    End Interface

    ''' <summary>Where and for whom a popup is shown.</summary>
    Public Class PopupInfo
        Private ReadOnly _owner As Control
        Private _preferredLocation As Point
        Private _exclusionRect As Rectangle
        Private _alignRight As Boolean
        Private _sourceControl As Control
        Private _position As DropDownPosition = DropDownPosition.BelowExclusionRect

        Public Sub New(ByVal owner As Control)
            Me._owner = owner
        End Sub

        Public ReadOnly Property Owner() As Control
            Get
                Return Me._owner
            End Get
        End Property

        Public Property PreferredLocation() As Point
            Get
                Return Me._preferredLocation
            End Get
            Set(ByVal value As Point)
                Me._preferredLocation = value
            End Set
        End Property

        Public Property ExclusionRect() As Rectangle
            Get
                Return Me._exclusionRect
            End Get
            Set(ByVal value As Rectangle)
                Me._exclusionRect = value
            End Set
        End Property

        Public Property AlignRight() As Boolean
            Get
                Return Me._alignRight
            End Get
            Set(ByVal value As Boolean)
                Me._alignRight = value
            End Set
        End Property

        Public Property SourceControl() As Control
            Get
                Return Me._sourceControl
            End Get
            Set(ByVal value As Control)
                Me._sourceControl = value
            End Set
        End Property

        Public Property Position() As DropDownPosition
            Get
                Return Me._position
            End Get
            Set(ByVal value As DropDownPosition)
                Me._position = value
            End Set
        End Property
    End Class

    Public Class UIElementEventArgs
        Inherits EventArgs

        Private ReadOnly _element As UIElement

        Public Sub New(ByVal element As UIElement)
            Me._element = element
        End Sub

        Public ReadOnly Property Element() As UIElement
            Get
                Return Me._element
            End Get
        End Property
    End Class

    Public Delegate Sub UIElementEventHandler(ByVal sender As Object, ByVal e As UIElementEventArgs)

    Friend Delegate Sub KeyHookEventHandler(ByVal sender As Object, ByVal e As KeyHookEventArgs)

    Public Class ValueListChangedEventArgs
        Inherits EventArgs
        Private ReadOnly _changeType As System.ComponentModel.ListChangedType
        Private ReadOnly _index As Integer

        Public Sub New(ByVal changeType As System.ComponentModel.ListChangedType, ByVal index As Integer)
            Me._changeType = changeType
            Me._index = index
        End Sub

        Public ReadOnly Property ChangeType() As System.ComponentModel.ListChangedType
            Get
                Return Me._changeType
            End Get
        End Property

        Public ReadOnly Property Index() As Integer
            Get
                Return Me._index
            End Get
        End Property
    End Class

    Public Delegate Sub ValueListChangedEventHandler(ByVal sender As Object, ByVal e As ValueListChangedEventArgs)

    Public Class DrawValueListItemEventArgs
        Inherits DrawItemEventArgs
        Private ReadOnly _item As ValueListItem

        Public Sub New(ByVal item As ValueListItem, ByVal graphics As Graphics, ByVal font As Font, ByVal rect As Rectangle, ByVal index As Integer, ByVal state As DrawItemState)
            MyBase.New(graphics, font, rect, index, state)
            Me._item = item
        End Sub

        Public ReadOnly Property ValueListItem() As ValueListItem
            Get
                Return Me._item
            End Get
        End Property
    End Class

    Public Delegate Sub DrawValueListItemEventHandler(ByVal sender As Object, ByVal e As DrawValueListItemEventArgs)

    Public Class MeasureValueListItemEventArgs
        Inherits MeasureItemEventArgs
        Private ReadOnly _item As ValueListItem

        Public Sub New(ByVal item As ValueListItem, ByVal graphics As Graphics, ByVal index As Integer, ByVal itemHeight As Integer)
            MyBase.New(graphics, index, itemHeight)
            Me._item = item
        End Sub

        Public ReadOnly Property ValueListItem() As ValueListItem
            Get
                Return Me._item
            End Get
        End Property
    End Class

    Public Delegate Sub MeasureValueListItemEventHandler(ByVal sender As Object, ByVal e As MeasureValueListItemEventArgs)

    ''' <summary>Description attribute of the core: the text is a resource key of the core's strings.</summary>
    <AttributeUsage(AttributeTargets.All)> _
    Friend Class LocalizedDescriptionAttribute
        Inherits DescriptionAttribute
        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        Public Overrides ReadOnly Property Description() As String
            Get
                Dim text As String = SR.GetString(Me.DescriptionValue)
                Return If(String.IsNullOrEmpty(text), Me.DescriptionValue, text)
            End Get
        End Property
    End Class

    <AttributeUsage(AttributeTargets.All)> _
    Friend Class LocalizedCategoryAttribute
        Inherits CategoryAttribute
        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        Protected Overrides Function GetLocalizedString(ByVal value As String) As String
            Dim text As String = SR.GetString(value)
            Return If(String.IsNullOrEmpty(text), value, text)
        End Function
    End Class

    ''' <summary>The rest of the core's generated resource module (Strings.Designer.vb holds its properties).</summary>
    Partial Friend Module SR
        Private resourceMan As System.Resources.ResourceManager
        Private resourceCulture As System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New System.Resources.ResourceManager("Infragistics.Win.Strings", GetType(SR).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Private familyManagers As List(Of System.Resources.ResourceManager)

        ''' <summary>The string from the families' own string tables (resources named *.FamilyStrings), if one has it.</summary>
        Private Function GetFamilyString(ByVal name As String) As String
            If familyManagers Is Nothing Then
                Dim managers As New List(Of System.Resources.ResourceManager)()
                For Each resource As String In GetType(SR).Assembly.GetManifestResourceNames()
                    If resource.EndsWith("FamilyStrings.resources", StringComparison.Ordinal) Then
                        managers.Add(New System.Resources.ResourceManager(resource.Substring(0, resource.Length - ".resources".Length), GetType(SR).Assembly))
                    End If
                Next
                familyManagers = managers
            End If
            For Each manager As System.Resources.ResourceManager In familyManagers
                Dim text As String = manager.GetString(name, resourceCulture)
                If text IsNot Nothing Then Return text
            Next
            Return Nothing
        End Function

        ''' <summary>The string of a resource key, formatted with args; the key itself when there is none.</summary>
        Friend Function GetString(ByVal name As String, ByVal ParamArray args() As Object) As String
            Dim text As String = Nothing
            Try
                text = ResourceManager.GetString(name, resourceCulture)
            Catch ex As System.Resources.MissingManifestResourceException
            End Try
            If text Is Nothing Then text = GetFamilyString(name)
            If text Is Nothing Then text = name
            If args IsNot Nothing AndAlso args.Length > 0 Then
                Try
                    text = String.Format(text, args)
                Catch ex As FormatException
                End Try
            End If
            Return text
        End Function
    End Module

    ''' <summary>Helpers of the core that the controls call.</summary>
    Partial Public NotInheritable Class Utilities
        Private Sub New()
        End Sub

        ''' <summary>A system colour as the plain colour it stands for.</summary>
        Public Shared Function GetNonSystemColor(ByVal color As Color) As Color
            If color.IsSystemColor Then Return Color.FromArgb(color.ToArgb())
            Return color
        End Function

        Public Shared Function CreateSolidBrush(ByVal color As Color) As SolidBrush
            Return New SolidBrush(color)
        End Function

        ''' <summary>Runs the framework's licence check for the component and returns the licence it grants.</summary>
        Public Shared Function ValidateLicense(ByVal type As Type, ByVal instance As Object) As Infragistics.Shared.UltraLicense
            Return TryCast(LicenseManager.Validate(type, instance), Infragistics.Shared.UltraLicense)
        End Function
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinToolbars
    ''' <summary>The rest of the toolbars' generated resource module (Strings.Designer.vb holds its properties).</summary>
    Partial Friend Module SR
        Private resourceMan As System.Resources.ResourceManager
        Private resourceCulture As System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New System.Resources.ResourceManager("Infragistics.Win.UltraWinToolbars.Strings", GetType(SR).Assembly)
                End If
                Return resourceMan
            End Get
        End Property
    End Module
End Namespace
