' Resolves the effective tab-group options by checking three sources in a fixed order: the tab
' group's own settings when a value was explicitly set, then the manager's shared
' TabGroupSettings, then a built-in fallback. Some fallbacks depend on the manager's view style or
' on other resolved values. The file also defines a keyed base collection of MdiTab objects. It
' hooks each tab's SubObjectPropChanged event when the tab is inserted, unhooks it on removal, and
' raises one MdiTab change notification per mutation. Serialization writes a Count, one entry per
' tab and the Tag. After deserialization the runtime callback re-hooks the handlers. The two
' concrete collections only forward their constructors.
#Region "Imports"

Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Resources
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Soap

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTabs
#End Region 'Imports

Namespace Infragistics.Win.UltraWinTabbedMdi

#Region "MdiTabGroupSettingsResolved Class"

	''' <summary>
	''' Every public property follows the same precedence: a value the group set explicitly wins,
	''' then one the manager set explicitly, then a fallback. The ShouldSerializeX calls serve as
	''' the "was explicitly set" test at each level, so keep the group check before the manager
	''' check.
	''' </summary>
	Public Class MdiTabGroupSettingsResolved

#Region "Member Variables"

		''' <summary>
		''' The group whose own settings take precedence; it also supplies the manager through the
		''' Manager property, which every resolver reads.
		''' </summary>
		Private tabGroup As MdiTabGroup = Nothing
		''' <summary>
		''' Cached instance returned by TabAreaMargins, which rewrites it on each read, so a caller
		''' holding the returned object sees it change on the next read.
		''' </summary>
		Private _tabAreaMargins As Margins = Nothing

#End Region 'Member Variables

#Region "Constructor"

		''' <summary>
		''' All properties dereference tabGroup without checking it, so a null group is rejected
		''' here rather than failing later on first use.
		''' </summary>
		Public Sub New(ByVal tabGroup As MdiTabGroup)

			If tabGroup Is Nothing Then
				Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_13"), SR.GetString(Nothing, "LE_V2_Exception_24"))
			End If

			Me.tabGroup = tabGroup

		End Sub 'New

#End Region 'Constructor

#Region "Private Properties"

#Region "Manager"

		''' <summary>
		''' May be Nothing, so every resolver tests mgr before touching its TabGroupSettings or
		''' ViewStyle.
		''' </summary>
		Private ReadOnly Property Manager() As UltraTabbedMdiManager
			Get
				Return Me.tabGroup.Manager
			End Get
		End Property 'Manager

#End Region 'Manager

#End Region 'Private Properties

#Region "Public Properties"

#Region "AllowDrop"

		''' <summary>
		''' Defaults to True. Without a group value, it is False only when a manager exists and its
		''' settings explicitly hold a value other than True; e.g. manager AllowDrop = False with
		''' the group unset gives False, and no manager gives True.
		''' </summary>
		Public ReadOnly Property AllowDrop() As Boolean
			Get

				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeAllowDrop Then
					Return Me.tabGroup.Settings.AllowDrop = DefaultableBoolean.True
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				Return mgr Is Nothing OrElse Not mgr.HasTabGroupSettings OrElse _
					Not mgr.TabGroupSettings.ShouldSerializeAllowDrop OrElse _
					mgr.TabGroupSettings.AllowDrop = DefaultableBoolean.True

			End Get
		End Property 'AllowDrop

#End Region 'AllowDrop

#Region "AutoSelect"

		''' <summary>
		''' The reverse of AllowDrop's fallback: without a group value it is True only when a
		''' manager explicitly sets AutoSelect to True, so the default is False.
		''' </summary>
		Public ReadOnly Property AutoSelect() As Boolean
			Get

				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeAutoSelect Then
					Return Me.tabGroup.Settings.AutoSelect = DefaultableBoolean.True
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				Return Not mgr Is Nothing AndAlso mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeAutoSelect AndAlso _
					mgr.TabGroupSettings.AutoSelect = DefaultableBoolean.True

			End Get
		End Property 'AutoSelect

#End Region 'AutoSelect

#Region "ShowButtonSeparators"

		''' <summary>
		''' Same fallback shape as AllowDrop: True unless the manager explicitly sets a non-True
		''' value.
		''' </summary>
		Public ReadOnly Property ShowButtonSeparators() As Boolean
			Get

				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeShowButtonSeparators Then
					Return Me.tabGroup.Settings.ShowButtonSeparators = DefaultableBoolean.True
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				Return mgr Is Nothing OrElse Not mgr.HasTabGroupSettings OrElse _
					Not mgr.TabGroupSettings.ShouldSerializeShowButtonSeparators OrElse _
					mgr.TabGroupSettings.ShowButtonSeparators = DefaultableBoolean.True

			End Get
		End Property 'ShowButtonSeparators

#End Region 'ShowButtonSeparators

#Region "ShowCloseButton"

		''' <summary>
		''' Same fallback shape as AllowDrop: True unless the manager explicitly sets a non-True
		''' value.
		''' </summary>
		Public ReadOnly Property ShowCloseButton() As Boolean
			Get

				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeShowCloseButton Then
					Return Me.tabGroup.Settings.ShowCloseButton = DefaultableBoolean.True
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				Return mgr Is Nothing OrElse Not mgr.HasTabGroupSettings OrElse _
					Not mgr.TabGroupSettings.ShouldSerializeShowCloseButton OrElse _
					mgr.TabGroupSettings.ShowCloseButton = DefaultableBoolean.True

			End Get
		End Property 'ShowCloseButton

#End Region 'ShowCloseButton

#Region "ShowPartialTabs"

		''' <summary>
		''' When neither level sets it, the fallback depends on the view style: False only when a
		''' manager exists with ViewStyle.VisualStudio2005, True otherwise, including when there is
		''' no manager.
		''' </summary>
		Public ReadOnly Property ShowPartialTabs() As Boolean
			Get

				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeShowPartialTabs Then
					Return Me.tabGroup.Settings.ShowPartialTabs = DefaultableBoolean.True
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeShowPartialTabs Then
					Return mgr.TabGroupSettings.ShowPartialTabs = _
						DefaultableBoolean.True
				End If

				If mgr Is Nothing OrElse mgr.ViewStyle <> ViewStyle.VisualStudio2005 Then
					Return True
				End If

				Return False

			End Get
		End Property 'ShowPartialTabs

