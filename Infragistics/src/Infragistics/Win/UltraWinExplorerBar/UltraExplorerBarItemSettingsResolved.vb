Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinExplorerBar
''' <summary>
''' Every property resolves one setting through the item, then its group's ItemSettings, then the
''' ExplorerBar's ItemSettings, then a built-in default. Nothing is cached, so each read reflects
''' the current settings. Without an ExplorerBar, only the item's own setting is read.
''' </summary>
Public Class UltraExplorerBarItemSettingsResolved

    '===============================================================================
    ' Variables
    '===============================================================================

    Private item As UltraExplorerBarItem = Nothing

    '===============================================================================
    ' Constructors
    '===============================================================================

    Public Sub New(ByVal item As UltraExplorerBarItem)
        ' Every property dereferences this item, so it must not be Nothing.
        Me.item = item
    End Sub

    '===============================================================================
    ' Methods
    '===============================================================================

#Region "AllowDragCopy"
    ''' <summary>
    ''' Determines whether or not an item can be dragged and then copied within and across groups.
    ''' </summary>
    Public ReadOnly Property AllowDragCopy() As ItemDragStyle
        Get
            ' During design time, treat "drag and copy" as enabled.
            If Not Me.item.ExplorerBar Is Nothing AndAlso Me.item.ExplorerBar.IsDesignMode Then
                ' Design mode overrides every setting, including an explicit None.
                Return ItemDragStyle.WithinAndAcrossGroups
            End If

            ' Resolve ItemSettings.AllowDragCopy
            Dim dragCopyStyle As ItemDragStyle = _
                Me.item.Settings.AllowDragCopy
            ' Without an ExplorerBar, the label and separator rule is not applied, so Default
            ' gives WithinAndAcrossGroups.
            If Me.item.ExplorerBar Is Nothing Then
                If dragCopyStyle <> ItemDragStyle.Default Then Return dragCopyStyle
                Return ItemDragStyle.WithinAndAcrossGroups
            Else
                If dragCopyStyle <> ItemDragStyle.Default Then Return dragCopyStyle
                dragCopyStyle = Me.item.Group.ItemSettings.AllowDragCopy
                If (dragCopyStyle <> ItemDragStyle.Default) Then Return dragCopyStyle
                dragCopyStyle = Me.item.ExplorerBar.ItemSettings.AllowDragCopy
                If (dragCopyStyle <> ItemDragStyle.Default) Then Return dragCopyStyle
                ' Labels and separators cannot be dragged by default. An explicit value at any
                ' level still wins for them.
                If (Me.Style = ItemStyle.Label) OrElse (Me.Style = ItemStyle.Separator) Then Return ItemDragStyle.None
                Return ItemDragStyle.WithinAndAcrossGroups
            End If

        End Get
    End Property
#End Region 'AllowDragCopy

