' Models one toolbar of a toolbars manager: its serialized docking and floating state, its tools
' collection, and the layout code that splits those tools into rows. Public setters call
' VerifyCanBeModified, store the value, reposition through the manager when docking changes, and
' raise NotifyPropChange so the manager and any MDI merge copy linked by
' InternalSetUnderlyingToolbar can react. Floating layout runs from GetMetrics into
' ToolbarMetrics, which builds ToolGroup objects that pour their tools into ToolbarToolRow
' instances; window sizing and keyboard row navigation both read those rows. Docked layout goes
' through AdjustToolWidths, which stretches springing tools or flags tools as bumped so
' GetBumpedToolsToolbar can show them in a popup toolbar. Snapshot fields hold docked row, column
' and target position across customize mode and MDI merge disconnects, and are restored by the
' matching end or before calls.
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports System.Windows.Forms

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

Namespace Infragistics.Win.UltraWinToolbars

    <Serializable(), TypeConverter(GetType(UltraToolbar.ToolbarConverter))> _
    Partial Public Class UltraToolbar
        Inherits KeyedSubObjectBase
        Implements ISerializable, IToolsCollectionOwner

#Region "Private Member variables"

        ''' <summary>
        ''' Filled and kept only when the toolbar has no manager; with a manager,
        ''' AccessibilityObject asks the manager on every read and stores nothing here.
        ''' </summary>
        Private m_accessibleObject As System.Windows.Forms.AccessibleObject
        Private m_accessibleName As String
        Private m_accessibleDescription As String
        ''' <summary>
        ''' Set only by the task pane constructor and exposed as OwningTaskPaneToolbar; when
        ''' present, the manager is resolved through it, the quick customize tool is hidden and
        ''' ExtraTools adds its navigation tools.
        ''' </summary>
        Private taskPaneToolbar As UltraTaskPaneToolbar

        ''' <summary>
        ''' -1 means no column has been assigned; ShouldSerializeDockedColumn and
        ''' ShouldSerializeDockedRow treat -1 as the default and skip it.
        ''' </summary>
        Private m_dockedColumn As Integer = -1
        Private m_dockedRow As Integer = -1
        ''' <summary>
        ''' Customize-mode snapshots: -1 means nothing was captured. OnCustomizeModeBegin fills
        ''' them, OnCustomizeModeEnd restores any value other than -1 and clears them, and
        ''' InternalSetDockedRow or InternalSetDockedColumn clear them when asked so a later restore
        ''' does not bring back a stale place.
        ''' </summary>
        Private dockedColumnSnapShot As Integer = -1
        Private dockedRowSnapShot As Integer = -1
        Private targetPositionInDockedRowSnapShot As Integer = -1
        ''' <summary>
        ''' MDI merge snapshots, filled by OnBeforeMdiMergeDisconnect and copied back by
        ''' OnBeforeMdiMerge; unlike the customize snapshots they are not cleared after being used.
        ''' </summary>
        Private dockedColumnMergedSnapShot As Integer = -1
        Private dockedRowMergedSnapShot As Integer = -1
        Private targetPositionInDockedRowMergedSnapShot As Integer = -1
        ''' <summary>
        ''' Defaults to 0 rather than -1, and GetObjectData writes it only when it is non-zero.
        ''' </summary>
        Private m_targetPositionInDockedRow As Integer = 0

        ''' <summary>
        ''' Point.Empty and Size.Empty mean unset; CalculateFloatingWindowSize passes FloatingSize
        ''' as the cached size, and an empty size makes the layout start from the whole virtual
        ''' screen.
        ''' </summary>
        Private m_floatingLocation As Point = Point.Empty
        Private m_floatingSize As Size = Size.Empty
        Private m_isMainMenuBar As Boolean = False
        ''' <summary>
        ''' True for toolbars created through the public constructor; GetObjectData writes the flag
        ''' only when it is False.
        ''' </summary>
        Private m_isStockToolbar As Boolean = True
        Private m_showInToolbarList As Boolean = True
        Private m_visible As Boolean = True
        ''' <summary>
        ''' True only for the popup toolbar built from root toolbars to show their bumped tools.
        ''' </summary>
        Private m_bumpedToolsOnly As Boolean = False
        ''' <summary>
        ''' Set by AdjustToolWidths when at least one tool is flagged BumpedFromToolbar and cleared
        ''' by ResetToolDockedSettings; GetBumpedToolsToolbar and ShowQuickCustomizeTool read it.
        ''' </summary>
        Private m_toolsHaveBeenBumped As Boolean = False
        Private menuAnimationActive As Boolean = True
        Private m_autoDropDownMode As Boolean = False

        Private m_text As String = String.Empty
        Private m_tools As ToolsCollection = Nothing
        ''' <summary>
        ''' Non-Nothing marks a bumped-tools popup toolbar: its tools collection reports read-only,
        ''' it never shows a quick customize tool, and its manager is taken from the first element.
        ''' </summary>
        Private m_rootToolbars As UltraToolbar() = Nothing
        Private m_mainRootToolbar As UltraToolbar = Nothing
        ''' <summary>
        ''' The tool this toolbar was torn away from; non-Nothing makes the tools collection
        ''' read-only and feeds the manager lookup and VisibleResolved.
        ''' </summary>
        Private m_tearawayToolOwner As ToolBase = Nothing
        Private m_quickCustomizeTool As QuickCustomizeTool = Nothing
        Private m_dockedPosition As DockedPosition = UltraWinToolbars.DockedPosition.Top
        ''' <summary>
        ''' Floating here means the toolbar has never been docked; SaveDockedPosition records a
        ''' docked place and RestoreLastDockedPosition moves back to it only when this is not
        ''' Floating.
        ''' </summary>
        Private m_positionWhenLastDocked As DockedPosition = UltraWinToolbars.DockedPosition.Floating
        Private dockedColumnWhenLastDocked As Integer = -1
        Private dockedRowWhenLastDocked As Integer = -1
        ''' <summary>
        ''' Created lazily by Settings; an MDI merge copy may share the same object with its
        ''' underlying toolbar, and InternalSetUnderlyingToolbar drops the reference when that link
        ''' changes.
        ''' </summary>
        Private toolbarSettings As ToolbarSettings = Nothing
        Private toolbarSettingsResolved As ToolbarSettingsResolved = Nothing
        Private m_toolbarType As ToolbarType = UltraWinToolbars.ToolbarType.Standard
        ''' <summary>
        ''' One of several conditions IsHiddenByMdiMerge checks; set when a merge toolbar loses its
        ''' underlying toolbar.
        ''' </summary>
        Private m_isHiddenByMdiMerge As Boolean = False
        Private m_isMdiMergeToolbar As Boolean = False
        ''' <summary>
        ''' The toolbar this MDI merge copy mirrors; its property changes are forwarded to
        ''' OnUnderlyingToolbarPropChanged.
        ''' </summary>
        Private m_underlyingToolbar As UltraToolbar = Nothing
        ''' <summary>
        ''' Window action tools for the main menu bar, each created on first read of its property
        ''' and kept afterward.
        ''' </summary>
        Private m_closeWindowTool As SystemActionTool = Nothing
        Private m_restoreWindowTool As SystemActionTool = Nothing
        Private m_minimizeWindowTool As SystemActionTool = Nothing
        Private m_initialDockPending As Boolean = False
        ''' <summary>
        ''' When True and the manager is in design mode, VerifyCanBeModified throws, so every
        ''' checked setter rejects edits.
        ''' </summary>
        Private m_inherited As Boolean = False

        ''' <summary>
        ''' GrabHandleWidth returns GRABHANDLE_PADDING plus GRABHANDLE_EXTENT, 3 + 3 = 6, and Width
        ''' and ToolbarMetrics.Size add GRABHANDLE_PADDING_AFTER on top, so a visible grab handle
        ''' costs 10 pixels in total.
        ''' </summary>
        Friend Shared ReadOnly GRABHANDLE_PADDING As Integer = 3
        Friend Shared ReadOnly GRABHANDLE_PADDING_AFTER As Integer = 4
        Friend Shared ReadOnly MORETOOLS_BUTTON_WIDTH As Integer = 10

        Friend Shared ReadOnly GRABHANDLE_EXTENT As Integer = 3

        Friend Shared ReadOnly DEFAULT_TOOL_SPACING As Integer = 0
        ''' <summary>
        ''' Added before each tool that starts a group unless it is the first thing in the row; rows
        ''' flagged NeedsHorizontalSeparator add HORIZONTAL_SEPARATOR_HEIGHT below them in
        ''' ToolbarMetrics.Size.
        ''' </summary>
        Friend Shared ReadOnly VERTICAL_SEPARATOR_WIDTH As Integer = 6
        Friend Shared ReadOnly HORIZONTAL_SEPARATOR_HEIGHT As Integer = 5

        ''' <summary>
        ''' Gap placed before the minimize window button; both the wrap test in
        ''' ToolGroup.CalculateMetrics and the width in ToolbarToolRow.InternalAddTool count it.
        ''' </summary>
        Friend Shared ReadOnly CloseButtonExtraPadding As Integer = 2

#End Region ' Private Member variables

#Region "Constructor"

        ''' <summary>
        ''' Only the key is set; every other field keeps its initializer, so the toolbar starts
        ''' docked at the top, visible and of Standard type.
        ''' </summary>
        Public Sub New(ByVal key As String)
            MyBase.Key = key
        End Sub

        ''' <summary>
        ''' Passing False marks a toolbar that GetObjectData must flag as not stock.
        ''' </summary>
        Friend Sub New(ByVal key As String, ByVal isStockToolbar As Boolean)
            MyBase.Key = key
            Me.m_isStockToolbar = isStockToolbar
        End Sub

        ''' <summary>
        ''' The toolbar owned by a torn-away tool starts floating and hidden; its visibility is
        ''' later driven by the owner, and VisibleResolved also checks that owner's merge and
        ''' control state.
        ''' </summary>
        Friend Sub New(ByVal key As String, ByVal tearawayToolOwner As ToolBase, ByVal toolbarType As ToolbarType)
            MyBase.Key = key
            Me.m_tearawayToolOwner = tearawayToolOwner
            ' Tearaway toolbars are floating and hidden by default so they are not added
            ' to the toolbar dock area.
            Me.m_dockedPosition = UltraWinToolbars.DockedPosition.Floating
            Me.m_visible = False
            Me.m_toolbarType = toolbarType
        End Sub

        ''' <summary>
        ''' Bumped-tools popup toolbar: it gets no key, is Floating so GrabHandleWidth and
        ''' QuickCustomizeToolWidth are 0, and its manager comes from rootToolbars(0), so that array
        ''' needs at least one element.
        ''' </summary>
        Friend Sub New(ByVal mainRootToolbar As UltraToolbar, ByVal rootToolbars As UltraToolbar())
            Me.m_mainRootToolbar = mainRootToolbar
            Me.m_rootToolbars = rootToolbars
            Me.m_dockedPosition = UltraWinToolbars.DockedPosition.Floating
            Me.m_bumpedToolsOnly = True
            Me.m_toolbarType = UltraWinToolbars.ToolbarType.Popup
        End Sub

        ''' <summary>
        ''' Header toolbar of a task pane; the task pane link drives its manager, drag rules, close
        ''' button and extra navigation tools.
        ''' </summary>
        Friend Sub New(ByVal taskPaneToolbar As UltraTaskPaneToolbar)
            Me.taskPaneToolbar = taskPaneToolbar
            Me.m_toolbarType = UltraWinToolbars.ToolbarType.TaskPaneHeader
        End Sub

        ''' <summary>
        ''' Deserialization constructor: the assignments below restate the field initializers so any
        ''' entry absent from info leaves the value a new toolbar would have, then each known entry
        ''' name overwrites its field.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
           ByVal context As System.Runtime.Serialization.StreamingContext)

            Me.m_dockedColumn = -1
            Me.m_dockedRow = -1
            Me.dockedColumnSnapShot = -1
            Me.dockedRowSnapShot = -1
            Me.targetPositionInDockedRowSnapShot = -1
            Me.dockedColumnMergedSnapShot = -1
            Me.dockedRowMergedSnapShot = -1
            Me.targetPositionInDockedRowMergedSnapShot = -1
            Me.m_targetPositionInDockedRow = 0
            Me.m_floatingLocation = Point.Empty
            Me.m_floatingSize = Size.Empty
            Me.m_isMainMenuBar = False
            Me.m_isStockToolbar = True
            Me.m_showInToolbarList = True
            Me.m_visible = True
            Me.m_bumpedToolsOnly = False
            Me.m_toolsHaveBeenBumped = False
            Me.menuAnimationActive = True
            Me.m_autoDropDownMode = False
            Me.m_text = String.Empty
            Me.m_tools = Nothing
            Me.m_rootToolbars = Nothing
            Me.m_mainRootToolbar = Nothing
            Me.m_tearawayToolOwner = Nothing
            Me.m_quickCustomizeTool = Nothing
            Me.m_dockedPosition = UltraWinToolbars.DockedPosition.Top
            Me.m_positionWhenLastDocked = UltraWinToolbars.DockedPosition.Floating
            Me.dockedColumnWhenLastDocked = -1
            Me.dockedRowWhenLastDocked = -1
            Me.toolbarSettings = Nothing
            Me.toolbarSettingsResolved = Nothing
            Me.m_toolbarType = UltraWinToolbars.ToolbarType.Standard
            Me.m_isHiddenByMdiMerge = False
            Me.m_isMdiMergeToolbar = False
            Me.m_underlyingToolbar = Nothing
            Me.m_closeWindowTool = Nothing
            Me.m_restoreWindowTool = Nothing
            Me.m_minimizeWindowTool = Nothing
            Me.m_initialDockPending = False
            Me.m_inherited = False

            ' Entries are matched by name, so their order in the stream does not matter and
            ' unknown names are ignored.
            For Each serializationEntry As SerializationEntry In info

                Select Case serializationEntry.Name

                    Case "AccessibleDescription"
                        Me.m_accessibleDescription = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(String), Me.m_accessibleDescription), String)

                    Case "AccessibleName"
                        Me.m_accessibleName = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(String), Me.m_accessibleName), String)

                    Case "DockedColumn"
                        Me.m_dockedColumn = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(Integer), Me.m_dockedColumn), Integer)

                    Case "DockedPosition"
                        Me.m_dockedPosition = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(DockedPosition), Me.m_dockedPosition), DockedPosition)

                    Case "DockedColumnWhenLastDocked"
                        Me.dockedColumnWhenLastDocked = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(Integer), Me.dockedColumnWhenLastDocked), Integer)

                    Case "DockedRow"
                        Me.m_dockedRow = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(Integer), Me.m_dockedRow), Integer)

                    Case "DockedRowWhenLastDocked"
                        Me.dockedRowWhenLastDocked = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(Integer), Me.dockedRowWhenLastDocked), Integer)

                    Case "FloatingLocation"
                        Me.m_floatingLocation = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(Point), Me.m_floatingLocation), Point)

                    Case "FloatingSize"
                        Me.m_floatingSize = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(Size), Me.m_floatingSize), Size)

                    Case "IsMainMenuBar"
                        Me.m_isMainMenuBar = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(Boolean), Me.m_isMainMenuBar), Boolean)

                    Case "IsMdiMergeToolbar"
                        Me.m_isMdiMergeToolbar = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(Boolean), Me.m_isMdiMergeToolbar), Boolean)

                    Case "IsStockToolbar"
                        Me.m_isStockToolbar = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(Boolean), Me.m_isStockToolbar), Boolean)

                    Case "Key"
                        ' Key is set through the overriding property; a manager is not yet
                        ' reachable at this point, so the design-mode check inside the setter does
                        ' not throw.
                        Me.Key = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(String), Me.Key), String)

                    Case "PositionWhenLastDocked"
                        Me.m_positionWhenLastDocked = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(DockedPosition), Me.m_positionWhenLastDocked), DockedPosition)

                    Case "Settings"
                        ' Settings and Tools arrive without their change handlers attached;
                        ' Initialize hooks them up once the toolbar joins its collection.
                        Me.toolbarSettings = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(ToolbarSettings), Nothing), ToolbarSettings)

                    Case "ShowInToolbarList"
                        Me.m_showInToolbarList = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(Boolean), Me.m_showInToolbarList), Boolean)

                    ' The tag entry uses the base class name constant and its own deserializer
                    ' instead of Utils.DeserializeProperty.
                    Case TagSerializationName
                        Me.DeserializeTag(serializationEntry)

                    Case "TargetPositionInDockedRow"
                        Me.m_targetPositionInDockedRow = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(Integer), Me.m_targetPositionInDockedRow), Integer)

                    Case "TearawayToolOwner"
                        Me.m_tearawayToolOwner = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(ToolBase), Nothing), ToolBase)

                    Case "Text"
                        Me.m_text = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(String), Me.m_text), String)

                    Case "ToolbarType"
                        Me.m_toolbarType = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(ToolbarType), Me.m_toolbarType), ToolbarType)

                    Case "Tools"
                        Me.m_tools = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(ToolsCollection), Nothing), ToolsCollection)

                    Case "Visible"
                        Me.m_visible = DirectCast(Utils.DeserializeProperty(serializationEntry, GetType(Boolean), Me.m_visible), Boolean)

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes each value only when it differs from its default, matching the ShouldSerialize
        ''' methods, so the constructor above can rely on the initializer defaults for everything
        ''' that is left out.
        ''' </summary>
        Private Sub ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
            ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

            If Me.ShouldSerializeAccessibleDescription Then
                Utils.SerializeProperty(info, "AccessibleDescription", Me.m_accessibleDescription)
            End If
            If Me.ShouldSerializeAccessibleName Then
                Utils.SerializeProperty(info, "AccessibleName", Me.m_accessibleName)
            End If
            If Me.ShouldSerializeDockedColumn Then
                Utils.SerializeProperty(info, "DockedColumn", Me.m_dockedColumn)
            End If
            If Me.ShouldSerializeDockedPosition Then
                Utils.SerializeProperty(info, "DockedPosition", Me.m_dockedPosition)
            End If
            If Me.ShouldSerializeDockedRow Then
                Utils.SerializeProperty(info, "DockedRow", Me.m_dockedRow)
            End If
            If Me.ShouldSerializeFloatingLocation Then
                Utils.SerializeProperty(info, "FloatingLocation", Me.m_floatingLocation)
            End If
            If Me.ShouldSerializeFloatingSize Then
                Utils.SerializeProperty(info, "FloatingSize", Me.m_floatingSize)
            End If
            If Me.ShouldSerializeIsMainMenuBar Then
                Utils.SerializeProperty(info, "IsMainMenuBar", Me.m_isMainMenuBar)
            End If
            ' IsMdiMergeToolbar and IsStockToolbar have no ShouldSerialize method; their flags are
            ' compared with the defaults False and True directly.
            If Me.m_isMdiMergeToolbar Then
                Utils.SerializeProperty(info, "IsMdiMergeToolbar", Me.m_isMdiMergeToolbar)
            End If
            If Not Me.m_isStockToolbar Then
                Utils.SerializeProperty(info, "IsStockToolbar", Me.m_isStockToolbar)
            End If
            ' Key is always written, even though ShouldSerializeKey returns False for the
            ' designer.
            Utils.SerializeProperty(info, "Key", Me.Key)
            ' The last-docked position, row and column are written as a set, and only when the
            ' toolbar has been docked at least once.
            If DockedPosition.Floating <> Me.m_positionWhenLastDocked Then
                Utils.SerializeProperty(info, "PositionWhenLastDocked", Me.m_positionWhenLastDocked)
                Utils.SerializeProperty(info, "DockedRowWhenLastDocked", Me.dockedRowWhenLastDocked)
                Utils.SerializeProperty(info, "DockedColumnWhenLastDocked", Me.dockedColumnWhenLastDocked)
            End If
            If Me.ShouldSerializeSettings Then
                Utils.SerializeProperty(info, "Settings", Me.toolbarSettings)
            End If
            If Me.ShouldSerializeShowInToolbarList Then
                Utils.SerializeProperty(info, "ShowInToolbarList", Me.m_showInToolbarList)
            End If
            If Not (Me.m_tearawayToolOwner Is Nothing) Then
                Utils.SerializeProperty(info, "TearawayToolOwner", Me.m_tearawayToolOwner)
            End If
            If Me.ShouldSerializeText Then
                Utils.SerializeProperty(info, "Text", Me.m_text)
            End If
            ' Written only when the type's numeric value is non-zero.
            If Me.m_toolbarType <> 0 Then
                Utils.SerializeProperty(info, "ToolbarType", Me.m_toolbarType)
            End If
            If Me.ShouldSerializeTools Then
                Utils.SerializeProperty(info, "Tools", Me.m_tools)
            End If
            If Me.ShouldSerializeVisible Then
                Utils.SerializeProperty(info, "Visible", Me.m_visible)
            End If

            Me.SerializeTag(info)

            ' Tag and TargetPositionInDockedRow are written after the other properties; order does
            ' not matter on reading.
            If Me.m_targetPositionInDockedRow <> 0 Then
                Utils.SerializeProperty(info, "TargetPositionInDockedRow", Me.m_targetPositionInDockedRow)
            End If
            ' Subclasses add their own entries through the overridable GetObjectData, which runs
            ' last.
            Me.GetObjectData(info, context)
        End Sub

        ''' <summary>
        ''' Orders toolbars by docked position, then row, then column. Example: a Top toolbar at row
        ''' 0, column 2 sorts before a Top toolbar at row 1, column 0, because rows are compared
        ''' before columns. Both arguments are expected to be UltraToolbar instances.
        ''' </summary>
        Friend Class ToolbarDockPositionComparer
            Implements IComparer

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim toolbar1 As UltraToolbar = TryCast(x, UltraToolbar)
                Dim toolbar2 As UltraToolbar = TryCast(y, UltraToolbar)

                If toolbar1.DockedPosition < toolbar2.DockedPosition Then
                    Return -1
                ElseIf toolbar1.DockedPosition > toolbar2.DockedPosition Then
                    Return 1

                ElseIf toolbar1.DockedRow < toolbar2.DockedRow Then
                    Return -1
                ElseIf toolbar1.DockedRow > toolbar2.DockedRow Then
                    Return 1

                ElseIf toolbar1.DockedColumn < toolbar2.DockedColumn Then
                    Return -1
                ElseIf toolbar1.DockedColumn > toolbar2.DockedColumn Then
                    Return 1
                Else
                    Return 0
                End If

            End Function
        End Class

#End Region ' Constructor

#Region "ToolbarMetrics class"

        ''' <summary>
        ''' Row layout of a toolbar when its tools wrap into several rows. The constructor computes
        ''' the layout at once; GetMetrics creates a fresh instance on every call, so results are
        ''' never reused across calls.
        ''' </summary>
        Friend NotInheritable Class ToolbarMetrics

            Private m_toolbar As UltraToolbar = Nothing
            ''' <summary>
            ''' Holds ToolbarToolRow objects; each layout pass clears it and lets the groups refill
            ''' it in order.
            ''' </summary>
            Private toolRows As ArrayList = Nothing