#End Region 'ShowPartialTabs

#Region "ShowTabListButton"

		''' <summary>
		''' Mirror image of ShowPartialTabs: when neither level sets it, True only for a manager in
		''' ViewStyle.VisualStudio2005 and False otherwise.
		''' </summary>
		Public ReadOnly Property ShowTabListButton() As Boolean
			Get

				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeShowTabListButton Then
					Return Me.tabGroup.Settings.ShowTabListButton = _
						DefaultableBoolean.True
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeShowTabListButton Then
					Return mgr.TabGroupSettings.ShowTabListButton = _
						DefaultableBoolean.True
				End If

				If mgr Is Nothing OrElse mgr.ViewStyle <> ViewStyle.VisualStudio2005 Then
					Return False
				End If

				Return True

			End Get
		End Property 'ShowTabListButton

#End Region 'ShowTabListButton

#Region "AutoSelectDelay"

		''' <summary>
		''' Falls back to 500 when neither the group nor the manager set a delay.
		''' </summary>
		Public ReadOnly Property AutoSelectDelay() As Integer
			Get

				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeAutoSelectDelay Then
					Return Me.tabGroup.Settings.AutoSelectDelay
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeAutoSelectDelay Then
					Return mgr.TabGroupSettings.AutoSelectDelay
				End If

				Return 500

			End Get
		End Property 'AutoSelectDelay

#End Region 'AutoSelectDelay

#Region "InterTabSpacing"

		''' <summary>
		''' Returns DefaultableInteger.Default when unset, leaving the actual spacing to be chosen
		''' by whatever consumes this value.
		''' </summary>
		Public ReadOnly Property InterTabSpacing() As DefaultableInteger
			Get
				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeInterTabSpacing Then
					Return Me.tabGroup.Settings.InterTabSpacing
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeInterTabSpacing Then
					Return mgr.TabGroupSettings.InterTabSpacing
				End If

				Return DefaultableInteger.Default
			End Get
		End Property 'InterTabSpacing

#End Region 'InterTabSpacing

#Region "MaxTabWidth"

		''' <summary>
		''' Falls back to 0 when neither level sets a maximum width.
		''' </summary>
		Public ReadOnly Property MaxTabWidth() As Integer
			Get
				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeMaxTabWidth Then
					Return Me.tabGroup.Settings.MaxTabWidth
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeMaxTabWidth Then
					Return mgr.TabGroupSettings.MaxTabWidth
				End If

				Return 0
			End Get
		End Property 'MaxTabWidth

#End Region 'MaxTabWidth

#Region "MinTabWidth"

		''' <summary>
		''' Falls back to 0 when neither level sets a minimum width.
		''' </summary>
		Public ReadOnly Property MinTabWidth() As Integer
			Get
				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeMinTabWidth Then
					Return Me.tabGroup.Settings.MinTabWidth
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeMinTabWidth Then
					Return mgr.TabGroupSettings.MinTabWidth
				End If

				Return 0
			End Get
		End Property 'MinTabWidth

#End Region 'MinTabWidth

#Region "ScrollTrackExtent"

		''' <summary>
		''' Falls back to 0 when neither level sets a scroll track extent.
		''' </summary>
		Public ReadOnly Property ScrollTrackExtent() As Integer
			Get
				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeScrollTrackExtent Then
					Return Me.tabGroup.Settings.ScrollTrackExtent
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeScrollTrackExtent Then
					Return mgr.TabGroupSettings.ScrollTrackExtent
				End If

				Return 0
			End Get
		End Property 'ScrollTrackExtent

#End Region 'ScrollTrackExtent

#Region "TabHeight"

		''' <summary>
		''' Falls back to -1 when neither level sets a height.
		''' </summary>
		Public ReadOnly Property TabHeight() As Integer
			Get
				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeTabHeight Then
					Return Me.tabGroup.Settings.TabHeight
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeTabHeight Then
					Return mgr.TabGroupSettings.TabHeight
				End If

				Return -1
			End Get
		End Property 'TabHeight

#End Region 'TabHeight

#Region "TabsPerRow"

		''' <summary>
		''' Falls back to 5 when neither level sets a count.
		''' </summary>
		Public ReadOnly Property TabsPerRow() As Integer
			Get
				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeTabsPerRow Then
					Return Me.tabGroup.Settings.TabsPerRow
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeTabsPerRow Then
					Return mgr.TabGroupSettings.TabsPerRow
				End If

				Return 5
			End Get
		End Property 'TabsPerRow

#End Region 'TabsPerRow