#Region "AllowDragMove"
    ''' <summary>
    ''' Determines whether the item can be dragged and then moved within and across groups.
    ''' </summary>
    Public ReadOnly Property AllowDragMove() As ItemDragStyle
        Get
            ' During design time, treat "drag and move" as enabled.
            If Not Me.item.ExplorerBar Is Nothing AndAlso Me.item.ExplorerBar.IsDesignMode Then
                Return ItemDragStyle.WithinAndAcrossGroups
            End If

            ' Resolve ItemSettings.AllowDragMove
            Dim dragMoveStyle As ItemDragStyle = _
                Me.item.Settings.AllowDragMove
            If Me.item.ExplorerBar Is Nothing Then
                If dragMoveStyle <> ItemDragStyle.Default Then Return dragMoveStyle
                Return ItemDragStyle.WithinAndAcrossGroups
            Else
                If dragMoveStyle <> ItemDragStyle.Default Then Return dragMoveStyle
                dragMoveStyle = Me.item.Group.ItemSettings.AllowDragMove
                If (dragMoveStyle <> ItemDragStyle.Default) Then Return dragMoveStyle
                dragMoveStyle = Me.item.ExplorerBar.ItemSettings.AllowDragMove
                If (dragMoveStyle <> ItemDragStyle.Default) Then Return dragMoveStyle
                ' Same default as drag-copy: labels and separators only move when some level
                ' allows it.
                If (Me.Style = ItemStyle.Label) OrElse (Me.Style = ItemStyle.Separator) Then Return ItemDragStyle.None
                Return ItemDragStyle.WithinAndAcrossGroups
            End If

        End Get
    End Property
#End Region 'AllowDragMove

#Region "Enabled"
    Public ReadOnly Property Enabled() As Boolean
        Get
            ' Searches through the cascading list for the following property:
            '
            ' 1.  Item
            ' 2.  Group.ItemSettings
            ' 3.  ExplorerBar.ItemSettings
            '
            ' Default:  True
            '
            Dim enabledSetting As DefaultableBoolean = Me.item.Settings.Enabled
            ' Without an ExplorerBar, only an explicit False disables the item; Default counts as
            ' True.
            If Me.item.ExplorerBar Is Nothing Then
                If enabledSetting <> DefaultableBoolean.[False] Then Return True
                Return False
            Else

                ' During design time, treat "enabled" as enabled so the user can select the item.
                If Me.item.ExplorerBar.IsDesignMode Then Return True

                ' If the parent group is disabled, the item is disabled as well
                If Not Me.item.Group Is Nothing _
                        AndAlso Not Me.item.Group.EnabledResolved Then Return False

                ' Item must be enabled
                Select Case enabledSetting
                        Case DefaultableBoolean.[True] : Return True
                        ' Default falls to the group, then the bar, then True.
                        Case DefaultableBoolean.[Default] : Return UltraExplorerBarUtility.ResolveDefaultableBoolean( _
                                Me.item.Group.ItemSettings.Enabled _
                                , Me.item.ExplorerBar.ItemSettings.Enabled _
                                , True _
                                )
                        Case Else : Return False
                End Select
            End If
        End Get
    End Property
#End Region 'Enabled

#Region "Height"
    Public ReadOnly Property Height() As Integer
        Get
            ' In images-only display, buttons, state buttons and vertical separators always take
            ' the metrics height. Explicit Height settings at every level are ignored for them.
            If Me.item.IsDisplayingImagesOnly Then
                If Me.item.SettingsResolved.Style = ItemStyle.Button OrElse Me.item.SettingsResolved.Style = ItemStyle.StateButton OrElse (Me.item.SettingsResolved.Style = ItemStyle.Separator AndAlso Me.item.SettingsResolved.SeparatorStyle = Infragistics.Win.UltraWinExplorerBar.SeparatorStyle.Vertical) Then
                    Return Me.item.ExplorerBar.Metrics.Item.GetHeight(Me.item)
                End If
            End If

            ' Without an ExplorerBar the height is 0.
            If Me.item.ExplorerBar Is Nothing Then Return 0

            Dim settingsHeight As Integer = Me.item.Settings.Height
            Dim groupItemSettingsHeight As Integer = Me.item.Group.ItemSettings.Height
            Dim exbarItemSettingsHeight As Integer = Me.item.ExplorerBar.ItemSettings.Height

            ' Resolve Height
            ' 1.  Item.Height (current setting)
            '
            Dim resolvedHeight As Integer = -1
            ' Zero means unset here, and -1 marks that no level has a value yet. A stored -1
            ' equals that marker, so it is also treated as unset and falls through.
            If settingsHeight <> 0 Then
                resolvedHeight = settingsHeight
            End If
            ' 2.  Group.ItemSettings.Height
            If resolvedHeight = -1 AndAlso groupItemSettingsHeight <> 0 Then
                resolvedHeight = groupItemSettingsHeight
            End If
            ' 3.  ExplorerBar.ItemSettings.Height
            If resolvedHeight = -1 AndAlso exbarItemSettingsHeight <> 0 Then
                resolvedHeight = exbarItemSettingsHeight
            End If

            If resolvedHeight = -1 Then
                ' 4.  Return default height 
                Return Me.item.ExplorerBar.Metrics.Item.GetHeight(Me.item)

            Else
                ' If the item is multiline and the text wraps, then grow the height to default
                ' otherwise, let's just display it.
                Dim defaultHeight As Integer = Me.item.ExplorerBar.Metrics.Item.GetHeight(Me.item)
                ' Explicit heights only grow, never shrink, and only for wrapping multiline text.
                ' For example, height 16 with a default of 22, MaxLines 2 and wrapping text gives
                ' 22. Height 30 stays 30.
                If Me.MaxLines > 1 AndAlso Me.item.TextRequiresMultipleLines Then
                    If (resolvedHeight < defaultHeight) Then
                        Return defaultHeight
                    End If
                End If
                Return resolvedHeight
            End If

        End Get
    End Property
#End Region 'Height

#Region "HotTrackBorderStyle"
    ''' <summary>
    ''' Gets the border style used to display the item when it is hot tracked.
    ''' </summary>
    Public ReadOnly Property HotTrackBorderStyle() As Infragistics.Win.UIElementBorderStyle
        Get
            ' Passing False makes a disabled item report None.
            Return Me.GetHotTrackBorderStyle(False)
        End Get
    End Property