#Region "Constructor"

            Friend Sub New(ByVal toolbar As UltraToolbar, ByVal cachedSize As Size, ByVal delta As Size)
                Me.m_toolbar = toolbar
                Me.toolRows = New ArrayList(10)
                Me.CalculateFloatingMetrics(cachedSize, delta)
            End Sub

#End Region 'Constructor

#Region "Methods"

            ''' <summary>
            ''' Picks a row width for the toolbar. It computes the available size, splits the
            ''' visible tools into ToolGroup objects, lays them out at the widest allowed width,
            ''' then narrows or widens the width by the narrowest tool's width until the row heights
            ''' suit the requested height change in delta.
            ''' </summary>
            Friend Sub CalculateFloatingMetrics(ByVal cachedSize As Size, ByVal delta As Size)
                Try
                    ' Paired with EndGraphicsCaching in the Finally block, so the cache is
                    ' released even when a measurement throws.
                    DrawUtility.BeginGraphicsCaching()

                    Dim adjustedSize As Size
                    ' Floating windows lose 6 pixels of width to their frame; docked layouts lose
                    ' none.
                    Dim captionMargin As Integer = If((Me.m_toolbar.DockedPosition = UltraWinToolbars.DockedPosition.Floating), 6, 0)
                    ' Without a cached size the whole virtual screen is the limit. Example: a
                    ' 1920x1080 virtual screen with a 16 pixel caption gives 1914 wide and 1080 -
                    ' (6 + 16) = 1058 high.
                    If cachedSize = Size.Empty Then
                        adjustedSize = SystemInformation.VirtualScreen.Size
                        adjustedSize.Width -= captionMargin
                        If Not Me.Toolbar Is Nothing AndAlso Not Me.Toolbar.ToolbarsManager Is Nothing Then
                            adjustedSize.Height -= (6 + Me.Toolbar.ToolbarsManager.FloatingToolbarCaptionHeight)
                        Else
                            adjustedSize.Height -= (6 + SystemInformation.ToolWindowCaptionHeight)
                        End If

                    Else
                        ' With a cached size the delta is added and the result is clamped to the
                        ' screen. Example: cached 200x60 with delta (-30, 0) gives 170x60, unless
                        ' the screen is smaller.
                        adjustedSize = cachedSize
                        adjustedSize.Width = Math.Min((adjustedSize.Width + delta.Width), (SystemInformation.VirtualScreen.Size.Width - captionMargin))
                        If Not Me.Toolbar Is Nothing AndAlso Not Me.Toolbar.ToolbarsManager Is Nothing Then
                            adjustedSize.Height = Math.Min((adjustedSize.Height + delta.Height), (SystemInformation.VirtualScreen.Size.Height - (Me.Toolbar.ToolbarsManager.FloatingToolbarCaptionHeight + 6)))
                        Else
                            adjustedSize.Height = Math.Min((adjustedSize.Height + delta.Height), (SystemInformation.VirtualScreen.Size.Height - (SystemInformation.ToolWindowCaptionHeight + 6)))
                        End If
                    End If

                    ' Determine the number of groups.
                    Dim groupCount As Integer = 0
                    ' Here firstInGroup only records that a visible tool has been seen; every
                    ' visible tool flagged IsFirstInGroupResolved, plus the first visible tool,
                    ' opens a group. Example: visible tools A, B (first in group), C, D (first in
                    ' group) give 3 groups.
                    Dim firstInGroup As Boolean = False
                    Dim i As Integer
                    Dim tool As ToolBase
                    For i = 0 To Me.m_toolbar.Tools.Count - 1
                        tool = Me.m_toolbar.Tools(i)
                        If tool.VisibleResolved Then
                            If tool.IsFirstInGroupResolved OrElse Not firstInGroup Then
                                groupCount += 1
                                firstInGroup = True
                            End If
                        End If
                    Next i

                    ' If there are no tools but there are other tools to display (like the
                    ' close window tool), we still need one group to hold them.
                    If groupCount = 0 Then
                        ' A toolbar with no visible tools still needs one group when a quick
                        ' customize button, window buttons, a new-tool placeholder, extra tools or
                        ' a system menu must be shown.
                        If Me.Toolbar.QuickCustomizeToolWidth > 0 OrElse Not Me.Toolbar.CloseWindowTool Is Nothing OrElse Not Me.Toolbar.Tools.NewToolPlaceHolder Is Nothing OrElse Me.Toolbar.ExtraTools.Length > 0 OrElse Me.Toolbar.SystemMenuToolSize.Width > 0 Then
                            groupCount = 1
                        Else
                            ' With nothing to show at all the rows are emptied, and Size then
                            ' falls back to the default tool height.
                            Me.toolRows.Clear()
                            Exit Sub
                        End If
                    End If

                    ' Sized exactly to groupCount, so the second pass below must open exactly as
                    ' many groups as the first pass counted.
                    Dim groups As UltraToolbar.ToolGroup() = New UltraToolbar.ToolGroup(groupCount - 1) {}
                    Dim groupIndex As Integer = 0
                    ' Parse the tools and assemble groups. Keep track of the narrowest, widest,
                    ' shortest and tallest tool metrics.
                    Dim narrowestToolWidth As Integer = 0
                    Dim widestToolWidth As Integer = 0
                    Dim shortestToolHeight As Integer = 0
                    Dim tallestToolHeight As Integer = 0
                    ' No visible tool was seen, so one group built with Nothing as its first tool
                    ' holds only the extra tools.
                    If Not firstInGroup Then
                        groups(0) = New UltraToolbar.ToolGroup(Me, Nothing)
                        narrowestToolWidth = groups(0).NarrowestToolWidth
                        shortestToolHeight = groups(0).ShortestToolHeight
                        widestToolWidth = groups(0).WidestToolWidth
                        tallestToolHeight = groups(0).TallestToolHeight
                    Else
                        ' The second pass repeats the first pass's grouping rule so groupIndex
                        ' ends at groupCount.
                        firstInGroup = False
                        Dim y As Integer
                        For y = 0 To Me.m_toolbar.Tools.Count - 1
                            tool = Me.m_toolbar.Tools(y)
                            If tool.VisibleResolved Then
                                If tool.IsFirstInGroupResolved OrElse Not firstInGroup Then
                                    firstInGroup = True
                                    groups(groupIndex) = New UltraToolbar.ToolGroup(Me, tool)
                                    ' Zero means not yet set, so the first group seeds each of the
                                    ' four measures and later groups only tighten or widen them.
                                    If narrowestToolWidth = 0 Then
                                        narrowestToolWidth = groups(groupIndex).NarrowestToolWidth
                                    Else
                                        narrowestToolWidth = Math.Min(narrowestToolWidth, groups(groupIndex).NarrowestToolWidth)
                                    End If

                                    If shortestToolHeight = 0 Then
                                        shortestToolHeight = groups(groupIndex).ShortestToolHeight
                                    Else
                                        shortestToolHeight = Math.Min(shortestToolHeight, groups(groupIndex).ShortestToolHeight)
                                    End If
                                    If widestToolWidth = 0 Then
                                        widestToolWidth = groups(groupIndex).WidestToolWidth
                                    Else
                                        widestToolWidth = Math.Max(widestToolWidth, groups(groupIndex).WidestToolWidth)
                                    End If

                                    If tallestToolHeight = 0 Then
                                        tallestToolHeight = groups(groupIndex).TallestToolHeight
                                    Else
                                        tallestToolHeight = Math.Max(tallestToolHeight, groups(groupIndex).TallestToolHeight)
                                    End If
                                    groupIndex += 1
                                End If
                            End If
                        Next y
                    End If

                    ' We need to calculate metrics from the largest width to the smallest width.
                    Dim maxWidth As Integer = adjustedSize.Width

                    ' Use the widest tool or the available width to seed the calculation.
                    CalculateFloatingMetricsHelper(groups, Math.Max(widestToolWidth, maxWidth))

                    ' A non-zero delta height means the window is being resized vertically; only
                    ' then is the width searched.
                    If delta.Height <> 0 Then

                        ' The toolbar was made taller: narrow it until the rows fill the
                        ' available height.
                        If delta.Height > 0 Then
                            ' Taller window: narrow by one narrowest-tool width per pass, never
                            ' below the widest tool, until the rows reach the available height
                            ' less half the shortest tool. Example: available 100 and shortest 22
                            ' stop the loop once the height is 89 or more.
                            Do While maxWidth > widestToolWidth
                                Dim measuredSize As Size = Me.Size

                                If measuredSize.Height >= (adjustedSize.Height - (shortestToolHeight \ 2)) Then
                                    Exit Do
                                Else
                                    ' Otherwise try the algorithm again with a narrower width.
                                    maxWidth = Math.Max(widestToolWidth, (maxWidth - narrowestToolWidth))
                                    CalculateFloatingMetricsHelper(groups, maxWidth)
                                End If
                            Loop
                        End If

                        ' The toolbar was made shorter: widen it until the rows fit in the
                        ' available height.
                        If delta.Height < 0 Then
                            ' Shorter window: while more than one row exists and the rows are at
                            ' least half a shortest tool taller than the available height, widen
                            ' by one narrowest-tool width, capped at the screen width.
                            Do While toolRows.Count > 1
                                Dim measuredSize As Size = Me.Size

                                If measuredSize.Height >= (adjustedSize.Height + (shortestToolHeight \ 2)) Then
                                    maxWidth = Math.Min(SystemInformation.VirtualScreen.Width - captionMargin, maxWidth + narrowestToolWidth)
                                    CalculateFloatingMetricsHelper(groups, maxWidth)

                                    ' Make sure we don't loop forever. Break the loop if the
                                    ' width is the same as screen width.
                                    If maxWidth >= SystemInformation.VirtualScreen.Width - captionMargin Then
                                        Exit Do
                                    End If
                                Else
                                    Exit Do
                                End If
                            Loop
                        End If

                    End If

                    ' Calculate toolbar dimensions.
                    Dim measured As Size = Me.Size

                    ' A tool wider than the chosen limit can make a row wider than maxWidth; the
                    ' layout is then redone once with the measured width plus one as the limit.
                    If measured.Width > maxWidth Then
                        CalculateFloatingMetricsHelper(groups, measured.Width + 1)
                    End If
                Finally
                    DrawUtility.EndGraphicsCaching()
                End Try
            End Sub

            ''' <summary>
            ''' Groups append to the last row left by the group before them, so they must be laid
            ''' out in toolbar order after the rows are cleared.
            ''' </summary>
            Private Sub CalculateFloatingMetricsHelper(ByVal toolGroups As UltraToolbar.ToolGroup(), ByVal maxWidth As Integer)
                Me.toolRows.Clear()

                Dim i As Integer
                For i = 0 To toolGroups.Length - 1
                    toolGroups(i).CalculateMetrics(maxWidth)
                Next i
            End Sub

            ''' <summary>
            ''' Walks the rows from bottom to top. With a start tool it first finds that tool's row
            ''' and its offset from the row's left edge, then returns the first tool at a similar
            ''' offset in a row above; with Nothing it returns the tool at offset 0 of the lowest
            ''' row that has one.
            ''' </summary>
            Friend Function GetToolAbove(ByVal startAtTool As ToolBase, ByVal selectableToolsOnly As Boolean, ByVal wrapAround As Boolean) As ToolBase
                If Me.toolRows Is Nothing OrElse Me.toolRows.Count < 0 Then
                    Return Nothing
                End If

                Dim offset As Integer = 0
                Dim startTool As ToolBase = Nothing
                Dim startToolRow As UltraToolbar.ToolbarToolRow = Nothing

                Dim r As Integer
                For r = Me.toolRows.Count - 1 To 0 Step -1
                    Dim toolRow As UltraToolbar.ToolbarToolRow = TryCast(Me.toolRows(r), UltraToolbar.ToolbarToolRow)
                    ' Rows below the start tool's row, and the start row itself, are skipped; only
                    ' rows above it are searched.
                    If Not (startAtTool Is Nothing) Then
                        ' If startAtTool is not Nothing, we need to find the row it is in and
                        ' figure out the distance between the tool's left edge and the row left
                        ' edge. We will then use that offset to find the tool above while
                        ' maintaining a similar offset.
                        If startToolRow Is Nothing AndAlso toolRow.Contains(startAtTool) Then
                            startToolRow = toolRow
                            offset = startToolRow.GetToolOffset(startAtTool)
                            Continue For
                        ElseIf startToolRow Is Nothing Then
                            Continue For
                        End If
                    End If

                    ' Try to find a tool at the offset in the row above this one.
                    startTool = toolRow.GetToolAtOffset(offset, selectableToolsOnly)
                    If Not (startTool Is Nothing) Then
                        ' We found a match. Return it.
                        Return startTool
                    End If
                Next r

                ' When nothing lies above, a wrapping search restarts with Nothing and no further
                ' wrapping, which yields a tool from the bottom row.
                If wrapAround AndAlso Not (startAtTool Is Nothing) Then
                    Return GetToolAbove(Nothing, selectableToolsOnly, False)
                End If

                Return Nothing
            End Function

            ''' <summary>
            ''' Mirror of GetToolAbove: walks rows from top to bottom and, when wrapping, restarts
            ''' from the top row.
            ''' </summary>
            Friend Function GetToolBelow(ByVal startAtTool As ToolBase, ByVal selectableToolsOnly As Boolean, ByVal wrapAround As Boolean) As ToolBase
                If Me.toolRows Is Nothing OrElse Me.toolRows.Count < 0 Then
                    Return Nothing
                End If

                Dim offset As Integer = 0
                Dim startTool As ToolBase = Nothing
                Dim startToolRow As UltraToolbar.ToolbarToolRow = Nothing

                Dim r As Integer
                For r = 0 To Me.toolRows.Count - 1
                    Dim toolRow As UltraToolbar.ToolbarToolRow = TryCast(Me.toolRows(r), UltraToolbar.ToolbarToolRow)
                    If Not (startAtTool Is Nothing) Then
                        ' If startAtTool is not Nothing, we need to find the row it is in and
                        ' figure out the distance between the tool's left edge and the row left
                        ' edge. We will then use that offset to find the tool below while
                        ' maintaining a similar offset.
                        If startToolRow Is Nothing AndAlso toolRow.Contains(startAtTool) Then
                            startToolRow = toolRow
                            offset = startToolRow.GetToolOffset(startAtTool)
                            Continue For
                        ElseIf startToolRow Is Nothing Then
                            Continue For
                        End If
                    End If

                    ' Try to find a tool at the offset in the row below this one.
                    startTool = toolRow.GetToolAtOffset(offset, selectableToolsOnly)
                    If Not (startTool Is Nothing) Then
                        ' We found a match. Return it.
                        Return startTool
                    End If
                Next r

                If wrapAround AndAlso Not (startAtTool Is Nothing) Then
                    Return GetToolBelow(Nothing, selectableToolsOnly, False)
                End If

                Return Nothing
            End Function

            ''' <summary>
            ''' Returns a new array, so callers can keep it while later layout passes clear and
            ''' refill the row list.
            ''' </summary>
            Friend Function GetToolRows() As UltraToolbar.ToolbarToolRow()
                Dim rowsCopy As UltraToolbar.ToolbarToolRow() = New UltraToolbar.ToolbarToolRow(Me.toolRows.Count - 1) {}
                Dim i As Integer
                For i = 0 To Me.toolRows.Count - 1
                    rowsCopy(i) = TryCast(Me.toolRows(i), UltraToolbar.ToolbarToolRow)
                Next i
                Return rowsCopy
            End Function

            ''' <summary>
            ''' Guarantees at least one row exists; ToolGroup.CalculateMetrics depends on always
            ''' receiving a row to fill.
            ''' </summary>
            Friend Function GetLastToolRow() As ToolbarToolRow
                ' Get the last row in the collection.
                If Me.toolRows.Count > 0 Then
                    Return TryCast(Me.toolRows(Me.toolRows.Count - 1), UltraToolbar.ToolbarToolRow)
                End If

                ' Add one if necessary.
                Return Me.InternalAddRow()
            End Function

            Friend Function InternalAddRow() As ToolbarToolRow
                Dim row As UltraToolbar.ToolbarToolRow = New UltraToolbar.ToolbarToolRow(Me)
                Me.toolRows.Add(row)
                Return row
            End Function

#End Region ' Methods

#Region "Properties"

            ''' <summary>
            ''' Height is the sum of row heights plus a separator height for each flagged row; width
            ''' is the widest row. Padding, grab handle, the Office2000 style and docked borders are
            ''' then added. Example: floating rows 150x22 and 120x22 with padding 2 on each side and
            ''' no Office2000 style give 154x48.
            ''' </summary>
            Friend ReadOnly Property Size() As Size
                Get
                    Dim toolbarSize As Size = Size.Empty
                    Dim rowSize As Size

                    Dim settings As ToolbarSettingsResolved = Me.m_toolbar.SettingsResolved
                    Dim r As Integer
                    For r = 0 To Me.toolRows.Count - 1
                        Dim row As UltraToolbar.ToolbarToolRow = TryCast(Me.toolRows(r), UltraToolbar.ToolbarToolRow)
                        rowSize = row.Size

                        toolbarSize.Height += rowSize.Height
                        toolbarSize.Width = Math.Max(toolbarSize.Width, rowSize.Width)
                        If row.NeedsHorizontalSeparator Then
                            toolbarSize.Height += UltraToolbar.HORIZONTAL_SEPARATOR_HEIGHT
                        End If
                    Next r

                    ' An empty layout still reports the default tool height so the toolbar keeps a
                    ' visible band.
                    If toolbarSize.Height = 0 Then
                        toolbarSize.Height = ToolBase.DEFAULT_TOOL_HEIGHT
                    End If
                    ' In customize mode an empty toolbar keeps one default tool width so tools can
                    ' be dropped onto it.
                    If toolbarSize.Width = 0 AndAlso Me.Toolbar.ToolbarsManager.Customizing Then
                        ' When in customize mode, display at least one tool wide empty toolbar.
                        toolbarSize.Width += ToolBase.DEFAULT_TOOL_WIDTH
                    End If

                    toolbarSize.Width += Me.Toolbar.GrabHandleWidth + settings.PaddingLeftResolved + settings.PaddingRightResolved
                    toolbarSize.Height += settings.PaddingTopResolved + settings.PaddingBottomResolved

                    ' The padding after the grab handle is only added when a grab handle is shown,
                    ' that is, when the toolbar is docked and unlocked with a grab handle style.
                    If Me.m_toolbar.GrabHandleWidth > 0 Then
                        toolbarSize.Width += UltraToolbar.GRABHANDLE_PADDING_AFTER
                    End If

                    If Me.m_toolbar.ToolbarsManager.Style = ToolbarStyle.Office2000 Then
                        toolbarSize.Width += 2
                    End If

                    ' Docked toolbars add their border widths plus one extra pixel of width;
                    ' floating ones rely on the window frame.
                    If Me.m_toolbar.DockedPosition <> UltraWinToolbars.DockedPosition.Floating Then
                        Dim borderWidths As UIElementBorderWidths = DrawUtility.CalculateBorderWidths(settings.BorderStyleDockedResolved, Border3DSide.All)
                        toolbarSize.Width += 1 + borderWidths.Left + borderWidths.Right
                        toolbarSize.Height += borderWidths.Top + borderWidths.Bottom
                    End If

                    Return toolbarSize
                End Get
            End Property

            Friend ReadOnly Property Toolbar() As UltraToolbar
                Get
                    Return Me.m_toolbar
                End Get
            End Property

#End Region ' Properties

        End Class

#End Region 'ToolbarMetrics class

