Imports System
Imports System.Diagnostics.CodeAnalysis
Imports Infragistics.Win

Imports Infragistics.Win.UltraWinTabs
Imports Infragistics.Win.Misc
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Drawing.Design
Imports Infragistics.Win.UltraWinTabControl

Imports System.Collections.Generic

Namespace Infragistics.Win.UltraWinTabControl

	Partial Public MustInherit Class UltraTabControlBase
		Inherits UltraControlBase

		#Region "ImageTransparentColor"

		''' <summary>Determines the transparent color for the images used in the control.</summary>
		<LocalizedDescription("LD_UltraTabControlBase_P_ImageTransparentColor")> _
		<LocalizedCategory("LC_Appearance")> _
		Public Property ImageTransparentColor() As Color
			Get
				Return Me._imageTransparentColor
			End Get
			Set(ByVal Value As Color)
				' Color equality compares the name and known-color state as well as ARGB.
				' Assigning an unnamed color with the same ARGB as a named one still stores it and
				' raises a notification.
				If Value <> Me._imageTransparentColor Then
					Me._imageTransparentColor = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.ImageTransparentColor)
				End If
			End Set
		End Property

		''' <summary>
		''' Indicates if the <see cref="ImageTransparentColor"/> property has been modified and should be serialized.
		''' </summary>
		''' <remarks>
		''' <p class="note"><b>Note:</b> This method is intended to be used only by the Visual Studio code generator.</p>
		''' </remarks>
		''' <seealso cref="ImageTransparentColor"/>
		''' <seealso cref="ResetImageTransparentColor"/>
		Protected Function ShouldSerializeImageTransparentColor() As Boolean
			' Color.Transparent is the default, and ResetImageTransparentColor must assign the
			' same value or the designer will keep writing the property.
			Return Me._imageTransparentColor <> Color.Transparent
		End Function

		''' <summary>
		''' Resets the <see cref="ImageTransparentColor"/> to its default value.
		''' </summary>
		''' <remarks>
		''' <p class="note"><b>Note:</b> This method is intended to be used only by the Visual Studio code generator.</p>
		''' </remarks>
		''' <seealso cref="ShouldSerializeImageTransparentColor"/>
		''' <seealso cref="ImageTransparentColor"/>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetImageTransparentColor()
			Me.ImageTransparentColor = Color.Transparent
		End Sub

		#End Region 'ImageTransparentColor

		#Region "InitialSelectedTab"

		''' <summary>
		''' Specifies the tab that will initially be selected when the control is first displayed.
		''' </summary>
		''' <seealso cref="SelectedTab"></seealso>
		<EditorAttribute(GetType(Infragistics.Win.UltraWinTabControl.Design.SelectedTabUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DesignOnlyAttribute(True), DefaultValue(CType(Nothing, String)), EditorBrowsable(EditorBrowsableState.Never)> _
		<LocalizedDescription("LD_UltraTabControlBase_P_InitialSelectedTab")> _
		<LocalizedCategory("LC_Misc")> _
		Public Property InitialSelectedTab() As Infragistics.Win.UltraWinTabControl.UltraTab
			Get
				' A bound control drops its stored initial tab on every read. The value is lost
				' for good, not just hidden, so unbinding later still reports Nothing until it is
				' set again.
				If (Me.IsBound) Then
					Me._initialSelectedTab = Nothing
				End If

				Return Me._initialSelectedTab
			End Get
			Set(ByVal Value As Infragistics.Win.UltraWinTabControl.UltraTab)
				' Only allow the setting of the property at design time
				If Not Me.DesignMode Then
					Throw New ArgumentException(SR.GetString("LE_V2_Exception_4"))
				End If

				Me._initialSelectedTab = Value
			End Set
		End Property

		#End Region 'InitialSelectedTab

		#Region "InterRowSpacing"
		''' <summary>
		''' Sets or gets the space between rows of tabs. 
		''' </summary>
		''' <seealso cref="InterTabSpacing"></seealso>
		''' <seealso cref="MaxVisibleTabRows"></seealso>
		''' <seealso cref="Style"></seealso>
		<LocalizedDescription("LD_UltraTabControlBase_P_InterRowSpacing")> _
		<LocalizedCategory("LC_Appearance")> _
		Public Property InterRowSpacing() As DefaultableInteger
			Get
				Return Me._interRowSpacing
			End Get
			Set(ByVal Value As DefaultableInteger)

				' No range check is made, so any DefaultableInteger is stored, and only a change
				' raises InterRowSpacing.
				If Value <> Me._interRowSpacing Then
					Me._interRowSpacing = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.InterRowSpacing)
				End If
			End Set
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="InterRowSpacing">InterRowSpacing</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="InterRowSpacing"></seealso>
		''' <seealso cref="ResetInterRowSpacing"></seealso>
		Protected Function ShouldSerializeInterRowSpacing() As Boolean
			' Only a DefaultableInteger that is not the default is written to designer code.
			' ResetInterRowSpacing restores DefaultableInteger.Default to match.
			Return Not (Me._interRowSpacing.IsDefault)
		End Function
		''' <summary>
		''' Resets the <seealso cref="InterRowSpacing">InterRowSpacing</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="InterRowSpacing"></seealso>
		''' <seealso cref="ShouldSerializeInterRowSpacing"></seealso>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetInterRowSpacing()
			Me.InterRowSpacing = DefaultableInteger.Default
		End Sub
		#End Region 'InterRowSpacing

		#Region "InterTabSpacing"
		''' <summary>
		''' Sets the minimum distance between consecutive tabs. 
		''' </summary>
		''' <seealso cref="InterRowSpacing">InterRowSpacing</seealso>
		<LocalizedDescription("LD_UltraTabControlBase_P_InterTabSpacing")> _
		<LocalizedCategory("LC_Appearance")> _
		Public Property InterTabSpacing() As DefaultableInteger
			Get
				Return Me._interTabSpacing
			End Get
			Set(ByVal Value As DefaultableInteger)

				' Spacing is stored without a range check. Equal values raise no notification.
				If Value <> Me._interTabSpacing Then
					Me._interTabSpacing = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.InterTabSpacing)
				End If
			End Set
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="InterTabSpacing">InterTabSpacing</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="InterTabSpacing">InterTabSpacing</seealso>
		''' <seealso cref="ResetInterTabSpacing"></seealso>
		Protected Function ShouldSerializeInterTabSpacing() As Boolean
			' Serialization follows DefaultableInteger.IsDefault, matching the value
			' ResetInterTabSpacing assigns.
			Return Not (Me._interTabSpacing.IsDefault)
		End Function
		''' <summary>
		''' Resets the <seealso cref="InterTabSpacing">InterTabSpacing</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="InterTabSpacing">InterTabSpacing</seealso>
		''' <seealso cref="ShouldSerializeInterTabSpacing"></seealso>
		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetInterTabSpacing()
			Me.InterTabSpacing = DefaultableInteger.Default
		End Sub
		#End Region 'InterTabSpacing

		#Region "IsMultiRow"

		''' <summary>
		''' Returns true if the <b>TabLayoutStyle</b> is a configuration that displays multiple rows of tabs, false otherwise
		''' </summary>
		''' <remarks>
		''' <p class="body">The <b>IsMultiRow</b> property returns true if the tabs are displayed and the <see cref="TabLayoutStyle">TabLayoutStyle</see> is equal to one of the following values and false otherwise.</p>
		''' <list type="bullet">
		''' <item><b>MultiRowFixed</b></item>
		''' <item><b>MultiRowAutoSize</b></item>
		''' <item><b>MultiRowSizeToFit</b></item>
		''' <item><b>MultiRowTabsPerRow</b></item>
		''' </list>
		''' </remarks>
		''' <seealso cref="TabLayoutStyle"/>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property IsMultiRow() As Boolean
			Get
				' When no tabs are displayed this is always False, whatever the layout style, so
				' callers cannot use it to read the configured layout alone.
				If False = Me.AreTabsDisplayed Then
					Return False
				End If

				' Only the four MultiRow layout styles count as multi-row. Any layout style added
				' later is treated as single-row unless it is listed here.
				Select Case Me._tabLayoutStyle
					Case Infragistics.Win.UltraWinTabs.TabLayoutStyle.MultiRowAutoSize, _
					 Infragistics.Win.UltraWinTabs.TabLayoutStyle.MultiRowFixed, _
					 Infragistics.Win.UltraWinTabs.TabLayoutStyle.MultiRowSizeToFit, _
					 Infragistics.Win.UltraWinTabs.TabLayoutStyle.MultiRowTabsPerRow
						Return True
					Case Else
						Return False
				End Select
			End Get
		End Property


		#End Region 'IsMultiRow

		#Region "KeyActionMappings"

		''' <summary>
		''' An <see cref="UltraTabControlKeyActionMappingsCollection">collection</see> of key mappings that define the behaviors when a given keystroke is pressed.
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property KeyActionMappings() As UltraTabControlKeyActionMappingsCollection
			Get
				' The collection is created on first access, so callers never get Nothing.
				If Me._keyActionMappings Is Nothing Then
					Me._keyActionMappings = New UltraTabControlKeyActionMappingsCollection
				End If

				Return Me._keyActionMappings
			End Get
		End Property

		#End Region

		#Region "MaxTabWidth"

		''' <summary>
		''' Sets the maximum width of the tabs.
		''' </summary>
		''' <remarks>
		''' <p class="body">The default value is 0. Negative values are not allowed.</p>
		''' </remarks>
		''' <seealso cref="MinTabWidth"></seealso>
		<DefaultValue(0), LocalizedDescription("LD_UltraTabControlBase_P_MaxTabWidth"), LocalizedCategory("LC_Behavior")> _
		Public Property MaxTabWidth() As Integer
			Get
				Return Me._maxTabWidth
			End Get
			Set(ByVal value As Integer)
				' The range check runs only when the value changes, so assigning the current value
				' never throws. Zero is accepted. Negative values throw
				' ArgumentOutOfRangeException before anything is stored.
				If value <> Me._maxTabWidth Then
					' The designer uses the DefaultValue attribute of 0 instead of a
					' ShouldSerialize method, so the attribute must match the field's initial
					' value.
					If value < 0 Then
						Throw New ArgumentOutOfRangeException
					End If

					Me._maxTabWidth = value
					Me.NotifyPropChange(UltraTabControlPropertyId.MaxTabWidth)
				End If
			End Set
		End Property

		#End Region 'MaxTabWidth

		#Region "MaxVisibleTabRows"

		''' <summary>
		''' Specifies the number of rows of tabs that should be visible. Must be greater than zero.
		''' </summary>
		''' <remarks>
		''' <p class="body">The default value is 3.</p>
		''' </remarks>
		''' <seealso cref="InterRowSpacing"></seealso>
		''' <seealso cref="TabLayoutStyle"></seealso>
		<LocalizedDescription("LD_UltraTabControlBase_P_MaxVisibleTabRows")> _
		<LocalizedCategory("LC_Appearance")> _
		Public Property MaxVisibleTabRows() As Integer
			Get
				Return Me._maxVisibleTabRows
			End Get
			Set(ByVal Value As Integer)
				If Value <> Me._maxVisibleTabRows Then
					' At least one row must be visible, so zero and negative values throw before
					' the field or notification is touched.
					If Value < 1 Then
						Throw New ArgumentOutOfRangeException
					End If

					Me._maxVisibleTabRows = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.MaxVisibleTabRows)
				End If
			End Set
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="MaxVisibleTabRows">MaxVisibleTabRows</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="MaxVisibleTabRows"></seealso>
		''' <seealso cref="ResetMaxVisibleTabRows"></seealso>
		Protected Function ShouldSerializeMaxVisibleTabRows() As Boolean
			' The literal 3 is the default and must match ResetMaxVisibleTabRows. Otherwise the
			' designer serializes a freshly reset control.
			Return Not (Me._maxVisibleTabRows = 3)
		End Function
		''' <summary>
		''' Resets the <seealso cref="MaxVisibleTabRows">MaxVisibleTabRows</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="MaxVisibleTabRows"></seealso>
		''' <seealso cref="ShouldSerializeMaxVisibleTabRows"></seealso>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetMaxVisibleTabRows()
			Me.MaxVisibleTabRows = 3
		End Sub
		#End Region 'MaxVisibleTabRows

		#Region "MinTabWidth"

		''' <summary>
		''' Sets the minimum width of the tabs.
		''' </summary>
		''' <remarks>
		''' <p class="body">The default value is 40. Negative values are not allowed.</p>
		''' </remarks>
		''' <seealso cref="MaxTabWidth"></seealso>
		<DefaultValue(40), LocalizedDescription("LD_UltraTabControlBase_P_MinTabWidth"), LocalizedCategory("LC_Behavior")> _
		Public Property MinTabWidth() As Integer
			Get
				Return Me._minTabWidth
			End Get
			Set(ByVal value As Integer)
				If value <> Me._minTabWidth Then
					' Zero is accepted and negatives throw. The check runs only when the value
					' changes. The designer default of 40 comes from the DefaultValue attribute,
					' so it must match the field's initial value.
					If value < 0 Then
						Throw New ArgumentOutOfRangeException
					End If

					Me._minTabWidth = value
					Me.NotifyPropChange(UltraTabControlPropertyId.MinTabWidth)
				End If
			End Set
		End Property

		#End Region 'MinTabWidth

		#Region "NavigationStyle"

		''' <summary>
		''' Determines how to navigate between tabs and controls on a tab and whether or not the tab can receive focus.
		''' </summary>
		<LocalizedDescription("LD_UltraTabControlBase_P_NavigationStyle")> _
		<LocalizedCategory("LC_Behavior")> _
		Public Property NavigationStyle() As NavigationStyle
			Get
				Return Me._navigationStyle
			End Get
			Set(ByVal Value As NavigationStyle)
				If Value <> Me._navigationStyle Then
					' Undefined enum values throw ArgumentException, but only when Value differs
					' from the current setting.
					If False = [Enum].IsDefined(GetType(Infragistics.Win.UltraWinTabControl.NavigationStyle), Value) Then
						Throw New ArgumentException
					End If

					Me._navigationStyle = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.NavigationStyle)
				End If
			End Set
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="NavigationStyle">NavigationStyle</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="NavigationStyle"></seealso>
		''' <seealso cref="ResetNavigationStyle"></seealso>
		Protected Function ShouldSerializeNavigationStyle() As Boolean
			Return Not (Me._navigationStyle = Infragistics.Win.UltraWinTabControl.NavigationStyle.Default)
		End Function
		''' <summary>
		''' Resets the <seealso cref="NavigationStyle">NavigationStyle</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="NavigationStyle"></seealso>
		''' <seealso cref="ShouldSerializeNavigationStyle"></seealso>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetNavigationStyle()
			Me.NavigationStyle = Infragistics.Win.UltraWinTabControl.NavigationStyle.Default
		End Sub
		#End Region 'NavigationStyle

		#Region "MultiRowSelectionStyle"

		''' <summary>
		''' Determines how the tabs will be programatically selected when the tab control is in MultiRow mode.
		''' </summary>
		''' <remarks>
		''' <p class="body"><see cref="MultiRowSelectionStyle">MultiRowSelectionStyle</see> is used when tab control is running in multi-row mode, namely when one of the following tab layout styles are selected MultiRowFixed, MultiRowAutoSize, MultiRowSizeToFit, MultiRowTabsPerRow.</p>
		''' </remarks>
		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraTabControlBase_P_MultiRowSelectionStyle")> _
		Public Property MultiRowSelectionStyle() As Infragistics.Win.UltraWinTabs.MultiRowSelectionStyle
			Get
				Return Me._multiRowSelectionStyle
			End Get
			Set(ByVal Value As Infragistics.Win.UltraWinTabs.MultiRowSelectionStyle)
				If Value <> Me._multiRowSelectionStyle Then
					' Values outside MultiRowSelectionStyle throw ArgumentException.
					' DefaultForStyle is the default used by ShouldSerialize and Reset.
					If False = [Enum].IsDefined(GetType(Infragistics.Win.UltraWinTabs.MultiRowSelectionStyle), Value) Then
						Throw New ArgumentException
					End If

					Me._multiRowSelectionStyle = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.MultiRowSelectionStyle)
				End If
			End Set
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="MultiRowSelectionStyle">MultiRowSelectionStyle</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="MultiRowSelectionStyle"></seealso>
		''' <seealso cref="ResetMultiRowSelectionStyle"></seealso>
		Protected Function ShouldSerializeMultiRowSelectionStyle() As Boolean
			Return Not (Me._multiRowSelectionStyle = Infragistics.Win.UltraWinTabs.MultiRowSelectionStyle.DefaultForStyle)
		End Function
		''' <summary>
		''' Resets the <seealso cref="MultiRowSelectionStyle">MultiRowSelectionStyle</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="MultiRowSelectionStyle"></seealso>
		''' <seealso cref="ShouldSerializeMultiRowSelectionStyle"></seealso>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetMultiRowSelectionStyle()
			Me.MultiRowSelectionStyle = Infragistics.Win.UltraWinTabs.MultiRowSelectionStyle.DefaultForStyle
		End Sub
		#End Region 'MultiRowSelectionStyle

		#Region "ScaleImages"

		''' <summary>
		''' Determines whether or not images used in the tabs are resized if the size of the tabs is decreased.
		''' </summary>
		''' <remarks>
		''' <p class="body">The default setting is <b>Always</b>.</p> 
		''' </remarks>
		<LocalizedDescription("LD_UltraTabControlBase_P_ScaleImages")> _
		<LocalizedCategory("LC_Behavior")> _
		Public Property ScaleImages() As ScaleImage
			Get
				Return Me._scaleImages
			End Get
			Set(ByVal Value As ScaleImage)
				If Value <> Me._scaleImages Then
					' Undefined ScaleImage values throw. Always is the default, and it must stay
					' the same in ShouldSerializeScaleImages and ResetScaleImages.
					If False = [Enum].IsDefined(GetType(ScaleImage), Value) Then
						Throw New ArgumentException
					End If

					Me._scaleImages = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.ScaleImages)
				End If
			End Set
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="ScaleImages">ScaleImages</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="ScaleImages"></seealso>
		''' <seealso cref="ResetScaleImages"></seealso>
		Protected Function ShouldSerializeScaleImages() As Boolean
			Return Not (Me._scaleImages = ScaleImage.Always)
		End Function
		''' <summary>
		''' Resets the <seealso cref="ScaleImages">ScaleImages</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="ScaleImages"></seealso>
		''' <seealso cref="ShouldSerializeScaleImages"></seealso>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetScaleImages()
			Me.ScaleImages = ScaleImage.Always
		End Sub
		#End Region 'ScaleImages

		#Region "ScrollArrowStyle"

		''' <summary>
		''' Determines how the scroll arrows are displayed.
		''' </summary>
		<LocalizedDescription("LD_UltraTabControlBase_P_ScrollArrowStyle")> _
		<LocalizedCategory("LC_Appearance")> _
		Public Property ScrollArrowStyle() As Infragistics.Win.UltraWinTabs.ScrollArrowStyle
			Get
				Return Me._scrollArrowStyle
			End Get
			Set(ByVal Value As Infragistics.Win.UltraWinTabs.ScrollArrowStyle)
				If Value <> Me._scrollArrowStyle Then
					' Undefined ScrollArrowStyle values throw ArgumentException only when they
					' differ from the stored value.
					If False = [Enum].IsDefined(GetType(Infragistics.Win.UltraWinTabs.ScrollArrowStyle), Value) Then
						Throw New ArgumentException
					End If

					Me._scrollArrowStyle = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.ScrollArrowStyle)
				End If
			End Set
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="ScrollArrowStyle">ScrollArrowStyle</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="ScrollArrowStyle"></seealso>
		''' <seealso cref="ResetScrollArrowStyle"></seealso>
		Protected Function ShouldSerializeScrollArrowStyle() As Boolean
			Return Not (Me._scrollArrowStyle = Infragistics.Win.UltraWinTabs.ScrollArrowStyle.Default)
		End Function
		''' <summary>
		''' Resets the <seealso cref="ScrollArrowStyle">ScrollArrowStyle</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="ScrollArrowStyle"></seealso>
		''' <seealso cref="ShouldSerializeScrollArrowStyle"></seealso>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetScrollArrowStyle()
			Me.ScrollArrowStyle = Infragistics.Win.UltraWinTabs.ScrollArrowStyle.Default
		End Sub
		#End Region 'ScrollArrowStyle

		#Region "ScrollButtonAppearance"

		''' <summary>
		''' Returns or sets the <see cref="AppearanceBase">appearance</see> used for the scroll buttons.
		''' </summary>
		<DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible), LocalizedDescription("LD_UltraTabControlBase_P_ScrollButtonAppearance"), LocalizedCategory("LC_Appearance")> _
		Public Property ScrollButtonAppearance() As AppearanceBase
			Get
				' The holder is created on first access, and the change handler is attached
				' exactly once, at creation. Creating the holder anywhere else would need the same
				' AddHandler, or sub-property changes would go unnoticed.
				If Me.scrollButtonAppearanceHolder Is Nothing Then
					Me.scrollButtonAppearanceHolder = New AppearanceHolder
					AddHandler Me.scrollButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				'Update the collection every time that we give out the appearance holder
				Me.scrollButtonAppearanceHolder.Collection = Me.Appearances
				' Collection is reassigned on every read, so the returned appearance is resolved
				' against the current Appearances collection even if that collection was replaced.
				Return Me.scrollButtonAppearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' The assignment is skipped only when a holder exists, already has an appearance,
				' and Value is that same reference. Every other case stores the value and raises a
				' change notice, including assigning the same object to a holder that had none.
				If Me.scrollButtonAppearanceHolder Is Nothing OrElse Not Me.scrollButtonAppearanceHolder.HasAppearance OrElse Not Value Is Me.scrollButtonAppearanceHolder.Appearance Then
					If Me.scrollButtonAppearanceHolder Is Nothing Then
						Me.scrollButtonAppearanceHolder = New AppearanceHolder
						AddHandler Me.scrollButtonAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If
					'Update the collection every time that we give out the appearance holder
					Me.scrollButtonAppearanceHolder.Collection = Me.Appearances
					Me.scrollButtonAppearanceHolder.Appearance = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.ScrollButtonAppearance)
				End If
			End Set
		End Property
		''' <summary>
		''' Returns true if a <seealso cref="ScrollButtonAppearance">ScrollButtonAppearance</seealso> has been assigned.
		''' </summary>
		''' <seealso cref="ScrollButtonAppearance"></seealso>
		''' <seealso cref="ResetScrollButtonAppearance"></seealso>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property HasScrollButtonAppearance() As Boolean
			Get
				Return Not Me.scrollButtonAppearanceHolder Is Nothing AndAlso Me.scrollButtonAppearanceHolder.HasAppearance
			End Get
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="ScrollButtonAppearance">ScrollButtonAppearance</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="ScrollButtonAppearance"></seealso>
		''' <seealso cref="ResetScrollButtonAppearance"></seealso>
		Protected Function ShouldSerializeScrollButtonAppearance() As Boolean
			' The appearance is written to designer code only when one has been assigned and the
			' holder itself reports non-default content. Checking HasScrollButtonAppearance first
			' avoids creating a holder just to answer.
			Return Me.HasScrollButtonAppearance AndAlso Me.scrollButtonAppearanceHolder.ShouldSerialize()
		End Function
		''' <summary>
		''' Resets the <seealso cref="ScrollButtonAppearance">ScrollButtonAppearance</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="ScrollButtonAppearance"></seealso>
		''' <seealso cref="ShouldSerializeScrollButtonAppearance"></seealso>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetScrollButtonAppearance()
			' Resetting when nothing was assigned does nothing and raises no notification, so a
			' reset never creates the holder.
			If Me.HasScrollButtonAppearance Then
				Me.scrollButtonAppearanceHolder.Reset()
				Me.NotifyPropChange(UltraTabControlPropertyId.ScrollButtonAppearance)
			End If
		End Sub
		#End Region 'ScrollButtonAppearance

		#Region "ScrollButtons"

		''' <summary>
		''' Determines the placement of the arrows used to scroll through the tabs.
		''' </summary>
		''' <seealso cref="ShowTabListButton"></seealso>
		<LocalizedDescription("LD_UltraTabControlBase_P_ScrollButtons")> _
		<LocalizedCategory("LC_Behavior")> _
		Public Property ScrollButtons() As Infragistics.Win.UltraWinTabs.TabScrollButtons
			Get
				Return Me._scrollButtons
			End Get
			Set(ByVal Value As Infragistics.Win.UltraWinTabs.TabScrollButtons)
				If Value <> Me._scrollButtons Then
					' Undefined TabScrollButtons values throw. Automatic is the default shared by
					' ShouldSerialize and Reset.
					If False = [Enum].IsDefined(GetType(Infragistics.Win.UltraWinTabs.TabScrollButtons), Value) Then
						Throw New ArgumentException
					End If

					Me._scrollButtons = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.ScrollButtons)
				End If
			End Set
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="ScrollButtons">ScrollButtons</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="ScrollButtons"></seealso>
		''' <seealso cref="ResetScrollButtons"></seealso>
		Protected Function ShouldSerializeScrollButtons() As Boolean
			Return Not (Me._scrollButtons = Infragistics.Win.UltraWinTabs.TabScrollButtons.Automatic)
		End Function
		''' <summary>
		''' Resets the <seealso cref="ScrollButtons">ScrollButtons</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="ScrollButtons"></seealso>
		''' <seealso cref="ShouldSerializeScrollButtons"></seealso>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetScrollButtons()
			Me.ScrollButtons = Infragistics.Win.UltraWinTabs.TabScrollButtons.Automatic
		End Sub
		#End Region 'ScrollButtons

		#Region "ScrollButtonStyle"

		''' <summary>
		''' Specifies the <see cref="UIElementButtonStyle">style</see> of the scroll buttons.
		''' </summary>
		<LocalizedDescription("LD_UltraTabControlBase_P_ScrollButtonStyle")> _
		<LocalizedCategory("LC_Appearance")> _
		Public Property ScrollButtonStyle() As UIElementButtonStyle
			Get
				Return Me._scrollButtonStyle
			End Get
			Set(ByVal Value As UIElementButtonStyle)
				If Value <> Me._scrollButtonStyle Then
					' Undefined UIElementButtonStyle values throw ArgumentException.
					If False = [Enum].IsDefined(GetType(UIElementButtonStyle), Value) Then
						Throw New ArgumentException
					End If

					Me._scrollButtonStyle = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.ScrollButtonStyle)
				End If
			End Set
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="ScrollButtonStyle">ScrollButtonStyle</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="ScrollButtonStyle"></seealso>
		''' <seealso cref="ResetScrollButtonStyle"></seealso>
		Protected Function ShouldSerializeScrollButtonStyle() As Boolean
			Return Not (Me._scrollButtonStyle = UIElementButtonStyle.Default)
		End Function
		''' <summary>
		''' Resets the <seealso cref="ScrollButtonStyle">ScrollButtonStyle</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="ScrollButtonStyle"></seealso>
		''' <seealso cref="ShouldSerializeScrollButtonStyle"></seealso>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetScrollButtonStyle()
			Me.ScrollButtonStyle = UIElementButtonStyle.Default
		End Sub
		#End Region 'ScrollButtonStyle

		#Region "ScrollButtonTypes"

		''' <summary>
		''' Defines which set of buttons will be used to navigate the tabs.
		''' </summary>
		<LocalizedDescription("LD_UltraTabControlBase_P_ScrollButtonTypes")> _
		<LocalizedCategory("LC_Behavior")> _
		Public Property ScrollButtonTypes() As Infragistics.Win.UltraWinTabs.ScrollButtonTypes
			Get
				Return Me._scrollButtonTypes
			End Get
			Set(ByVal Value As Infragistics.Win.UltraWinTabs.ScrollButtonTypes)
				If Value <> Me._scrollButtonTypes Then
					' No IsDefined check runs here, because ScrollButtonTypes is a flags value.
					' Combined bits are stored as given.
					Me._scrollButtonTypes = Value ' This goes through the bitflags so no need to IsDefined on Value
					Me.NotifyPropChange(UltraTabControlPropertyId.ScrollButtonTypes)
				End If
			End Set
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="ScrollButtonTypes">ScrollButtonTypes</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="ScrollButtonTypes"></seealso>
		''' <seealso cref="ResetScrollButtonTypes"></seealso>
		Protected Function ShouldSerializeScrollButtonTypes() As Boolean
			Return Not (Me._scrollButtonTypes = Infragistics.Win.UltraWinTabs.ScrollButtonTypes.Default)
		End Function
		''' <summary>
		''' Resets the <seealso cref="ScrollButtonTypes">ScrollButtonTypes</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="ScrollButtonTypes"></seealso>
		''' <seealso cref="ShouldSerializeScrollButtonTypes"></seealso>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetScrollButtonTypes()
			Me.ScrollButtonTypes = Infragistics.Win.UltraWinTabs.ScrollButtonTypes.Default
		End Sub
		#End Region 'ScrollButtonTypes

		#Region "ScrollTrackAppearance"

		''' <summary>
		''' Returns or sets the appearance used when the scroll bar is displayed.
		''' </summary>
		<DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible)> _
		<LocalizedDescription("LD_UltraTabControlBase_P_ScrollTrackAppearance")> _
		<LocalizedCategory("LC_Appearance")> _
		Public Property ScrollTrackAppearance() As AppearanceBase
			Get
				' The holder is created lazily with its handler attached once. Later reads only
				' refresh Collection.
				If Me.scrollTrackAppearanceHolder Is Nothing Then
					Me.scrollTrackAppearanceHolder = New AppearanceHolder
					AddHandler Me.scrollTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				'Update the collection every time that we give out the appearance holder
				Me.scrollTrackAppearanceHolder.Collection = Me.Appearances
				Return Me.scrollTrackAppearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' The same skip rule applies as for ScrollButtonAppearance: the write and notice
				' are skipped only for the identical, already assigned reference.
				If Me.scrollTrackAppearanceHolder Is Nothing OrElse Not Me.scrollTrackAppearanceHolder.HasAppearance OrElse Not Value Is Me.scrollTrackAppearanceHolder.Appearance Then
					If Me.scrollTrackAppearanceHolder Is Nothing Then
						Me.scrollTrackAppearanceHolder = New AppearanceHolder
						AddHandler Me.scrollTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If
					'Update the collection every time that we give out the appearance holder
					Me.scrollTrackAppearanceHolder.Collection = Me.Appearances
					Me.scrollTrackAppearanceHolder.Appearance = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.ScrollTrackAppearance)
				End If
			End Set
		End Property
		''' <summary>
		''' Returns true if a <seealso cref="ScrollTrackAppearance">ScrollTrackAppearance</seealso> has been assigned.
		''' </summary>
		''' <seealso cref="ScrollTrackAppearance"></seealso>
		''' <seealso cref="ResetScrollTrackAppearance"></seealso>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property HasScrollTrackAppearance() As Boolean
			Get
				Return Not Me.scrollTrackAppearanceHolder Is Nothing AndAlso Me.scrollTrackAppearanceHolder.HasAppearance
			End Get
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="ScrollTrackAppearance">ScrollTrackAppearance</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="ScrollTrackAppearance"></seealso>
		''' <seealso cref="ResetScrollTrackAppearance"></seealso>
		Protected Function ShouldSerializeScrollTrackAppearance() As Boolean
			Return Me.HasScrollTrackAppearance AndAlso Me.scrollTrackAppearanceHolder.ShouldSerialize()
		End Function
		''' <summary>
		''' Resets the <seealso cref="ScrollTrackAppearance">ScrollTrackAppearance</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="ScrollTrackAppearance"></seealso>
		''' <seealso cref="ShouldSerializeScrollTrackAppearance"></seealso>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetScrollTrackAppearance()
			' The track holder is reset and the notice raised only when an appearance has been
			' assigned.
			If Me.HasScrollTrackAppearance Then
				Me.scrollTrackAppearanceHolder.Reset()
				Me.NotifyPropChange(UltraTabControlPropertyId.ScrollTrackAppearance)
			End If
		End Sub
		#End Region 'ScrollTrackAppearance

		#Region "ScrollTrackExtent"

		''' <summary>
		''' Defines the extent of the scroll track. Negative values are not allowed.
		''' </summary>
		<LocalizedDescription("LD_UltraTabControlBase_P_ScrollTrackExtent")> _
		<LocalizedCategory("LC_Appearance")> _
		<DefaultValue(0)> _
		Public Property ScrollTrackExtent() As Integer
			Get
				Return Me._scrollTrackExtent
			End Get
			Set(ByVal Value As Integer)
				If Value <> Me._scrollTrackExtent Then
					' Zero is allowed and negatives throw. There is no ShouldSerialize or Reset
					' pair, so the designer relies on the DefaultValue attribute of 0.
					If Value < 0 Then
						Throw New ArgumentOutOfRangeException
					End If

					Me._scrollTrackExtent = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.ScrollTrackExtent)
				End If
			End Set
		End Property

		#End Region 'ScrollTrackExtent

		#Region "SelectedTab"

		''' <summary>
		''' Determines which tab is currently displayed and selected.
		''' </summary>
		''' <value>If the control has not been initialized yet, the get will return the persisted selected tab. Otherwise the getter will return the actual selected tab.</value>
		''' <seealso cref="InitialSelectedTab"></seealso>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		<EditorAttribute(GetType(Infragistics.Win.UltraWinTabControl.Design.SelectedTabUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
		<LocalizedCategory("LC_Misc")> _
		<LocalizedDescription("LD_UltraTabControlBase_P_SelectedTab")> _
		Public Property SelectedTab() As Infragistics.Win.UltraWinTabControl.UltraTab
			Get
				' Before initialization finishes, or while a delayed initialize is pending, the
				' tab manager's selection is not yet meaningful. The getter returns the persisted
				' tab instead, so designer deserialization can read back what it just assigned.
				If Not Me.Initialized OrElse Me.delayedInitializePending Then
					Return Me.persistedSelectedTab
				End If

				' Access the tabmanager directly so we don't create it
				' if it's not already created (like if the handle isn't created).
				If Me.DesignMode AndAlso Me.IsBound Then
					' In design mode a bound control must show no selection. Reading this property
					' clears any selected item on the tab manager as a side effect, so a getter
					' call can change state here.
					If Not Me.TabManager.SelectedTabItem Is Nothing Then
						Me.TabManager.SelectedTabItem = Nothing
					End If

					Return Nothing
				End If

				' TryCast yields Nothing when the selected tab item is not an UltraTab, so callers
				' must handle Nothing even when the tab manager has a selection.
				Return TryCast(Me.TabManager.SelectedTabItem, UltraTab)
			End Get
			Set(ByVal value As Infragistics.Win.UltraWinTabControl.UltraTab)
				Me.SetSelectedTab(value)
			End Set
		End Property

		#End Region 'SelectedTab

		#Region "SelectedTabAppearance"

		''' <summary>
		''' Returns or sets the <see cref="AppearanceBase">appearance</see> used for the selected tab.
		''' </summary>
		<DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible), LocalizedDescription("LD_UltraTabControlBase_P_SelectedTabAppearance"), LocalizedCategory("LC_Appearance")> _
		Public Property SelectedTabAppearance() As AppearanceBase
			Get
				' The selected-tab holder is created lazily with its handler attached once.
				' Collection is refreshed on every read.
				If Me.selectedTabAppearanceHolder Is Nothing Then
					Me.selectedTabAppearanceHolder = New AppearanceHolder
					AddHandler Me.selectedTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				'Update the collection every time that we give out the appearance holder
				Me.selectedTabAppearanceHolder.Collection = Me.Appearances
				Return Me.selectedTabAppearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' Only reassigning the identical, already assigned appearance is a no-op. Any
				' other value updates the holder and raises SelectedTabAppearance.
				If Me.selectedTabAppearanceHolder Is Nothing OrElse Not Me.selectedTabAppearanceHolder.HasAppearance OrElse Not Value Is Me.selectedTabAppearanceHolder.Appearance Then
					If Me.selectedTabAppearanceHolder Is Nothing Then
						Me.selectedTabAppearanceHolder = New AppearanceHolder
						AddHandler Me.selectedTabAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If
					'Update the collection every time that we give out the appearance holder
					Me.selectedTabAppearanceHolder.Collection = Me.Appearances
					Me.selectedTabAppearanceHolder.Appearance = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.SelectedTabAppearance)
				End If
			End Set
		End Property
		''' <summary>
		''' Returns true if a <seealso cref="SelectedTabAppearance">SelectedTabAppearance</seealso> has been assigned.
		''' </summary>
		''' <seealso cref="SelectedTabAppearance"></seealso>
		''' <seealso cref="ResetSelectedTabAppearance"></seealso>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property HasSelectedTabAppearance() As Boolean
			Get
				Return Not Me.selectedTabAppearanceHolder Is Nothing AndAlso Me.selectedTabAppearanceHolder.HasAppearance
			End Get
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="SelectedTabAppearance">SelectedTabAppearance</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="SelectedTabAppearance"></seealso>
		''' <seealso cref="ResetSelectedTabAppearance"></seealso>
		Protected Function ShouldSerializeSelectedTabAppearance() As Boolean
			Return Me.HasSelectedTabAppearance AndAlso Me.selectedTabAppearanceHolder.ShouldSerialize()
		End Function
		''' <summary>
		''' Resets the <seealso cref="SelectedTabAppearance">SelectedTabAppearance</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="SelectedTabAppearance"></seealso>
		''' <seealso cref="ShouldSerializeSelectedTabAppearance"></seealso>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetSelectedTabAppearance()
			' Resetting without an assigned appearance raises no notification.
			If Me.HasSelectedTabAppearance Then
				Me.selectedTabAppearanceHolder.Reset()
				Me.NotifyPropChange(UltraTabControlPropertyId.SelectedTabAppearance)
			End If
		End Sub
		#End Region 'SelectedTabAppearance

		#Region "SharedControls"

		''' <summary>
		''' Returns the collection of shared controls. Controls are added to this collection to indicate that they should only be created once and shared by the tabs.
		''' </summary>
		''' <seealso cref="SharedControlsPage">SharedControlsPage</seealso>
		<DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content), Browsable(False)> _
		Public ReadOnly Property SharedControls() As SharedControlsCollection
			Get
				' The collection is created on first access and never returns Nothing. Its change
				' handler is wired once here, so sub-object changes surface through
				' SubObjectPropChangeHandler.
				If Me._sharedControls Is Nothing Then
					Me._sharedControls = New SharedControlsCollection(Me, Nothing)
					AddHandler Me._sharedControls.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If
				Return Me._sharedControls
			End Get
		End Property
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Protected Function ShouldSerializeSharedControls() As Boolean
			' This checks the field rather than the property, so deciding serialization never
			' creates the collection. An empty collection is not serialized.
			Return Not (Me._sharedControls Is Nothing) AndAlso Me._sharedControls.Count > 0
		End Function
		#End Region 'SharedControls

		#Region "SharedControlsPage"

		''' <summary>
		''' Returns the page to which shared controls are added when the <see cref="SharedControls">SharedControls</see> collection is in use.
		''' </summary>
		''' <seealso cref="SharedControls"></seealso>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property SharedControlsPage() As UltraTabSharedControlsPage
			Get
				If Me._sharedControlsPage Is Nothing Then
					' CreateTabPage may return a page of another type. TryCast then leaves the
					' field Nothing, no page is added, and the next read tries to create one
					' again.
					Me._sharedControlsPage = TryCast(Me.CreateTabPage(Nothing), UltraTabSharedControlsPage)

					'If we've created the tab page then add it to the control collection
					If Not (Me._sharedControlsPage Is Nothing) Then
						Try
							' An InvalidOperationException from Controls.Add is swallowed. The
							' page stays cached even though it may not be in the Controls
							' collection.
							Me.Controls.Add(Me._sharedControlsPage)
						Catch ex As InvalidOperationException
						End Try
					End If
				End If

				Return Me._sharedControlsPage
			End Get
			Set(ByVal Value As UltraTabSharedControlsPage)
				' Assigning the page that is already held does nothing. This also covers assigning
				' Nothing when no page exists, so past this point Value is never Nothing.
				If Value Is Me._sharedControlsPage Then
					Return
				End If

				' Only one shared controls page may ever be attached. Once a page exists,
				' assigning a different page, or Nothing, throws instead of replacing it.
				If Not Me._sharedControlsPage Is Nothing Then
					Throw New InvalidOperationException(SR.GetString("LE_V2_Exception_6"))
				End If

				Me._sharedControlsPage = Value
				Me._sharedControlsPage.InitializeTabControl(Me)

				' While the control is initializing, TabPageRect may not reflect the final layout.
				' Sizing is skipped then and left to a later layout pass.
				If Not Me.Initializing Then
					Me.ResizeTabPage(Me._sharedControlsPage, Me.TabPageRect)
				End If

				' Since we don't want to expose the CreateInstance on the UltraTabSharedControlsPage
				' and we are not assuming that it returns the correct type, we have implemented
				' this sort of inside-out initialization by so that the instance can optionally
				' be created before we call initialize
				If Not (Me._sharedControlsPage Is Nothing) Then
					Me._sharedControlsPage.InitializeTabControl(Me)
				End If
			End Set
		End Property

		#End Region 'SharedControlsPage

		#Region "ShowButtonSeparators"

		''' <summary>
		''' Determines if separators will be displayed between the buttons.
		''' </summary>
		<LocalizedDescription("LD_UltraTabControlBase_P_ShowButtonSeparators")> _
		<LocalizedCategory("LC_Behavior")> _
		Public Property ShowButtonSeparators() As Boolean
			Get
				Return Me._showButtonSeparators
			End Get
			Set(ByVal Value As Boolean)
				If Value <> Me._showButtonSeparators Then
					Me._showButtonSeparators = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.ShowButtonSeparators)
				End If
			End Set
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="ShowButtonSeparators">ShowButtonSeparators</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="ShowButtonSeparators"></seealso>
		''' <seealso cref="ResetShowButtonSeparators"></seealso>
		Protected Function ShouldSerializeShowButtonSeparators() As Boolean
			' The default is False, so only True is written to designer code.
			Return Me._showButtonSeparators
		End Function
		''' <summary>
		''' Resets the <seealso cref="ShowButtonSeparators">ShowButtonSeparators</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="ShowButtonSeparators"></seealso>
		''' <seealso cref="ShouldSerializeShowButtonSeparators"></seealso>
		<EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
		Public Sub ResetShowButtonSeparators()
			Me.ShowButtonSeparators = False
		End Sub
		#End Region 'ShowButtonSeparators

		#Region "ShowPartialTabs"

		''' <summary>
		''' Determines whether partially visible tabs are displayed at the edges of the tab control area.
		''' </summary>
		''' <remarks>
		''' <p class="body">When the property is left at its default value, partial tabs are shown unless the <see cref="ViewStyle">ViewStyle</see> is set to <b>VisualStudio2005</b>.</p>
		''' </remarks>
		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraTabControlBase_P_ShowPartialTabs")> _
		Public Property ShowPartialTabs() As DefaultableBoolean
			Get
				Return Me._showPartialTabs
			End Get
			Set(ByVal Value As DefaultableBoolean)

				' An unchanged value returns before validation, so reassigning the current value
				' neither throws nor raises a notification.
				If Me._showPartialTabs = Value Then Return

				' Unlike the enum properties that throw a plain ArgumentException, this throws
				' InvalidEnumArgumentException, carrying the invalid integer and the enum type.
				If Not [Enum].IsDefined(GetType(DefaultableBoolean), CType(Value, [Enum])) Then
					Throw New InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CType(Value, Integer), GetType(DefaultableBoolean))
				End If

				Me._showPartialTabs = Value
				Me.NotifyPropChange(UltraTabControlPropertyId.ShowPartialTabs)
			End Set
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="ShowPartialTabs">ShowPartialTabs</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="ShowPartialTabs"></seealso>
		''' <seealso cref="ResetShowPartialTabs"></seealso>
		Protected Function ShouldSerializeShowPartialTabs() As Boolean
			' This reads through the property, so an override of ShowPartialTabs would also change
			' what ShowPartialTabsResolved treats as explicit.
			Return Me.ShowPartialTabs <> DefaultableBoolean.Default
		End Function
		''' <summary>
		''' Resets the <seealso cref="ShowPartialTabs">ShowPartialTabs</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="ShowPartialTabs"></seealso>
		''' <seealso cref="ShouldSerializeShowPartialTabs"></seealso>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetShowPartialTabs()
			Me.ShowPartialTabs = DefaultableBoolean.Default
		End Sub

		''' <summary>
		''' Returns the resolved show partial tabs value.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property ShowPartialTabsResolved() As Boolean
			Get
				' An explicit True or False always wins. With Default, partial tabs show for every
				' ViewStyle except VisualStudio2005. For example, Default with VisualStudio2005
				' gives False, and Default with any other view style gives True.
				If Me.ShouldSerializeShowPartialTabs() Then Return Me.ShowPartialTabs = DefaultableBoolean.True
				If Me.ViewStyle <> Infragistics.Win.UltraWinTabControl.ViewStyle.VisualStudio2005 Then Return True
				Return False
			End Get
		End Property


		#End Region 'ShowPartialTabs

		#Region "ShowTabListButton"

		''' <summary>
		''' Shows or hides DropDown list of tabs.
		''' </summary>
		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraTabControlBase_P_ShowTabListButton")> _
		Public Property ShowTabListButton() As DefaultableBoolean
			Get
				Return Me._showTabListButton
			End Get
			Set(ByVal value As DefaultableBoolean)

				' An unchanged value returns early, before any validation or notification.
				If Me._showTabListButton = value Then Return

				' Values outside DefaultableBoolean throw InvalidEnumArgumentException with the
				' rejected integer.
				If Not [Enum].IsDefined(GetType(DefaultableBoolean), CType(value, [Enum])) Then
					Throw New InvalidEnumArgumentException(SR.GetString(Nothing, "LE_V2_Exception_8"), CType(value, Integer), GetType(DefaultableBoolean))
				End If

				Me._showTabListButton = value
				Me.NotifyPropChange(UltraTabControlPropertyId.ShowTabListButton)
			End Set
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="ShowTabListButton">ShowTabListButton</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="ShowTabListButton"></seealso>
		''' <seealso cref="ResetShowTabListButton"></seealso>
		Protected Function ShouldSerializeShowTabListButton() As Boolean
			' Any explicit True or False is serialized. Only Default is omitted, and Default is
			' what makes ShowTabListButtonResolved depend on ViewStyle.
			Return Me.ShowTabListButton <> DefaultableBoolean.Default
		End Function
		''' <summary>
		''' Resets the <seealso cref="ShowTabListButton">ShowTabListButton</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="ShowTabListButton"></seealso>
		''' <seealso cref="ShouldSerializeShowTabListButton"></seealso>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetShowTabListButton()
			Me.ShowTabListButton = DefaultableBoolean.Default
		End Sub


		''' <summary>
		''' Returns the resolved show tabs dropdown button
		''' </summary>
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
		Public ReadOnly Property ShowTabListButtonResolved() As Boolean
			Get
				' The default here is the reverse of ShowPartialTabsResolved. An explicit value
				' wins, and Default shows the list button only for VisualStudio2005. For example,
				' Default with any other view style gives False.
				If Me.ShouldSerializeShowTabListButton() Then Return Me.ShowTabListButton = DefaultableBoolean.True

				If Me.ViewStyle <> Infragistics.Win.UltraWinTabControl.ViewStyle.VisualStudio2005 Then Return False

				' If this property is Default, then the button should be visible in VS mode
				Return True
			End Get
		End Property

		#End Region 'ShowTabListButton

		#Region "ShowToolTips"

		''' <summary>
		''' Determines if the tooltips are displayed for the tabs.
		''' </summary>
		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraTabControlBase_P_ShowToolTips")> _
		Public Property ShowToolTips() As Boolean
			Get
				Return Me._showToolTips
			End Get
			Set(ByVal Value As Boolean)

				If Value <> Me._showToolTips Then
					Me._showToolTips = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.ShowToolTips)
				End If
			End Set
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="ShowToolTips">ShowToolTips</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="ShowToolTips"></seealso>
		''' <seealso cref="ResetShowToolTips"></seealso>
		Protected Function ShouldSerializeShowToolTips() As Boolean
			' The default is True, so only False is written to designer code. This must agree with
			' ResetShowToolTips.
			Return Not (Me._showToolTips)
		End Function
		''' <summary>
		''' Resets the <seealso cref="ShowToolTips">ShowToolTips</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="ShowToolTips"></seealso>
		''' <seealso cref="ShouldSerializeShowToolTips"></seealso>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetShowToolTips()
			Me.ShowToolTips = True
		End Sub
		#End Region 'ShowToolTips

		#Region "SpaceAfterTabs"

		''' <summary>
		''' Specifies the distance, in pixels, after the last tab. Negative values are not allowed.
		''' </summary>
		<LocalizedDescription("LD_UltraTabControlBase_P_SpaceAfterTabs"), LocalizedCategory("LC_Appearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		DefaultValue(GetType(DefaultableInteger), "")> _
		Public Property SpaceAfterTabs() As DefaultableInteger
			Get
				Return Me._spaceAfterTabs
			End Get
			Set(ByVal Value As DefaultableInteger)
				' The comparison goes through the property getter, and the range check runs on the
				' Integer conversion of Value only when the value changes. There is no
				' ShouldSerialize or Reset pair, so the designer relies on the DefaultValue
				' attribute.
				If (Me.SpaceAfterTabs <> Value) Then
					If (CInt(Value) < 0) Then
						Throw New ArgumentOutOfRangeException
					End If

					Me._spaceAfterTabs = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.SpaceAfterTabs)
				End If
			End Set
		End Property

		#End Region 'SpaceAfterTabs

		#Region "SpaceBeforeTabs"

		''' <summary>
		''' Specifies the distance, in pixels, before the first tab. Negative values are not allowed.
		''' </summary>
		<LocalizedDescription("LD_UltraTabControlBase_P_SpaceBeforeTabs"), LocalizedCategory("LC_Appearance")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
		DefaultValue(GetType(DefaultableInteger), "")> _
		Public Property SpaceBeforeTabs() As DefaultableInteger
			Get
				Return Me._spaceBeforeTabs
			End Get
			Set(ByVal Value As DefaultableInteger)
				' Same rule as SpaceAfterTabs: a changed value whose Integer conversion is
				' negative throws before it is stored.
				If (Me.SpaceBeforeTabs <> Value) Then
					If (CInt(Value) < 0) Then
						Throw New ArgumentOutOfRangeException
					End If

					Me._spaceBeforeTabs = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.SpaceBeforeTabs)
				End If
			End Set
		End Property

		#End Region 'SpaceBeforeTabs

		#Region "Style"

		''' <summary>
		''' Determines the style of the tabs and the tab control.
		''' </summary>
		''' <remarks>
		''' <p class="body">When the property is left at its default value, the style is resolved from the current <see cref="ViewStyle">ViewStyle</see>.</p>
		''' </remarks>
		<LocalizedDescription("LD_UltraTabControlBase_P_Style")> _
		<LocalizedCategory("LC_Behavior")> _
		Public Property Style() As UltraTabControlStyle
			Get
				Return Me._style
			End Get
			Set(ByVal Value As UltraTabControlStyle)
				If Value <> Me._style Then
					' Undefined UltraTabControlStyle values throw ArgumentException, and only a
					' change raises a notification.
					If False = [Enum].IsDefined(GetType(UltraTabControlStyle), Value) Then
						Throw New ArgumentException
					End If

					Me._style = Value
					Me.NotifyPropChange(UltraTabControlPropertyId.Style)
				End If
			End Set
		End Property
		''' <summary>
		''' Returns true if the <seealso cref="Style">Style</seealso> property is not set to its default value.
		''' </summary>
		''' <seealso cref="Style"></seealso>
		''' <seealso cref="ResetStyle"></seealso>
		Protected Function ShouldSerializeStyle() As Boolean
			' Default means the style is resolved from the view style. Any explicit style is
			' serialized.
			Return Not (Me._style = UltraTabControlStyle.Default)
		End Function
		''' <summary>
		''' Resets the <seealso cref="Style">Style</seealso> property to its default value.
		''' </summary>
		''' <seealso cref="Style"></seealso>
		''' <seealso cref="ShouldSerializeStyle"></seealso>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetStyle()
			Me.Style = UltraTabControlStyle.Default
		End Sub

		''' <summary>
		''' Returns what the style on the UltraTabControl will be at runtime.
		''' </summary>
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property StyleResolved() As UltraTabControlStyle
			Get
				' With Default, the style comes from DefaultStyleForCurrentViewStyle, so changing
				' ViewStyle can change the resolved style without Style itself changing.
				If Me.Style = UltraTabControlStyle.Default Then Return Me.DefaultStyleForCurrentViewStyle

				Return Me.Style
			End Get
		End Property


		#End Region 'Style

	End Class
End Namespace