#End Region ' HotTrackBorderStyle

#Region "HotTrackStyle"
    ''' <summary>
    ''' Determines the way the item is highlighted when the mouse is hovering over it.
    ''' </summary>
    Public ReadOnly Property HotTrackStyle() As ItemHotTrackStyle
        Get
            Dim hotTrack As ItemHotTrackStyle = Me.item.Settings.HotTrackStyle
            If Me.item.ExplorerBar Is Nothing Then
                If hotTrack <> ItemHotTrackStyle.Default Then Return hotTrack
                ' Without an ExplorerBar, Default gives NoHighlight rather than the utility
                ' default.
                Return ItemHotTrackStyle.NoHighlight
            Else
                If hotTrack <> ItemHotTrackStyle.Default Then Return hotTrack
                hotTrack = Me.item.Group.ItemSettings.HotTrackStyle
                If hotTrack <> ItemHotTrackStyle.Default Then Return hotTrack
                hotTrack = Me.item.ExplorerBar.ItemSettings.HotTrackStyle
                If hotTrack <> ItemHotTrackStyle.Default Then Return hotTrack
                Return UltraExplorerBarUtility.GetDefaultItemHotTrackStyle(Me.item)
            End If
        End Get
    End Property
#End Region ' HotTrackStyle

#Region "Indent"
    Public ReadOnly Property Indent() As Integer
        Get
            ' Resolve ItemSettings.Indent
            Dim indentValue As Integer = Me.item.Settings.Indent
            If Me.item.ExplorerBar Is Nothing Then
                ' Without an ExplorerBar the indent is always 0, even when the item sets one.
                Return 0
            Else
                ' For Indent, -1 means unset, so 0 is a valid explicit indent.
                If indentValue <> -1 Then Return indentValue
                indentValue = Me.item.Group.ItemSettings.Indent
                If (indentValue <> -1) Then Return indentValue
                indentValue = Me.item.ExplorerBar.ItemSettings.Indent
                If (indentValue <> -1) Then Return indentValue
                ' If the indent is inherited, resolve based on view style and style
                Return Me.item.ExplorerBar.Metrics.Item.GetDefaultIndentation(Me.item)
            End If
        End Get
    End Property
#End Region 'Indent

#Region "Style"
    Public ReadOnly Property Style() As ItemStyle
        Get
            ' Resolve ItemSettings.Style
            Dim styleValue As ItemStyle = Me.item.Settings.Style
            If Me.item.ExplorerBar Is Nothing Then
                If styleValue <> ItemStyle.Default Then Return styleValue
                Return UltraExplorerBarUtility.GetDefaultItemStyle(Me.item)
            Else
                If styleValue <> ItemStyle.Default Then Return styleValue
                styleValue = Me.item.Group.ItemSettings.Style
                If styleValue <> ItemStyle.Default Then Return styleValue
                styleValue = Me.item.ExplorerBar.ItemSettings.Style
                If styleValue <> ItemStyle.Default Then Return styleValue
                Return UltraExplorerBarUtility.GetDefaultItemStyle(Me.item)
            End If
        End Get
    End Property
#End Region 'Style

#Region "UseDefaultImage"
    Public ReadOnly Property UseDefaultImage() As Boolean
        Get
            ' Search for UseDefaultImage according to the following
            ' cascading list:
            '
            ' 1.  Item
            ' 2.  Group.ItemSettings
            ' 3.  ExplorerBar.ItemSettings
            '
            ' Default:  True, except for labels in the Outlook navigation pane style
            '
            If Me.item.ExplorerBar Is Nothing Then
                ' Without an ExplorerBar, only an explicit False turns this off.
                If Me.item.Settings.UseDefaultImage <> DefaultableBoolean.[False] Then Return True
                Return False
            End If
            Select Case Me.item.Settings.UseDefaultImage
                Case DefaultableBoolean.True : Return True
                ' The final default is True, except for labels in the Outlook navigation pane
                ' style.
                Case DefaultableBoolean.[Default] : Return UltraExplorerBarUtility.ResolveDefaultableBoolean( _
                     Me.item.Group.ItemSettings.UseDefaultImage _
                    , Me.item.ExplorerBar.ItemSettings.UseDefaultImage _
                    , Not (Me.item.ExplorerBar.IsOutlookNavigationPaneStyle AndAlso Me.item.IsLabel) _
                )
                Case Else : Return False
            End Select
        End Get
    End Property
#End Region 'UseDefaultImage

#Region "SeparatorStyle"
    ''' <summary>
    ''' Gets the effective appearance used to paint separator items.
    ''' </summary>
    Public ReadOnly Property SeparatorStyle() As Infragistics.Win.UltraWinExplorerBar.SeparatorStyle
        Get
            Dim sepStyle As Infragistics.Win.UltraWinExplorerBar.SeparatorStyle = Me.item.Settings.SeparatorStyle
            If Me.item.ExplorerBar Is Nothing Then
                If sepStyle = Infragistics.Win.UltraWinExplorerBar.SeparatorStyle.Default Then
                    Return Infragistics.Win.UltraWinExplorerBar.SeparatorStyle.Horizontal
                Else
                    Return sepStyle
                End If
            Else
                If sepStyle <> Infragistics.Win.UltraWinExplorerBar.SeparatorStyle.Default Then Return sepStyle
                sepStyle = Me.item.Group.ItemSettings.SeparatorStyle
                If sepStyle <> Infragistics.Win.UltraWinExplorerBar.SeparatorStyle.Default Then Return sepStyle
                sepStyle = Me.item.ExplorerBar.ItemSettings.SeparatorStyle
                If sepStyle <> Infragistics.Win.UltraWinExplorerBar.SeparatorStyle.Default Then Return sepStyle
                ' When no level sets a style, separators in LargeImages or SmallImages groups
                ' default to Vertical. Everything else defaults to Horizontal.
                If (Me.item.Group.SettingsResolved.Style = GroupStyle.LargeImages) OrElse (Me.item.Group.SettingsResolved.Style = GroupStyle.SmallImages) Then Return Infragistics.Win.UltraWinExplorerBar.SeparatorStyle.Vertical
                Return Infragistics.Win.UltraWinExplorerBar.SeparatorStyle.Horizontal
            End If
        End Get
    End Property