#Region "ToolGroup class"

        ''' <summary>
        ''' One run of visible tools starting at a first-in-group tool and ending before the next
        ''' one. The first group also carries the system menu; the last group carries the extra
        ''' tools, the quick customize button and the window buttons. It records the extreme tool
        ''' sizes that the layout loops use as step sizes.
        ''' </summary>
        Friend NotInheritable Class ToolGroup
            Private metrics As UltraToolbar.ToolbarMetrics = Nothing
            Private firstVisibleTool As ToolBase = Nothing
            Private toolSizes As Size() = Nothing
            Private tools As ToolBase() = Nothing
            Private m_narrowestToolWidth As Integer = 0
            Private m_widestToolWidth As Integer = 0
            Private m_shortestToolHeight As Integer = 0
            Private m_tallestToolHeight As Integer = 0
            ''' <summary>
            ''' Decides whether the last tool of this group reserves room for the quick customize
            ''' button in CalculateMetrics.
            ''' </summary>
            Private isLastGroup As Boolean = False

            Friend Sub New(ByVal metrics As UltraToolbar.ToolbarMetrics, ByVal firstVisibleTool As ToolBase)
                Me.metrics = metrics
                Me.firstVisibleTool = firstVisibleTool

                ' Count the visible tools in this group and find out whether this is the
                ' first and/or the last group of the toolbar.
                Dim toolCount As Integer = 0
                ' IndexOf may return a negative index, for example for Nothing, so the index is
                ' clamped to 0 and the scan then starts at the first tool.
                Dim startIndex As Integer = Math.Max(0, Me.metrics.Toolbar.Tools.IndexOf(DirectCast(firstVisibleTool, IKeyedSubObject)))
                Dim isLast As Boolean = True
                Dim isFirst As Boolean = True
                Dim tool As ToolBase
                Dim i As Integer
                ' Any visible tool before startIndex proves this is not the first group, and the
                ' loop then jumps to startIndex. From there visible tools are counted until the
                ' next visible first-in-group tool, which also proves this is not the last group.
                For i = 0 To Me.metrics.Toolbar.Tools.Count - 1
                    tool = Me.metrics.Toolbar.Tools(i)
                    If tool.VisibleResolved Then
                        If i < startIndex Then
                            isFirst = False
                            i = startIndex - 1
                        Else
                            If tool.IsFirstInGroupResolved AndAlso tool IsNot firstVisibleTool Then
                                isLast = False
                                Exit For
                            End If
                            toolCount += 1
                        End If
                    End If
                Next i

                Me.isLastGroup = isLast

                Dim additionalToolCount As Integer = 0
                Dim quickCustomizeWidth As Integer = 0
                Dim systemMenuSize As Size = Size.Empty
                Dim closeToolSize As Size = Size.Empty

                ' Only the first group can hold the system menu, so it stays at the far left of
                ' the first row.
                If isFirst Then
                    systemMenuSize = Me.metrics.Toolbar.SystemMenuToolSize
                    If systemMenuSize.Width > 0 Then
                        additionalToolCount += 1
                    End If
                End If

                ' Restore and minimize buttons are counted only together with a close button,
                ' matching the placement code below.
                If isLast Then
                    quickCustomizeWidth = Me.metrics.Toolbar.QuickCustomizeToolWidth
                    If quickCustomizeWidth > 0 Then
                        additionalToolCount += 1
                    End If

                    If Me.metrics.Toolbar.CloseWindowTool IsNot Nothing Then
                        closeToolSize = Me.metrics.Toolbar.CloseWindowTool.CalculateLogicalSizeOfToolInstance()
                        additionalToolCount += 1

                        If Me.metrics.Toolbar.RestoreWindowTool IsNot Nothing Then
                            additionalToolCount += 1
                        End If

                        If Me.metrics.Toolbar.MinimizeWindowTool IsNot Nothing Then
                            additionalToolCount += 1
                        End If
                    End If

                    additionalToolCount += Me.metrics.Toolbar.ExtraTools.Length
                End If

                ' Arrays are sized to the exact count, so each placement block below must fill
                ' exactly the slots counted above.
                Me.toolSizes = New Size(toolCount + additionalToolCount - 1) {}
                Me.tools = New ToolBase(toolCount + additionalToolCount - 1) {}

                Dim index As Integer = 0

                ' The system menu always takes slot 0 when shown.
                If systemMenuSize.Width > 0 Then
                    Me.tools(0) = Me.metrics.Toolbar.ToolbarsManager.SystemMenu
                    Me.toolSizes(0).Width = systemMenuSize.Width
                    Me.toolSizes(0).Height = systemMenuSize.Height
                    Me.MaintainToolSizeRangeHelper(Me.toolSizes(0))
                    index += 1
                End If

                ' Uses the same stop rule as the counting loop above, so the slots filled here
                ' match toolCount.
                For j As Integer = startIndex To Me.metrics.Toolbar.Tools.Count - 1
                    tool = Me.metrics.Toolbar.Tools(j)
                    If tool.VisibleResolved Then
                        If tool.IsFirstInGroupResolved AndAlso tool IsNot firstVisibleTool Then
                            Exit For
                        End If

                        Me.tools(index) = tool
                        ' Height comes from the tool's logical size; width is replaced by
                        ' WidthResolved, the width the toolbar uses everywhere else.
                        Me.toolSizes(index) = tool.CalculateLogicalSizeOfToolInstance()
                        Me.toolSizes(index).Width = tool.WidthResolved
                        Me.MaintainToolSizeRangeHelper(Me.toolSizes(index))
                        index += 1
                    End If
                Next j

                ' Extra tools follow the group's own tools and precede the quick customize and
                ' window buttons.
                If isLast Then
                    For Each extraTool As ToolBase In Me.metrics.Toolbar.ExtraTools
                        tool = extraTool
                        Me.tools(index) = tool
                        Me.toolSizes(index) = tool.CalculateLogicalSizeOfToolInstance()
                        Me.toolSizes(index).Width = tool.WidthResolved
                        Me.MaintainToolSizeRangeHelper(Me.toolSizes(index))
                        index += 1
                    Next extraTool
                End If

                ' The quick customize slot is reserved now and sized at the end, once the tallest
                ' tool height of the group is known.
                Dim quickCustomizeIndex As Integer = -1
                If quickCustomizeWidth > 0 Then
                    Me.tools(index) = Me.metrics.Toolbar.QuickCustomizeTool
                    quickCustomizeIndex = index
                    index += 1
                End If

                ' Window buttons are placed minimize, restore, close, and all share the close
                ' button's measured size.
                If closeToolSize.Width > 0 Then
                    If Me.metrics.Toolbar.MinimizeWindowTool IsNot Nothing Then
                        Me.tools(index) = Me.metrics.Toolbar.MinimizeWindowTool
                        Me.toolSizes(index) = closeToolSize
                        index += 1
                    End If

                    If Me.metrics.Toolbar.RestoreWindowTool IsNot Nothing Then
                        Me.tools(index) = Me.metrics.Toolbar.RestoreWindowTool
                        Me.toolSizes(index) = closeToolSize
                        index += 1
                    End If

                    Me.tools(index) = Me.metrics.Toolbar.CloseWindowTool
                    Me.toolSizes(index) = closeToolSize
                    index += 1
                    ' The close size enters the size range once, whatever the number of window
                    ' buttons.
                    Me.MaintainToolSizeRangeHelper(closeToolSize)
                End If

                ' The quick customize tool is as tall as the tallest tool in the group.
                If quickCustomizeIndex >= 0 Then
                    ' The quick customize button is as tall as the tallest tool but at least 22.
                    ' Example: tallest 18 gives 22; tallest 30 gives 30.
                    Me.toolSizes(quickCustomizeIndex).Width = quickCustomizeWidth
                    Me.toolSizes(quickCustomizeIndex).Height = Math.Max(22, Me.m_tallestToolHeight)
                    Me.MaintainToolSizeRangeHelper(Me.toolSizes(quickCustomizeIndex))
                End If
            End Sub

            ''' <summary>
            ''' Appends this group's tools to the current last row, starting a new row when the
            ''' whole group does not fit beside the tools already there, and then wrapping tool by
            ''' tool when needed.
            ''' </summary>
            Friend Sub CalculateMetrics(ByVal maxWidth As Integer)
                Dim needsHorizontalSeparator As Boolean = False

                ' A group with no slots adds nothing and leaves the rows untouched.
                If Me.toolSizes IsNot Nothing AndAlso Me.toolSizes.Length > 0 Then
                    Dim row As UltraToolbar.ToolbarToolRow = Me.metrics.GetLastToolRow()

                    ' Start a new row if the whole group does not fit in the current row.
                    If row.Size.Width > 0 Then
                        If row.Size.Width + Me.SingleRowSize.Width > maxWidth Then
                            row = Me.metrics.InternalAddRow()
                        End If
                    End If

                    Dim i As Integer
                    Dim tool As ToolBase
                    Dim toolSize As Size
                    Dim reservedWidth As Integer
                    For i = 0 To Me.toolSizes.Length - 1
                        tool = Me.tools(i)
                        toolSize = Me.toolSizes(i)

                        If row.Size.Width <> 0 Then
                            ' Every tool except the last one of the last group keeps room for the
                            ' quick customize button on its row. Example: row 180, tool 30, button
                            ' 11 and limit 220 give 221 > 220, so a new row starts.
                            reservedWidth = If(Me.isLastGroup AndAlso i = Me.toolSizes.Length - 1, 0, Me.metrics.Toolbar.QuickCustomizeToolWidth)

                            If row.Size.Width + toolSize.Width + reservedWidth > maxWidth Then
                                ' The quick customize button never opens a row of its own; it
                                ' stays on the current row even when the row overflows.
                                If Not (TypeOf tool Is QuickCustomizeTool) Then
                                    row = Me.metrics.InternalAddRow()
                                End If
                            ElseIf TypeOf tool Is SystemActionTool AndAlso tool Is Me.metrics.Toolbar.MinimizeWindowTool Then
                                ' Keep the minimize, restore and close buttons together.
                                If row.Size.Width + UltraToolbar.CloseButtonExtraPadding + 3 * toolSize.Width > maxWidth Then
                                    row = Me.metrics.InternalAddRow()
                                End If
                            End If
                        End If

                        row.InternalAddTool(tool, toolSize, needsHorizontalSeparator)
                        needsHorizontalSeparator = False
                    Next i
                End If
            End Sub

            ''' <summary>
            ''' Zero is read as unset, so a zero-width or zero-height size only sticks while every
            ''' size seen so far is also zero; the next non-zero size replaces it.
            ''' </summary>
            Private Sub MaintainToolSizeRangeHelper(ByVal toolSize As Size)
                If Me.m_narrowestToolWidth = 0 Then
                    Me.m_narrowestToolWidth = toolSize.Width
                Else
                    Me.m_narrowestToolWidth = Math.Min(Me.m_narrowestToolWidth, toolSize.Width)
                End If

                If Me.m_shortestToolHeight = 0 Then
                    Me.m_shortestToolHeight = toolSize.Height
                Else
                    Me.m_shortestToolHeight = Math.Min(Me.m_shortestToolHeight, toolSize.Height)
                End If

                If Me.m_widestToolWidth = 0 Then
                    Me.m_widestToolWidth = toolSize.Width
                Else
                    Me.m_widestToolWidth = Math.Max(Me.m_widestToolWidth, toolSize.Width)
                End If

                If Me.m_tallestToolHeight = 0 Then
                    Me.m_tallestToolHeight = toolSize.Height
                    Return
                End If

                Me.m_tallestToolHeight = Math.Max(Me.m_tallestToolHeight, toolSize.Height)
            End Sub

            Friend ReadOnly Property NarrowestToolWidth() As Integer
                Get
                    Return Me.m_narrowestToolWidth
                End Get
            End Property

            Friend ReadOnly Property ShortestToolHeight() As Integer
                Get
                    Return Me.m_shortestToolHeight
                End Get
            End Property

            ''' <summary>
            ''' Width of the group if all its tools sat on one row: tool widths plus spacing between
            ''' adjacent tools, height the tallest tool. Example: widths 23, 23, 40 with spacing 1
            ''' give 89. Separator and window-button padding are not included.
            ''' </summary>
            Friend ReadOnly Property SingleRowSize() As Size
                Get
                    Dim rowSize As Size = Size.Empty
                    If Me.toolSizes IsNot Nothing AndAlso Me.toolSizes.Length > 0 Then
                        Dim toolSpacing As Integer = Me.metrics.Toolbar.SettingsResolved.ToolSpacingResolved
                        For i As Integer = 0 To Me.toolSizes.Length - 1
                            Dim toolSize As Size = Me.toolSizes(i)
                            rowSize.Width += toolSize.Width
                            rowSize.Height = Math.Max(rowSize.Height, toolSize.Height)
                            If i > 0 Then
                                rowSize.Width += toolSpacing
                            End If
                        Next i
                    End If
                    Return rowSize
                End Get
            End Property

            Friend ReadOnly Property TallestToolHeight() As Integer
                Get
                    Return Me.m_tallestToolHeight
                End Get
            End Property

            Friend ReadOnly Property WidestToolWidth() As Integer
                Get
                    Return Me.m_widestToolWidth
                End Get
            End Property

        End Class

#End Region ' ToolGroup class

#Region "ToolbarToolRow class"

        ''' <summary>
        ''' One row of a multi-row layout: the tools placed in it and the running size that
        ''' ToolGroup.CalculateMetrics checks before placing each tool.
        ''' </summary>
        Friend NotInheritable Class ToolbarToolRow
            Private metrics As UltraToolbar.ToolbarMetrics = Nothing
            Private m_size As Size = Size.Empty
            Private tools As ArrayList = Nothing
            Private m_needsHorizontalSeparator As Boolean = False

            Friend Sub New(ByVal metrics As UltraToolbar.ToolbarMetrics)
                Me.metrics = metrics
                ' Capacity is preset to the toolbar's tool count, the most any one row normally
                ' holds.
                Me.tools = New ArrayList(Me.metrics.Toolbar.Tools.Count)
            End Sub

            Friend Function Contains(ByVal tool As ToolBase) As Boolean
                If Me.tools Is Nothing Then
                    Return False
                End If
                Return Me.tools.Contains(tool)
            End Function

            ''' <summary>
            ''' Returns the eligible tool at a horizontal offset, or the nearer neighbour. Offsets
            ''' are accumulated as in GetToolOffset. Example: widths 20, 20, 20, no spacing, target
            ''' 25, middle tool not selectable: the first tool is remembered ending at 20, the third
            ''' starts at 40, and 15 &gt; 5 so the first tool is returned.
            ''' </summary>
            Friend Function GetToolAtOffset(ByVal targetOffset As Integer, ByVal selectableToolsOnly As Boolean) As ToolBase
                If Me.tools Is Nothing Then
                    Return Nothing
                End If

                ' Keep track of our current offset within the row as well as the last successful match.
                Dim currentOffset As Integer = 0
                Dim toolExtent As Integer = 0
                Dim matchOffset As Integer = 0
                Dim match As ToolBase = Nothing

                ' Loop through the tools until we find the tool that we would hit.
                For Each tool As ToolBase In Me.tools
                    ' A group start adds separator width before itself unless it is at the row's
                    ' left edge, as in InternalAddTool.
                    If currentOffset <> 0 AndAlso tool.IsFirstInGroupResolved Then
                        currentOffset += UltraToolbar.VERTICAL_SEPARATOR_WIDTH
                    End If

                    toolExtent = tool.WidthResolved + Me.metrics.Toolbar.SettingsResolved.ToolSpacingResolved

                    ' Tools that cannot be activated or are disabled still advance the offset but
                    ' can never be returned when selectableToolsOnly is set.
                    If Not selectableToolsOnly OrElse (tool.CanActivate AndAlso tool.EnabledResolved) Then
                        If currentOffset + toolExtent > targetOffset Then
                            ' Decide which tool we are closer to: the last tool we hit, or the 
                            ' first tool *after* the target offset.
                            If currentOffset > targetOffset AndAlso Not match Is Nothing AndAlso _
                                (currentOffset - targetOffset) > (targetOffset - matchOffset) Then
                                Return match
                            End If

                            Return tool
                        End If

                        match = tool
                        matchOffset = currentOffset + toolExtent
                    End If

                    currentOffset += toolExtent
                Next tool

                ' No eligible tool reaches the target, so the rightmost eligible tool is returned,
                ' or Nothing when the row has none.
                Return match
            End Function

            ''' <summary>
            ''' Left offset of a tool within the row, counting separators the same way
            ''' GetToolAtOffset does; a tool not in the row yields 0.
            ''' </summary>
            Friend Function GetToolOffset(ByVal tool As ToolBase) As Integer
                If Me.tools Is Nothing OrElse Nothing Is tool Then
                    Return 0
                End If

                Dim toolOffset As Integer = 0

                For Each rowTool As ToolBase In Me.tools
                    If toolOffset <> 0 AndAlso rowTool.IsFirstInGroupResolved Then
                        toolOffset += UltraToolbar.VERTICAL_SEPARATOR_WIDTH
                    End If

                    If rowTool Is tool Then
                        Return toolOffset
                    End If

                    toolOffset += rowTool.WidthResolved + Me.metrics.Toolbar.SettingsResolved.ToolSpacingResolved
                Next rowTool

                Return 0
            End Function

            ''' <summary>
            ''' Returns a new array copy of the row's tools in placement order.
            ''' </summary>
            Friend Function GetTools() As ToolBase()
                Dim toolsCollection As ToolBase() = New ToolBase(Me.tools.Count - 1) {}
                Dim i As Integer
                For i = 0 To Me.tools.Count - 1
                    toolsCollection(i) = TryCast(Me.tools(i), ToolBase)
                Next i
                Return toolsCollection
            End Function

            ''' <summary>
            ''' Grows the row by the tool: its width, tool spacing unless it is the first tool or
            ''' the quick customize button, a separator when it starts a group away from the row's
            ''' left edge, and padding before the minimize button. Height becomes the tallest tool
            ''' so far.
            ''' </summary>
            Friend Sub InternalAddTool(ByVal tool As ToolBase, ByVal toolSize As Size, ByVal needsHorizontalSeparator As Boolean)
                ' The separator flag is sticky: once any added tool asks for it, the row keeps it.
                Me.m_needsHorizontalSeparator = If(Me.m_needsHorizontalSeparator, True, needsHorizontalSeparator)
                Me.m_size.Width += toolSize.Width

                ' Don't add spacing to the total width of the row if the tool is the quick
                ' customize tool.
                If Me.tools.Count > 0 AndAlso Not (TypeOf tool Is QuickCustomizeTool) Then
                    Me.m_size.Width += Me.metrics.Toolbar.SettingsResolved.ToolSpacingResolved
                End If

                If Me.tools.Count <> 0 AndAlso tool.IsFirstInGroupResolved Then
                    Me.m_size.Width += UltraToolbar.VERTICAL_SEPARATOR_WIDTH
                End If

                ' Leave some extra space before the window buttons.
                If TypeOf tool Is SystemActionTool AndAlso tool Is Me.metrics.Toolbar.MinimizeWindowTool Then
                    Me.m_size.Width += UltraToolbar.CloseButtonExtraPadding
                End If

                ' Each branch below applies the same rule: row height grows to the tallest tool
                ' added so far.
                If Not Me.metrics.Toolbar.IsMainMenuBar Then
                    If Nothing Is Me.metrics.Toolbar.TearawayToolOwner Then
                        Me.m_size.Height = Math.Max(toolSize.Height, Me.m_size.Height)
                    ElseIf TypeOf Me.metrics.Toolbar.TearawayToolOwner Is PopupControlContainerTool Then
                        Me.m_size.Height = Math.Max(toolSize.Height, Me.m_size.Height)
                    Else
                        Me.m_size.Height = Math.Max(toolSize.Height, Me.m_size.Height)
                    End If
                Else
                    Me.m_size.Height = Math.Max(toolSize.Height, Me.m_size.Height)
                End If
                Me.tools.Add(tool)
            End Sub

#Region "ToolbarToolRow Properties"

            Friend ReadOnly Property NeedsHorizontalSeparator() As Boolean
                Get
                    Return Me.m_needsHorizontalSeparator
                End Get
            End Property

            Friend ReadOnly Property Size() As Size
                Get
                    Return Me.m_size
                End Get
            End Property

            Friend ReadOnly Property ToolCount() As Integer
                Get
                    Return Me.tools.Count
                End Get
            End Property

#End Region ' ToolbarToolRow Properties

        End Class

#End Region ' ToolbarToolRow class

#Region "ToolbarConverter and ToolbarAccessibleObject classes"

        ''' <summary>
        ''' Lets design-time code generation recreate a toolbar by calling its constructor that
        ''' takes a key.
        ''' </summary>
        Public Class ToolbarConverter
            Inherits ExpandableObjectConverter

            Public Overloads Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, _
                       ByVal destinationType As Type) As Boolean
                If destinationType Is GetType(InstanceDescriptor) Then
                    Return True
                End If
                Return MyBase.CanConvertTo(context, destinationType)
            End Function

            Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

                If destinationType Is GetType(InstanceDescriptor) Then
                    ' The runtime type is used, so a subclass must expose a public constructor
                    ' taking one String; otherwise GetConstructor returns Nothing.
                    Dim type As System.Type = value.GetType()
                    Dim types() As System.Type = {GetType(String)}
                    Dim constructor As ConstructorInfo = type.GetConstructor(types)

                    Dim toolbar As UltraToolbar = CType(value, UltraToolbar)

                    Dim parameters() As Object = {toolbar.Key}
                    ' False marks the descriptor as incomplete, so the designer still writes the
                    ' remaining properties after the constructor call.
                    Return New InstanceDescriptor(constructor, parameters, False)
                End If

                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End Function

        End Class

        ''' <summary>
        ''' Accessibility view of a toolbar: children are its tools plus the quick customize button,
        ''' navigation is delegated to the dock area, and the role is menu bar or toolbar.
        ''' </summary>
        Public Class ToolbarAccessibleObject
            Inherits Infragistics.Win.AccessibleObjectWrapper

            Private m_toolbar As UltraToolbar

            Public Sub New(ByVal toolbar As UltraToolbar)
                Me.m_toolbar = toolbar
            End Sub

            ''' <summary>
            ''' Converts the element rectangle to screen coordinates through the element's control;
            ''' with no element the bounds are empty.
            ''' </summary>
            Public Overrides ReadOnly Property Bounds() As System.Drawing.Rectangle
                Get
                    Dim el As UIElement = Me.m_toolbar.UIElement
                    If el Is Nothing Then
                        Return Rectangle.Empty
                    End If

                    Return el.Control.RectangleToScreen(el.Rect)
                End Get
            End Property

            Public Overrides ReadOnly Property DefaultAction() As String
                Get
                    Return Nothing
                End Get
            End Property

            Public Overrides ReadOnly Property Description() As String
                Get
                    Return Me.m_toolbar.AccessibleDescription
                End Get
            End Property

            Public Overrides Sub DoDefaultAction()
            End Sub

            ''' <summary>
            ''' Indexes 0 to Count-1 map to tools; any other index, negative ones included, returns
            ''' the quick customize tool's object, which fills the extra slot GetChildCount adds.
            ''' </summary>
            Public Overrides Function GetChild(ByVal index As Integer) As System.Windows.Forms.AccessibleObject
                If index >= 0 AndAlso index < Me.m_toolbar.Tools.Count Then
                    Return Me.m_toolbar.Tools(index).AccessibilityObject
                End If

                Return Me.m_toolbar.QuickCustomizeTool.AccessibilityObject
            End Function

            ''' <summary>
            ''' One extra child is counted when the quick customize button is shown.
            ''' </summary>
            Public Overrides Function GetChildCount() As Integer
                Dim count As Integer = Me.m_toolbar.Tools.Count

                If Me.m_toolbar.ShowQuickCustomizeTool Then
                    count += 1
                End If

                Return count
            End Function

            Public Overrides Function GetFocused() As System.Windows.Forms.AccessibleObject
                Return Nothing
            End Function

            Protected Overrides Function GetMarshallingControl() As System.Windows.Forms.Control
                Return Me.m_toolbar.ToolbarsManager.DockWithinContainer
            End Function

            Public Overrides Function GetSelected() As System.Windows.Forms.AccessibleObject
                Return Nothing
            End Function

            Public Overrides ReadOnly Property Help() As String
                Get
                    Return Nothing
                End Get
            End Property

            Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.AccessibleObject
                Return MyBase.HitTest(x, y)
            End Function

            ''' <summary>
            ''' Name falls back in order: a name set on this object, then the toolbar's
            ''' AccessibleName, then a localized default text.
            ''' </summary>
            Public Overrides Property Name() As String
                Get
                    Dim s As String = MyBase.Name

                    If Not s Is Nothing AndAlso s.Length > 0 Then
                        Return s
                    End If

                    s = Me.m_toolbar.AccessibleName
                    If Not s Is Nothing AndAlso s.Length > 0 Then
                        Return s
                    End If

                    Return SR.GetString("AccessibleName_Toolbar")
                End Get
                Set(ByVal Value As String)
                    MyBase.Name = Value
                End Set
            End Property

            ''' <summary>
            ''' Keyboard navigation between toolbars is answered by the dock area; a toolbar without
            ''' one has no neighbours.
            ''' </summary>
            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject

                Dim dockArea As UltraToolbarsDockArea = Me.m_toolbar.DockArea
                If Not dockArea Is Nothing Then
                    Return dockArea.NavigateToolbar(Me.m_toolbar, navdir)
                End If

                Return Nothing
            End Function

            Public Overrides ReadOnly Property Parent() As System.Windows.Forms.AccessibleObject
                Get
                    Dim dockArea As UltraToolbarsDockArea = Me.m_toolbar.DockArea
                    If Not dockArea Is Nothing Then
                        Return dockArea.AccessibilityObject
                    End If

                    Return Nothing
                End Get
            End Property

            Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
                Get
                    If Me.m_toolbar.IsMainMenuBar Then
                        Return AccessibleRole.MenuBar
                    Else
                        Return AccessibleRole.ToolBar
                    End If
                End Get
            End Property

            Public Overrides Sub [Select](ByVal flags As System.Windows.Forms.AccessibleSelection)
            End Sub

            ''' <summary>
            ''' Focused and Focusable are always reported; Moveable is added for docked toolbars
            ''' when toolbars are not locked, and Invisible when VisibleResolved is False.
            ''' </summary>
            Public Overrides ReadOnly Property State() As System.Windows.Forms.AccessibleStates
                Get
                    Dim states As AccessibleStates = AccessibleStates.Focused Or AccessibleStates.Focusable
                    If (Me.m_toolbar.DockedPosition <> UltraWinToolbars.DockedPosition.Floating) AndAlso Not (Me.m_toolbar.ToolbarsManager.LockToolbars) Then
                        states = states Or AccessibleStates.Moveable
                    End If
                    If Not Me.m_toolbar.VisibleResolved Then
                        states = states Or AccessibleStates.Invisible
                    End If
                    Return states
                End Get
            End Property

            Public ReadOnly Property Toolbar() As UltraToolbar
                Get
                    Return Me.m_toolbar
                End Get
            End Property

        End Class