#Region "ButtonStyle"

		''' <summary>
		''' When neither level sets it, the fallback is chosen in order: the resolved
		''' ScrollArrowStyle is checked first, then the view style. E.g. with ScrollArrowStyle
		''' resolving to WindowsXP, the result is OfficeXPToolbarButton even under
		''' ViewStyle.Office2003.
		''' </summary>
		Public ReadOnly Property ButtonStyle() As UIElementButtonStyle
			Get
				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeButtonStyle Then
					Return Me.tabGroup.Settings.ButtonStyle
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeButtonStyle Then
					Return mgr.TabGroupSettings.ButtonStyle
				End If

				' ScrollArrowStyle is itself resolved through both levels and falls back to
				' VisualStudio, so this branch fires only when some level set WindowsXP.
				If Me.ScrollArrowStyle = Infragistics.Win.UltraWinTabs.ScrollArrowStyle.WindowsXP Then
					Return UIElementButtonStyle.OfficeXPToolbarButton
				End If

				If Not mgr Is Nothing AndAlso _
					mgr.ViewStyle = ViewStyle.Office2003 Then
					Return UIElementButtonStyle.Office2003ToolbarButton
				End If

				If Not mgr Is Nothing AndAlso mgr.ViewStyle = ViewStyle.VisualStudio2005 Then
					Return UIElementButtonStyle.VisualStudio2005Button
				End If

				Return UIElementButtonStyle.Default
			End Get
		End Property 'ButtonStyle

#End Region 'ButtonStyle

#Region "TabButtonStyle"

		''' <summary>
		''' Unlike ButtonStyle, there is no view-style-dependent fallback; unset at both levels
		''' gives UIElementButtonStyle.Default.
		''' </summary>
		Public ReadOnly Property TabButtonStyle() As UIElementButtonStyle
			Get
				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeTabButtonStyle Then
					Return Me.tabGroup.Settings.TabButtonStyle
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeTabButtonStyle Then
					Return mgr.TabGroupSettings.TabButtonStyle
				End If

				Return UIElementButtonStyle.Default
			End Get
		End Property 'TabButtonStyle

#End Region 'TabButtonStyle

#Region "ScrollArrowStyle"

		''' <summary>
		''' Falls back to VisualStudio. ButtonStyle reads this resolved value, so changing the
		''' fallback here also changes ButtonStyle's fallback.
		''' </summary>
		Public ReadOnly Property ScrollArrowStyle() As Infragistics.Win.UltraWinTabs.ScrollArrowStyle
			Get
				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeScrollArrowStyle Then
					Return Me.tabGroup.Settings.ScrollArrowStyle
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeScrollArrowStyle Then
					Return mgr.TabGroupSettings.ScrollArrowStyle
				End If

				Return Infragistics.Win.UltraWinTabs.ScrollArrowStyle.VisualStudio
			End Get
		End Property 'ScrollArrowStyle

#End Region 'ScrollArrowStyle

#Region "ScrollButtons"

		''' <summary>
		''' The stored settings value is converted with Utilities.ToTabScrollButtons at both levels.
		''' The fallback Automatic is already of the returned type.
		''' </summary>
		Public ReadOnly Property ScrollButtons() As Infragistics.Win.UltraWinTabs.TabScrollButtons
			Get
				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeScrollButtons Then
					Return Utilities.ToTabScrollButtons(Me.tabGroup.Settings.ScrollButtons)
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeScrollButtons Then
					Return Utilities.ToTabScrollButtons(mgr.TabGroupSettings.ScrollButtons)
				End If

				Return Infragistics.Win.UltraWinTabs.TabScrollButtons.Automatic
			End Get
		End Property 'ScrollButtons

#End Region 'ScrollButtons

#Region "ScrollButtonTypes"

		''' <summary>
		''' Falls back to ScrollButtonTypes.Default when neither level sets it.
		''' </summary>
		Public ReadOnly Property ScrollButtonTypes() As Infragistics.Win.UltraWinTabs.ScrollButtonTypes
			Get
				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeScrollButtonTypes Then
					Return Me.tabGroup.Settings.ScrollButtonTypes
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeScrollButtonTypes Then
					Return mgr.TabGroupSettings.ScrollButtonTypes
				End If

				Return Infragistics.Win.UltraWinTabs.ScrollButtonTypes.Default
			End Get
		End Property 'ScrollButtonTypes

#End Region 'ScrollButtonTypes

#Region "TabOrientation"

		''' <summary>
		''' Falls back to TopLeft; TabAreaMargins uses this resolved orientation to pick which side
		''' gets a default margin.
		''' </summary>
		Public ReadOnly Property TabOrientation() As Infragistics.Win.UltraWinTabs.TabOrientation
			Get
				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeTabOrientation Then
					Return Me.tabGroup.Settings.TabOrientation
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeTabOrientation Then
					Return mgr.TabGroupSettings.TabOrientation
				End If

				Return Infragistics.Win.UltraWinTabs.TabOrientation.TopLeft
			End Get
		End Property 'TabOrientation

#End Region 'TabOrientation

#Region "TextOrientation"

		''' <summary>
		''' Falls back to TextOrientation.Default when neither level sets it.
		''' </summary>
		Public ReadOnly Property TextOrientation() As Infragistics.Win.UltraWinTabs.TextOrientation
			Get
				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeTextOrientation Then
					Return Me.tabGroup.Settings.TextOrientation
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeTextOrientation Then
					Return mgr.TabGroupSettings.TextOrientation
				End If

				Return Infragistics.Win.UltraWinTabs.TextOrientation.Default
			End Get
		End Property 'TextOrientation

#End Region 'TextOrientation