#End Region

#Region "ReserveImageSpace"
    ''' <summary>
    '''     Used by <see cref="ItemAreaUIElement"/> to determine whether or not the item
    '''     should go through the motions of indenting items for the image.
    ''' </summary>
    ''' <returns>TRUE if image space should be reserved, otherwise FALSE</returns>
    Public ReadOnly Property ReserveImageSpace() As Boolean
        Get
            If Me.item.ExplorerBar Is Nothing Then
                If Me.item.Settings.ReserveImageSpace <> DefaultableBoolean.[False] Then
                    Return True
                Else
                    Return False
                End If
            End If
            Select Case Me.item.Settings.ReserveImageSpace
                Case DefaultableBoolean.[True]
                    Return True
                Case DefaultableBoolean.[False]
                    Return False
                Case DefaultableBoolean.[Default]
                    ' Same default as UseDefaultImage: no reserved space only for labels in the
                    ' Outlook navigation pane style.
                    Return UltraExplorerBarUtility.ResolveDefaultableBoolean(Me.item.Group.ItemSettings.ReserveImageSpace _
                    , Me.item.ExplorerBar.ItemSettings.ReserveImageSpace _
                    , Not (Me.item.ExplorerBar.IsOutlookNavigationPaneStyle AndAlso Me.item.IsLabel) _
                    )
                Case Else
                    Return False

            End Select

        End Get
    End Property
#End Region ' ReserveImageSpace

#Region "AllowEdit"
    ''' <summary>
    '''     Used by <see cref="ItemAreaUIElement"/> to determine if editors should be placed into the UI.
    ''' </summary>
    ''' <returns>TRUE if the item can be edited, otherwise FALSE</returns>
    Public ReadOnly Property AllowEdit() As Boolean
        Get
            If Me.item.ExplorerBar Is Nothing Then
                If Me.item.Settings.AllowEdit <> DefaultableBoolean.[False] Then
                    Return True
                Else
                    Return False
                End If
            End If
            Select Case Me.item.Settings.AllowEdit
                Case DefaultableBoolean.[True]
                    Return True
                Case DefaultableBoolean.[False]
                    Return False
                Case DefaultableBoolean.[Default]
                    ' An explicit False at any level ends the chain with False, and True ends it
                    ' with True. Only Default continues to the next level.
                    Select Case Me.item.Group.ItemSettings.AllowEdit
                        Case DefaultableBoolean.[True]
                            Return True
                        Case DefaultableBoolean.[Default]
                            Select Case Me.item.ExplorerBar.ItemSettings.AllowEdit
                                Case DefaultableBoolean.[True]
                                    Return True
                                Case DefaultableBoolean.[Default]
                                    ' When every level is Default, editing is off in explorer bar
                                    ' style and for separators and labels.
                                    If Me.item.ExplorerBar.IsExplorerBarStyle OrElse Me.Style = ItemStyle.Separator OrElse Me.Style = ItemStyle.Label Then
                                        Return False
                                    End If
                                    Return True
                                Case Else
                                    Return False
                            End Select
                        Case Else
                            Return False
                    End Select
                Case Else
                    Return False
            End Select
        End Get
    End Property
#End Region ' AllowEdit

#Region "Editor"
    ''' <summary>
    '''     Used by <see cref="ItemAreaUIElement"/>, and <see cref="UltraExplorerBarItem.BeginEdit"/>
    '''     to determine which editor should be placed into the UI.
    ''' </summary>
    ''' <returns>The resolved editor for the item.</returns>
    Public ReadOnly Property Editor() As EmbeddableEditorBase
        Get
            Dim controlEditor As EmbeddableEditorBase = _
                Me.item.Settings.Editor
            ' On mdi systems and design mode, explorer bar may not be set until a bit later
            ' so don't try to resolve yet  
            If Me.item.ExplorerBar Is Nothing Then Return controlEditor

            ' At each level an Editor wins over an EditorControl. An EditorControl is only used
            ' when it implements IProvidesEmbeddableEditor; any other control is passed over.
            If controlEditor IsNot Nothing Then Return controlEditor

            Dim editproviderControl As IProvidesEmbeddableEditor = TryCast(Me.item.Settings.EditorControl, IProvidesEmbeddableEditor)
            If editproviderControl IsNot Nothing Then Return editproviderControl.Editor

            ' With no group, controlEditor is Nothing here, so the bar-level and default editors
            ' are skipped and Nothing is returned.
            If Me.item.Group Is Nothing Then Return controlEditor

            controlEditor = Me.item.Group.ItemSettings.Editor
            If controlEditor IsNot Nothing Then Return controlEditor

            editproviderControl = TryCast(Me.item.Group.ItemSettings.EditorControl, IProvidesEmbeddableEditor)
            If editproviderControl IsNot Nothing Then Return editproviderControl.Editor

            controlEditor = Me.item.ExplorerBar.ItemSettings.Editor
            If controlEditor IsNot Nothing Then Return controlEditor

            editproviderControl = TryCast(Me.item.ExplorerBar.ItemSettings.EditorControl, IProvidesEmbeddableEditor)
            If editproviderControl IsNot Nothing Then Return editproviderControl.Editor

            ' This is the last resort when no level supplies an editor.
            Return Me.item.ExplorerBar.DefaultEditor

        End Get
    End Property