#End Region 'ToolbarConverter and ToolbarAccessibleObject classes

#Region "ToolAreaInformation structure"

        Partial Friend Structure ToolAreaInformation
            Public ToolArea As Rectangle
            Public GrabHandleArea As Rectangle
            Public FirstToolLocation As Point
            ''' <summary>
            ''' Height reads the layout from an instance of this structure built for the dock area's
            ''' client rectangle.
            ''' </summary>
            Public ToolbarMetrics As UltraToolbar.ToolbarMetrics
        End Structure

#End Region ' ToolAreaInformation structure

#Region "Overrides"

        ''' <summary>
        ''' Closes an open quick customize menu before the toolbar leaves its collection, then lets
        ''' the base class finish the removal.
        ''' </summary>
        Protected Overrides Sub OnRemovedFromCollection(ByVal collection As KeyedSubObjectsCollectionBase)
            If Me.m_quickCustomizeTool IsNot Nothing AndAlso Me.m_quickCustomizeTool.IsOpen Then
                Me.m_quickCustomizeTool.CloseDropDown(False)
            End If

            MyBase.OnRemovedFromCollection(collection)
        End Sub

        ''' <summary>
        ''' Example: key "File", text "File" on the main menu bar gives "[File] - File (main menu)";
        ''' an empty key omits the bracket part.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim sb As New System.Text.StringBuilder()
            Dim key As String = Me.Key

            If key IsNot Nothing AndAlso key.Length > 0 Then
                sb.Append("[")
                sb.Append(Me.Key)
                sb.Append("] - ")
            End If

            sb.Append(Me.Text)

            If Me.IsMainMenuBar Then
                sb.Append(" (main menu)")
            End If

            Return sb.ToString()
        End Function

#End Region ' Overrides

#Region "Public Properties"

        ''' <summary>
        ''' Setting an equal value does nothing; a real change raises a property change for
        ''' AccessibleDescription.
        ''' </summary>
        <LocalizedCategory("LC_Accessibility"), LocalizedDescription("LD_UltraToolbar_P_AccessibleDescription")> _
        Public Property AccessibleDescription() As String
            Get
                Return Me.m_accessibleDescription
            End Get
            Set(ByVal value As String)
                If Not String.Equals(value, Me.m_accessibleDescription) Then
                    Me.m_accessibleDescription = value
                    Me.NotifyPropChange(PropertyIds.AccessibleDescription)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Nothing and the empty string both count as the default and are not serialized.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializeAccessibleDescription() As Boolean
            Return Me.m_accessibleDescription IsNot Nothing AndAlso Me.m_accessibleDescription.Length > 0
        End Function

        ''' <summary>
        ''' Goes through the property setter, so clearing a set value raises a change notification.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAccessibleDescription()
            Me.AccessibleDescription = Nothing
        End Sub

        <LocalizedCategory("LC_Accessibility"), LocalizedDescription("LD_UltraToolbar_P_AccessibleName")> _
        Public Property AccessibleName() As String
            Get
                Return Me.m_accessibleName
            End Get
            Set(ByVal value As String)
                If Not String.Equals(value, Me.m_accessibleName) Then
                    Me.m_accessibleName = value
                    Me.NotifyPropChange(PropertyIds.AccessibleName)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializeAccessibleName() As Boolean
            Return Me.m_accessibleName IsNot Nothing AndAlso Me.m_accessibleName.Length > 0
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAccessibleName()
            Me.AccessibleName = Nothing
        End Sub

        ''' <summary>
        ''' With a manager, the manager creates the accessible object on each read; without one, a
        ''' ToolbarAccessibleObject is wrapped once and kept.
        ''' </summary>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public ReadOnly Property AccessibilityObject() As System.Windows.Forms.AccessibleObject
            Get
                If Me.m_accessibleObject Is Nothing Then
                    If Me.ToolbarsManager IsNot Nothing Then
                        Return Me.ToolbarsManager.CreateAccessibilityInstance(Me)
                    End If

                    Me.m_accessibleObject = New UltraToolbar.ToolbarAccessibleObject(Me).AccessibleObject
                End If

                Return Me.m_accessibleObject
            End Get
        End Property

        ''' <summary>
        ''' A change is checked with VerifyCanBeModified, stored, applied through Reposition with
        ''' the current position and row when a manager exists, and then reported.
        ''' </summary>
        <LocalizedCategory("LC_Data"), LocalizedDescription("LD_UltraToolbar_P_DockedColumn")> _
        Public Property DockedColumn() As Integer
            Get
                Return Me.m_dockedColumn
            End Get
            Set(ByVal value As Integer)
                If value <> Me.m_dockedColumn Then
                    Me.VerifyCanBeModified()
                    Me.m_dockedColumn = value

                    If Me.ToolbarsManager IsNot Nothing Then
                        Me.Reposition(Me.DockedPosition, Me.DockedRow, Me.DockedColumn)
                    End If

                    Me.NotifyPropChange(PropertyIds.DockedColumn)
                End If
            End Set
        End Property

        ''' <summary>
        ''' -1 means unassigned and is not serialized.
        ''' </summary>
        Protected Friend Function ShouldSerializeDockedColumn() As Boolean
            Return Not (Me.m_dockedColumn = -1)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDockedColumn()
            Me.DockedColumn = -1
        End Sub

        ''' <summary>
        ''' Open submenus are closed before moving so no dropdown stays attached to the old
        ''' location; SetDockedPosition moves the toolbar and reports the change.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbar_P_DockedPosition"), LocalizedCategory("LC_Appearance")> _
        Public Property DockedPosition() As DockedPosition
            Get
                Return Me.m_dockedPosition
            End Get
            Set(ByVal value As DockedPosition)
                If value <> Me.m_dockedPosition Then
                    Me.VerifyCanBeModified()

                    If Me.ToolbarsManager IsNot Nothing Then
                        Me.CloseOpenSubmenuTools(Nothing)
                    End If

                    Me.SetDockedPosition(value)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializeDockedPosition() As Boolean
            Return Not (Me.m_dockedPosition = UltraWinToolbars.DockedPosition.Top)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDockedPosition()
            Me.DockedPosition = UltraWinToolbars.DockedPosition.Top
        End Sub

        ''' <summary>
        ''' Same steps as DockedColumn: check, store, Reposition through the manager, notify.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbar_P_DockedRow"), LocalizedCategory("LC_Data")> _
        Public Property DockedRow() As Integer
            Get
                Return Me.m_dockedRow
            End Get
            Set(ByVal value As Integer)
                If value <> Me.m_dockedRow Then
                    Me.VerifyCanBeModified()
                    Me.m_dockedRow = value

                    If Me.ToolbarsManager IsNot Nothing Then
                        Me.Reposition(Me.DockedPosition, Me.DockedRow, Me.DockedColumn)
                    End If

                    Me.NotifyPropChange(PropertyIds.DockedRow)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializeDockedRow() As Boolean
            Return Not (Me.m_dockedRow = -1)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDockedRow()
            Me.DockedRow = -1
        End Sub

        ''' <summary>
        ''' Only stored and reported; the floating window is not moved here.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbar_P_FloatingLocation"), LocalizedCategory("LC_Appearance")> _
        Public Property FloatingLocation() As Point
            Get
                Return Me.m_floatingLocation
            End Get
            Set(ByVal value As Point)
                If value <> Me.m_floatingLocation Then
                    Me.VerifyCanBeModified()
                    Me.m_floatingLocation = value
                    Me.NotifyPropChange(PropertyIds.FloatingLocation)
                End If
            End Set
        End Property

        ''' <summary>
        ''' A location of 0,0 counts as unset and is not serialized.
        ''' </summary>
        Protected Friend Function ShouldSerializeFloatingLocation() As Boolean
            Return Me.m_floatingLocation.X <> 0 OrElse Me.m_floatingLocation.Y <> 0
        End Function

        ''' <summary>
        ''' Writes the field directly, so unlike the setter no property-change notification is
        ''' raised.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetFloatingLocation()
            Me.VerifyCanBeModified()
            Me.m_floatingLocation.X = 0
            Me.m_floatingLocation.Y = 0
        End Sub

        ''' <summary>
        ''' Stored through the overridable InternalSetFloatingSize so subclasses can react to size
        ''' changes.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraToolbar_P_FloatingSize")> _
        Public Property FloatingSize() As Size
            Get
                Return Me.m_floatingSize
            End Get
            Set(ByVal value As Size)
                If value <> Me.m_floatingSize Then
                    Me.VerifyCanBeModified()
                    Me.InternalSetFloatingSize(value)
                    Me.NotifyPropChange(PropertyIds.FloatingSize)
                End If
            End Set
        End Property

        Protected Friend Function ShouldSerializeFloatingSize() As Boolean
            Return Me.m_floatingSize.Width <> 0 OrElse Me.m_floatingSize.Height <> 0
        End Function

        ''' <summary>
        ''' Like ResetFloatingLocation, clears the field without raising a notification.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetFloatingSize()
            Me.VerifyCanBeModified()
            Me.m_floatingSize.Width = 0
            Me.m_floatingSize.Height = 0
        End Sub

        ''' <summary>
        ''' Docked main menu bars, and toolbars expanded during customizing, take the height of a
        ''' full multi-row layout over the dock area; all others are one row high. Example for one
        ''' row: tallest tool 22, padding 1 and 1, docked borders 1 and 1 give 26.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public Overridable ReadOnly Property Height() As Integer
            Get
                Try
                    DrawUtility.BeginGraphicsCaching()

                    Dim settings As ToolbarSettingsResolved = Me.SettingsResolved

                    ' Docked menu bars and toolbars being customized are laid out by their dock area.
                    If Me.m_dockedPosition <> DockedPosition.Floating AndAlso Me.OwningTaskPaneToolbar Is Nothing AndAlso Me.ToolbarsManager IsNot Nothing Then
                        ' A missing customize dialog counts the same as one that expands toolbars
                        ' to show all tools.
                        If Me.IsMainMenuBar OrElse (Me.ToolbarsManager.Customizing AndAlso (Me.ToolbarsManager.CustomizeDialog Is Nothing OrElse Me.ToolbarsManager.CustomizeDialog.ExpandToolbarsToDisplayAllTools)) Then
                            Dim dockArea As UltraToolbarsDockArea = Me.ToolbarsManager.GetToolbarDockArea(Me)
                            If dockArea IsNot Nothing Then
                                Dim areaInformation As UltraToolbar.ToolAreaInformation = UltraToolbar.ToolAreaInformation.FromToolbar(Me, dockArea.ClientRectangle)
                                Return areaInformation.ToolbarMetrics.Size.Height
                            End If
                        End If
                    End If

                    Dim borderHeight As Integer = 0
                    If Me.DockedPosition <> DockedPosition.Floating Then
                        Dim borderWidths As UIElementBorderWidths = DrawUtility.CalculateBorderWidths(Me.SettingsResolved.BorderStyleDockedResolved, Border3DSide.Top Or Border3DSide.Bottom)
                        borderHeight += borderWidths.Top + borderWidths.Bottom
                    End If

                    Return borderHeight + Me.MaxToolHeight + settings.PaddingTopResolved + settings.PaddingBottomResolved
                Finally
                    DrawUtility.EndGraphicsCaching()
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Position in the manager's Toolbars collection, or -1 when the toolbar has no manager.
        ''' </summary>
        <MergableProperty(False), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Index() As Integer
            Get
                If Me.ToolbarsManager IsNot Nothing Then
                    Return Me.ToolbarsManager.Toolbars.IndexOf(DirectCast(Me, IKeyedSubObject))
                End If

                Return -1
            End Get
        End Property

        ''' <summary>
        ''' Rejects changes while the manager is initialized and MDI merged, rejects a second main
        ''' menu bar, and rejects task pane toolbars; becoming the main menu bar forces the toolbar
        ''' visible and repositions it.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraToolbar_P_IsMainMenuBar")> _
        Public Property IsMainMenuBar() As Boolean
            Get
                Return Me.m_isMainMenuBar
            End Get
            Set(ByVal value As Boolean)
                ' This check runs before the equal-value test, so even assigning the current value
                ' throws while merged.
                If Me.ToolbarsManager IsNot Nothing AndAlso Me.ToolbarsManager.Initialized AndAlso Me.ToolbarsManager.IsMdiMerged Then
                    Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_52"))
                End If

                If value <> Me.m_isMainMenuBar Then
                    Me.VerifyCanBeModified()

                    If value AndAlso Me.ToolbarsManager IsNot Nothing AndAlso Me.ToolbarsManager.MainMenuBar IsNot Nothing Then
                        Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_53"))
                    End If

                    If TypeOf Me Is UltraTaskPaneToolbar Then
                        Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_123"))
                    End If

                    Me.m_isMainMenuBar = value

                    ' The main menu bar is always visible.
                    If Me.IsMainMenuBar Then
                        ' The field is written directly rather than through Visible, so no open
                        ' event or dock-area update comes from this line.
                        Me.m_visible = True
                    End If

                    If value AndAlso Me.ToolbarsManager IsNot Nothing Then
                        Me.Reposition(Me.DockedPosition, Me.DockedRow, Me.DockedColumn)
                    End If

                    Me.NotifyPropChange(PropertyIds.IsMainMenuBar)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetIsMainMenuBar()
            Me.IsMainMenuBar = False
        End Sub

        ''' <summary>
        ''' Stored with no modification check and no notification.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property IsStockToolbar() As Boolean
            Get
                Return Me.m_isStockToolbar
            End Get
            Set(ByVal value As Boolean)
                Me.m_isStockToolbar = value
            End Set
        End Property

        ''' <summary>
        ''' Outside design mode a toolbar that has a manager cannot be re-keyed; Me.Key is expected
        ''' to be non-Nothing because Equals is called on it.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbar_P_Key"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), LocalizedCategory("LC_Data"), MergableProperty(False)> _
        Public Overrides Property Key() As String
            Get
                Return MyBase.Key
            End Get
            Set(ByVal value As String)
                If Not Me.Key.Equals(value) Then
                    If Me.ToolbarsManager IsNot Nothing AndAlso Not Me.ToolbarsManager.IsDesignMode Then
                        Throw New NotSupportedException(SR.GetString("LE_V2_Exception_54"))
                    End If

                    Me.VerifyCanBeModified()
                    MyBase.Key = value
                    Me.NotifyPropChange(PropertyIds.Key)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Key is carried by the constructor call that ToolbarConverter produces, so the designer
        ''' does not write it as a separate property.
        ''' </summary>
        Public Overrides Function ShouldSerializeKey() As Boolean
            Return False
        End Function

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ParentCollection() As ToolbarsCollection
            Get
                Return DirectCast(Me.PrimaryCollection, ToolbarsCollection)
            End Get
        End Property

        ''' <summary>
        ''' Created on first read, with its change event hooked so OnSubObjectPropChanged reports
        ''' its changes as ToolbarSettings changes.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), LocalizedDescription("LD_UltraToolbar_P_Settings"), LocalizedCategory("LC_Data")> _
        Public ReadOnly Property Settings() As ToolbarSettings
            Get
                If Me.toolbarSettings Is Nothing Then
                    Me.toolbarSettings = New ToolbarSettings(DirectCast(Me, Object))
                    AddHandler Me.toolbarSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me.toolbarSettings
            End Get
        End Property

        ''' <summary>
        ''' Serialized only when the settings object exists and reports non-default content.
        ''' </summary>
        Protected Function ShouldSerializeSettings() As Boolean
            Return Me.toolbarSettings IsNot Nothing AndAlso Me.toolbarSettings.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Drops the reference; the next read of Settings creates a fresh default object.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetSettings()
            Me.toolbarSettings = Nothing
        End Sub

        ''' <summary>
        ''' Created once and reused; InternalSetUnderlyingToolbar clears it when a merge toolbar
        ''' loses its underlying toolbar.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property SettingsResolved() As ToolbarSettingsResolved
            Get
                If Me.toolbarSettingsResolved Is Nothing Then
                    Me.toolbarSettingsResolved = New ToolbarSettingsResolved(Me)
                End If

                Return Me.toolbarSettingsResolved
            End Get
        End Property

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraToolbar_P_ShowInToolbarList")> _
        Public Property ShowInToolbarList() As Boolean
            Get
                Return Me.m_showInToolbarList
            End Get
            Set(ByVal value As Boolean)
                If value <> Me.m_showInToolbarList Then
                    Me.VerifyCanBeModified()
                    Me.m_showInToolbarList = value
                    Me.NotifyPropChange(PropertyIds.ShowInToolbarList)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only the non-default value False is serialized.
        ''' </summary>
        Protected Function ShouldSerializeShowInToolbarList() As Boolean
            Return Me.m_showInToolbarList <> True
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetShowInToolbarList()
            Me.ShowInToolbarList = True
        End Sub

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property TearawayToolOwner() As ToolBase
            Get
                Return Me.m_tearawayToolOwner
            End Get
        End Property

        ''' <summary>
        ''' Setting an equal string does nothing; Nothing and the empty string count as different
        ''' values here.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbar_P_Text"), Localizable(True), LocalizedCategory("LC_Data")> _
        Public Property Text() As String
            Get
                Return Me.m_text
            End Get
            Set(ByVal value As String)
                If Not String.Equals(Me.m_text, value) Then
                    Me.VerifyCanBeModified()
                    Me.m_text = value
                    Me.NotifyPropChange(PropertyIds.Text)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Friend Function ShouldSerializeText() As Boolean
            ' Nothing is not equal to the empty string under String.Equals, so a Nothing text is
            ' treated as set.
            Return Not String.Equals(Me.m_text, String.Empty)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetText()
            Me.Text = String.Empty
        End Sub

        ''' <summary>
        ''' The manager is found through the parent collection first, then the tearaway owner, then
        ''' the first root toolbar, then the owning task pane; Nothing means the toolbar is
        ''' detached, and many members below require a manager.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                If Me.ParentCollection IsNot Nothing Then
                    Return Me.ParentCollection.ToolbarsManager
                End If

                If Me.TearawayToolOwner IsNot Nothing Then
                    Return Me.TearawayToolOwner.ToolbarsManager
                End If

                If Me.m_rootToolbars IsNot Nothing Then
                    Return Me.m_rootToolbars(0).ToolbarsManager
                End If

                If Me.taskPaneToolbar IsNot Nothing Then
                    Return Me.taskPaneToolbar.ToolbarsManager
                End If

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Created on first read with its change event hooked, so tool changes are reported as
        ''' Tools changes.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbar_P_Tools"), LocalizedCategory("LC_Data"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Tools() As ToolsCollection
            Get
                If Me.m_tools Is Nothing Then
                    Me.m_tools = New ToolsCollection(DirectCast(Me, IToolsCollectionOwner))
                    AddHandler Me.m_tools.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me.m_tools
            End Get
        End Property

        Protected Function ShouldSerializeTools() As Boolean
            Return Me.m_tools IsNot Nothing AndAlso Me.m_tools.Count > 0
        End Function

        ''' <summary>
        ''' Clears an existing collection only; it does not create one.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetTools()
            If Me.m_tools IsNot Nothing Then
                Me.m_tools.Clear()
            End If
        End Sub

        ''' <summary>
        ''' Needs a manager; the element type comes from the overridable UIElementType.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property UIElement() As UIElement
            Get
                Return Me.ToolbarsManager.GetUIElement(Me.UIElementType, Me)
            End Get
        End Property

        ''' <summary>
        ''' The equal-value test lives in InternalSetVisible; True for the bypass argument keeps MDI
        ''' merge toolbars out of direct dock-area updates.
        ''' </summary>
        <LocalizedDescription("LD_UltraToolbar_P_Visible"), LocalizedCategory("LC_Appearance")> _
        Public Property Visible() As Boolean
            Get
                Return Me.m_visible
            End Get
            Set(ByVal value As Boolean)
                Me.VerifyCanBeModified()
                Me.InternalSetVisible(value, True)
            End Set
        End Property

        Protected Function ShouldSerializeVisible() As Boolean
            Return Me.m_visible <> True
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetVisible()
            Me.Visible = True
        End Sub

        ''' <summary>
        ''' The stored Visible flag applies only after all hiding rules below pass, in the order
        ''' written.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public ReadOnly Property VisibleResolved() As Boolean
            Get
                ' Inherited floating toolbars are hidden in design mode; this check needs a
                ' manager when both earlier conditions hold.
                If Me.Inherited AndAlso Me.DockedPosition = DockedPosition.Floating AndAlso Me.ToolbarsManager.IsDesignMode Then
                    Return False
                End If

                If Me.IsHiddenByMdiMerge Then
                    Return False
                End If

                If Me.IsMdiMergeToolbar AndAlso Me.UnderlyingToolbar Is Nothing Then
                    Return False
                End If

                If Me.OwningTaskPaneToolbar IsNot Nothing AndAlso Not Me.OwningTaskPaneToolbar.VisibleResolved Then
                    Return False
                End If

                ' A torn-away toolbar hides when its owner is a merge tool with no underlying
                ' tool, or a control container with no control.
                If Me.m_tearawayToolOwner IsNot Nothing Then
                    If Me.m_tearawayToolOwner.IsMdiMergeTool AndAlso Me.m_tearawayToolOwner.UnderlyingTool Is Nothing Then
                        Return False
                    End If

                    If Me.m_tearawayToolOwner.IsControlContainer AndAlso Me.m_tearawayToolOwner.Control Is Nothing Then
                        Return False
                    End If
                End If

                Return Me.Visible
            End Get
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property UnderlyingToolbar() As UltraToolbar
            Get
                Return Me.m_underlyingToolbar
            End Get
        End Property

        ''' <summary>
        ''' Sums visible tool widths, adding tool spacing and any separator width before each tool
        ''' after the first, then adds extra tools, grab handle, system menu, quick customize,
        ''' padding, style and border widths. Example: tools 23, 23 (first in group), 50 with no
        ''' spacing, docked with grab handle 6+4, quick customize 11, padding 2+2 and borders 1+1+1
        ''' give 130.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overridable ReadOnly Property Width() As Integer
            Get
                Try
                    DrawUtility.BeginGraphicsCaching()

                    ' A toolbar whose tools collection was never created reports its minimum
                    ' width.
                    If Me.m_tools Is Nothing Then
                        Return Me.MinimumWidth
                    End If

                    Dim settings As ToolbarSettingsResolved = Me.SettingsResolved
                    Dim toolSpacing As Integer = settings.ToolSpacingResolved
                    Dim totalWidth As Integer = 0
                    Dim visibleToolCount As Integer = 0

                    For i As Integer = 0 To Me.m_tools.Count - 1
                        Dim tool As ToolBase = Me.m_tools(i)
                        If tool.VisibleResolved Then
                            totalWidth += tool.WidthResolved
                            visibleToolCount += 1

                            If visibleToolCount > 1 Then
                                If tool.IsFirstInGroupResolved Then
                                    totalWidth += VERTICAL_SEPARATOR_WIDTH
                                End If

                                totalWidth += toolSpacing
                            End If
                        End If
                    Next i

                    Dim extraTools As ToolBase() = Me.ExtraTools
                    For j As Integer = 0 To extraTools.Length - 1
                        ' Extra tools count whether or not they are visible; spacing and
                        ' separators come only after something already counted.
                        If totalWidth > 0 Then
                            If extraTools(j).IsFirstInGroupResolved Then
                                totalWidth += VERTICAL_SEPARATOR_WIDTH
                            End If

                            totalWidth += toolSpacing
                        End If

                        visibleToolCount += 1
                        totalWidth += extraTools(j).WidthResolved
                    Next j

                    ' No visible tools and no extras: fall back to MinimumWidth.
                    If visibleToolCount = 0 Then
                        Return Me.MinimumWidth
                    End If

                    totalWidth += Me.GrabHandleWidth + Me.SystemMenuToolSize.Width + Me.QuickCustomizeToolWidth + settings.PaddingLeftResolved + settings.PaddingRightResolved

                    If Me.GrabHandleWidth > 0 Then
                        totalWidth += GRABHANDLE_PADDING_AFTER
                    End If

                    If Me.ToolbarsManager.Style = ToolbarStyle.Office2000 Then
                        totalWidth += 2
                    End If

                    If Me.DockedPosition <> DockedPosition.Floating Then
                        Dim borderWidths As UIElementBorderWidths = DrawUtility.CalculateBorderWidths(Me.SettingsResolved.BorderStyleDockedResolved, Border3DSide.Left Or Border3DSide.Right)
                        totalWidth += 1 + borderWidths.Left + borderWidths.Right
                    End If

                    Return totalWidth
                Finally
                    DrawUtility.EndGraphicsCaching()
                End Try
            End Get
        End Property

#End Region ' Public Properties

#Region "Methods"

#Region "Reposition Method"

        ''' <summary>
        ''' The two-argument form passes -1 for the column and True as the last argument; the
        ''' three-argument form passes False. Both require a manager.
        ''' </summary>
        Public Sub Reposition(ByVal newDockPosition As DockedPosition, ByVal newDockedRow As Integer)
            Me.ToolbarsManager.RepositionToolbar(Me, newDockPosition, newDockedRow, -1, True)
        End Sub

        Public Sub Reposition(ByVal newDockPosition As DockedPosition, ByVal newDockedRow As Integer, ByVal newDockedColumn As Integer)
            Me.ToolbarsManager.RepositionToolbar(Me, newDockPosition, newDockedRow, newDockedColumn, False)
        End Sub

#End Region 'Reposition Method

#Region "Reset Methods"

        ''' <summary>
        ''' Resets the serialized properties through their reset methods, which go through the
        ''' setters and may reposition and raise notifications; Tools and Settings are left alone.
        ''' </summary>
        Public Overridable Sub Reset()
            Me.ResetDockedColumn()
            Me.ResetDockedPosition()
            Me.ResetDockedRow()
            Me.ResetFloatingLocation()
            Me.ResetFloatingSize()
            Me.ResetIsMainMenuBar()
            ' This is serialized, so it should be reset with the other 
            ' serialized properties
            Me.ResetShowInToolbarList()
            Me.ResetTag()
            Me.ResetText()
            Me.ResetVisible()
            Me.ResetAccessibleDescription()
            Me.ResetAccessibleName()
        End Sub

        ''' <summary>
        ''' Restores the tools' customizations after a cancelable BeforeToolbarReset event; the
        ''' events fire only when a manager exists, and a cancel stops before anything changes.
        ''' </summary>
        Public Sub ResetState()
            If Not Me.ToolbarsManager Is Nothing Then
                Dim e As CancelableToolbarEventArgs = New CancelableToolbarEventArgs(Me)
                Me.ToolbarsManager.FireEvent(ToolbarEventIds.BeforeToolbarReset, e)
                If e.Cancel Then
                    Return
                End If
            End If

            ' Reset the customizations made to the tools in this Toolbar.
            Me.Tools.ResetCustomizations()

            ' Marks the parent element's children dirty so the restored tools are laid out again.
            If Not Me.UIElement Is Nothing Then
                Me.UIElement.Parent.DirtyChildElements()
            End If

            If Not Me.ToolbarsManager Is Nothing Then
                Me.ToolbarsManager.FireEvent(ToolbarEventIds.AfterToolbarReset, New ToolbarEventArgs(Me))
            End If
        End Sub

#End Region 'Reset Methods

#Region "OnSubObjectPropChanged Method"

        ''' <summary>
        ''' Changes from the settings object or the tools collection are re-raised under their own
        ''' property ids; changes from other sources are ignored.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)

            If propChange.Source Is Me.toolbarSettings Then
                Me.NotifyPropChange(PropertyIds.ToolbarSettings, propChange)
            ElseIf propChange.Source Is Me.m_tools Then
                Me.NotifyPropChange(PropertyIds.Tools, propChange)
            End If
        End Sub