#Region "TabPadding"

		''' <summary>
		''' Width and height are resolved independently, each carrying -1 until some level supplies
		''' a non-negative value; a negative component at a level counts as unset. E.g. group
		''' padding (3,-1) and manager padding (5,4) give (3,4).
		''' </summary>
		Public ReadOnly Property TabPadding() As Size
			Get

				' -1 is the "not yet resolved" marker tested by every later step.
				Dim tabPaddingWidth As Integer = -1, tabPaddingHeight As Integer = -1

				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeTabPadding Then

					Dim padding As Size = Me.tabGroup.Settings.TabPadding

					If padding.Width >= 0 Then
						tabPaddingWidth = padding.Width
					End If

					If padding.Height >= 0 Then
						tabPaddingHeight = padding.Height
					End If

				End If

				' The manager is consulted only when at least one component is still unresolved,
				' and then it fills only the missing ones.
				If tabPaddingWidth < 0 OrElse tabPaddingHeight < 0 Then

					Dim mgr As UltraTabbedMdiManager = Me.Manager

					If Not mgr Is Nothing AndAlso _
						mgr.HasTabGroupSettings AndAlso _
						mgr.TabGroupSettings.ShouldSerializeTabPadding Then

						Dim padding As Size = mgr.TabGroupSettings.TabPadding

						If tabPaddingWidth < 0 AndAlso padding.Width >= 0 Then
							tabPaddingWidth = padding.Width
						End If

						If tabPaddingHeight < 0 AndAlso padding.Height >= 0 Then
							tabPaddingHeight = padding.Height
						End If

					End If

				End If

				' The fallback depends on the resolved TabStyle: 0 for PropertyPage2003, otherwise
				' 1. Under ViewStyle.VisualStudio2005 TabStyle defaults to PropertyPage2003, so
				' padding there defaults to 0. E.g. group (3,-1) with the manager unset gives
				' (3,1), or (3,0) with PropertyPage2003.
				If tabPaddingWidth < 0 Then
					If Me.TabStyle = Infragistics.Win.UltraWinTabs.TabStyle.PropertyPage2003 Then
						tabPaddingWidth = 0
					Else
						tabPaddingWidth = 1
					End If
				End If

				If tabPaddingHeight < 0 Then
					If Me.TabStyle = Infragistics.Win.UltraWinTabs.TabStyle.PropertyPage2003 Then
						tabPaddingHeight = 0
					Else
						tabPaddingHeight = 1
					End If
				End If

				Return New Size(tabPaddingWidth, tabPaddingHeight)

			End Get
		End Property 'TabPadding

#End Region 'TabPadding

#Region "TabSizing"

		''' <summary>
		''' Falls back to AutoSize when neither level sets it.
		''' </summary>
		Public ReadOnly Property TabSizing() As Infragistics.Win.UltraWinTabs.TabSizing
			Get
				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeTabSizing Then
					Return Me.tabGroup.Settings.TabSizing
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeTabSizing Then
					Return mgr.TabGroupSettings.TabSizing
				End If

				Return Infragistics.Win.UltraWinTabs.TabSizing.AutoSize
			End Get 
		End Property 'TabSizing
#End Region 'TabSizing

#Region "TabStyle"

		''' <summary>
		''' Falls back to PropertyPage2003 under ViewStyle.VisualStudio2005 and to VisualStudio
		''' otherwise, including when there is no manager. TabPadding and TabAreaMargins both depend
		''' on this value.
		''' </summary>
		Public ReadOnly Property TabStyle() As Infragistics.Win.UltraWinTabs.TabStyle
			Get
				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeTabStyle Then
					Return Me.tabGroup.Settings.TabStyle
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeTabStyle Then
					Return mgr.TabGroupSettings.TabStyle
				End If

				If Not mgr Is Nothing AndAlso _
					mgr.ViewStyle = ViewStyle.VisualStudio2005 Then
					Return Infragistics.Win.UltraWinTabs.TabStyle.PropertyPage2003
				End If

				Return Infragistics.Win.UltraWinTabs.TabStyle.VisualStudio
			End Get
		End Property 'TabStyle

#End Region 'TabStyle

#Region "SpaceAfterTabs"

		''' <summary>
		''' Returns DefaultableInteger.Default when unset at both levels.
		''' </summary>
		Public ReadOnly Property SpaceAfterTabs() As DefaultableInteger
			Get
				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeSpaceAfterTabs Then
					Return Me.tabGroup.Settings.SpaceAfterTabs
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeSpaceAfterTabs Then
					Return mgr.TabGroupSettings.SpaceAfterTabs
				End If

				Return DefaultableInteger.Default
			End Get
		End Property 'SpaceAfterTabs

#End Region 'SpaceAfterTabs