#End Region ' Editor


#Region "HotTracking"
    Public ReadOnly Property HotTracking() As Boolean
        Get
            ' Searches through the cascading list for the following property:
            '
            ' 1.  Item
            ' 2.  Group.ItemSettings
            ' 3.  ExplorerBar.ItemSettings
            '
            ' Default:  True for buttons and state buttons
            '
            If Me.item.ExplorerBar Is Nothing Then
                If Me.item.Settings.HotTracking <> DefaultableBoolean.[False] Then Return True
                Return False
            Else
                Select Case Me.item.Settings.HotTracking
                    Case DefaultableBoolean.True : Return True
                    ' The default is True only for buttons and state buttons.
                    Case DefaultableBoolean.[Default] : Return UltraExplorerBarUtility.ResolveDefaultableBoolean( _
                         Me.item.Group.ItemSettings.HotTracking _
                         , Me.item.ExplorerBar.ItemSettings.HotTracking _
                         , Me.Style = ItemStyle.Button OrElse Me.Style = ItemStyle.StateButton _
                    )
                    Case Else : Return False
                End Select
            End If

        End Get
    End Property
#End Region 'HotTracking

#Region "MaxLines"
    Public ReadOnly Property MaxLines() As Integer
        Get
            ' Searches for the following cascading list.  Method if provided according to
            ' the set of following principles:
            '
            ' 1.  Item
            ' 2.  Group.ItemSettings
            ' 3.  ExplorerBar.ItemSettings
            '
            ' Default:  1
            '
            Dim maxLinesValue As Integer = _
                Me.item.Settings.MaxLines
            ' Without an ExplorerBar the raw value is returned, which may be 0.
            If Me.item.ExplorerBar Is Nothing Then Return maxLinesValue
            ' Zero means unset; the final default is one line.
            If maxLinesValue <> 0 Then Return maxLinesValue
            maxLinesValue = Me.item.Group.ItemSettings.MaxLines
            If maxLinesValue <> 0 Then Return maxLinesValue
            maxLinesValue = Me.item.ExplorerBar.ItemSettings.MaxLines
            If maxLinesValue <> 0 Then Return maxLinesValue
            Return 1
        End Get
    End Property