#End Region 'OnSubObjectPropChanged Method

#Region "GetObjectData Method"

        ''' <summary>
        ''' Subclass hook called last by the ISerializable implementation to append extra entries.
        ''' </summary>
        Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        End Sub

#End Region ' GetObjectData Method

#End Region 'Methods

#Region "Internal Methods & Properties"

#Region "Methods"

        ''' <summary>
        ''' Fits a docked toolbar into extent. Narrower than extent with FillEntireRow: springing
        ''' tools share the spare width. Wider: tools wider than extent are bumped, springing tools
        ''' shrink toward their minimum widths, and then, except on the main menu bar, more tools
        ''' are bumped until the width fits.
        ''' </summary>
        Friend Sub AdjustToolWidths(ByVal extent As Integer)
            Dim toolWidthSpaceToFree, toolbarWidth As Integer
            Dim totalSpringingToolCount As Integer = 0
            Dim totalSpringingToolSpace As Integer = 0

            ' While customizing with tools expanded, there is no resizing of tools.
            If (Nothing Is Me.OwningTaskPaneToolbar) AndAlso (Me.ToolbarsManager.Customizing) AndAlso _
                (Nothing Is Me.ToolbarsManager.CustomizeDialog OrElse Me.ToolbarsManager.CustomizeDialog.ExpandToolbarsToDisplayAllTools) Then
                Return
            End If

            totalSpringingToolCount = 0
            totalSpringingToolSpace = 0

            ' Extra tools take part in the width budget alongside the toolbar's own tools.
            Dim toolsCount As Integer = Me.Tools.Count
            Dim extraTools As ToolBase() = Me.ExtraTools
            toolsCount += extraTools.Length
            If toolsCount < 1 Then
                Return
            End If

            ' These arrays run parallel to allTools: the toolbar's tools first, then the extra
            ' tools starting at index Tools.Count.
            Dim toolWidths As Integer() = New Integer(toolsCount - 1) {}
            Dim toolMinWidths As Integer() = New Integer(toolsCount - 1) {}
            Dim allTools As ToolBase() = New ToolBase(toolsCount - 1) {}
            Dim springingTools As ArrayList = Nothing
            Try

                Me.Tools.CopyTo(allTools, 0)
                Dim n As Integer = Me.Tools.Count
                For z As Integer = 0 To extraTools.Length - 1
                    allTools(n) = extraTools(z)
                    n += 1
                Next z
                springingTools = Nothing

                For r As Integer = 0 To allTools.Length - 1
                    Dim tool As ToolBase = allTools(r)

                    ' Each pass starts from a clean state: nothing bumped and no spring width
                    ' assigned.
                    tool.BumpedFromToolbar = False
                    tool.SpringWidth = 0
                    If (tool.VisibleResolved) Then
                        toolWidths(r) = tool.WidthResolved
                    Else
                        toolWidths(r) = 0
                    End If

                    ' Track the springing tools and the width they can give up.
                    If toolWidths(r) > 0 AndAlso tool.SpringResolved Then
                        totalSpringingToolCount += 1
                        toolMinWidths(r) = tool.MinWidthResolved

                        Dim springingWidthSum As Integer = toolWidths(r) - toolMinWidths(r)
                        If springingWidthSum > 0 Then
                            If springingTools Is Nothing Then
                                springingTools = New ArrayList(5)
                            End If

                            springingTools.Add(tool)
                            totalSpringingToolSpace += springingWidthSum
                        End If
                    End If
                Next r

                ' Figure out by how much we are greater than the available extent.
                toolbarWidth = Me.Width

                If toolbarWidth = extent Then
                    Return
                End If

                ' The toolbar is narrower than the extent; spare width is only handed out when the
                ' row should be filled and springing tools exist.
                If toolbarWidth < extent Then
                    If Me.SettingsResolved.FillEntireRowResolved AndAlso totalSpringingToolCount > 0 Then
                        toolWidthSpaceToFree = extent - toolbarWidth

                        ' Distribute the additional space to the springing tools so they
                        ' fill the entire row. Try our best to assign them all same width
                        ' while not exceeding the width of the toolbar.
                        Dim countSpringingSpaceDistributed As Integer = Math.Min(toolWidthSpaceToFree, toolWidthSpaceToFree \ totalSpringingToolCount + 1)
                        Do

                            Dim countSpringingUsingMaxWidth As Integer = 0
                            For r As Integer = 0 To allTools.Length - 1
                                Dim tool As ToolBase = allTools(r)
                                If tool.VisibleResolved AndAlso tool.SpringResolved Then
                                    Dim springWidth As Integer
                                    ' A SpringWidth of 0 marks the first round; later rounds grow
                                    ' from the width assigned in the round before.
                                    If allTools(r).SpringWidth = 0 Then
                                        springWidth = toolWidths(r) + Math.Min(countSpringingSpaceDistributed, toolWidthSpaceToFree)
                                    Else
                                        springWidth = allTools(r).SpringWidth + Math.Min(countSpringingSpaceDistributed, toolWidthSpaceToFree)
                                    End If

                                    ' Tools limited by a positive MaxWidth stop growing there;
                                    ' only tools still below their limit, or with no limit, are
                                    ' counted for the next round's share.
                                    If allTools(r).LimitSpringUsingMaxWidth Then
                                        Dim maxToolWidth As Integer = allTools(r).MaxWidthResolved
                                        If maxToolWidth > 0 Then
                                            ' A tool that already reached its max width takes no more space.
                                            If allTools(r).SpringWidth = maxToolWidth Then
                                                Continue For
                                            End If

                                            springWidth = Math.Max(toolWidths(r), Math.Min(springWidth, maxToolWidth))
                                            If springWidth < maxToolWidth Then
                                                countSpringingUsingMaxWidth += 1
                                            End If
                                        Else
                                            countSpringingUsingMaxWidth += 1
                                        End If
                                    Else
                                        countSpringingUsingMaxWidth += 1
                                    End If

                                    ' The width actually given to this tool is removed from what
                                    ' is left to hand out.
                                    toolWidthSpaceToFree -= (springWidth - toolWidths(r))
                                    tool.SpringWidth = springWidth
                                End If
                            Next r

                            ' If there are no more springing tools left to take space then get
                            ' out of the loop.
                            If countSpringingUsingMaxWidth = 0 Then
                                Exit Do
                            End If

                            ' Recalculate the amount of space to distribute to each tool.
                            If toolWidthSpaceToFree > 0 Then
                                countSpringingSpaceDistributed = Math.Min(toolWidthSpaceToFree, toolWidthSpaceToFree \ countSpringingUsingMaxWidth + 1)
                            End If
                        Loop While toolWidthSpaceToFree > 0
                    End If

                    Return
                End If

            Finally
                ' This Finally block runs on every exit from the Try, including the returns above,
                ' so the flag is False whenever no bumping happens; the bumping code below sets it
                ' again.
                Me.m_toolsHaveBeenBumped = False
            End Try

            ' At this point the toolbar is larger than the available extent.
            ' Determine by how much we are larger and bump enough tools to accomodate.
            toolWidthSpaceToFree = toolbarWidth - extent

            ' First bump all the tools that individually exceed the allowed width.
            Dim i As Integer
            ' A tool wider than the whole extent can never fit and is bumped first; a springing
            ' tool is bumped only when even its minimum width exceeds the extent.
            For i = 0 To allTools.Length - 1

                If (toolWidths(i) > extent) Then
                    Dim tool As ToolBase = allTools(i)

                    If tool.SpringResolved Then
                        ' Only bump springing tools whose min width exceeds the extent.
                        If toolMinWidths(i) > extent Then
                            Me.m_toolsHaveBeenBumped = True
                            tool.BumpedFromToolbar = True
                            toolWidthSpaceToFree -= toolWidths(i)
                        End If
                    Else
                        Me.m_toolsHaveBeenBumped = True
                        tool.BumpedFromToolbar = True
                        toolWidthSpaceToFree -= toolWidths(i)
                    End If
                End If
            Next i

            ' If we have recaptured enough space then we are done.
            If toolWidthSpaceToFree <= 0 Then
                Return
            End If

            ' Shrink the springing tools to free up more space.
            If Not (springingTools Is Nothing) Then
                If springingTools.Count > 1 Then
                    springingTools.Sort()
                End If

                ' The shrink pool is capped at the width still needed.
                Dim availableWidthFromSpringingTools As Integer = Math.Min(totalSpringingToolSpace, toolWidthSpaceToFree)
                For i = 0 To springingTools.Count - 1
                    Dim springingTool As ToolBase = TryCast(springingTools(i), ToolBase)

                    ' Skip this tool if it has already been bumped.
                    If Not springingTool.BumpedFromToolbar Then
                        ' Tools from the Tools collection use their Index; extra tools have a
                        ' negative Index and are searched for in the extras section starting at
                        ' Tools.Count.
                        Dim toolIndex As Integer = If((springingTool.Index >= 0), springingTool.Index, Array.IndexOf(allTools, springingTool, Me.Tools.Count))
                        Dim springingToolSpaceAvailable As Integer = toolWidths(toolIndex) - toolMinWidths(toolIndex)
                        ' Each tool gives up as much as it can from the remaining pool. Example:
                        ' 60 needed from a tool of width 150 and minimum 80 sets its spring width
                        ' to 90.
                        Dim spaceToConsume As Integer = Math.Min(availableWidthFromSpringingTools, springingToolSpaceAvailable)
                        springingTool.SpringWidth = toolWidths(toolIndex) - spaceToConsume
                        toolWidths(toolIndex) = springingTool.SpringWidth

                        availableWidthFromSpringingTools -= spaceToConsume
                        toolWidthSpaceToFree -= spaceToConsume

                        If availableWidthFromSpringingTools < 1 Then
                            Exit For
                        End If
                    End If
                Next i
            End If

            ' If we have satisfied the needed width then we don't need to bump 
            ' any additional tools so exit.
            If toolWidthSpaceToFree < 1 OrElse Me.IsMainMenuBar Then
                Return
            End If

            ' The remaining tools are bumped in their sorted order until enough width is freed.
            Dim tmpToolsList As ArrayList = New ArrayList(allTools)
            tmpToolsList.Sort()
            Dim counter As Integer = 0
            Dim vertSepInterval As Integer = Me.SettingsResolved.ToolSpacingResolved
            For i = 0 To tmpToolsList.Count - 1
                Dim tool As ToolBase = TryCast(tmpToolsList(i), ToolBase)
                If tool.VisibleResolved AndAlso Not tool.BumpedFromToolbar Then
                    Dim idx As Integer = If((tool.Index >= 0), tool.Index, Array.IndexOf(allTools, tool, Me.Tools.Count))
                    Dim toolCurrentWidth As Integer = toolWidths(idx)
                    Me.m_toolsHaveBeenBumped = True
                    tool.BumpedFromToolbar = True
                    ' Each bumped tool frees its current width plus one tool spacing.
                    toolWidthSpaceToFree -= toolCurrentWidth + vertSepInterval

                    If tool.IsFirstInGroupResolved Then
                        counter += 1
                    End If

                    ' Once the separator widths of the bumped group starts outweigh the remaining
                    ' shortfall, the shortfall is measured again from the current Width.
                    If counter * VERTICAL_SEPARATOR_WIDTH > Math.Abs(toolWidthSpaceToFree) Then
                        toolWidthSpaceToFree = Me.Width - extent
                    End If

                    If toolWidthSpaceToFree < 1 Then
                        Return
                    End If
                End If
            Next i
        End Sub

        ''' <summary>
        ''' Lays the toolbar out with its stored floating size and no resize delta; an empty
        ''' floating size lays it out against the whole screen.
        ''' </summary>
        Friend Overridable Function CalculateFloatingWindowSize() As Size
            Return Me.GetMetrics(Me.FloatingSize, Size.Empty).Size
        End Function

        ''' <summary>
        ''' Cancels pending, not yet shown dropdowns of the task pane navigation menu, the quick
        ''' customize button, the system menu and each tool's popup; only menu agents that already
        ''' exist are touched, so none are created here.
        ''' </summary>
        Friend Sub CancelPendingSubmenuDropDowns()
            Dim taskPaneMenu As UltraTaskPaneToolbar
            taskPaneMenu = TryCast(Me, UltraTaskPaneToolbar)
            If Not taskPaneMenu Is Nothing AndAlso taskPaneMenu.NavigationMenuTool.IsMenuAgentCreated Then
                taskPaneMenu.NavigationMenuTool.MenuAgent.CancelPendingDropDown()
            End If

            If Not Me.m_quickCustomizeTool Is Nothing Then
                Me.m_quickCustomizeTool.CancelPendingDropDowns()
            End If

            If Me.ShowSystemMenu AndAlso Not Me.ToolbarsManager.SystemMenu Is Nothing AndAlso Me.ToolbarsManager.SystemMenu.IsMenuAgentCreated Then
                Me.ToolbarsManager.SystemMenu.MenuAgent.CancelPendingDropDown()
            End If

            For Each tool As ToolBase In Me.Tools
                If tool.PopupTool Is Nothing Then
                    Continue For
                End If

                Dim popupTool As PopupToolBase = tool.PopupTool

                If popupTool.IsMenuAgentCreated Then
                    popupTool.MenuAgent.CancelPendingDropDown()
                End If
            Next tool
        End Sub

        ''' <summary>
        ''' Copies the toolbar's own settings through InitializeFrom under the same key; tools and
        ''' settings objects are not copied.
        ''' </summary>
        Friend Overridable Function Clone() As UltraToolbar
            Dim toolbar As New UltraToolbar(Me.Key)
            toolbar.InitializeFrom(Me)
            Return toolbar
        End Function

        Friend Sub CloseOpenSubmenuTools(ByVal excludeTool As ToolBase)
            Me.CloseOpenSubmenuTools(excludeTool, False)
        End Sub

        ''' <summary>
        ''' Closes open dropdowns of the task pane navigation menus, the quick customize button, the
        ''' system menu and each tool's popup, except excludeTool; delay is passed through to each
        ''' close call.
        ''' </summary>
        Friend Sub CloseOpenSubmenuTools(ByVal excludeTool As ToolBase, ByVal delay As Boolean)

            Dim taskPaneMenu As UltraTaskPaneToolbar
            taskPaneMenu = TryCast(Me, UltraTaskPaneToolbar)
            If Not taskPaneMenu Is Nothing AndAlso Not taskPaneMenu.NavigationMenuTool Is excludeTool AndAlso taskPaneMenu.NavigationMenuTool.IsMenuAgentCreated Then
                taskPaneMenu.NavigationMenuTool.CloseDropDown(delay)
            End If

            If Not Me.OwningTaskPaneToolbar Is Nothing AndAlso Me.OwningTaskPaneToolbar.NavigationMenuTool IsNot excludeTool AndAlso Me.OwningTaskPaneToolbar.NavigationMenuTool.IsMenuAgentCreated Then
                Me.OwningTaskPaneToolbar.NavigationMenuTool.CloseDropDown(delay)
            End If

            ' The quick customize menu is closed through its menu agent only when it is open.
            If Not Me.m_quickCustomizeTool Is Nothing AndAlso Not Me.m_quickCustomizeTool Is excludeTool AndAlso Me.m_quickCustomizeTool.IsOpen Then
                Me.m_quickCustomizeTool.MenuAgent.CloseDropDown(delay)
            End If

            If Me.ShowSystemMenu AndAlso Not Me.ToolbarsManager.SystemMenu Is Nothing AndAlso Not Me.ToolbarsManager.SystemMenu Is excludeTool AndAlso Me.ToolbarsManager.SystemMenu.IsOpen Then
                Me.ToolbarsManager.SystemMenu.MenuAgent.CloseDropDown(delay)
            End If

            For Each tool As ToolBase In Me.Tools
                ' Equals is used here where the other checks compare references with Is.
                If tool.Equals(excludeTool) Then
                    Continue For
                End If

                If tool.PopupTool Is Nothing Then
                    Continue For
                End If

                Dim popupTool As PopupToolBase = tool.PopupTool

                If popupTool.IsMenuAgentCreated Then
                    popupTool.MenuAgent.CloseDropDown(delay)
                End If
            Next tool
        End Sub

        ''' <summary>
        ''' Builds a new layout on every call; callers that need rows again must call it again.
        ''' </summary>
        Friend Function GetMetrics(ByVal cachedSize As Size, ByVal delta As Size) As UltraToolbar.ToolbarMetrics
            Return New UltraToolbar.ToolbarMetrics(Me, cachedSize, delta)
        End Function

        ''' <summary>
        ''' Office2000 style or floating: a popup of this toolbar's own bumped tools, but only when
        ''' some were bumped. Otherwise, for ordinary docked toolbars, one popup gathers the tools
        ''' from all toolbars sharing the dock row and is discarded when it ends up with no tools.
        ''' </summary>
        Friend Function GetBumpedToolsToolbar() As UltraToolbar
            If Me.ToolbarsManager.Style = ToolbarStyle.Office2000 OrElse Me.DockedPosition = DockedPosition.Floating Then
                If Not Me.ToolsHaveBeenBumped Then
                    Return Nothing
                End If

                Return New UltraToolbar(Me, New UltraToolbar() {Me})
            End If

            ' Torn-away and bumped-tools toolbars never produce their own bumped-tools popup.
            If Not Me.m_tearawayToolOwner Is Nothing OrElse Not Me.m_rootToolbars Is Nothing Then
                Return Nothing
            End If

            Dim myRoots As UltraToolbar() = Nothing
            Dim tb As UltraToolbar = Nothing

            Try
                myRoots = Me.GetToolbarPickerRootToolbars()
                If myRoots Is Nothing Then
                    Return Nothing
                End If

                tb = New UltraToolbar(Me, myRoots)

                If Not tb Is Nothing Then

                    If tb.Tools.Count > 0 Then
                        Return tb
                    End If

                    ' Make sure we get rid of clones that are not
                    ' being used.
                    tb.Dispose()
                End If
            Catch
                ' Failures while building the popup are swallowed when a manager exists and
                ' rethrown when it does not.
                If Me.ToolbarsManager Is Nothing Then
                    Throw
                End If
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Room for three caption buttons plus 6 pixels, and for the caption, one default-height
        ''' tool and 8 pixels of frame. Example: 16-pixel caption buttons give a width of 54.
        ''' </summary>
        Friend Overridable Function GetMinimumFloatingSize() As Size
            Return New Size((SystemInformation.ToolWindowCaptionButtonSize.Width * 3 + 6), (Me.ToolbarsManager.FloatingToolbarCaptionHeight + 5 + ToolBase.DEFAULT_TOOL_HEIGHT + 3))
        End Function

        ''' <summary>
        ''' Office2000 style and floating toolbars share a picker only with themselves; docked ones
        ''' share it with every toolbar in the same dock row.
        ''' </summary>
        Friend Function GetToolbarPickerRootToolbars() As UltraToolbar()

            If Me.ToolbarsManager.Style = ToolbarStyle.Office2000 OrElse Me.DockedPosition = DockedPosition.Floating Then
                Return New UltraToolbar() {Me}
            End If

            If Not Me.m_tearawayToolOwner Is Nothing OrElse Not Me.m_rootToolbars Is Nothing Then
                Return Nothing
            End If

            ' Task pane toolbars do not participate in toolbar pickers.
            If Me.OwningTaskPaneToolbar IsNot Nothing Then
                Return Nothing
            End If

            Dim dockArea As UltraToolbarsDockArea = Me.ToolbarsManager.GetToolbarDockArea(Me)
            If dockArea Is Nothing Then
                Return Nothing
            End If

            Dim mergedRow As DockRow = Nothing

            Try
                ' The row is looked up by DockedRow; an index outside the rows throws and is
                ' handled below.
                mergedRow = TryCast(dockArea.DockRows(Me.DockedRow), DockRow)

                If mergedRow Is Nothing Then
                    Return Nothing
                End If

                ' ToArray with a type returns an array of that element type, so the cast gives an
                ' UltraToolbar array.
                Return TryCast(mergedRow.Toolbars.ToArray(GetType(UltraToolbar)), UltraToolbar())
            Catch
                If Me.ToolbarsManager Is Nothing Then
                    Throw
                End If
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Appends to the caller's list so several toolbars can be searched into one result; the
        ''' stored Visible flag is checked, not VisibleResolved.
        ''' </summary>
        Friend Sub GetToolsThatMatchMnemonic(ByVal charCode As Char, ByVal toolsForThisMnemonic As ArrayList)

            If Not Me.Visible Then
                Return
            End If

            ' Go through Tools and see if any of them maches the given mnemonic char.
            For Each tool As ToolBase In Me.Tools
                If tool.IsMnemonic(charCode) Then
                    toolsForThisMnemonic.Add(tool)
                End If
            Next tool
        End Sub

        ''' <summary>
        ''' Links each toolbar tool to the manager's root tool of the same identity by sharing its
        ''' SharedProps. A tool with no root tool gets a clone added to the manager and is linked to
        ''' it; if that fails, the tool is removed from the toolbar.
        ''' </summary>
        Friend Sub HookupTools()
            ' If the toolbarsManager is null then we cannot do anything so take a shortcut out
            ' of this method.
            If Me.ToolbarsManager Is Nothing Then
                Return
            End If

            ' If this Toolbar was instantiated because of a torn away tool, then
            ' reattach it to its tearaway tool.
            Dim toolOwner As TearawayToolBase = TryCast(Me.m_tearawayToolOwner, TearawayToolBase)

            ' A toolbar created for a torn-away tool is reattached to that tool first.
            If Not toolOwner Is Nothing Then
                toolOwner.ReattachTearawayToolbar(Me)
            End If

            ' Iterate through the tools and set their SharedProps accordingly.
            Dim rowTool As ToolBase
            Dim realTool As ToolBase
            Dim i As Integer = 0
            While i < Me.Tools.Count
                rowTool = Me.Tools(i)

                realTool = Me.ToolbarsManager.GetRootTool(rowTool)

                If Not realTool Is Nothing Then
                    rowTool.InternalSetSharedProps(realTool.SharedProps)
                Else
                    ' The tool is not in the toolbars manager: add a clone of it there.
                    Dim newTool As ToolBase

                    Try
                        newTool = rowTool.Clone(True)
                        Me.ToolbarsManager.Tools.Add(newTool)
                        ' The added clone is looked up again by key, and the found instance
                        ' supplies the SharedProps.
                        realTool = Me.ToolbarsManager.Tools(rowTool.Key)
                        If Not realTool Is Nothing Then
                            rowTool.InternalSetSharedProps(realTool.SharedProps)
                            i += 1
                            Continue While
                        End If
                    Catch
                    End Try

                    ' Remove the tool if it could not be added.
                    Me.Tools.RemoveAt(i)
                    ' Steps the index back so the i += 1 below lands on the item that moved into
                    ' the removed slot.
                    i -= 1
                End If

                i += 1
            End While
        End Sub

        ''' <summary>
        ''' Attaches the toolbar to its collection and hooks the child objects' change events;
        ''' removing each handler before adding it means the handler is never attached twice, even
        ''' after deserialization or repeated calls.
        ''' </summary>
        Friend Overridable Sub Initialize(ByVal toolbars As ToolbarsCollection)
            Me.InternalSetParentCollection(toolbars)

            If Not Me.m_tools Is Nothing Then
                RemoveHandler Me.m_tools.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                AddHandler Me.m_tools.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.m_tools.Initialize(DirectCast(Me, IToolsCollectionOwner))
            End If

            If Not Me.toolbarSettings Is Nothing Then
                RemoveHandler Me.toolbarSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                AddHandler Me.toolbarSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.toolbarSettings.Initialize(Me)
            End If
        End Sub

        ''' <summary>
        ''' Copies the toolbar's own fields but not its tools, settings, tag or snapshots.
        ''' </summary>
        Friend Overridable Sub InitializeFrom(ByVal toolbar As UltraToolbar)
            If toolbar Is Nothing Then
                Return
            End If

            Me.m_dockedColumn = toolbar.m_dockedColumn
            Me.m_dockedPosition = toolbar.m_dockedPosition
            Me.m_dockedRow = toolbar.m_dockedRow
            Me.m_floatingLocation = toolbar.m_floatingLocation
            Me.m_floatingSize = toolbar.m_floatingSize
            Me.m_isMainMenuBar = toolbar.m_isMainMenuBar
            Me.m_isStockToolbar = toolbar.m_isStockToolbar
            Me.Key = MyBase.Key
            Me.m_showInToolbarList = toolbar.m_showInToolbarList
            Me.m_text = toolbar.m_text
            Me.m_visible = toolbar.m_visible
            Me.m_accessibleDescription = toolbar.m_accessibleDescription
            Me.AccessibleName = toolbar.m_accessibleName

            ' Non-main-menu toolbars copied from a manager that has an MDI parent manager get 5000
            ' added to their column, which makes ToolbarDockPositionComparer order them after
            ' toolbars with smaller columns in the same row.
            If Not Me.m_isMainMenuBar AndAlso toolbar.ToolbarsManager IsNot Nothing AndAlso toolbar.ToolbarsManager.MdiParentManager IsNot Nothing Then
                Me.m_dockedColumn += 5000
            End If
        End Sub

        ''' <summary>
        ''' Stores the column without notification or repositioning and, by default, clears the
        ''' column and target-position snapshots so customize-mode end does not restore an old
        ''' place.
        ''' </summary>
        Friend Sub InternalSetDockedColumn(ByVal dockedColumn As Integer)
            Me.InternalSetDockedColumn(dockedColumn, True)
        End Sub

        Friend Sub InternalSetDockedColumn(ByVal dockedColumn As Integer, ByVal clearSnapShotValues As Boolean)
            Me.m_dockedColumn = dockedColumn

            If (clearSnapShotValues) Then
                Me.dockedColumnSnapShot = -1
                Me.targetPositionInDockedRowSnapShot = -1
            End If
        End Sub

        Friend Sub InternalSetDockedRow(ByVal dockedRow As Integer)
            Me.InternalSetDockedRow(dockedRow, True)
        End Sub

        ''' <summary>
        ''' Like the column version, but clearing the row snapshot clears the column and
        ''' target-position snapshots too.
        ''' </summary>
        Friend Sub InternalSetDockedRow(ByVal dockedRow As Integer, ByVal clearSnapShotValues As Boolean)
            Me.m_dockedRow = dockedRow

            If (clearSnapShotValues) Then
                Me.dockedRowSnapShot = -1
                Me.dockedColumnSnapShot = -1
                Me.targetPositionInDockedRowSnapShot = -1
            End If
        End Sub

        ''' <summary>
        ''' Stores without a modification check or notification; used when mirroring an underlying
        ''' toolbar.
        ''' </summary>
        Friend Sub InternalSetFloatingLocation(ByVal location As Point)
            Me.m_floatingLocation = location
        End Sub

        Friend Overridable Sub InternalSetFloatingSize(ByVal size As Size)
            Me.m_floatingSize = size
        End Sub

        Friend Sub InternalSetParentCollection(ByVal parentCollection As ToolbarsCollection)
            Me.PrimaryCollection = parentCollection
        End Sub

        ''' <summary>
        ''' Unhooks the old settings object and stores the new one without hooking it; Initialize
        ''' hooks whatever settings object is present.
        ''' </summary>
        Friend Overridable Sub InternalSetToolbarSettings(ByVal settings As ToolbarSettings)
            If Not (Me.toolbarSettings Is Nothing) Then
                RemoveHandler Me.toolbarSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Me.toolbarSettings = settings
        End Sub

        ''' <summary>
        ''' Links or unlinks an MDI merge copy to the toolbar it mirrors. Unlinking a merge toolbar
        ''' first destroys its floating window and pager and removes it from the dock area; this
        ''' runs before the same-value check, so it happens even when the link is already Nothing.
        ''' </summary>
        Friend Sub InternalSetUnderlyingToolbar(ByVal underlyingToolbar As UltraToolbar)
            If underlyingToolbar Is Nothing AndAlso Me.m_isMdiMergeToolbar Then

                Me.ToolbarsManager.DestroyFloatingWindowForToolbar(Me)
                Me.ToolbarsManager.DestroyPagerControlForToolbar(Me)
                If Me.DockedPosition <> DockedPosition.Floating Then
                    Me.ToolbarsManager.RemoveToolbarFromDockArea(Me)
                End If

            End If
            If Me.m_underlyingToolbar Is underlyingToolbar Then
                Return
            End If

            ' The old link's two handlers are removed, and settings objects shared with the old
            ' toolbar are released so they are not edited through the copy.
            If Not Me.m_underlyingToolbar Is Nothing Then
                RemoveHandler Me.m_underlyingToolbar.SubObjectPropChanged, Me.ToolbarsManager.ChildToolbarPropChangeHandler
                RemoveHandler Me.m_underlyingToolbar.SubObjectPropChanged, New SubObjectPropChangeEventHandler(AddressOf Me.OnUnderlyingToolbarPropChanged)

                If Me.toolbarSettings Is Me.m_underlyingToolbar.toolbarSettings Then
                    Me.toolbarSettings = Nothing
                End If

                If TypeOf Me Is UltraTaskPaneToolbar AndAlso TypeOf Me.m_underlyingToolbar Is UltraTaskPaneToolbar AndAlso DirectCast(Me, UltraTaskPaneToolbar).NavigationMenuSettings Is DirectCast(Me.m_underlyingToolbar, UltraTaskPaneToolbar).NavigationMenuSettings Then
                    DirectCast(Me, UltraTaskPaneToolbar).InternalSetNavigationMenuSettings(Nothing)
                End If
            End If

            Me.m_underlyingToolbar = underlyingToolbar

            If Not Me.m_underlyingToolbar Is Nothing Then
                ' The manager's handler sees the underlying toolbar's changes, and
                ' OnUnderlyingToolbarPropChanged mirrors them onto this copy.
                AddHandler Me.m_underlyingToolbar.SubObjectPropChanged, Me.ToolbarsManager.ChildToolbarPropChangeHandler
                AddHandler Me.m_underlyingToolbar.SubObjectPropChanged, New SubObjectPropChangeEventHandler(AddressOf Me.OnUnderlyingToolbarPropChanged)
            Else
                ' A merge toolbar without an underlying toolbar is hidden, and its resolved
                ' settings are dropped so they are rebuilt from scratch later.
                If Me.m_isMdiMergeToolbar Then
                    Me.m_isHiddenByMdiMerge = True

                    ' Clear the settings objects that were shared with the underlying toolbar.
                    Me.toolbarSettings = Nothing
                    Me.toolbarSettingsResolved = Nothing

                    If TypeOf Me Is UltraTaskPaneToolbar Then
                        DirectCast(Me, UltraTaskPaneToolbar).InternalSetNavigationMenuSettings(Nothing)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' The main menu bar cannot change visibility once the manager is initialized. A change
        ''' updates the dock area, fires an Opened or Closed ToolbarModified event unless hidden by
        ''' MDI merge, and is always reported, even without a manager.
        ''' </summary>
        Friend Sub InternalSetVisible(ByVal newVisibleValue As Boolean, ByVal bypassDockUpdateForMergedToolbars As Boolean)
            If newVisibleValue <> Me.m_visible Then

                If Not Me.ToolbarsManager Is Nothing AndAlso Me.ToolbarsManager.Initialized AndAlso Me.IsMainMenuBar Then
                    Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_55"))
                End If

                Me.m_visible = newVisibleValue

                If Not Me.ToolbarsManager Is Nothing AndAlso Me.ToolbarsManager.Initialized Then
                    ' Either put or remove the toolbar from the dock area. MDI merge toolbars
                    ' are added by the toolbars manager.
                    If Not bypassDockUpdateForMergedToolbars OrElse (Not Me.IsMdiMergeToolbar AndAlso Not Me.IsHiddenByMdiMerge) Then

                        If Me.VisibleResolved Then
                            Me.ToolbarsManager.AddToolbarToDockArea(Me)
                        Else
                            Me.ToolbarsManager.RemoveToolbarFromDockArea(Me)
                        End If
                    End If

                    ' Fire the toolbar opened/closed event.
                    If Not Me.IsHiddenByMdiMerge Then
                        Dim eventArgs As ToolbarModifiedEventArgs
                        If Me.m_visible Then
                            eventArgs = New ToolbarModifiedEventArgs(Me, ToolbarChangeType.Opened)
                        Else
                            eventArgs = New ToolbarModifiedEventArgs(Me, ToolbarChangeType.Closed)
                        End If

                        Me.ToolbarsManager.FireEvent(ToolbarEventIds.ToolbarModified, eventArgs)
                    End If
                End If

                Me.NotifyPropChange(PropertyIds.Visible)
            End If
        End Sub

        Friend Overridable Sub OnAfterMdiMergeChildTools()
        End Sub

        Friend Overridable Sub OnAfterMdiMergeDisconnect()
        End Sub

        ''' <summary>
        ''' A merge toolbar returns to the docked row, column and target position captured at the
        ''' last disconnect, where they were captured.
        ''' </summary>
        Friend Overridable Sub OnBeforeMdiMerge()
            If Me.IsMdiMergeToolbar Then
                If Me.dockedRowMergedSnapShot <> -1 Then
                    Me.m_dockedRow = Me.dockedRowMergedSnapShot
                End If
                If Me.dockedColumnMergedSnapShot <> -1 Then
                    Me.m_dockedColumn = Me.dockedColumnMergedSnapShot
                End If
                If Me.targetPositionInDockedRowMergedSnapShot <> -1 Then
                    Me.m_targetPositionInDockedRow = Me.targetPositionInDockedRowMergedSnapShot
                End If
            End If
        End Sub

        ''' <summary>
        ''' Captures the merge toolbar's place before disconnecting so OnBeforeMdiMerge can put it
        ''' back.
        ''' </summary>
        Friend Overridable Sub OnBeforeMdiMergeDisconnect()
            If Me.IsMdiMergeToolbar Then
                Me.dockedColumnMergedSnapShot = Me.m_dockedColumn
                Me.dockedRowMergedSnapShot = Me.m_dockedRow
                Me.targetPositionInDockedRowMergedSnapShot = Me.m_targetPositionInDockedRow
            End If
        End Sub

        Friend Overridable Sub OnBeforeToolRemovedFromCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase)
        End Sub

        ''' <summary>
        ''' Captures the place so any docking changes made while customizing can be undone at
        ''' OnCustomizeModeEnd, unless InternalSetDockedRow or InternalSetDockedColumn clears the
        ''' capture first.
        ''' </summary>
        Friend Sub OnCustomizeModeBegin()
            ' Cache the current docked column and row.
            Me.dockedColumnSnapShot = Me.m_dockedColumn
            Me.dockedRowSnapShot = Me.m_dockedRow
            Me.targetPositionInDockedRowSnapShot = Me.m_targetPositionInDockedRow
        End Sub

        Friend Sub OnCustomizeModeEnd()
            ' Restore to the cached docked column and row.
            If Me.dockedRowSnapShot <> -1 Then
                Me.m_dockedRow = Me.dockedRowSnapShot
            End If
            If Me.dockedColumnSnapShot <> -1 Then
                Me.m_dockedColumn = Me.dockedColumnSnapShot
            End If
            If Me.targetPositionInDockedRowSnapShot <> -1 Then
                Me.m_targetPositionInDockedRow = Me.targetPositionInDockedRowSnapShot
            End If

            Me.dockedRowSnapShot = -1
            Me.dockedColumnSnapShot = -1
            Me.targetPositionInDockedRowSnapShot = -1
        End Sub

        Friend Overridable Sub OnResizeBegin()
        End Sub

        Friend Overridable Sub OnResizeEnd()
        End Sub

        Friend Overridable Sub OnToolAddedToCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase)
        End Sub

        ''' <summary>
        ''' Mirrors the underlying toolbar's changes once the manager is initialized. Docking
        ''' properties go through the public setters, which reposition and notify; floating location
        ''' and size go through internal setters; visibility passes False for the bypass so the dock
        ''' area follows. Other property ids are ignored.
        ''' </summary>
        Friend Overridable Sub OnUnderlyingToolbarPropChanged(ByVal propChangeInfo As PropChangeInfo)
            If Me.ToolbarsManager Is Nothing OrElse Not Me.ToolbarsManager.Initialized Then
                Return
            End If

            If Not TypeOf propChangeInfo.Source Is UltraToolbar Then
                Return
            End If

            Dim t As UltraToolbar = TryCast(propChangeInfo.Source, UltraToolbar)

            Select Case DirectCast(propChangeInfo.PropId, PropertyIds)
                Case PropertyIds.DockedColumn
                    Me.DockedColumn = t.DockedColumn
                Case PropertyIds.DockedPosition
                    Me.DockedPosition = t.DockedPosition
                Case PropertyIds.DockedRow
                    Me.DockedRow = t.DockedRow
                Case PropertyIds.FloatingLocation
                    Me.InternalSetFloatingLocation(t.FloatingLocation)
                Case PropertyIds.FloatingSize
                    Me.InternalSetFloatingSize(t.FloatingSize)
                Case PropertyIds.ShowInToolbarList
                    Me.ShowInToolbarList = t.ShowInToolbarList
                Case PropertyIds.Text
                    Me.Text = t.Text
                Case PropertyIds.Visible
                    Me.InternalSetVisible(t.Visible, False)
            End Select
        End Sub

        ''' <summary>
        ''' Returns True when the key was handled. Focus on the tearaway owner counts as no focus,
        ''' and a focused tool owned by some other toolbar leaves the key unhandled.
        ''' </summary>
        Friend Function ProcessNavigationKey(ByVal toolWithFocus As ToolBase, ByVal keyCode As Keys) As Boolean
            If Not toolWithFocus Is Nothing AndAlso toolWithFocus Is Me.m_tearawayToolOwner Then
                toolWithFocus = Nothing
            End If

            If toolWithFocus IsNot Nothing AndAlso toolWithFocus.OwnerInternal IsNot Me AndAlso toolWithFocus.OwnerInternal IsNot Me.m_tearawayToolOwner Then
                Return False
            End If

            Dim saveKeyCode As Keys = keyCode

            ' Tab key functionality.
            If keyCode = Keys.Tab Then
                If (System.Windows.Forms.Control.ModifierKeys And Keys.Control) = Keys.Control Then
                    ' Control+Tab is not handled by the toolbar.
                    Return False
                ElseIf (System.Windows.Forms.Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                    ' Shift+Tab works as the left arrow key.
                    keyCode = Keys.Left
                Else
                    keyCode = Keys.Right
                End If

                If Not toolWithFocus Is Nothing AndAlso Not toolWithFocus.Editor Is Nothing AndAlso toolWithFocus.Editor.IsInEditMode AndAlso Not toolWithFocus.Editor.ExitEditMode(False, True) Then
                    Return True
                End If
            End If

            Dim toolToFocus As ToolBase = Nothing

            Select Case keyCode
                ' Enter goes to the focused tool only when it is enabled; otherwise the key is
                ' unhandled.
                Case Keys.Enter
                    If Not toolWithFocus Is Nothing AndAlso toolWithFocus.EnabledResolved Then
                        Return toolWithFocus.OnEnterKeyPressed()
                    End If
                ' On vertical toolbars Left and Right open the focused tool's popup or move
                ' between rows; on horizontal ones they move along the tools, and a Tab move into
                ' a tool with an editor starts editing it.
                Case Keys.Left, Keys.Right
                    If Me.IsVertical Then
                        ' In vertical toolbars the left and right keys open popups or
                        ' move to the tools above and below.
                        If toolWithFocus IsNot Nothing AndAlso toolWithFocus.PopupTool IsNot Nothing Then
                            Return OpenPopupViaKey(toolWithFocus.PopupTool)
                        End If

                        Return ActivateToolAboveOrBelowViaKey(toolWithFocus, (keyCode = Keys.Right))
                    Else
                        Dim bOK As Boolean = ActivateToolLeftOrRightViaKey(toolWithFocus, (keyCode = Keys.Left))
                        If bOK AndAlso saveKeyCode = Keys.Tab AndAlso Not (Me.ToolbarsManager.ActiveTool Is Nothing) AndAlso Not (Me.ToolbarsManager.ActiveTool Is toolWithFocus) AndAlso Not (Me.ToolbarsManager.ActiveTool.Editor Is Nothing) Then
                            Me.ToolbarsManager.ActiveTool.EnterEditMode()
                        End If
                        Return bOK
                    End If
                ' On vertical toolbars Up and Down move along the tools; on horizontal ones they
                ' open a popup, start editing and drop down the focused editor, or move between
                ' rows.
                Case Keys.Up, Keys.Down
                    If Me.IsVertical Then
                        If keyCode = Keys.Up Then
                            toolToFocus = Me.Tools.GetPreviousTool(toolWithFocus, True, True, False, True)
                        Else
                            toolToFocus = Me.Tools.GetNextTool(toolWithFocus, True, True, False, True)
                        End If
                    Else
                        If toolWithFocus IsNot Nothing AndAlso toolWithFocus.PopupTool IsNot Nothing Then
                            Return OpenPopupViaKey(toolWithFocus.PopupTool)
                        End If

                        If Not toolWithFocus Is Nothing AndAlso Not toolWithFocus.Editor Is Nothing Then
                            Dim currentElement As UIElement = toolWithFocus.UIElement
                            If Not currentElement Is Nothing Then
                                currentElement = currentElement.GetDescendant(GetType(EmbeddableUIElementBase))
                            End If

                            If Not currentElement Is Nothing Then
                                toolWithFocus.Editor.EnterEditMode(TryCast(currentElement, EmbeddableUIElementBase))

                                If toolWithFocus.Editor.IsInEditMode AndAlso toolWithFocus.Editor.SupportsDropDown Then
                                    toolWithFocus.Editor.DropDown()
                                End If

                                Return True
                            End If
                        End If

                        Return ActivateToolAboveOrBelowViaKey(toolWithFocus, (keyCode = Keys.Up))
                    End If
            End Select

            ' Only the vertical Up and Down branch sets toolToFocus; the other branches have
            ' already returned.
            If Not toolToFocus Is Nothing AndAlso ActivateToolViaKey(toolWithFocus, toolToFocus) Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Row-to-row movement exists only for floating toolbars, whose rows are recomputed at the
        ''' stored floating size. With no tool in the asked direction, an open quick customize menu
        ''' of a root toolbar takes focus; otherwise the search wraps to the far row.
        ''' </summary>
        Private Function ActivateToolAboveOrBelowViaKey(ByVal toolWithFocus As ToolBase, ByVal above As Boolean) As Boolean
            If Me.DockedPosition <> DockedPosition.Floating Then
                Return False
            End If

            Dim nextToolInDirection As ToolBase = Nothing

            Dim metrics As UltraToolbar.ToolbarMetrics = Me.GetMetrics(Me.FloatingSize, Size.Empty)

            If Not metrics Is Nothing Then
                If metrics.GetToolRows().Length > 0 Then
                    ' A single row has nothing above or below a focused tool, so the search is
                    ' skipped and the wrap rules below apply.
                    If toolWithFocus Is Nothing OrElse metrics.GetToolRows().Length > 1 Then
                        If above Then
                            nextToolInDirection = metrics.GetToolAbove(toolWithFocus, True, False)
                        Else
                            nextToolInDirection = metrics.GetToolBelow(toolWithFocus, True, False)
                        End If
                    End If
                End If

                If nextToolInDirection Is Nothing Then
                    If Not Me.m_rootToolbars Is Nothing Then
                        For Each rootToolbar As UltraToolbar In Me.m_rootToolbars

                            ' In a bumped-tools popup, moving past the last row moves focus into
                            ' the root toolbar's open quick customize menu, at its first item.
                            If rootToolbar.QuickCustomizeTool.IsOpen Then
                                If rootToolbar.QuickCustomizeTool.MenuAgent.MenuItems.Count > 0 Then
                                    Me.ToolbarsManager.InternalSetActiveTool(Nothing, False, True)
                                    rootToolbar.QuickCustomizeTool.MenuAgent.MenuItems(0).Activate()
                                End If

                                Return True
                            End If
                        Next rootToolbar
                    End If

                    If above Then
                        nextToolInDirection = metrics.GetToolAbove(Nothing, True, False)
                    Else
                        nextToolInDirection = metrics.GetToolBelow(Nothing, True, False)
                    End If
                End If
            End If

            If Not nextToolInDirection Is Nothing Then
                Return Me.ActivateToolViaKey(toolWithFocus, nextToolInDirection)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Moves to the previous or next selectable tool. At either end, an open quick customize
        ''' menu of a root toolbar takes focus; otherwise the search wraps by starting again from
        ''' Nothing.
        ''' </summary>
        Private Function ActivateToolLeftOrRightViaKey(ByVal toolWithFocus As ToolBase, ByVal left As Boolean) As Boolean
            Dim nextTool As ToolBase = Nothing

            If left Then
                nextTool = Me.Tools.GetPreviousTool(toolWithFocus, True, True, False, False)
            Else
                nextTool = Me.Tools.GetNextTool(toolWithFocus, True, True, False, False)
            End If

            If nextTool Is Nothing Then
                If Not Me.m_rootToolbars Is Nothing Then
                    For Each rootToolbar As UltraToolbar In Me.m_rootToolbars

                        If rootToolbar.QuickCustomizeTool.IsOpen Then
                            If rootToolbar.QuickCustomizeTool.MenuAgent.MenuItems.Count > 0 Then
                                Me.ToolbarsManager.InternalSetActiveTool(Nothing, False, True)
                                rootToolbar.QuickCustomizeTool.MenuAgent.MenuItems(0).Activate()
                            End If

                            Return True
                        End If
                    Next rootToolbar
                End If

                If left Then
                    nextTool = Me.Tools.GetPreviousTool(Nothing, True, True, False, False)
                Else
                    nextTool = Me.Tools.GetNextTool(Nothing, True, True, False, False)
                End If
            End If

            If Not nextTool Is Nothing Then
                Return Me.ActivateToolViaKey(toolWithFocus, nextTool)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Moves the active tool without releasing the toolbar capture or animating menus, closing
        ''' the old tool's open popup first. In auto dropdown mode, when this toolbar holds the
        ''' capture, the new tool's popup opens at once and is painted immediately.
        ''' </summary>
        Private Function ActivateToolViaKey(ByVal toolWithFocus As ToolBase, ByVal toolToFocus As ToolBase) As Boolean
            If Not toolToFocus Is Nothing AndAlso toolToFocus IsNot toolWithFocus Then
                ' When altering the active tool using the keyboard, we don't want to release the
                ' toolbar capture or display the menu animation.
                Me.ToolbarsManager.AllowToolbarCaptureRelease = False
                Me.ToolbarsManager.MenuAnimationEnabled = False

                Try
                    ' Close the opened dropdown.
                    Dim popupTool As PopupToolBase = Nothing

                    If (Not toolWithFocus Is Nothing) Then
                        popupTool = toolWithFocus.PopupTool
                    End If

                    If (Not popupTool Is Nothing) AndAlso popupTool.IsOpen Then
                        popupTool.CloseDropDown()
                    End If

                    ' Set the active tool.
                    Me.ToolbarsManager.InternalSetActiveTool(toolToFocus, True, True)

                    If Me.AutoDropDownMode AndAlso toolToFocus.IsActiveTool AndAlso Me Is Me.ToolbarsManager.ToolbarWithCapture AndAlso (Not toolToFocus Is Nothing) AndAlso (Not toolToFocus.PopupTool Is Nothing) Then
                        toolToFocus.PopupTool.DropDown()
                        If toolToFocus.PopupTool.IsOpen Then
                            ' Control.Update paints the popup now rather than waiting for the next
                            ' paint cycle.
                            toolToFocus.PopupTool.MenuAgent.PopupControl.Update()
                        End If
                    End If
                Finally
                    ' Make sure we always reset the state.
                    Me.ToolbarsManager.AllowToolbarCaptureRelease = True
                    Me.ToolbarsManager.MenuAnimationEnabled = True
                End Try

                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Opens the popup if it is closed. For popups other than popup menus, when the manager
        ''' allows it, the popup's form is activated and any contained control focused; a security
        ''' failure there is ignored, and the method still returns True because the popup is open.
        ''' </summary>
        Private Function OpenPopupViaKey(ByVal popupTool As PopupToolBase) As Boolean
            If Not popupTool Is Nothing AndAlso Not popupTool.IsOpen Then
                popupTool.DropDown()
                If popupTool.IsOpen Then
                    ' Activate the form and the control only if other controls in the same form
                    ' do not already have focus.
                    If Not (TypeOf popupTool.UnderlyingTool Is PopupMenuTool) AndAlso UltraToolbarsManager.ShouldActivateToolControlAndForm(popupTool) Then
                        Try
                            Dim uiPermission As UIPermission = Nothing

                            ' Check for a matching public key before asserting the permission.
                            If DisposableObject.HasSamePublicKey(popupTool.[GetType]()) Then
                                uiPermission = New UIPermission(UIPermissionWindow.AllWindows)
                                uiPermission.Assert()
                            End If

                            popupTool.MenuAgent.PopupControl.FindForm().Activate()
                            If popupTool.IsControlContainer AndAlso popupTool.Control IsNot Nothing Then
                                popupTool.Control.Focus()
                            End If
                        Catch generatedExceptionName As System.Security.SecurityException
                        End Try
                    End If

                    Return True
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Dirties the floating window's or the dock area's elements so the toolbar is drawn again;
        ''' both lookups need a manager.
        ''' </summary>
        Friend Sub RefreshDockAreaContents()
            If Me.m_dockedPosition = DockedPosition.Floating Then
                Dim wnd As FloatingToolbarWindowBase = Me.ToolbarsManager.GetFloatingWindow(Me)
                If Not wnd Is Nothing Then
                    wnd.DirtyChildElements()
                End If
            Else
                Dim dock As UltraToolbarsDockArea = Me.ToolbarsManager.GetToolbarDockArea(Me)
                If Not dock Is Nothing Then
                    dock.DirtyChildElements()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Clears bump and spring state for the toolbar's own tools only; extra tools keep theirs
        ''' until the next AdjustToolWidths.
        ''' </summary>
        Friend Sub ResetToolDockedSettings()
            Me.m_toolsHaveBeenBumped = False
            For t As Integer = 0 To Me.Tools.Count - 1
                Dim rowTool As ToolBase = Me.Tools(t)
                rowTool.BumpedFromToolbar = False
                rowTool.SpringWidth = 0
            Next t
        End Sub

        ''' <summary>
        ''' Returns False when the toolbar was never docked; otherwise moves it back to the saved
        ''' position, row and column.
        ''' </summary>
        Friend Function RestoreLastDockedPosition() As Boolean
            If Me.m_positionWhenLastDocked <> DockedPosition.Floating Then
                Me.Reposition(Me.m_positionWhenLastDocked, Me.dockedRowWhenLastDocked, Me.dockedColumnWhenLastDocked)
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Tries Top, Left, Right, then Bottom among the sides the settings allow, appends a new
        ''' row to the first valid dock area and places the toolbar at column 0 of it; returns False
        ''' when no side works.
        ''' </summary>
        Friend Function SetNewDockedPosition() As Boolean
            Dim dockArea As UltraToolbarsDockArea = Nothing

            If Me.SettingsResolved.AllowDockTopResolved Then
                dockArea = Me.ToolbarsManager.GetValidDockArea(DockedPosition.Top)
            End If

            If dockArea Is Nothing AndAlso Me.SettingsResolved.AllowDockLeftResolved Then
                dockArea = Me.ToolbarsManager.GetValidDockArea(DockedPosition.Left)
            End If

            If dockArea Is Nothing AndAlso Me.SettingsResolved.AllowDockRightResolved Then
                dockArea = Me.ToolbarsManager.GetValidDockArea(DockedPosition.Right)
            End If

            If dockArea Is Nothing AndAlso Me.SettingsResolved.AllowDockBottomResolved Then
                dockArea = Me.ToolbarsManager.GetValidDockArea(DockedPosition.Bottom)
            End If

            If dockArea Is Nothing Then
                Return False
            End If

            Dim targetDockRow As DockRow = New DockRow(dockArea)
            Dim dockRowIndex As Integer = dockArea.DockRows.Add(targetDockRow)

            Me.Reposition(dockArea.DockedPosition, dockRowIndex, 0)
            Return True
        End Function

        ''' <summary>
        ''' Floating toolbars are not recorded, so the saved place is always the last docked one.
        ''' </summary>
        Friend Sub SaveDockedPosition()
            If Me.m_dockedPosition <> DockedPosition.Floating Then
                Me.m_positionWhenLastDocked = Me.m_dockedPosition
                Me.dockedRowWhenLastDocked = Me.m_dockedRow
                Me.dockedColumnWhenLastDocked = Me.m_dockedColumn
            End If
        End Sub

        Friend Sub SetDockedPosition(ByVal newDockedPosition As DockedPosition)
            Me.SetDockedPosition(newDockedPosition, False)
        End Sub

        ''' <summary>
        ''' Undefined enum values are rejected even when the value is unchanged. When the dock area
        ''' itself is adding the toolbar only the field is set, which keeps the area from being
        ''' re-entered; otherwise the toolbar is removed, moved and added again.
        ''' </summary>
        Friend Sub SetDockedPosition(ByVal newDockedPosition As DockedPosition, ByVal calledFromDockAreaAddToolbar As Boolean)

            Dim dockPositionChanged As Boolean = (newDockedPosition <> Me.m_dockedPosition)

            If Not ([Enum].IsDefined(GetType(DockedPosition), newDockedPosition)) Then
                Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_56"))
            End If

            If calledFromDockAreaAddToolbar Then
                Me.m_dockedPosition = newDockedPosition
            Else
                If Not Me.ToolbarsManager Is Nothing Then
                    Me.ToolbarsManager.RemoveToolbarFromDockArea(Me)
                End If

                Me.m_dockedPosition = newDockedPosition

                If Not Me.ToolbarsManager Is Nothing Then
                    Me.ToolbarsManager.AddToolbarToDockArea(Me)
                End If
            End If

            If dockPositionChanged Then
                NotifyPropChange(PropertyIds.DockedPosition)
            End If
        End Sub

        ''' <summary>
        ''' Inherited toolbars are read-only in design mode; every checked setter calls this before
        ''' storing.
        ''' </summary>
        Friend Sub VerifyCanBeModified()
            If Me.m_inherited AndAlso Not Me.ToolbarsManager Is Nothing AndAlso Me.ToolbarsManager.IsDesignMode Then
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_113"))
            End If
        End Sub

#End Region 'Methods

#Region "Properties"

        ''' <summary>
        ''' Read by ActivateToolViaKey to open the next tool's popup automatically during keyboard
        ''' navigation.
        ''' </summary>
        Friend Property AutoDropDownMode() As Boolean
            Get
                Return Me.m_autoDropDownMode
            End Get
            Set(ByVal Value As Boolean)
                Me.m_autoDropDownMode = Value
            End Set
        End Property

        Friend ReadOnly Property BumpedToolsOnly() As Boolean
            Get
                Return Me.m_bumpedToolsOnly
            End Get
        End Property

        ''' <summary>
        ''' Decides whether the toolbar may be dragged. Floating toolbars, toolbars that do not fill
        ''' their row, toolbars allowed to float and toolbars sharing an area with other rows can be
        ''' dragged; otherwise only when another side allows docking. Example: alone in the top
        ''' area, filling its row, not floatable, only top docking allowed: False.
        ''' </summary>
        Friend ReadOnly Property CanBeDragged() As Boolean
            Get
                If Me.OwningTaskPaneToolbar IsNot Nothing Then
                    Return Me.OwningTaskPaneToolbar.CanBeDragged
                End If

                If Me.ToolbarsManager Is Nothing Then
                    Return False
                End If

                If Not Me.ToolbarsManager.Enabled Then
                    Return False
                End If

                If Me.DockedPosition = DockedPosition.Floating Then
                    Return True
                End If

                Dim settings As ToolbarSettingsResolved = Me.SettingsResolved

                If Not settings.FillEntireRowResolved Then
                    Return True
                End If

                If settings.AllowFloatingResolved Then
                    Return True
                End If

                Dim dockArea As UltraToolbarsDockArea = Me.DockArea
                If dockArea Is Nothing Then
                    Return False
                End If

                If dockArea.DockRows.Count > 1 Then
                    Return True
                End If

                ' The toolbar can be dragged only if it can be docked elsewhere.
                Select Case Me.DockedPosition
                    Case DockedPosition.Left
                        Return settings.AllowDockRightResolved OrElse settings.AllowDockTopResolved OrElse settings.AllowDockBottomResolved
                    Case DockedPosition.Right
                        Return settings.AllowDockLeftResolved OrElse settings.AllowDockTopResolved OrElse settings.AllowDockBottomResolved
                    Case DockedPosition.Bottom
                        Return settings.AllowDockRightResolved OrElse settings.AllowDockTopResolved OrElse settings.AllowDockLeftResolved
                    Case DockedPosition.Top
                        Return settings.AllowDockRightResolved OrElse settings.AllowDockLeftResolved OrElse settings.AllowDockBottomResolved
                    Case Else
                        Return False
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Only task pane toolbars that allow hiding get a close button among their extra tools.
        ''' </summary>
        Friend ReadOnly Property CloseToolbarTool() As ToolbarCloseButtonTool
            Get
                If Me.OwningTaskPaneToolbar Is Nothing OrElse Not Me.SettingsResolved.AllowHidingResolved Then
                    Return Nothing
                End If

                Return Me.OwningTaskPaneToolbar.CloseButtonTool
            End Get
        End Property

        ''' <summary>
        ''' Exists only on the main menu bar while the manager has a system menu; the tool is
        ''' created once and kept.
        ''' </summary>
        Friend ReadOnly Property CloseWindowTool() As SystemActionTool
            Get
                If Not Me.IsMainMenuBar Then
                    Return Nothing
                End If

                If Me.ToolbarsManager.SystemMenu Is Nothing Then
                    Return Nothing
                End If

                If Me.m_closeWindowTool Is Nothing Then
                    Me.m_closeWindowTool = New SystemActionTool("", Me, &HF060, False, Nothing)
                End If

                Return Me.m_closeWindowTool
            End Get
        End Property

        Friend ReadOnly Property DockArea() As UltraToolbarsDockArea
            Get
                Dim manager As UltraToolbarsManager = Me.ToolbarsManager
                If manager IsNot Nothing Then
                    Return manager.GetToolbarDockArea(Me)
                End If

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Builds a new array each read: previous, next, home, header label, navigation menu, close
        ''' button, then the new-tool placeholder; the count is computed first so the array holds
        ''' exactly the shown items.
        ''' </summary>
        Friend ReadOnly Property ExtraTools() As ToolBase()
            Get
                Dim count As Integer = 0

                If Me.CloseToolbarTool IsNot Nothing Then
                    count += 1
                End If

                If Me.Tools.NewToolPlaceHolder IsNot Nothing Then
                    count += 1
                End If

                If Me.OwningTaskPaneToolbar IsNot Nothing Then
                    If Me.OwningTaskPaneToolbar.ShowNavigationMenuInToolbar Then
                        count += 1
                    End If

                    If Me.OwningTaskPaneToolbar.ShowHeaderLabelInToolbar Then
                        count += 1
                    End If

                    If Me.OwningTaskPaneToolbar.ShowNextPreviousButtonInToolbar Then
                        count += 2
                    End If

                    If Me.OwningTaskPaneToolbar.ShowHomeButtonInToolbar Then
                        count += 1
                    End If
                End If

                Dim toolsArray As ToolBase() = New ToolBase(count - 1) {}
                Dim index As Integer = 0

                If Me.OwningTaskPaneToolbar IsNot Nothing Then
                    If Me.OwningTaskPaneToolbar.ShowNextPreviousButtonInToolbar Then
                        toolsArray(index) = Me.OwningTaskPaneToolbar.NavigatePreviousTool
                        index += 1
                        toolsArray(index) = Me.OwningTaskPaneToolbar.NavigateNextTool
                        index += 1
                    End If

                    If Me.OwningTaskPaneToolbar.ShowHomeButtonInToolbar Then
                        toolsArray(index) = Me.OwningTaskPaneToolbar.NavigateHomeTool
                        index += 1
                    End If

                    If Me.OwningTaskPaneToolbar.ShowHeaderLabelInToolbar Then
                        toolsArray(index) = Me.OwningTaskPaneToolbar.NavigationLabelTool
                        index += 1
                    End If

                    If Me.OwningTaskPaneToolbar.ShowNavigationMenuInToolbar Then
                        toolsArray(index) = Me.TaskPaneToolbarMenu
                        index += 1
                    End If
                End If

                If Me.CloseToolbarTool IsNot Nothing Then
                    toolsArray(index) = Me.CloseToolbarTool
                    index += 1
                End If

                If Me.Tools.NewToolPlaceHolder IsNot Nothing Then
                    toolsArray(index) = Me.Tools.NewToolPlaceHolder
                    index += 1
                End If

                Return toolsArray
            End Get
        End Property

        ''' <summary>
        ''' Zero when toolbars are locked, the toolbar floats, or the grab handle style is None;
        ''' otherwise 3 + 3 = 6. Needs a manager.
        ''' </summary>
        Friend ReadOnly Property GrabHandleWidth() As Integer
            Get
                If Me.ToolbarsManager.LockToolbars OrElse Me.m_dockedPosition = DockedPosition.Floating OrElse Me.SettingsResolved.GrabHandleStyleResolved = GrabHandleStyle.None Then
                    Return 0
                End If

                Return GRABHANDLE_PADDING + GRABHANDLE_EXTENT
            End Get
        End Property

        Friend ReadOnly Property HasCapture() As Boolean
            Get
                Return Object.Equals(Me.ToolbarsManager.ToolbarWithCapture, Me)
            End Get
        End Property

        Friend Property Inherited() As Boolean
            Get
                Return Me.m_inherited
            End Get
            Set(ByVal Value As Boolean)
                Me.m_inherited = Value
            End Set
        End Property

        Friend Property InitialDockPending() As Boolean
            Get
                Return Me.m_initialDockPending
            End Get
            Set(ByVal Value As Boolean)
                Me.m_initialDockPending = Value
            End Set
        End Property

        ''' <summary>
        ''' True when the quick customize menu, the system menu or any tool's popup is open.
        ''' </summary>
        Friend ReadOnly Property IsAnyToolOpen() As Boolean
            Get

                If Not Me.m_quickCustomizeTool Is Nothing AndAlso Me.m_quickCustomizeTool.IsOpen Then
                    Return True
                End If

                If Me.ShowSystemMenu AndAlso Not Me.ToolbarsManager.SystemMenu Is Nothing AndAlso Me.ToolbarsManager.SystemMenu.IsOpen Then
                    Return True
                End If

                For Each tool As ToolBase In Me.Tools
                    If Not tool.PopupTool Is Nothing AndAlso tool.PopupTool.IsOpen Then
                        Return True
                    End If
                Next tool

                Return False
            End Get
        End Property

        ' Also returns True when the tearaway tool owner is hidden.
        Protected Friend Overridable Property IsHiddenByMdiMerge() As Boolean
            Get
                ' Each check below can make the getter True on its own, so setting the stored flag
                ' to False does not guarantee a False result; toolbars of a manager that has an
                ' MDI parent manager always report True.
                If Me.m_isMdiMergeToolbar AndAlso Me.m_underlyingToolbar Is Nothing Then
                    Return True
                End If

                If Me.m_isHiddenByMdiMerge Then
                    Return True
                End If

                If Not Me.m_tearawayToolOwner Is Nothing AndAlso Me.m_tearawayToolOwner.IsHiddenByMdiMerge Then
                    Return True
                End If

                If Not Me.ToolbarsManager Is Nothing AndAlso Not Me.ToolbarsManager.MdiParentManager Is Nothing Then
                    Return True
                End If

                Return False
            End Get
            Set(ByVal Value As Boolean)
                ' Sets only the stored flag; the other conditions in the getter still apply.
                Me.m_isHiddenByMdiMerge = Value
            End Set
        End Property

        Friend Property IsMdiMergeToolbar() As Boolean
            Get
                Return Me.m_isMdiMergeToolbar
            End Get
            Set(ByVal Value As Boolean)
                Me.m_isMdiMergeToolbar = Value
            End Set
        End Property

        Friend Property IsMenuAnimationActive() As Boolean
            Get
                Return Me.menuAnimationActive
            End Get
            Set(ByVal Value As Boolean)
                Me.menuAnimationActive = Value
            End Set
        End Property

        ''' <summary>
        ''' Toolbars docked on the left or right lay their tools out vertically, which changes how
        ''' arrow keys move focus.
        ''' </summary>
        Friend ReadOnly Property IsVertical() As Boolean
            Get
                Return Me.DockedPosition = DockedPosition.Left OrElse Me.DockedPosition = DockedPosition.Right
            End Get
        End Property

        Friend ReadOnly Property MainRootToolbar() As UltraToolbar
            Get
                Return Me.m_mainRootToolbar
            End Get
        End Property

        ''' <summary>
        ''' Shown only on the main menu bar while the active MDI child has a minimize or maximize
        ''' box; created once and kept.
        ''' </summary>
        Friend ReadOnly Property MinimizeWindowTool() As SystemActionTool
            Get
                If Me.ToolbarsManager Is Nothing Then
                    Return Nothing
                End If

                If Not Me.IsMainMenuBar Then
                    Return Nothing
                End If

                If Me.ToolbarsManager.SystemMenu Is Nothing Then
                    Return Nothing
                End If

                If Me.ToolbarsManager.ActiveMdiChildForm Is Nothing OrElse (Not Me.ToolbarsManager.ActiveMdiChildForm.MinimizeBox AndAlso Not Me.ToolbarsManager.ActiveMdiChildForm.MaximizeBox) Then
                    Return Nothing
                End If

                If Me.m_minimizeWindowTool Is Nothing Then
                    Me.m_minimizeWindowTool = New SystemActionTool("", Me, &HF020, False, Nothing)
                End If

                Return Me.m_minimizeWindowTool
            End Get
        End Property

        ''' <summary>
        ''' Starts from the width of the visible tool with the highest priority, earlier tools
        ''' winning ties, raised to the widest extra tool, or the default minimum when nothing is
        ''' visible. Example: priority 0 width 100 and priority 5 width 40 give 40. Quick customize,
        ''' grab handle, padding and style widths are added, but no borders.
        ''' </summary>
        Friend Overridable ReadOnly Property MinimumWidth() As Integer
            Get
                Dim settings As ToolbarSettingsResolved = Me.SettingsResolved

                Dim toolWidth As Integer = 0
                Dim maxPriority, r As Integer

                ' Use the width of the visible tool with the highest priority.
                If Not Me.m_tools Is Nothing AndAlso Me.m_tools.Count > 0 Then
                    For r = 0 To Me.m_tools.Count - 1
                        Dim rowTool As ToolBase = Me.m_tools(r)
                        If rowTool.VisibleResolved AndAlso _
                            (0 = toolWidth OrElse maxPriority < rowTool.SharedProps.Priority) Then
                            maxPriority = rowTool.SharedProps.Priority
                            toolWidth = rowTool.WidthResolved
                        End If
                    Next r
                End If

                Dim extraTools As ToolBase() = Me.ExtraTools
                For g As Integer = 0 To extraTools.Length - 1
                    toolWidth = Math.Max(toolWidth, extraTools(g).WidthResolved)
                Next g

                If (0 = toolWidth) Then
                    toolWidth += ToolBase.DEFAULT_MIN_TOOL_WIDTH
                End If

                toolWidth += Me.QuickCustomizeToolWidth + Me.GrabHandleWidth + settings.PaddingLeftResolved + settings.PaddingRightResolved

                If Me.ToolbarsManager.Style = ToolbarStyle.Office2000 Then
                    toolWidth += 2
                End If

                Return toolWidth
            End Get
        End Property

        Friend ReadOnly Property PositionWhenLastDocked() As DockedPosition
            Get
                Return Me.m_positionWhenLastDocked
            End Get
        End Property

        Friend ReadOnly Property OwningTaskPaneToolbar() As UltraTaskPaneToolbar
            Get
                Return Me.taskPaneToolbar
            End Get
        End Property

        ''' <summary>
        ''' Created on first read even when the button is not shown.
        ''' </summary>
        Friend ReadOnly Property QuickCustomizeTool() As QuickCustomizeTool
            Get
                If Me.m_quickCustomizeTool Is Nothing Then
                    Me.m_quickCustomizeTool = New QuickCustomizeTool(Me)
                End If

                Return Me.m_quickCustomizeTool
            End Get
        End Property

        ''' <summary>
        ''' Zero when the button is hidden or the toolbar floats, which removes it from all width
        ''' sums.
        ''' </summary>
        Friend ReadOnly Property QuickCustomizeToolWidth() As Integer
            Get
                If Not Me.ShowQuickCustomizeTool OrElse Me.DockedPosition = DockedPosition.Floating Then
                    Return 0
                End If

                Return Me.QuickCustomizeTool.CalculateLogicalSizeOfToolInstance().Width
            End Get
        End Property

        ''' <summary>
        ''' Matches the 22-pixel minimum ToolGroup gives the quick customize button.
        ''' </summary>
        Friend ReadOnly Property QuickCustomizeToolMinHeight() As Integer
            Get
                If Not Me.ShowQuickCustomizeTool OrElse Me.DockedPosition = DockedPosition.Floating Then
                    Return 0
                End If

                ' Min height for the quick customize tool.
                Return 22
            End Get
        End Property

        ''' <summary>
        ''' Same conditions as MinimizeWindowTool; created once and kept.
        ''' </summary>
        Friend ReadOnly Property RestoreWindowTool() As SystemActionTool
            Get
                If Me.ToolbarsManager Is Nothing Then
                    Return Nothing
                End If

                If Not Me.IsMainMenuBar Then
                    Return Nothing
                End If

                If Me.ToolbarsManager.SystemMenu Is Nothing Then
                    Return Nothing
                End If

                If Me.ToolbarsManager.ActiveMdiChildForm Is Nothing OrElse (Not Me.ToolbarsManager.ActiveMdiChildForm.MinimizeBox AndAlso Not Me.ToolbarsManager.ActiveMdiChildForm.MaximizeBox) Then
                    Return Nothing
                End If

                If Me.m_restoreWindowTool Is Nothing Then
                    Me.m_restoreWindowTool = New SystemActionTool("", Me, &HF120, False, Nothing)
                End If

                Return Me.m_restoreWindowTool
            End Get
        End Property

        Friend ReadOnly Property RootToolbars() As UltraToolbar()
            Get
                Return Me.m_rootToolbars
            End Get
        End Property

        ' Determines whether the caption should be shown in the floating toolbar window.
        Friend Overridable ReadOnly Property ShowFloatingWindowCaption() As Boolean
            Get
                ' Base toolbars always show the caption; subclasses may override.
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Applied in order: hidden while another designer uses customize mode, in task pane
        ''' toolbars, in torn-away toolbars that hold only a popup control container or are their
        ''' owner's popup toolbar, and in bumped-tools popups.
        ''' </summary>
        Friend ReadOnly Property ShowQuickCustomizeTool() As Boolean
            Get
                ' If the presentation layer is being used by another designer, then don't
                ' display the quick customize tool.
                If (Not Me.ToolbarsManager Is Nothing) AndAlso Me.ToolbarsManager.Customizing AndAlso (Me.ToolbarsManager.MSColors Is Nothing) Then
                    Return False
                End If

                ' The quick customize tool is not displayed in task pane toolbars.
                If Me.OwningTaskPaneToolbar IsNot Nothing Then
                    Return False
                End If

                If TypeOf Me Is UltraTaskPaneToolbar Then
                    Return False
                End If

                If Me.m_tearawayToolOwner IsNot Nothing Then
                    If Me.Tools.Count = 1 AndAlso Me.Tools(0).UnderlyingTool IsNot Nothing AndAlso TypeOf Me.Tools(0).UnderlyingTool Is PopupControlContainerToolBase Then
                        Return False
                    End If

                    Dim popupTool As PopupToolBase = TryCast(Me.m_tearawayToolOwner, PopupToolBase)
                    If popupTool IsNot Nothing AndAlso popupTool.PopupToolbar Is Me Then
                        Return False
                    End If
                End If

                ' If this Toolbar is not a main root toolbar then we should not show the 
                ' quick customize button.
                If Not (Me.m_rootToolbars Is Nothing) Then Return (False)

                ' When customizing is not allowed or the manager hides the button, it still
                ' appears on a docked toolbar whose tools have been bumped, which keeps those
                ' tools reachable.
                If Not Me.SettingsResolved.AllowCustomizeResolved OrElse Not Me.ToolbarsManager.ShowQuickCustomizeButton Then
                    If Me.DockedPosition = DockedPosition.Floating OrElse Not Me.m_toolsHaveBeenBumped Then
                        Return False
                    End If
                End If

                If Not Me.IsMainMenuBar Then
                    Return True
                End If

                ' The main menu bar shows the button only while floating in the XP, 2003 or VS2005
                ' styles.
                Return Me.ToolbarsManager.IsXpOr2003OrVS2005Style AndAlso Me.DockedPosition = DockedPosition.Floating
            End Get
        End Property

        ''' <summary>
        ''' Shown only for the main menu bar outside customize mode while an MDI child is active and
        ''' the manager has a system menu.
        ''' </summary>
        Friend ReadOnly Property ShowSystemMenu() As Boolean
            Get
                If Me.ToolbarsManager Is Nothing OrElse Me.ToolbarsManager.Customizing OrElse Not Me.IsMainMenuBar OrElse Me.ToolbarsManager.ActiveMdiChildForm Is Nothing Then
                    Return False
                End If

                Return Not Me.ToolbarsManager.SystemMenu Is Nothing
            End Get
        End Property

        Friend ReadOnly Property SystemMenuToolSize() As Size
            Get
                If Not Me.ShowSystemMenu Then
                    Return Size.Empty
                End If

                Return Me.ToolbarsManager.SystemMenu.CalculateLogicalSizeOfToolInstance()
            End Get
        End Property

        Friend Property TargetPositionInDockedRow() As Integer
            Get
                Return Me.m_targetPositionInDockedRow
            End Get
            Set(ByVal Value As Integer)
                Me.m_targetPositionInDockedRow = Value
            End Set
        End Property

        Friend ReadOnly Property TaskPaneToolbarMenu() As ToolBase
            Get
                If Me.taskPaneToolbar Is Nothing Then
                    Return Nothing
                End If
                Return Me.taskPaneToolbar.NavigationMenuTool
            End Get
        End Property

        ''' <summary>
        ''' Tallest visible tool or extra tool, never below the quick customize minimum; an empty
        ''' toolbar uses the default tool height. Example: tools 18 and 24 with the button shown
        ''' give 24; tools of 18 only give 22.
        ''' </summary>
        Friend ReadOnly Property MaxToolHeight() As Integer
            Get
                Dim maxHeight As Integer = 0
                For Each tool As ToolBase In Me.Tools
                    If tool.VisibleResolved Then
                        maxHeight = Math.Max(maxHeight, tool.Height)
                    End If
                Next tool

                Dim extraTools As ToolBase() = Me.ExtraTools
                For d As Integer = 0 To extraTools.Length - 1
                    maxHeight = Math.Max(maxHeight, extraTools(d).Height)
                Next d

                If maxHeight = 0 Then
                    Return Math.Max(QuickCustomizeToolMinHeight, ToolBase.DEFAULT_TOOL_HEIGHT)
                End If

                Return Math.Max(QuickCustomizeToolMinHeight, maxHeight)
            End Get
        End Property

        Friend ReadOnly Property ToolsHaveBeenBumped() As Boolean
            Get
                Return Me.m_toolsHaveBeenBumped
            End Get
        End Property

        Friend ReadOnly Property ToolbarType() As ToolbarType
            Get
                Return Me.m_toolbarType
            End Get
        End Property

        Friend Overridable ReadOnly Property UIElementType() As Type
            Get
                Return GetType(ToolbarUIElement)
            End Get
        End Property

#End Region 'Properties

#End Region 'Internal Methods & Properties

#Region "IToolsCollectionOwner implementation"

        ''' <summary>
        ''' Duplicate keys are allowed so the same tool can appear more than once on a toolbar.
        ''' </summary>
        Private Function IToolsCollectionOwner_AllowDuplicateKeysInCollection(ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.AllowDuplicateKeysInCollection
            Return True
        End Function

        Private Function IToolsCollectionOwner_AllowEmptyKeysInCollection(ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.AllowEmptyKeysInCollection
            Return False
        End Function

        ''' <summary>
        ''' Tools are cloned on add, so each toolbar holds its own instances that share properties
        ''' through SharedProps.
        ''' </summary>
        Private Function IToolsCollectionOwner_CloneToolsWhenAddedToCollection(ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.CloneToolsWhenAddedToCollection
            Return True
        End Function

        ''' <summary>
        ''' Torn-away and bumped-tools toolbars present tools owned elsewhere, so their collections
        ''' are read-only.
        ''' </summary>
        Private Function IToolsCollectionOwner_CollectionIsReadOnly(ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.CollectionIsReadOnly
            Return (Not Me.m_tearawayToolOwner Is Nothing OrElse Not Me.m_rootToolbars Is Nothing)
        End Function

        Private ReadOnly Property IToolsCollectionOwner_ToolbarsManager() As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager Implements IToolsCollectionOwner.ToolbarsManager
            Get
                Return Me.ToolbarsManager
            End Get
        End Property

        Private ReadOnly Property IToolsCollectionOwner_Object() As Object Implements IToolsCollectionOwner.Object
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' A newly added control container tool with no tool holding its control takes the control
        ''' here, hosted in this toolbar's dock area; a floating toolbar without a dock area skips
        ''' this.
        ''' </summary>
        Private Sub IToolsCollectionOwner_OnToolAddedToCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase) Implements IToolsCollectionOwner.OnToolAddedToCollection
            If Not Me.ToolbarsManager Is Nothing Then
                Dim ccTool As ControlContainerTool = TryCast(tool.UnderlyingTool, ControlContainerTool)
                If Not ccTool Is Nothing AndAlso ccTool.ToolWithContainedControl Is Nothing Then
                    Dim toolbarDock As UltraToolbarsDockArea = Me.ToolbarsManager.GetToolbarDockArea(Me)
                    If Not toolbarDock Is Nothing Then
                        tool.SetToolWithContainedControl(True, toolbarDock)
                    End If
                End If
            End If

            Me.OnToolAddedToCollection(tool, toolsCollection)
        End Sub

        ''' <summary>
        ''' Releases the contained control when the tool being removed is the one holding it.
        ''' </summary>
        Private Sub IToolsCollectionOwner_OnBeforeToolRemovedFromCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase) Implements IToolsCollectionOwner.OnBeforeToolRemovedFromCollection
            Dim ccTool As ControlContainerTool = TryCast(tool.UnderlyingTool, ControlContainerTool)
            If Not ccTool Is Nothing AndAlso ccTool.ToolWithContainedControl Is tool Then
                tool.SetToolWithContainedControl(False, Nothing)
            End If

            Me.OnBeforeToolRemovedFromCollection(tool, toolsCollection)
        End Sub

        Private Sub IToolsCollectionOwner_OnToolRemovedFromCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase) Implements IToolsCollectionOwner.OnToolRemovedFromCollection
        End Sub

        Private Function IToolsCollectionOwner_CanAddType(ByVal type As System.Type, ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.CanAddType
            ' IsSubclassOf is False for ToolBase itself, so only derived tool types can be added.
            Return type.IsSubclassOf(GetType(ToolBase))
        End Function

#End Region 'IToolsCollectionOwner implementation

    End Class

End Namespace