#Region "SpaceBeforeTabs"

		''' <summary>
		''' Returns DefaultableInteger.Default when unset at both levels.
		''' </summary>
		Public ReadOnly Property SpaceBeforeTabs() As DefaultableInteger
			Get
				If Me.tabGroup.HasSettings AndAlso _
					Me.tabGroup.Settings.ShouldSerializeSpaceBeforeTabs Then
					Return Me.tabGroup.Settings.SpaceBeforeTabs
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeSpaceBeforeTabs Then
					Return mgr.TabGroupSettings.SpaceBeforeTabs
				End If

				Return DefaultableInteger.Default
			End Get
		End Property 'SpaceBeforeTabs

#End Region 'SpaceBeforeTabs

#Region "TabAreaMargins"

		''' <summary>
		''' Each side is resolved separately: sides the group set win, then MergeMargins fills sides
		''' still unset from the manager. Remaining sides get 2 on the edge where the tabs sit,
		''' unless the style is Wizard, and 0 elsewhere. The same cached Margins object is returned
		''' every time.
		''' </summary>
		Public ReadOnly Property TabAreaMargins() As Margins
			Get

				' The object is created once and reset on later reads so that values written on an
				' earlier read, including the defaults assigned below, are not treated as explicit
				' settings during this merge.
				If Me._tabAreaMargins Is Nothing Then
					Me._tabAreaMargins = New Margins(-1, -1, -1, -1, False)
				Else
					Me._tabAreaMargins.Reset()
				End If

				If tabGroup.HasSettings AndAlso _
					tabGroup.Settings.ShouldSerializeTabAreaMargins Then
					' Merging the group first means its sides occupy the destination before the
					' manager merge, which only fills sides still unset.
					MergeMargins(Me._tabAreaMargins, tabGroup.Settings.TabAreaMargins)
				End If

				Dim mgr As UltraTabbedMdiManager = Me.Manager
				If Not mgr Is Nothing AndAlso _
					mgr.HasTabGroupSettings AndAlso _
					mgr.TabGroupSettings.ShouldSerializeTabAreaMargins Then
					MergeMargins(Me._tabAreaMargins, mgr.TabGroupSettings.TabAreaMargins)
				End If

				' Orientation and style come from the group's resolved settings, so both levels
				' and their fallbacks apply here too.
				Dim orientation As Infragistics.Win.UltraWinTabs.TabOrientation = _
					Me.tabGroup.SettingsResolved.TabOrientation

				Dim style As Infragistics.Win.UltraWinTabs.TabStyle = _
					Me.tabGroup.SettingsResolved.TabStyle

				' E.g. orientation TopLeft, style VisualStudio and no margins set anywhere: Top
				' becomes 2 and Left, Right and Bottom become 0. With style Wizard, all four
				' become 0.
				If Not Me._tabAreaMargins.ShouldSerializeLeft() Then
					If (orientation = Infragistics.Win.UltraWinTabs.TabOrientation.LeftBottom OrElse _
						orientation = Infragistics.Win.UltraWinTabs.TabOrientation.LeftTop) AndAlso _
						(style <> Infragistics.Win.UltraWinTabs.TabStyle.Wizard) Then
						Me._tabAreaMargins.Left = 2
					Else
						Me._tabAreaMargins.Left = 0
					End If
				End If

				If Not Me._tabAreaMargins.ShouldSerializeRight() Then
					If (orientation = Infragistics.Win.UltraWinTabs.TabOrientation.RightBottom OrElse _
						orientation = Infragistics.Win.UltraWinTabs.TabOrientation.RightTop) AndAlso _
						(style <> Infragistics.Win.UltraWinTabs.TabStyle.Wizard) Then
						Me._tabAreaMargins.Right = 2
					Else
						Me._tabAreaMargins.Right = 0
					End If
				End If

				If Not Me._tabAreaMargins.ShouldSerializeTop() Then
					If (orientation = Infragistics.Win.UltraWinTabs.TabOrientation.TopLeft OrElse _
						orientation = Infragistics.Win.UltraWinTabs.TabOrientation.TopRight) AndAlso _
						(style <> Infragistics.Win.UltraWinTabs.TabStyle.Wizard) Then
						Me._tabAreaMargins.Top = 2
					Else
						Me._tabAreaMargins.Top = 0
					End If
				End If

				If Not Me._tabAreaMargins.ShouldSerializeBottom() Then
					If (orientation = Infragistics.Win.UltraWinTabs.TabOrientation.BottomLeft OrElse _
						orientation = Infragistics.Win.UltraWinTabs.TabOrientation.BottomRight) AndAlso _
						(style <> Infragistics.Win.UltraWinTabs.TabStyle.Wizard) Then
						Me._tabAreaMargins.Bottom = 2
					Else
						Me._tabAreaMargins.Bottom = 0
					End If
				End If

				Return Me._tabAreaMargins

			End Get
		End Property 'TabAreaMargins

		''' <summary>
		''' Copies a side only when the source has it set and the destination does not. Repeated
		''' calls therefore keep the first value found for each side.
		''' </summary>
		Private Shared Sub MergeMargins(ByVal destination As Margins, ByVal source As Margins)

			If Not destination.ShouldSerializeLeft() AndAlso _
				source.ShouldSerializeLeft() Then
				destination.Left = source.Left
			End If

			If Not destination.ShouldSerializeRight() AndAlso _
				source.ShouldSerializeRight() Then
				destination.Right = source.Right
			End If

			If Not destination.ShouldSerializeTop() AndAlso _
				source.ShouldSerializeTop() Then
				destination.Top = source.Top
			End If

			If Not destination.ShouldSerializeBottom() AndAlso _
				source.ShouldSerializeBottom() Then
				destination.Bottom = source.Bottom
			End If

		End Sub 'MergeMargins

#End Region 'TabAreaMargins

#End Region 'Public Properties

	End Class 'MdiTabGroupSettingsResolved

#End Region 'MdiTabGroupSettingsResolved Class

#Region "MdiTabsBaseCollection Class"

    ''' <summary>
    ''' Base class for the various tab collections.
    ''' </summary>
    <Serializable(), TypeConverter(GetType(Infragistics.Shared.ExpandableCollectionConverter))> _
    Public MustInherit Class MdiTabsBaseCollection
        Inherits KeyedSubObjectsCollectionBase
        Implements System.Runtime.Serialization.ISerializable, System.Runtime.Serialization.IDeserializationCallback

#Region "Private Var"

        ''' <summary>
        ''' Reported through the InitialCapacity override. The deserialization constructor can raise
        ''' it from a stored Count but never lowers it below its current value.
        ''' </summary>
        Private _initialCapacity As Integer = 4

#End Region ' Private Var