#End Region 'MaxLines

#Region "ShowToolTips"
    Public ReadOnly Property ShowToolTips() As Boolean
        Get
            ' Searches for the following cascading list.  Method if provided according to
            ' the set of following principles:
            '
            ' 1.  Item
            ' 2.  Group.ItemSettings
            ' 3.  ExplorerBar.ItemSettings
            '
            ' Default:  True
            '
            If Me.item.ExplorerBar Is Nothing Then
                If Me.item.Settings.ShowToolTips <> DefaultableBoolean.[False] Then Return True
                Return False
            Else
                Select Case Me.item.Settings.ShowToolTips
                    Case DefaultableBoolean.True : Return True
                    Case DefaultableBoolean.[Default] : Return UltraExplorerBarUtility.ResolveDefaultableBoolean( _
                            Me.item.Group.ItemSettings.ShowToolTips _
                            , Me.item.ExplorerBar.ItemSettings.ShowToolTips _
                            , True _
                            )
                    Case Else : Return False
                End Select
            End If

        End Get
    End Property
#End Region 'ShowToolTips

#Region "UseMnemonics"
    Public ReadOnly Property UseMnemonics() As Boolean
        Get
            ' Searches for the following cascading list.  Method if provided according to
            ' the set of following principles:
            '
            ' 1.  Item
            ' 2.  Group.ItemSettings
            ' 3.  ExplorerBar.ItemSettings
            '
            ' Default:  False
            '
            If Me.item.ExplorerBar Is Nothing Then
                ' Without an ExplorerBar, Default counts as True. With one, the final default is
                ' False.
                If Me.item.Settings.UseMnemonics <> DefaultableBoolean.[False] Then Return True
                Return False
            Else
                Select Case Me.item.Settings.UseMnemonics
                    Case DefaultableBoolean.True : Return True
                    Case DefaultableBoolean.[Default] : Return UltraExplorerBarUtility.ResolveDefaultableBoolean( _
                            Me.item.Group.ItemSettings.UseMnemonics _
                            , Me.item.ExplorerBar.ItemSettings.UseMnemonics _
                            , False _
                            )
                    Case Else : Return False
                End Select
            End If

        End Get
    End Property
#End Region 'UseMnemonics

