' A serializable holder for explorer bar design-time state. When it is serialized, GetObjectData
' hands the SerializationInfo to the associated explorer bar's SerializationHelper, so the bar
' writes its own data. The Friend fields mirror the bar's settings: appearances, groups, layout,
' navigation-pane options and focus and scrolling behavior. They are available to other code in
' the assembly.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinScrollBar

Namespace Infragistics.Win.UltraWinExplorerBar

    ''' <summary>
    ''' Class used by designers for serializing ultraExplorerBar state.
    ''' </summary>
    <Serializable()>
    <EditorBrowsable(EditorBrowsableState.Advanced)>
    Public NotInheritable Class UltraExplorerBarStreamer
        Implements ISerializable

#Region "Private Member Vars"

        ' The UltraExplorerBar which this streamer instance
        ' is associated with.
        '
        Private explorerBar As UltraExplorerBar

        ''' <summary>
        ''' Copies of the bar's settings, one field per property, including its appearance holders,
        ''' its groups collection and its group and item settings objects.
        ''' </summary>
        Friend animationEnabled As Boolean
        Friend animationSpeed As AnimationSpeed
        Friend appearanceHolder As AppearanceHolder
        Friend appearances As AppearancesCollection
        Friend borderStyle As UIElementBorderStyle
        Friend columnCount As Integer
        Friend columnSpacing As Integer
        Friend groups As UltraExplorerBarGroupsCollection
        Friend groupSettings As UltraExplorerBarGroupSettings
        Friend groupSpacing As Integer
        Friend imageSizeLarge As System.Drawing.Size
        Friend imageSizeSmall As System.Drawing.Size
        Friend imageTransparentColor As System.Drawing.Color
        Friend itemSettings As UltraExplorerBarItemSettings
        Friend margins As Margins
        Friend scrollbars As ScrollbarStyle
        Friend showDefaultContextMenu As Boolean
        Friend stateButtonCheckStyle As StateButtonCheckStyle
        Friend style As UltraExplorerBarStyle
        Friend useLargeGroupHeaderImages As DefaultableBoolean
        Friend viewStyle As UltraExplorerBarViewStyle

        ''' <summary>
        ''' Settings that apply to the navigation-pane style: splitter and overflow-area
        ''' appearances, the header count limit and the minimum current-group height.
        ''' </summary>
        Friend navigationSplitterAppearanceHolder As AppearanceHolder
        Friend navigationOverflowButtonAreaAppearanceHolder As AppearanceHolder
        Friend maxNavigationGroupHeaders As Integer
        Friend navigationCurrentGroupAreaMinHeight As Integer
        Friend navigationCurrentGroupAreaHeaderVisible As Boolean

        Friend acceptsFocus As DefaultableBoolean
        Friend navigationAllowGroupReorder As Boolean
        Friend scrollBarLook As Infragistics.Win.UltraWinScrollBar.ScrollBarLook
        Friend useLargeNavigationOverflowButtonImages As Boolean

#End Region

#Region "GetObjectData"

        ''' <summary>
        ''' Writes nothing when no explorer bar is associated. Otherwise the bar fills info itself,
        ''' so which values are stored is decided by SerializationHelper, not by this class.
        ''' </summary>
        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            If Me.explorerBar IsNot Nothing Then
                Me.explorerBar.SerializationHelper(info, context)
            End If
        End Sub

#End Region

    End Class
End Namespace