#Region "Constructors"

        ''' <summary>
        ''' Creates a new instance of the <see cref="MdiTabsBaseCollection"/>
        ''' </summary>
        Protected Sub New()
            ' intentionally blank
        End Sub

#End Region ' Constructors

#Region "Serialization Constructor"

		''' <summary>
		''' Initializes a new instance of <see cref="MdiTabsBaseCollection"/>
		''' </summary>
		''' <param name="initialCapacity">The initial capacity of the collection</param>
		Protected Sub New(ByVal initialCapacity As Integer)
			' Only stored here; the base class reads it through the InitialCapacity override.
			Me._initialCapacity = initialCapacity
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="MdiTabsBaseCollection"/> class
		''' </summary>
		''' <param name="tabs"><see cref="MdiTab"/> array containing the items to populate the collection</param>
		Protected Sub New(ByVal tabs As MdiTab())
			' The whole array is validated before anything is added, so a null array or a null
			' element throws and leaves the collection empty rather than partly filled.
			Me.New()
            If (tabs Is Nothing) Then
                Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_25"), SR.GetString(Nothing, "LE_V2_Exception_26"))
            End If
            For Each tab As MdiTab In tabs
                If tab Is Nothing Then
                    Throw New ArgumentException(SR.GetString(Nothing, "LE_V2_Exception_17"))
                End If
            Next
			' AddRange goes through InsertRange, so each tab gets its change handler hooked and
			' one notification is raised for the batch.
			Me.AddRange(tabs)
		End Sub

#End Region ' Serialization Constructor

#Region "Deserialization Constructor"

		''' <summary>
		''' Initializes a new instance of <see cref="MdiTabsBaseCollection"/>
		''' </summary>
		''' <param name="info"><see cref="System.Runtime.Serialization.SerializationInfo"/></param>
		''' <param name="context"><see cref="System.Runtime.Serialization.StreamingContext"/></param>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

			' Tabs are recognised by the runtime type of each entry's value, not by entry name, so
			' they are added in the order the enumerator yields them. Other entries are matched by
			' name; unknown names are ignored.
			Dim entry As SerializationEntry, tab As MdiTab

			' get an enumerator for the incoming state container
			Dim shuttle As System.Runtime.Serialization.SerializationInfoEnumerator = info.GetEnumerator()

			' loop
			While shuttle.MoveNext()

				' get the next data item
				entry = shuttle.Current

				' if it's an object
				If TypeOf entry.Value Is MdiTab Then

					' than get the object
					tab = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(MdiTab), Nothing), MdiTab)

					' if there is actually an object, add it to the collection
					If Not (tab Is Nothing) Then
						' InternalAdd does not hook the tab's change event or raise a
						' notification; the IDeserializationCallback implementation hooks every
						' tab once deserialization completes.
						Me.InternalAdd(tab)
					End If

					' next item
					Continue While
				End If

				Select Case entry.Name
					Case "Count"
						' Math.Max keeps the capacity from shrinking: a stored Count of 10 gives
						' 10, while a stored Count of 2 leaves the default 4.
						Me._initialCapacity = _
							Math.Max(Me._initialCapacity, _
							CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Int32), Me._initialCapacity), Int32))
					Case TagSerializationName
						Me.DeserializeTag(entry)
				End Select

			End While

		End Sub

#End Region 'Deserialization Constructor

#Region "Internal Properties"

		''' <summary>
		''' Gives code in this assembly the raw list, whose changes bypass handler hooking and
		''' change notifications.
		''' </summary>
		Friend ReadOnly Property InternalTabList() As IList
			Get
				Return Me.List
			End Get
		End Property

#End Region ' Internal Properties

#Region "Base Class Overrides"

#Region "InitialCapacity"

		Protected Overrides ReadOnly Property InitialCapacity() As Integer
			Get
				Return Me._initialCapacity
			End Get
		End Property

#End Region ' InitialCapacity

#Region "AllowDuplicateKeys"

		''' <summary>
		''' Several tabs may share a key, so the string indexer returns whichever match GetItem
		''' finds.
		''' </summary>
		Public Overrides ReadOnly Property AllowDuplicateKeys() As Boolean
			Get
				Return True
			End Get
		End Property

#End Region ' AllowDuplicateKeys

#Region "OnSubObjectPropChanged"

        ''' <summary>
        ''' A change from a contained tab is re-raised from the collection under the MdiTab property
        ''' id, wrapping the original info, before the base handling runs.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)

            If TypeOf propChange.Source Is MdiTab Then
                Me.NotifyPropChange(TabbedMdiPropertyIds.MdiTab, propChange)
            End If
            MyBase.OnSubObjectPropChanged(propChange)
        End Sub

        ''' <summary>
        ''' Returns a generic object array from the collection.
        ''' </summary>
        Protected Overrides Function CreateArray() As Object()
            ' VB array bounds are inclusive, so Count - 1 yields an array of exactly Count
            ' elements; an empty collection gives a zero-length MdiTab array.
            Return New MdiTab(Me.Count - 1) {}
        End Function


#End Region ' OnSubObjectPropChanged

#End Region ' Base Class Overrides