#Region "ShowInkButton"

    ''' ---------------------------------------------------------------------
    ''' <summary>
    '''     Returns an enumerated value determining whether the item should 
    '''     display an ink button.
    ''' </summary>
    ''' ---------------------------------------------------------------------

    Public ReadOnly Property ShowInkButton() As ShowInkButton
        Get
            '  searches for the following cascading list
            '  1.  Item
            '  2.  Group.ItemSettings
            '  3.  ExplorerBar.ItemSettings
            'Default: Always 
            If Me.item.ExplorerBar Is Nothing Then
                If (Me.item.Settings.ShowInkButton <> Infragistics.Win.ShowInkButton.Default) Then
                    Return Me.item.Settings.ShowInkButton
                End If

                Return Infragistics.Win.ShowInkButton.Always
            End If

            If (Me.item.Settings.ShowInkButton <> Infragistics.Win.ShowInkButton.Default) Then
                Return Me.item.Settings.ShowInkButton
            End If

            ' This chain skips the group level when the item has no group.
            If (Not Me.item.Group Is Nothing) Then
                If (Me.item.Group.ItemSettings.ShowInkButton <> Infragistics.Win.ShowInkButton.Default) Then
                    Return Me.item.Group.ItemSettings.ShowInkButton
                End If
            End If

            If (Me.item.ExplorerBar.ItemSettings.ShowInkButton <> Infragistics.Win.ShowInkButton.Default) Then
                Return Me.item.ExplorerBar.ItemSettings.ShowInkButton
            End If

            Return Infragistics.Win.ShowInkButton.Always
        End Get

    End Property

#End Region ' ShowInkButton

#Region "Private"
    ''' <summary>
    ''' Gets the border style used to display the item when it is hot tracked.
    ''' </summary>
    ''' <param name="ignoredEnabledState">True to return the border style even if the item is disabled.
    ''' False to return None if the item is disabled.</param>
    ''' <remarks>Returns the same value as the HotTrackBorderStyle property getter as long as the item is enabled.</remarks>
    Friend Function GetHotTrackBorderStyle(ByVal ignoredEnabledState As Boolean) As UIElementBorderStyle
        ' Return None if item is disabled.
        If Not Me.Enabled AndAlso Not ignoredEnabledState Then
            ' A disabled item gets None even when a level sets a border, unless
            ' ignoredEnabledState is True.
            Return UIElementBorderStyle.None
        Else
            Dim borderStyle As UIElementBorderStyle = _
                Me.item.Settings.HotTrackBorderStyle

            If Me.item.ExplorerBar Is Nothing Then
                If borderStyle <> UIElementBorderStyle.Default Then Return borderStyle
                Return UIElementBorderStyle.Solid
            Else
                If borderStyle <> UIElementBorderStyle.Default Then Return borderStyle
                borderStyle = Me.item.Group.ItemSettings.HotTrackBorderStyle
                If borderStyle <> UIElementBorderStyle.Default Then Return borderStyle
                borderStyle = Me.item.ExplorerBar.ItemSettings.HotTrackBorderStyle
                If borderStyle <> UIElementBorderStyle.Default Then Return borderStyle
                ' Separators and labels get no hot-track border unless some level sets one
                ' explicitly.
                If Me.item.IsSeparatorStyle OrElse _
                   Me.item.IsLabelStyle _
                Then Return UIElementBorderStyle.None
                ' These view styles always use Solid, whatever the button state.
                If Me.item.ExplorerBar.IsViewStyleXP OrElse Me.item.ExplorerBar.IsViewStyleOffice2003 OrElse Me.item.ExplorerBar.IsVisualStudio2005ToolboxStyle Then
                    Return UIElementBorderStyle.Solid
                End If

                ' This reads the live mouse state, so the result depends on when it is called. A
                ' pressed left button on a button item, or a checked state button, gives
                ' InsetSoft. Anything else gives RaisedSoft.
                Dim mouseButtonDown As Boolean = ((System.Windows.Forms.Control.MouseButtons And System.Windows.Forms.MouseButtons.Left) = System.Windows.Forms.MouseButtons.Left)
                If (Me.item.IsStateButtonStyle AndAlso _
                        Me.item.Checked) OrElse _
                        (Me.item.IsButtonStyle AndAlso mouseButtonDown) _
                    Then
                    Return UIElementBorderStyle.InsetSoft
                Else
                    Return UIElementBorderStyle.RaisedSoft
                End If
            End If
        End If
    End Function

#End Region 'Private

End Class
End Namespace
