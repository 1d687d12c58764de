' Each property resolves one tab setting by checking the tab's own settings, then its tab group's,
' then that group's manager's, and takes the first level whose ShouldSerialize method reports an
' explicitly set value. When no level sets a value, the property falls back to a built-in default,
' which may depend on whether the tab is a custom tab, on the manager's view style, or on its
' maximized state. The tab is fixed at construction, while the group and manager are looked up
' again on every read. A tab with no group therefore skips both the group and manager levels.
Imports System.ComponentModel
Imports System.Globalization
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinTabbedMdi

	' Resolves tab settings specified at different levels such as on the tab, on the tab group and
	' on the tab group manager, falling back to out-of-box settings associated with the manager's view style.
	' 
	Public Class MdiTabSettingsResolved

		''' <summary>
		''' Guaranteed non-null by the constructor, so the properties dereference it without further
		''' checks.
		''' </summary>
		Private tab As MdiTab = Nothing

		Public Sub New( ByVal tab As MdiTab )
			If tab Is Nothing Then
				Throw New ArgumentNullException( SR.GetString( Nothing, "LE_V2_Exception_28" ), SR.GetString( Nothing, "LE_V2_Exception_29" ) )
			End If
			Me.tab = tab
		End Sub

		''' <summary>
		''' Read on each access rather than cached, so results follow the tab's current group; when
		''' it is Nothing, the manager is Nothing too.
		''' </summary>
		Private ReadOnly Property TabGroup( ) As MdiTabGroup
			Get
				Return Me.tab.TabGroup
			End Get
		End Property


		Public ReadOnly Property AllowClose( ) As Boolean
			Get
				' A level that explicitly sets any value other than True resolves to False here,
				' and lower levels are not consulted.
				If Me.tab.HasSettings AndAlso Me.tab.Settings.ShouldSerializeAllowClose( ) Then
					Return Me.tab.Settings.AllowClose = DefaultableBoolean.True
				End If

				Dim tabGroup As MdiTabGroup = Me.TabGroup

				If Not tabGroup Is Nothing AndAlso tabGroup.HasTabSettings AndAlso tabGroup.TabSettings.ShouldSerializeAllowClose( ) Then
					Return tabGroup.TabSettings.AllowClose = DefaultableBoolean.True
				End If

				Dim manager As UltraTabbedMdiManager = Nothing

				If Not tabGroup Is Nothing Then
					manager = tabGroup.Manager
				End If

				If Not manager Is Nothing AndAlso manager.HasTabSettings AndAlso manager.TabSettings.ShouldSerializeAllowClose( ) Then
					Return manager.TabSettings.AllowClose = DefaultableBoolean.True
				End If

				' Without any explicit setting, a tab is closable unless it is a custom tab whose
				' CustomMdiTab disallows closing.
				If Not Me.tab.IsCustomTab OrElse Me.tab.CustomMdiTab.AllowClose Then
					Return True
				End If

				Return False
			End Get
		End Property

		Public ReadOnly Property HotTrack( ) As Boolean
			Get
				If Me.tab.HasSettings AndAlso Me.tab.Settings.ShouldSerializeHotTrack( ) Then
					Return Me.tab.Settings.HotTrack = DefaultableBoolean.True
				End If

				Dim tabGroup As MdiTabGroup = Me.TabGroup

				If Not tabGroup Is Nothing AndAlso tabGroup.HasTabSettings AndAlso tabGroup.TabSettings.ShouldSerializeHotTrack( ) Then
					Return tabGroup.TabSettings.HotTrack = DefaultableBoolean.True
				End If

				Dim manager As UltraTabbedMdiManager = Nothing

				If Not tabGroup Is Nothing Then
					manager = tabGroup.Manager
				End If

				If Not manager Is Nothing AndAlso manager.HasTabSettings AndAlso manager.TabSettings.ShouldSerializeHotTrack( ) Then
					Return manager.TabSettings.HotTrack = DefaultableBoolean.True
				End If

				' The custom tab's own value is consulted only after all three settings levels,
				' and is ignored when it is Default.
				If Me.tab.IsCustomTab AndAlso Me.tab.CustomMdiTab.HotTrack <> DefaultableBoolean.Default Then
					Return Me.tab.CustomMdiTab.HotTrack = DefaultableBoolean.True
				End If

				' The Office2003 view style turns hot tracking on when nothing above decided; with
				' no manager the result is False.
				If Not manager Is Nothing AndAlso manager.ViewStyle = Infragistics.Win.UltraWinTabbedMdi.ViewStyle.Office2003 Then
					Return True
				End If

				Return False
			End Get
		End Property

		Public ReadOnly Property AllowDrag() As MdiTabDragStyle
			Get
				If Me.tab.HasSettings AndAlso Me.tab.Settings.ShouldSerializeAllowDrag( ) Then
					Return Me.tab.Settings.AllowDrag
				End If

				Dim tabGroup As MdiTabGroup = Me.TabGroup

				If Not tabGroup Is Nothing AndAlso tabGroup.HasTabSettings AndAlso tabGroup.TabSettings.ShouldSerializeAllowDrag( ) Then
					Return tabGroup.TabSettings.AllowDrag
				End If

				Dim manager As UltraTabbedMdiManager = Nothing

				If Not tabGroup Is Nothing Then
					manager = tabGroup.Manager
				End If

				If Not manager Is Nothing AndAlso manager.HasTabSettings AndAlso manager.TabSettings.ShouldSerializeAllowDrag( ) Then
					Return manager.TabSettings.AllowDrag
				End If

				' With no explicit setting, a maximized active group restricts dragging to within
				' that group; otherwise, including when there is no manager, tabs may move across
				' groups.
				If Not manager Is Nothing AndAlso manager.IsActiveTabGroupMaximized Then
					Return MdiTabDragStyle.WithinGroup
				End If

				Return MdiTabDragStyle.WithinAndAcrossGroups
			End Get
		End Property

		Public ReadOnly Property TabCloseAction() As MdiTabCloseAction
			Get
				' Custom tabs return None before any setting is consulted, so no settings level
				' can give them a close action.
				If Me.tab.IsCustomTab Then
					Return MdiTabCloseAction.None
				End If

				If Me.tab.HasSettings AndAlso Me.tab.Settings.ShouldSerializeTabCloseAction( ) Then
					Return Me.tab.Settings.TabCloseAction
				End If

				Dim tabGroup As MdiTabGroup = Me.TabGroup

				If Not tabGroup Is Nothing AndAlso tabGroup.HasTabSettings AndAlso tabGroup.TabSettings.ShouldSerializeTabCloseAction( ) Then
					Return tabGroup.TabSettings.TabCloseAction
				End If

				Dim manager As UltraTabbedMdiManager = Nothing

				If Not tabGroup Is Nothing Then
					manager = tabGroup.Manager
				End If

				If Not manager Is Nothing AndAlso manager.HasTabSettings AndAlso manager.TabSettings.ShouldSerializeTabCloseAction( ) Then
					Return manager.TabSettings.TabCloseAction
				End If

				Return MdiTabCloseAction.Close
			End Get
		End Property

		Public ReadOnly Property TabWidth( ) As Integer
			Get
				If Me.tab.HasSettings AndAlso Me.tab.Settings.ShouldSerializeTabWidth( ) Then
					Return Me.tab.Settings.TabWidth
				End If

				Dim tabGroup As MdiTabGroup = Me.TabGroup

				If Not tabGroup Is Nothing AndAlso tabGroup.HasTabSettings AndAlso tabGroup.TabSettings.ShouldSerializeTabWidth( ) Then
					Return tabGroup.TabSettings.TabWidth
				End If

				Dim manager As UltraTabbedMdiManager = Nothing

				If Not tabGroup Is Nothing Then
					manager = tabGroup.Manager
				End If

				If Not manager Is Nothing AndAlso manager.HasTabSettings AndAlso manager.TabSettings.ShouldSerializeTabWidth( ) Then
					Return manager.TabSettings.TabWidth
				End If

				' When no level sets a width, custom tabs use their own width and other tabs get
				' -1.
				If Me.tab.IsCustomTab Then
					Return Me.tab.CustomMdiTab.TabWidth
				End If

				Return -1
			End Get
		End Property

		Public ReadOnly Property DisplayFormIcon( ) As Boolean
			Get
				If Me.tab.HasSettings AndAlso Me.tab.Settings.ShouldSerializeDisplayFormIcon( ) Then
					Return Me.tab.Settings.DisplayFormIcon = DefaultableBoolean.True
				End If

				Dim tabGroup As MdiTabGroup = Me.TabGroup

				If Not tabGroup Is Nothing AndAlso tabGroup.HasTabSettings AndAlso tabGroup.TabSettings.ShouldSerializeDisplayFormIcon( ) Then
					Return tabGroup.TabSettings.DisplayFormIcon = DefaultableBoolean.True
				End If

				Dim manager As UltraTabbedMdiManager = Nothing

				If Not tabGroup Is Nothing Then
					manager = tabGroup.Manager
				End If

				' Unlike the other properties, there is no fallback below the manager: unless the
				' manager explicitly sets True, the form icon is not displayed.
				Return Not manager Is Nothing AndAlso manager.HasTabSettings AndAlso manager.TabSettings.ShouldSerializeDisplayFormIcon( ) AndAlso manager.TabSettings.DisplayFormIcon = DefaultableBoolean.True
			End Get
		End Property

	End Class

End Namespace