#Region "ISerialization Interface"

		''' <summary>
		''' Derived classes can override this method to add data to the serialized property values
		''' </summary>
		''' <param name="info"><see cref="System.Runtime.Serialization.SerializationInfo"/> to be populated with data</param>
		''' <param name="context"><see cref="System.Runtime.Serialization.StreamingContext"/> containing the destination of the serialized stream</param>
		Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, _
			ByVal context As StreamingContext)
		End Sub

		''' <summary>
		''' Derived classes can override this method to perform custom deserialization logic
		''' </summary>
		''' <param name="sender">Object where Deserialization originated</param>
		Protected Overridable Sub OnDeserialization(ByVal sender As Object)
		End Sub

#End Region ' ISerialization Interface

#Region "Enumerator"

        ''' <summary>
        ''' Shadows the base enumerator so that For Each over this collection, as used by Clear,
        ''' yields typed MdiTab items.
        ''' </summary>
        Public Shadows Function GetEnumerator() As MdiTabEnumerator

            Return New MdiTabEnumerator(Me)

        End Function

        Public Class MdiTabEnumerator
            Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

            Public Sub New(ByVal collection As MdiTabsBaseCollection)
                MyBase.New(collection)
            End Sub 'New

            Public Shadows ReadOnly Property Current() As MdiTab
                Get
                    ' TryCast returns Nothing for any item that is not an MdiTab instead of
                    ' throwing.
                    Return TryCast(DirectCast(Me, IEnumerator).Current, MdiTab)
                End Get
            End Property

        End Class

#End Region ' Enumerator

#Region "Indexers"

		''' <summary>
		''' Indexer (by numeric index)
		''' </summary>
		Default Public ReadOnly Property Item(ByVal index As Int32) As MdiTab
			Get
				' TryCast yields Nothing if the stored item is not an MdiTab.
				Return TryCast(Me.GetItem(index), MdiTab)
			End Get
		End Property

		''' <summary>
		''' Indexer (by string key)
		''' </summary>
		Default Public ReadOnly Property Item(ByVal key As String) As MdiTab
			Get
				' With duplicate keys allowed, this returns only the single match that GetItem
				' picks.
				Return TryCast(Me.GetItem(key), MdiTab)
			End Get
		End Property

#End Region ' Indexers

#Region "Contains"

		''' <summary>
		''' Overloads the base Contains with a typed parameter and defers the lookup to the base
		''' class.
		''' </summary>
		Public Overloads Function Contains(ByVal tab As MdiTab) As Boolean
			Return MyBase.Contains(tab)
		End Function

#End Region ' Contains

#Region "Add/Remove/Clear/Move Methods"

#Region "Add"

		''' <summary>
		''' Appends by inserting at Count, so the hook-and-notify logic lives in one place.
		''' </summary>
		Friend Sub Add(ByVal tab As MdiTab)
			Me.Insert(Me.Count, tab)
		End Sub

		Friend Sub AddRange(ByVal tabs As MdiTab())
			Me.InsertRange(Me.Count, tabs)
		End Sub

#End Region ' Add

#Region "Insert"

		''' <summary>
		''' The index is clamped into 0..Count instead of throwing: with 3 tabs, index 7 becomes 3
		''' and index -2 becomes 0. The handler is hooked before the insert.
		''' </summary>
		Friend Sub Insert(ByVal index As Int32, ByVal tab As MdiTab)

			' hook into this object's prop change notifications
			AddHandler tab.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			If index < 0 Then
				index = 0
			ElseIf index > Me.Count Then
				index = Me.Count
			End If

			Me.InternalInsert(index, tab)

			' notify when list changes
			Me.NotifyPropChange(TabbedMdiPropertyIds.MdiTab)

		End Sub

		''' <summary>
		''' Tabs go in at consecutive positions, keeping the array's order, and one notification is
		''' raised after the whole batch. E.g. inserting [a,b] at 1 into [x,y] gives [x,a,b,y].
		''' </summary>
		Friend Sub InsertRange(ByVal index As Int32, ByVal tabs As MdiTab())

            For Each tab As MdiTab In tabs
            Next

			' Same clamping as Insert, applied once to the starting position.
			If index < 0 Then
				index = 0
			ElseIf index > Me.Count Then
				index = Me.Count
			End If

			For Each tab As MdiTab In tabs

				' hook into this object's prop change notifications
				AddHandler tab.SubObjectPropChanged, Me.SubObjectPropChangeHandler

				Me.InternalInsert(index, tab)
				index += 1

			Next

			' notify when list changes
			Me.NotifyPropChange(TabbedMdiPropertyIds.MdiTab)

		End Sub

#End Region ' Insert

#Region "Remove"

		''' <summary>
		''' Unhooks before removing so the collection stops receiving this tab's changes, then
		''' raises one notification.
		''' </summary>
		Friend Sub Remove(ByVal tab As MdiTab)

			' un-hook from this prop change notifications
			RemoveHandler tab.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			Me.InternalRemove(tab)
			Me.NotifyPropChange(TabbedMdiPropertyIds.MdiTab)
		End Sub

		''' <summary>
		''' Resolves the index through the integer indexer and reuses Remove, so unhooking and
		''' notification stay consistent.
		''' </summary>
		Friend Sub RemoveAt(ByVal index As Int32)
			Me.Remove(Me.Item(index))
		End Sub

#End Region ' Remove

#Region "Clear"

		''' <summary>
		''' Every tab is unhooked before the list is emptied, because after InternalClear the tabs
		''' can no longer be enumerated from here. One notification is raised at the end.
		''' </summary>
		Friend Sub Clear()

			For Each tab As MdiTab In Me
				' un-hook from this prop change notifications
				RemoveHandler tab.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			Next

			Me.InternalClear()
			Me.NotifyPropChange(TabbedMdiPropertyIds.MdiTab)

		End Sub

#End Region ' Clear

#Region "Move"

		''' <summary>
		''' Works on the raw list, so the tab keeps its change handler because it stays a member. An
		''' unknown tab returns without notifying. newIndex is not clamped and applies after the
		''' removal: moving a in [a,b,c] to 2 gives [b,c] then [b,c,a].
		''' </summary>
		Friend Sub Reposition(ByVal tab As MdiTab, ByVal newIndex As Int32)
			Dim oldIndex As Int32

			' get the index of this item
			oldIndex = Me.IndexOf(tab)
			If oldIndex = -1 Then
				Return
			End If

			' remove the item from its current position in the collection
			Me.List.RemoveAt(oldIndex)

			' and re-add it
			Me.List.Insert(newIndex, tab)

			Me.NotifyPropChange(TabbedMdiPropertyIds.MdiTab)
		End Sub 'Reposition

#End Region ' Move

#End Region ' Add/Remove/Clear/Move Methods

#Region "Public Overrides Properties"

		''' <summary>
		''' Returns true because this collection is read-only through the public interface.
		''' </summary>
		Public Overrides ReadOnly Property IsReadOnly() As Boolean
			Get
				' Always True; mutation is reserved for the Friend Add, Insert, Remove, Clear and
				' Reposition methods.
				Return True
			End Get
		End Property

#End Region ' Public Overrides Properties

#Region "ISerializable.GetObjectData"

		''' <summary>
		''' Method for ISerializable interface. Populates a <see cref="System.Runtime.Serialization.SerializationInfo"/>
		''' with the data needed to serialize the target object.
		''' </summary>
		''' <param name="info"><see cref="System.Runtime.Serialization.SerializationInfo"/> to be populated with data</param>
		''' <param name="context"><see cref="System.Runtime.Serialization.StreamingContext"/> containing the source of the serialized stream associated with the <see cref="System.Runtime.Serialization.SerializationInfo"/></param>
		Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, _
			ByVal context As StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

			' Writes "Count", then each tab under its index as a string ("0", "1", ...), then the
			' Tag if it should be saved, and finally the overridable hook. The deserialization
			' constructor finds tabs by value type, so the index names only need to be distinct.
			Dim index As Integer

			' save the count, just for convenience
			Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Count", Me.Count)

			' iterate over the collection, saving each tab
			For index = 0 To Me.Count - 1
				' Me(index) uses the integer indexer, so tabs are written in collection order.
				Infragistics.Shared.Serialization.Utils.SerializeProperty(info, index.ToString(), Me(index))
			Next

			If Me.ShouldSerializeTag Then
				Me.SerializeTag(info)
			End If

			' give derived classes a chance to 
			' save additional data
			Me.GetObjectData(info, context)

		End Sub

#End Region ' ISerializable.GetObjectData

#Region "IDeserializationCallback.OnDeserialization"

		''' <summary>
		''' Hooks up the prop change notifications of the Mdi tabs in this collection
		''' </summary>
		''' <param name="sender">Sender of the deserialization event</param>
		Private Sub IDeserializationCallback_OnDeserialization(ByVal sender As Object) Implements System.Runtime.Serialization.IDeserializationCallback.OnDeserialization

			' loop over the tabs and hook up the prop change handlers
			For Each tab As MdiTab In Me

				' hook into this object's prop change notifications
				AddHandler tab.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            Next

			' give derived classes a chance to provide 
			' custom deserialization logic
			Me.OnDeserialization(sender)

		End Sub

#End Region ' IDeserializationCallback.OnDeserialization

    End Class

#End Region ' MdiTabsBaseCollection Class

#Region "HiddenMdiTabsCollection Class"

    ''' <summary>
    ''' Adds no behaviour of its own; storage, hooking and serialization all come from
    ''' MdiTabsBaseCollection, and the constructors only forward.
    ''' </summary>
    <Serializable()> _
    Public Class HiddenMdiTabsCollection
        Inherits MdiTabsBaseCollection
        Implements System.Runtime.Serialization.ISerializable, System.Runtime.Serialization.IDeserializationCallback

		''' <summary>
		''' Initializes a new instance of <see cref="HiddenMdiTabsCollection"/>
		''' </summary>
		Public Sub New()
		End Sub

		''' <summary>
		''' Initializes a new instance of <see cref="HiddenMdiTabsCollection"/>
		''' </summary>
		''' <param name="initialCapacity">The initial capacity of the collection</param>
		Public Sub New(ByVal initialCapacity As Integer)
			MyBase.New(initialCapacity)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="HiddenMdiTabsCollection"/> class
		''' </summary>
		''' <param name="tabs"><see cref="MdiTab"/> array containing the items to populate the collection</param>
		Public Sub New(ByVal tabs As MdiTab())
			MyBase.New(tabs)
		End Sub

		''' <summary>
		''' Initializes a new instance of <see cref="HiddenMdiTabsCollection"/>
		''' </summary>
		''' <param name="info"><see cref="System.Runtime.Serialization.SerializationInfo"/></param>
		''' <param name="context"><see cref="System.Runtime.Serialization.StreamingContext"/></param>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' The ISerializable pattern needs a (SerializationInfo, StreamingContext) constructor
			' on the concrete type itself, so this one exists to forward to the base.
			MyBase.New(info, context)
		End Sub

    End Class

#End Region ' HiddenMdiTabsCollection Class

#Region "MdiTabsCollection Class"

    ''' <summary>
    ''' Adds no behaviour of its own; like HiddenMdiTabsCollection, it only forwards each
    ''' constructor to MdiTabsBaseCollection.
    ''' </summary>
    <Serializable()> _
    Public Class MdiTabsCollection
        Inherits MdiTabsBaseCollection
        Implements System.Runtime.Serialization.ISerializable, System.Runtime.Serialization.IDeserializationCallback

		''' <summary>
		''' Initializes a new instance of <see cref="MdiTabsCollection"/>
		''' </summary>
		Public Sub New()
		End Sub

		''' <summary>
		''' Initializes a new instance of <see cref="MdiTabsCollection"/>
		''' </summary>
		''' <param name="initialCapacity">The initial capacity of the collection</param>
		Public Sub New(ByVal initialCapacity As Integer)
			MyBase.New(initialCapacity)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="MdiTabsCollection"/> class
		''' </summary>
		''' <param name="tabs"><see cref="MdiTab"/> array containing the items to populate the collection</param>
		Public Sub New(ByVal tabs As MdiTab())
			MyBase.New(tabs)
		End Sub

		''' <summary>
		''' Initializes a new instance of <see cref="MdiTabsCollection"/>
		''' </summary>
		''' <param name="info"><see cref="System.Runtime.Serialization.SerializationInfo"/></param>
		''' <param name="context"><see cref="System.Runtime.Serialization.StreamingContext"/></param>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' Required on this concrete type so the serializer can rebuild it through the base
			' deserialization constructor.
			MyBase.New(info, context)
		End Sub

    End Class

#End Region ' MdiTabsCollection Class

End Namespace 'Infragistics.Win.UltraWinTabbedMdi
