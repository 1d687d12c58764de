' Provides two abstract Windows Forms control bases: one keeps appearance, hot-tracking, image,
' mnemonic and padding settings and resolves them into AppearanceData for drawing, and one derived
' from it sizes the control to fit its image and caption. Property setters ignore unchanged
' values, store the new one and call NotifyPropChange. Appearance objects report their own changes
' through one shared handler, which dirties the UI elements and forwards the notification. Mouse
' enter and leave toggle a flag that ResolveAppearance reads to layer the hot-track appearance
' over the normal appearance and built-in defaults. In the auto-size class, a cached preferred
' size is marked stale on text, property and bounds changes, recomputed by the derived class, and
' applied through SetBoundsCore, or deferred until EndUpdate while an update is in progress.
#Region "Imports"

Imports System.ComponentModel.Design.Serialization
Imports System.ComponentModel.Design
Imports System.ComponentModel
Imports System.Drawing.Design
Imports Infragistics.Shared

#End Region

Namespace Infragistics.Win.Misc
	''' <summary>
	''' Base class from which custom Infragistics Misc controls are derived.
	''' </summary>
	Public MustInherit Class ControlBase
		Inherits UltraControlBase
		Implements IImageListProvider

#Region "Constants"

		''' <summary>
		''' Also used as the DefaultValue attribute argument of HotTracking, so the field
		''' initializer and the designer default stay in step.
		''' </summary>
		Private Const HotTrackingDefault As Boolean = False
		Private Const WrapTextDefault As Boolean = True
		''' <summary>
		''' Never assigned, so it holds the default Size (0,0); an ImageSize equal to it means the
		''' image's own size is used, as GetImageSize shows.
		''' </summary>
		Private Shared ReadOnly ImageSizeDefault As Size
		Private Const UseMnemonicDefault As Boolean = True
		''' <summary>
		''' Never assigned, so it is (0,0). ShouldSerializePadding and ResetPadding compare against
		''' and restore this value.
		''' </summary>
		Private Shared ReadOnly PaddingDefault As Size

#End Region

#Region "Member Variables"

		''' <summary>
		''' Created lazily by SubObjectPropChangeHandler so that one delegate instance is used for
		''' every AddHandler and the matching RemoveHandler in Dispose.
		''' </summary>
		Private m_subObjectPropChangeHandler As Infragistics.Shared.SubObjectPropChangeEventHandler = Nothing

		Private m_appearances As AppearancesCollection = Nothing
		Private m_appearanceHolder As AppearanceHolder = Nothing
		''' <summary>
		''' Holds the appearance layered on top while the mouse is over the control and HotTracking
		''' is on; created lazily like m_appearanceHolder.
		''' </summary>
		Private hotTrackAppearanceHolder As AppearanceHolder = Nothing
		Private m_hotTracking As Boolean = HotTrackingDefault
		Private m_wrapText As Boolean = WrapTextDefault
		Private m_imageSize As Size = ControlBase.ImageSizeDefault
		Private m_imageList As ImageList = Nothing
		Private m_imageTransparentColor As Color = Color.Transparent
		Private m_useMnemonic As Boolean = UseMnemonicDefault
		Private m_padding As Size = ControlBase.PaddingDefault
		''' <summary>
		''' Set by OnMouseEnter and cleared by OnMouseLeave; IsOverHotTrackArea checks it before
		''' doing the more costly cursor hit test.
		''' </summary>
		Private isMouseOverControl As Boolean = False

#End Region

#Region "Constructor"

		''' <summary>
		''' Initializes a new <see cref="ControlBase"/> instance.
		''' </summary>
		Protected Sub New()

			' ResizeRedraw repaints on every resize, which the centred and wrapped layout needs;
			' AllPaintingInWmPaint with UserPaint has the control paint itself from WM_PAINT, and
			' SupportsTransparentBackColor permits a transparent BackColor.
			SetStyle(ControlStyles.ResizeRedraw, True)
			SetStyle(ControlStyles.AllPaintingInWmPaint, True)
			SetStyle(ControlStyles.UserPaint, True)
			SetStyle(ControlStyles.SupportsTransparentBackColor, True)

		End Sub

#End Region

#Region "Base Overrides"

#Region "BackgroundImage"

		''' <summary>
		''' Hidden from the property grid and IntelliSense; the value is passed straight through to
		''' the base control.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
		Public Overrides Property BackgroundImage() As Image
			Get
				Return MyBase.BackgroundImage
			End Get
			Set(ByVal Value As Image)
				MyBase.BackgroundImage = Value
			End Set
		End Property

#End Region

#Region "ForeColor"

		''' <summary>
		''' Hidden the same way; text colour comes through the Appearance objects, which
		''' ResolveAppearance merges.
		''' </summary>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
		Public Overrides Property ForeColor() As Color
			Get
				Return MyBase.ForeColor
			End Get
			Set(ByVal Value As Color)
				MyBase.ForeColor = Value
			End Set
		End Property

#End Region

#Region "Text"

		''' <summary>
		''' Only the design-time editor changes here, to a multi-line editor; the value is stored by
		''' the base control.
		''' </summary>
		<Editor(GetType(Infragistics.Win.Design.MultiLineTextEditor), _
		 GetType(System.Drawing.Design.UITypeEditor))> _
		Public Overrides Property Text() As String
			Get
				Return MyBase.Text
			End Get

			Set(ByVal Value As String)
				MyBase.Text = Value
			End Set
		End Property

#End Region

#Region "ImageList"

		<LocalizedCategory("LC_Appearance"), _
		 DefaultValue(CType(Nothing, String)), _
		 LocalizedDescription("LD_ControlBase_P_ImageList")> _
		Public Property ImageList() As ImageList
			Get
				Return Me.m_imageList
			End Get
			Set(ByVal Value As ImageList)
				' Reference comparison, so reassigning the same ImageList does no work and raises
				' no notification.
				If Object.ReferenceEquals(Me.m_imageList, Value) Then
					Return
				End If

				Me.m_imageList = Value

				' Child elements are dirtied so that images taken from the list by index are
				' re-resolved on the next layout.
				Me.ControlUIElement.DirtyChildElements()
				Me.NotifyPropChange(ControlBasePropertyIds.ImageList)
			End Set
		End Property

		''' <summary>
		''' Explicit implementation of IImageListProvider that exposes the same list as the public
		''' property.
		''' </summary>
		Private ReadOnly Property IImageListProvider_ImageList() As ImageList Implements IImageListProvider.ImageList
			Get
				Return Me.ImageList
			End Get
		End Property

#End Region

#End Region

#Region "Internal Properties (Hide them from Chameleon)"

#Region "SubObjectPropChangeHandler"

		Protected ReadOnly Property SubObjectPropChangeHandler() As Infragistics.Shared.SubObjectPropChangeEventHandler
			Get
				' Built once and reused for every subscription, so RemoveHandler in Dispose
				' receives the same delegate that was added.
				If Me.m_subObjectPropChangeHandler Is Nothing Then
					Me.m_subObjectPropChangeHandler = New Infragistics.Shared.SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChange)
				End If

				Return Me.m_subObjectPropChangeHandler
			End Get
		End Property

#End Region

#Region "Appearances"

		<LocalizedCategory("LC_Appearance"), _
		 LocalizedDescription("LD_ControlBase_P_Appearances"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property Appearances() As AppearancesCollection
			Get
				' Created on first access with this control as owner; the shared handler is
				' attached so edits inside the collection reach OnSubObjectPropChange.
				If Me.m_appearances Is Nothing Then
					Me.m_appearances = New AppearancesCollection(Me)
					AddHandler Me.m_appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me.m_appearances
			End Get
		End Property

		<EditorBrowsable(EditorBrowsableState.Never)> _
		Protected Function ShouldSerializeAppearances() As Boolean
			' Persisted only when the collection exists and holds at least one appearance; a
			' collection that was only read and left empty is not written.
			Return Not Me.m_appearances Is Nothing AndAlso Me.m_appearances.Count > 0
		End Function

		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Overridable Sub ResetAppearances()
			' If the collection was never created there is nothing to clear, and no notification
			' is raised.
			If Not Me.m_appearances Is Nothing Then
				Me.m_appearances.Clear()

				Me.NotifyPropChange(ControlBasePropertyIds.Appearances)
			End If
		End Sub

#End Region

#Region "Appearance"

		<LocalizedCategory("LC_Appearance"), _
		 LocalizedDescription("LD_ControlBase_P_Appearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Appearance() As AppearanceBase
			Get
				' The holder is created on first read, so reading Appearance always yields an
				' object and never Nothing.
				If Me.m_appearanceHolder Is Nothing Then
					Me.m_appearanceHolder = New AppearanceHolder
					AddHandler Me.m_appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				' The collection link is refreshed on each read because m_appearances may have
				' been created after the holder; it stays Nothing if Appearances was never
				' accessed.
				Me.m_appearanceHolder.Collection = Me.m_appearances

				Return Me.m_appearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' The update is skipped only when the holder already holds this exact appearance
				' instance; otherwise the value is stored and a change notification is raised.
				If Me.m_appearanceHolder Is Nothing OrElse Not Me.m_appearanceHolder.HasAppearance OrElse Value IsNot Me.m_appearanceHolder.Appearance Then
					If Me.m_appearanceHolder Is Nothing Then
						Me.m_appearanceHolder = New AppearanceHolder
						AddHandler Me.m_appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					Me.m_appearanceHolder.Collection = Me.m_appearances
					Me.m_appearanceHolder.Appearance = Value

					Me.NotifyPropChange(ControlBasePropertyIds.Appearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
			Browsable(False)> _
		Public ReadOnly Property HasAppearance() As Boolean
			Get
				' False when the holder was never created, so checking HasAppearance does not
				' force the lazy creation that reading Appearance causes.
				Return Not Me.m_appearanceHolder Is Nothing AndAlso Me.m_appearanceHolder.HasAppearance
			End Get
		End Property

		''' <summary>
		''' Indicates whether the <see cref="Appearance"/> property should be persisted.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Function ShouldSerializeAppearance() As Boolean
			' HasAppearance is checked first, so the holder is known to exist before
			' ShouldSerialize is called on it.
			Return Me.HasAppearance AndAlso Me.m_appearanceHolder.ShouldSerialize()
		End Function

		''' <summary>
		''' Resets the <see cref="Appearance"/> property to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAppearance()
			' Resetting with no appearance set does nothing, which avoids a needless notification.
			If Me.HasAppearance Then
				Me.m_appearanceHolder.Reset()

				Me.NotifyPropChange(ControlBasePropertyIds.Appearance)
			End If
		End Sub

#End Region

#Region "HotTrackAppearance"

		<LocalizedCategory("LC_Appearance"), _
		 LocalizedDescription("LD_ControlBase_P_HotTrackAppearance"), _
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property HotTrackAppearance() As AppearanceBase
			Get
				' Same lazy-creation pattern as Appearance; the holder shares the m_appearances
				' collection link.
				If Me.hotTrackAppearanceHolder Is Nothing Then
					Me.hotTrackAppearanceHolder = New AppearanceHolder
					AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Me.hotTrackAppearanceHolder.Collection = Me.m_appearances

				Return Me.hotTrackAppearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' As with Appearance, a notification is raised unless the same instance is already
				' held.
				If Me.hotTrackAppearanceHolder Is Nothing OrElse Not Me.hotTrackAppearanceHolder.HasAppearance OrElse Value IsNot Me.hotTrackAppearanceHolder.Appearance Then
					If Me.hotTrackAppearanceHolder Is Nothing Then
						Me.hotTrackAppearanceHolder = New AppearanceHolder
						AddHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					End If

					Me.hotTrackAppearanceHolder.Collection = Me.m_appearances
					Me.hotTrackAppearanceHolder.Appearance = Value

					Me.NotifyPropChange(ControlBasePropertyIds.HotTrackAppearance)
				End If
			End Set
		End Property

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
			Browsable(False)> _
		Public ReadOnly Property HasHotTrackAppearance() As Boolean
			Get
				' ResolveAppearance uses this to skip merging when no hot-track appearance has
				' been set.
				Return Not Me.hotTrackAppearanceHolder Is Nothing AndAlso Me.hotTrackAppearanceHolder.HasAppearance
			End Get
		End Property

		''' <summary>
		''' Indicates whether the <see cref="HotTrackAppearance"/> property should be persisted.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Function ShouldSerializeHotTrackAppearance() As Boolean
			' Mirrors ShouldSerializeAppearance for the hot-track holder.
			Return Me.HasHotTrackAppearance AndAlso Me.hotTrackAppearanceHolder.ShouldSerialize()
		End Function

		''' <summary>
		''' Resets the <see cref="HotTrackAppearance"/> property to its default value.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetHotTrackAppearance()
			' Does nothing unless a hot-track appearance exists.
			If Me.HasHotTrackAppearance Then
				Me.hotTrackAppearanceHolder.Reset()

				Me.NotifyPropChange(ControlBasePropertyIds.HotTrackAppearance)
			End If
		End Sub

#End Region

#End Region

#Region "Control Specific Properties"

#Region "HotTracking"

		''' <summary>
		''' Indicates whether the control will change its appearance when the mouse is 
		''' over it and <see cref="HotTrackAppearance"/> is different from <see cref="Appearance"/>.
		''' </summary>
		<DefaultValue(HotTrackingDefault), _
		 LocalizedDescription("LD_ControlBase_P_HotTracking"), _
		 LocalizedCategory("LC_Behavior")> _
		Public Property HotTracking() As Boolean
			Get
				' The flag alone does not repaint anything; ResolveAppearance applies it only
				' while the mouse is over the client area, and the mouse handlers dirty the
				' elements on enter and leave.
				Return Me.m_hotTracking
			End Get
			Set(ByVal Value As Boolean)
				If Me.m_hotTracking = Value Then
					Return
				End If

				Me.m_hotTracking = Value

				Me.NotifyPropChange(ControlBasePropertyIds.HotTracking)
			End Set
		End Property

#End Region

#Region "WrapText"

		''' <summary>
		''' Indicates whether the contents will wrap when the text does not fit within the bounds of the control.
		''' </summary>
		<DefaultValue(WrapTextDefault), _
		 LocalizedDescription("LD_ControlBase_P_WrapText"), _
		 LocalizedCategory("LC_Appearance")> _
		Public Property WrapText() As Boolean
			Get
				Return Me.m_wrapText
			End Get
			Set(ByVal Value As Boolean)
				' Same pattern: unchanged values return early, so no notification is raised.
				If Me.m_wrapText = Value Then
					Return
				End If

				Me.m_wrapText = Value

				Me.NotifyPropChange(ControlBasePropertyIds.WrapText)
			End Set
		End Property

#End Region

#Region "ImageSize"

		''' <summary>
		''' Specifies the fixed size to display the image in logical pixels. 0 indicates that the image's actual size should be used.
		''' </summary>
		<LocalizedDescription("LD_ControlBase_P_ImageSize"), _
		LocalizedCategory("LC_Behavior")> _
		Public Property ImageSize() As Size
			Get
				Return Me.m_imageSize
			End Get
			Set(ByVal Value As Size)
				' The equality check comes before validation, so assigning the current value never
				' throws.
				If Value = Me.m_imageSize Then
					Return
				End If

				' Either dimension below zero is rejected; zero is allowed and, when both are
				' zero, means the image's own size.
				If Value.Width < 0 OrElse Value.Height < 0 Then
					Throw New ArgumentOutOfRangeException(SR.GetString("LE__Exception_0"), SR.GetString("LE__Exception_1"))
				End If

				Me.m_imageSize = Value

				Me.NotifyPropChange(ControlBasePropertyIds.ImageSize)
			End Set
		End Property

		Protected Function ShouldSerializeImageSize() As Boolean
			' True for any size other than (0,0), so a designer writes the property only when a
			' fixed size was set.
			Return Me.m_imageSize <> ControlBase.ImageSizeDefault
		End Function

		Public Sub ResetImageSize()
			' Goes through the setter, so a reset raises NotifyPropChange only when the value
			' actually changes.
			Me.ImageSize = ControlBase.ImageSizeDefault
		End Sub

		''' <summary>
		''' Maps two settings to a text-drawing prefix mode. UseMnemonic False gives None, so an
		''' ampersand is drawn literally. UseMnemonic True gives Show when the system currently
		''' shows keyboard cues and Hide otherwise. For example, with mnemonics on and cues off,
		''' "&amp;Save" draws as "Save" with no underline.
		''' </summary>
		Protected Friend Overridable ReadOnly Property HotkeyStyle() As System.Drawing.Text.HotkeyPrefix
			Get
				If Me.UseMnemonic Then
					If Me.ShowKeyboardCues Then
						Return System.Drawing.Text.HotkeyPrefix.Show
					Else
						Return System.Drawing.Text.HotkeyPrefix.Hide
					End If
				Else
					Return System.Drawing.Text.HotkeyPrefix.None
				End If
			End Get
		End Property

#End Region

#Region "Image"

#Region "ImageTransparentColor"

		<LocalizedCategory("LC_Appearance"), _
		 LocalizedDescription("LD_ControlBase_P_ImageTransparentColor")> _
		Public Property ImageTransparentColor() As Color
			Get
				Return Me.m_imageTransparentColor
			End Get
			Set(ByVal Value As Color)
				If Me.m_imageTransparentColor = Value Then
					Return
				End If

				Me.m_imageTransparentColor = Value

				' The control is invalidated directly, not only through child element dirtying,
				' because the colour affects how images are drawn (see GetImageColorMapTable).
				Me.Invalidate()

				Me.NotifyPropChange(ControlBasePropertyIds.ImageTransparentColor)
			End Set
		End Property

		Protected Function ShouldSerializeImageTransparentColor() As Boolean
			' Color.Transparent counts as unset, matching the field initializer and
			' ResetImageTransparentColor.
			Return Me.ImageTransparentColor <> Color.Transparent
		End Function

		Public Sub ResetImageTransparentColor()
			Me.ImageTransparentColor = Color.Transparent
		End Sub

#End Region

#End Region

#Region "UseMnemonic"

		''' <summary>
		''' Specifies whether Alt+letter key combination hotkeys are displayed and processed or not.
		''' </summary>
		<DefaultValue(UseMnemonicDefault), _
		 LocalizedDescription("LD_ControlBase_P_UseMnemonic"), _
		 LocalizedCategory("LC_Behavior")> _
		Public Property UseMnemonic() As Boolean
			Get
				Return Me.m_useMnemonic
			End Get
			Set(ByVal Value As Boolean)
				' Unchanged values return early; HotkeyStyle reads this flag each time text is
				' measured or drawn.
				If Me.m_useMnemonic = Value Then
					Return
				End If

				Me.m_useMnemonic = Value

				Me.NotifyPropChange(ControlBasePropertyIds.UseMnemonic)
			End Set
		End Property

#End Region

#Region "Padding"

		''' <summary>
		''' Provides the ability to set the extra space that we want to add on the left, top, right and bottom edges of the control
		''' </summary>
		<LocalizedDescription("LD_ControlBase_P_Padding"), _
		 LocalizedCategory("LC_Appearance")> _
		Public Shadows Property Padding() As Size
			Get
				' Shadows the base Padding and uses Size instead, so Width is applied to the left
				' and right edges and Height to the top and bottom;
				' CalculateRequiredImageAndTextSize passes it to the layout.
				Return Me.m_padding
			End Get
			Set(ByVal Value As Size)
				If Me.m_padding = Value Then
					Return
				End If

				' Negative widths or heights are rejected with the offending value attached to the
				' exception.
				If Value.Width < 0 OrElse Value.Height < 0 Then
					Throw New ArgumentOutOfRangeException(SR.GetString("LE__Exception_2"), DirectCast(Value, Object), SR.GetString("LE__Exception_3"))
				End If

				Me.m_padding = Value
				Me.NotifyPropChange(ControlBasePropertyIds.Padding)
			End Set
		End Property

		Public Sub ResetPadding()
			' Routed through the setter so a reset raises a notification only when padding was
			' non-zero.
			Me.Padding = PaddingDefault
		End Sub

		Protected Function ShouldSerializePadding() As Boolean
			' Any non-zero width or height is persisted.
			Return Me.Padding <> PaddingDefault
		End Function


#End Region

#End Region

#Region "Privates/Internals"

#Region "IsOverHotTrackArea"

		''' <summary>
		''' Returns a boolean whether the mouse is over the control.
		''' </summary>
		Protected Overridable ReadOnly Property IsOverHotTrackArea() As Boolean
			Get
				' Guards against reading the cursor or calling PointToClient on a control that is
				' being torn down.
				If Me.IsDisposed OrElse Me.Disposing Then
					Return False
				End If

				' Quick exit: without a preceding mouse-enter there is no need to hit-test.
				If Not Me.isMouseOverControl Then
					Return False
				End If

				' The flag can remain set while the cursor is no longer inside, so the screen
				' position is converted to client coordinates and checked against ClientRectangle.
				Dim clientPos As Point = Control.MousePosition
				clientPos = Me.PointToClient(clientPos)

				Return Me.ClientRectangle.Contains(clientPos)
			End Get
		End Property

#End Region


#Region "OnSubObjectPropChange"
		''' <summary>
		''' Sorts change notifications by their source. Changes from the collection are forwarded
		''' with their details; changes whose source is the root appearance of either holder dirty
		''' the child elements, so they are redrawn, and raise the matching property notification.
		''' Notifications from any other source are ignored.
		''' </summary>
		Protected Overridable Sub OnSubObjectPropChange(ByVal propChangeInfo As PropChangeInfo)

			If Object.ReferenceEquals(propChangeInfo.Source, Me.m_appearances) Then
				Me.NotifyPropChange(ControlBasePropertyIds.Appearances, propChangeInfo)
			ElseIf Me.HasAppearance AndAlso Object.ReferenceEquals(Me.m_appearanceHolder.RootAppearance, propChangeInfo.Source) Then
				Me.ControlUIElement.DirtyChildElements()

				Me.NotifyPropChange(ControlBasePropertyIds.Appearance)
			ElseIf Me.HasHotTrackAppearance AndAlso Object.ReferenceEquals(Me.hotTrackAppearanceHolder.RootAppearance, propChangeInfo.Source) Then
				Me.ControlUIElement.DirtyChildElements()

				Me.NotifyPropChange(ControlBasePropertyIds.HotTrackAppearance)
			End If
		End Sub

#End Region

#Region "ResolveAppearance"

		''' <summary>
		''' Builds the effective appearance in priority order: the hot-track layer (only at run
		''' time, enabled, visible, hot-tracking on and cursor over the client area), then the
		''' Appearance property, then built-in defaults. requestedProps is passed by reference so
		''' later steps see which properties earlier steps have removed.
		''' </summary>
		Public Overridable Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If Not Me.DesignMode AndAlso Me.Enabled AndAlso Me.Visible AndAlso Me.HotTracking AndAlso Me.IsOverHotTrackArea Then

				If Me.HasHotTrackAppearance Then
					Me.HotTrackAppearance.MergeData(appData, requestedProps)
				End If

				' If no ForeColor was supplied after the hot-track merge, SystemColors.HotTrack is
				' used, and the ForeColor bit is cleared from requestedProps so neither the
				' Appearance merge nor the defaults are asked for it again.
				If (Not appData.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.ForeColor) AndAlso 0 <> (requestedProps And Infragistics.Win.AppearancePropFlags.ForeColor)) Then
					appData.ForeColor = SystemColors.HotTrack
					requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.ForeColor
				End If
			End If

			If Me.HasAppearance Then
				Me.Appearance.MergeData(appData, requestedProps)
			End If

			' Defaults are applied last, so they only fill properties that are still unset and
			' still requested.
			Me.ResolveDefaultAppearance(appData, requestedProps)
		End Sub

		''' <summary>
		''' Fills five properties with fixed defaults, each only when it is both unset in appData
		''' and still requested, and then clears its bit. For example, if nothing set TextHAlign and
		''' it is requested, it becomes Center and the flag is removed. Derived controls can
		''' override this to supply different defaults.
		''' </summary>
		Protected Overridable Sub ResolveDefaultAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)

			If (Not appData.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.TextHAlign) AndAlso 0 <> (requestedProps And Infragistics.Win.AppearancePropFlags.TextHAlign)) Then
				appData.TextHAlign = Infragistics.Win.HAlign.Center
				requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.TextHAlign
			End If

			If (Not appData.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.TextVAlign) AndAlso 0 <> (requestedProps And Infragistics.Win.AppearancePropFlags.TextVAlign)) Then
				appData.TextVAlign = Infragistics.Win.VAlign.Middle
				requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.TextVAlign
			End If

			If (Not appData.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.ImageHAlign) AndAlso 0 <> (requestedProps And Infragistics.Win.AppearancePropFlags.ImageHAlign)) Then
				appData.ImageHAlign = Infragistics.Win.HAlign.Left
				requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.ImageHAlign
			End If

			If (Not appData.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.ImageVAlign) AndAlso 0 <> (requestedProps And Infragistics.Win.AppearancePropFlags.ImageVAlign)) Then
				appData.ImageVAlign = Infragistics.Win.VAlign.Middle
				requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.ImageVAlign
			End If

			' The window-frame system colour is the fallback border colour when no appearance
			' provides one.
			If (Not appData.HasPropertyBeenSet(Infragistics.Win.AppearancePropFlags.BorderColor) AndAlso 0 <> (requestedProps And Infragistics.Win.AppearancePropFlags.BorderColor)) Then
				appData.BorderColor = SystemColors.WindowFrame
				requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.BorderColor
			End If

		End Sub

#End Region


#Region "OnTextChanged"
		Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)

			' Elements are dirtied before the base handler runs, so the new text is laid out on
			' the next paint.
			Me.ControlUIElement.DirtyChildElements()

			MyBase.OnTextChanged(e)
		End Sub

#End Region

#Region "Helper Function For ColorMapTable"

		''' <summary>
		''' Returns a one-entry colour map that turns the chosen transparent colour into
		''' Color.Transparent, or Nothing when no colour is chosen. An appearanceImage that is set
		''' but is not an Image (such as an index into ImageList) uses the ImageList's
		''' TransparentColor when that is not Transparent. For example, an ImageList colour of
		''' Magenta with an index image maps Magenta to Transparent, while a direct Image uses
		''' ImageTransparentColor.
		''' </summary>
		Protected Friend Overridable Function GetImageColorMapTable(ByVal appearanceImage As Object) As System.Drawing.Imaging.ColorMap()
			Dim transparentColor As Color = Me.ImageTransparentColor

			' If the image is from ImageList and the ImageTransparent color is set in the
			' ImageList, then use the color.
			' 
			Dim useImageList As Boolean = Not appearanceImage Is Nothing AndAlso Not (TypeOf appearanceImage Is Image)
			If Not Me.ImageList Is Nothing AndAlso Me.ImageList.TransparentColor <> Color.Transparent AndAlso
				useImageList Then

				transparentColor = Me.ImageList.TransparentColor
			End If

			' Do nothing if image transparent color is set to nothing
			If transparentColor = Color.Transparent OrElse transparentColor = Color.Empty Then
				' Both Transparent and Empty mean no mapping; callers receive Nothing instead of
				' an empty array.
				Return Nothing
			End If

			' Create a color map that maps the transparent color in the image to
			' a transparent color.
			'
			Dim colorMapEntry As System.Drawing.Imaging.ColorMap = New System.Drawing.Imaging.ColorMap()

			colorMapEntry.NewColor = Color.Transparent

			colorMapEntry.OldColor = transparentColor

			Return New System.Drawing.Imaging.ColorMap() {colorMapEntry}


		End Function

#End Region

#Region "OnMouseEnter"

		Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
			' The base handler runs first so the MouseEnter event fires before the hot-track state
			' changes.
			MyBase.OnMouseEnter(e)

			Me.isMouseOverControl = True

			If Me.HotTracking Then
				' Redrawing is only needed when hot-tracking is on; otherwise the appearance does
				' not depend on the cursor.
				Me.ControlUIElement.DirtyChildElements()
			End If
		End Sub

#End Region

#Region "OnMouseLeave"

		Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
			MyBase.OnMouseLeave(e)

			' Cleared before the redraw below so ResolveAppearance stops applying the hot-track
			' layer.
			Me.isMouseOverControl = False

			Dim btn As ButtonUIElementBase = TryCast( Me.ControlUIElement.GetDescendant( GetType( ButtonUIElementBase ) ), ButtonUIElementBase )
			If ( Not btn Is Nothing ) Then
				' Leaving with the mouse button still down would otherwise leave the button
				' element drawn as pressed; only the Pressed bit is removed, and other state bits
				' are kept.
				btn.ButtonState = btn.ButtonState And (Not Infragistics.Win.UIElementButtonState.Pressed)
			End If

			If Me.HotTracking Then
				Me.ControlUIElement.DirtyChildElements()
			End If
		End Sub

#End Region

#Region "Dispose"

		''' <summary>
		''' Disposes of the <see cref="ControlBase"/> and its associated resources.
		''' </summary>
		''' <param name="disposing">If disposing equals true, the method has been called directly or indirectly 
		''' by a user's code. Managed and unmanaged resources will be disposed.
		''' <para>If disposing equals false, the method has been called by the runtime from inside the finalizer 
		''' and you should not reference other objects. Only unmanaged resources will be disposed.</para></param>
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			' Managed cleanup happens only on an explicit Dispose. The shared handler is detached
			' from both holders and the collection, and the references are dropped so this control
			' no longer reacts to their events.
			If disposing Then
				If Not Me.m_appearanceHolder Is Nothing Then
					RemoveHandler Me.m_appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					Me.m_appearanceHolder = Nothing
				End If

				If Not Me.hotTrackAppearanceHolder Is Nothing Then
					RemoveHandler Me.hotTrackAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					Me.hotTrackAppearanceHolder = Nothing
				End If

				If Not Me.m_appearances Is Nothing Then
					RemoveHandler Me.m_appearances.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					Me.m_appearances = Nothing
				End If
			End If

			' The base Dispose always runs, on both the explicit and finalizer paths.
			MyBase.Dispose(disposing)
		End Sub

#End Region

#Region "OnChangeUICues"

		Protected Overrides Sub OnChangeUICues(ByVal e As System.Windows.Forms.UICuesEventArgs)

			MyBase.OnChangeUICues(e)

			' A change in keyboard cues switches HotkeyStyle between Show and Hide, so the
			' elements are dirtied and verified at once to redraw the underlines.
			If e.ChangeKeyboard AndAlso Not Me.ControlUIElement Is Nothing Then
				Me.ControlUIElement.DirtyChildElements(True)
				Me.ControlUIElement.VerifyChildElements(True)
			End If
		End Sub

#End Region

#End Region

	End Class

	''' <summary>
	''' Abstract class that implements automatic resizing of controls for different font sizes.
	''' </summary>
	<Designer(GetType(Infragistics.Win.Misc.Design.AutoSizeControlBaseDesigner), GetType(System.ComponentModel.Design.IDesigner))> _
	Public MustInherit Class AutoSizeControlBase
		Inherits ControlBase

#Region "Constants"

		''' <summary>
		''' Also the DefaultValue for the AutoSize property; auto-sizing is off until it is enabled.
		''' </summary>
		Private Const AutoSizeDefault As Boolean = False

#End Region

#Region "Member Variables"

		Private m_autoSize As Boolean
		''' <summary>
		''' Size recorded when AutoSize is turned on, restored when it is turned off.
		''' </summary>
		Private nonAutoSize As Size
		Private m_preferredSize As Size
		''' <summary>
		''' When True, the next PreferredSize read calls CalculatePreferredSize; UpdateAutoSize and
		''' SetBoundsCore set it.
		''' </summary>
		Private isPreferredSizeDirty As Boolean
		''' <summary>
		''' Set when a resize was requested during BeginUpdate/EndUpdate; EndUpdate applies it once.
		''' </summary>
		Private isAutoSizePending As Boolean
		''' <summary>
		''' True only inside SetBoundsCore, so RequiredImageAndTextSize measures against the
		''' proposed width in scaleBoundsWidth instead of the current client width.
		''' </summary>
		Private inScaleBoundsCore As Boolean
		Private scaleBoundsWidth As Integer
		Private m_autoSizeHeightOnly As Boolean

#End Region

#Region "Abstract Members"

		''' <summary>
		''' Implemented by each derived control to compute the size it needs; read through the
		''' cached PreferredSize.
		''' </summary>
		Protected MustOverride Function CalculatePreferredSize() As Size

		''' <summary>
		''' Maps a control width to the width left for content; used when wrapping text in
		''' height-only mode.
		''' </summary>
		Protected MustOverride Function CalculateWidthAvailable(ByVal width As Integer) As Integer

#End Region

#Region "Base Class Overrides"

#Region "AutoSize"

		<LocalizedCategory("LC_Behavior"), _
		 LocalizedDescription("LD_AutoSizeControlBase_P_AutoSize"), _
		RefreshProperties(RefreshProperties.Repaint), _
		Localizable(True), _
		DefaultValue(AutoSizeDefault)> _
		Public Shadows Property AutoSize() As Boolean
			Get
				Return Me.m_autoSize
			End Get
			Set(ByVal value As Boolean)
				' No change means no resize and no notification.
				If Me.m_autoSize = value Then
					Return
				End If

				Me.m_autoSize = value

				If value Then
					' The current size is recorded only once a handle exists.
					If Me.IsHandleCreated Then
						Me.nonAutoSize = Me.Size
					End If
				Else
					' If the size is (-1, -1) that indicates that we don't have the size.
					' In such a case, don't resize
					If Me.nonAutoSize <> New Size(-1, -1) Then
						' Turning auto-size off restores the recorded size unless it is (-1,-1).
						Me.Size = Me.nonAutoSize
					End If
				End If

				Me.NotifyPropChange(ControlBasePropertyIds.AutoSize)
			End Set
		End Property

#End Region

#Region "Internal Properties (Hide them from Chameleon)"

#Region "PreferredSize"

		<Browsable(False)> _
		Public Shadows ReadOnly Property PreferredSize() As Size
			Get
				' Computed lazily and cached until something marks it stale, so repeated reads
				' during one layout do not re-measure text.
				If Me.isPreferredSizeDirty Then
					Me.isPreferredSizeDirty = False
					Me.m_preferredSize = Me.CalculatePreferredSize()
				End If
				Return Me.m_preferredSize
			End Get
		End Property

#End Region

#Region "RequiredImageAndTextSize"

		Protected Friend ReadOnly Property RequiredImageAndTextSize() As Size
			Get
				Dim retVal As Size
				Try
					' Measurement is wrapped in graphics caching, and the Finally block ends
					' caching even if measuring throws.
					DrawUtility.BeginGraphicsCaching()
					' During SetBoundsCore the client size still holds the old width, so the
					' incoming width is used instead.
					If Not Me.inScaleBoundsCore Then
						retVal = Me.CalculateRequiredImageAndTextSize(Me.AutoSizeHeightOnly, Me.ClientSize.Width)
					Else
						retVal = Me.CalculateRequiredImageAndTextSize(Me.AutoSizeHeightOnly, Me.scaleBoundsWidth)
					End If
				Finally
					DrawUtility.EndGraphicsCaching()
				End Try
				Return retVal
			End Get
		End Property

#End Region

#Region "ReserveImageShadowSpace"

		Protected Friend Overridable ReadOnly Property ReserveImageShadowSpace() As Boolean
			Get
				' Derived controls return True to reserve two extra pixels in each direction
				' around an image.
				Return False
			End Get
		End Property

#End Region

#Region "IsWidthResizeAllowed"

		Friend ReadOnly Property IsWidthResizeAllowed() As Boolean
			Get
				' Width may be changed freely unless the control auto-sizes both dimensions.
				Return Not Me.m_autoSize OrElse Me.m_autoSizeHeightOnly
			End Get
		End Property

#End Region

#End Region

#Region "AutoSizeHeightOnly"

		Protected Overridable Property AutoSizeHeightOnly() As Boolean
			Get
				Return Me.m_autoSizeHeightOnly
			End Get
			Set(ByVal value As Boolean)
				If value = Me.m_autoSizeHeightOnly Then
					Return
				End If

				Me.m_autoSizeHeightOnly = value

				' Switching modes changes how the preferred size is measured, so a resize is
				' attempted at once.
				Me.UpdateAutoSize()
			End Set
		End Property

#End Region

#End Region

#Region "Privates"

#Region "SetBoundsCore"

		Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As BoundsSpecified)

			' Before the control is created, the requested bounds are applied unchanged.
			If Me.AutoSize AndAlso Me.Created Then
				Dim newSize As Size
				Try
					' The cached preferred size is always marked stale here. In height-only mode
					' it depends on the width being set.
					Me.isPreferredSizeDirty = True

					' The proposed width is published before PreferredSize is read so height-only
					' measurement wraps text to it. For example, resizing to width 200 in
					' height-only mode wraps at CalculateWidthAvailable(200). The Finally block
					' clears the flag even if measurement throws.
					Me.inScaleBoundsCore = True
					Me.scaleBoundsWidth = width
					newSize = Me.PreferredSize

				Finally
					Me.inScaleBoundsCore = False
				End Try
				' The requested width and height are replaced by the preferred size; x, y and the
				' specified flags pass through unchanged.
				width = newSize.Width
				height = newSize.Height
			End If

			MyBase.SetBoundsCore(x, y, width, height, specified)

		End Sub

#End Region

#Region "UpdateAutoSize"

		Protected Sub UpdateAutoSize()
			' The cache is marked stale even when the method returns early, so a later
			' PreferredSize read picks up the change.
			Me.isPreferredSizeDirty = True

			' If the control is not auto-sizing yet (not sized for the first time yet), 
			' then don't do anything
			'
			If Not Me.AutoSize OrElse Not Me.Created OrElse Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If

			' During a batch update the resize is recorded once and applied by EndUpdate, so
			' multiple changes cost one layout.
			If Me.IsUpdating Then
				Me.isAutoSizePending = True
				Return
			End If

			' Setting Size goes through SetBoundsCore, which recomputes PreferredSize against the
			' width being set.
			Me.Size = Me.PreferredSize
		End Sub

#End Region

#Region "OnHandleCreated"

		Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
			MyBase.OnHandleCreated(e)

			' Sizing happens when the handle is first created, when Created becomes True; handle
			' recreation keeps the current size.
			If Me.AutoSize AndAlso Not Me.RecreatingHandle Then
				Me.UpdateAutoSize()
			End If
		End Sub

#End Region

#Region "OnTextChanged"

		Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
			' The stale size is marked before the base handler dirties the UI elements.
			Me.UpdateAutoSize()

			MyBase.OnTextChanged(e)
		End Sub

#End Region

#Region "OnPropertyChanged"

		Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)

			' Any property change may affect the measured size (font, padding, images), so
			' auto-size is updated first.
			Me.UpdateAutoSize()

			' Dirty the child elements so the font of the control gets reapplied.
			Me.ControlUIElement.DirtyChildElements()

			MyBase.OnPropertyChanged(e)
		End Sub

#End Region

#Region "GetImageSize"

		''' <summary>
		''' Returns the space an image will take: empty when the appearance has no image; the
		''' ImageSize property when it is not (0,0), even if only one dimension is non-zero;
		''' otherwise the resolved image's own size. For example, ImageSize (0,0) with a 16x16 image
		''' gives 16x16, and ImageSize (24,24) gives 24x24 whatever the image.
		''' </summary>
		Friend Function GetImageSize(ByRef appData As AppearanceData) As Size
			' If the appearance is returning an image, then calculate the image
			' size based on the image in the appearance. If the ImageSize is not 
			' empty, then use it.
			'
			If Not appData.HasPropertyBeenSet(AppearancePropFlags.Image) Then
				Return Size.Empty
			End If

			Dim retSize As Size = Me.ImageSize

			If retSize.IsEmpty Then
				' The ImageList is passed so an appearance image given as an index can be looked
				' up.
				Dim resolvedImage As Image = appData.GetImage(Me.ImageList)

				If Not resolvedImage Is Nothing Then
					retSize = resolvedImage.Size
				Else
					' An image flag whose reference resolves to nothing takes no space.
					Return Size.Empty
				End If
			End If

			Return retSize
		End Function

#End Region

#Region "EndUpdate"

		Public Overrides Sub EndUpdate(ByVal invalidate As Boolean)
			' The pending flag is cleared before Size is set so the resize, which goes through
			' SetBoundsCore, is applied only once.
			If Me.isAutoSizePending Then
				Me.isAutoSizePending = False
				Me.Size = Me.PreferredSize
			End If

			MyBase.EndUpdate(invalidate)
		End Sub

#End Region

#Region "CalculateRequiredImageAndTextSize"
		''' <summary>
		''' Measures the full content with the appearance fully resolved. Without heightOnly, or
		''' with no caption, text is measured unconstrained. With heightOnly, text is wrapped to the
		''' width left after image and padding, and the result keeps that width. In both cases the
		''' final size is laid out as image plus text plus padding.
		''' </summary>
		Private Function CalculateRequiredImageAndTextSize(ByVal heightOnly As Boolean, ByVal width As Integer) As Size
			Dim appData As AppearanceData = New AppearanceData

			Dim requestedProps As AppearancePropFlags = AppearancePropFlags.AllRender

			Me.ResolveAppearance(appData, requestedProps)

			Dim formatFlags As System.Drawing.Text.HotkeyPrefix = Me.HotkeyStyle

			Dim imgSize As Size = Me.GetImageSize(appData)

			' The two-pixel shadow margin is added only when an image is actually set.
			If Me.ReserveImageShadowSpace AndAlso appData.HasPropertyBeenSet(AppearancePropFlags.Image) Then
				imgSize.Width += 2
				imgSize.Height += 2
			End If

			Dim contentAlign As ContentAlignment = AppearanceData.ContentAlignmentFromHVAlign( _
				appData.ImageHAlign, appData.ImageVAlign)

			Dim caption As String = Me.Text

			Dim helper As AutoSizeHelper

			Dim textSize As Size
			If Not heightOnly OrElse caption Is Nothing OrElse caption.Length = 0 Then
				textSize = ImageAndTextUIElement.CalculateTextSize( caption, formatFlags, False, Me, appData )
			Else

				Dim availableWidth As Integer = Me.CalculateWidthAvailable( width )

				' Calculate the space taken by the image and the padding with a dummy text size
				' and subtract it from the available width.
				'
				Dim dummyTextSize As New Size( 100, 100 )
				' The fixed overhead (image, padding, gaps) is found by laying out a 100x100 dummy
				' text and subtracting 100. For example, an available width of 200 and a layout
				' 124 wide give an overhead of 24, leaving 176 for text.
				Dim imageAndTextSize_1x1 As Size = ImageAndTextUIElement.CalculateImageAndTextSize( _
					imgSize, dummyTextSize, Size.Empty, Size.Empty, Me.Padding, False, UIElementBorderStyle.None, CType(0, Border3DSide), contentAlign )
				availableWidth -= imageAndTextSize_1x1.Width - dummyTextSize.Width

				' Large images or padding can use up all the space; the width is clamped to 1 so
				' wrapping still has a positive limit.
				If availableWidth <= 0 Then
					availableWidth = 1
				End If
				helper = New AutoSizeHelper( availableWidth )

				textSize = ImageAndTextUIElement.CalculateTextSize( caption, formatFlags, False, Me, appData, AddressOf helper.MeasureStringHelper )

				' The text block is reported at the full available width, so the final layout
				' keeps the control's width and only the height varies.
				textSize.Width = availableWidth
			End If

			Return ImageAndTextUIElement.CalculateImageAndTextSize( _
				imgSize, textSize, Size.Empty, Size.Empty, Me.Padding, False, UIElementBorderStyle.None, CType(0, Border3DSide), contentAlign)
		End Function
		''' <summary>
		''' Carries the wrap width into the measurement callback, which receives only graphics,
		''' font, format and text.
		''' </summary>
		Private Class AutoSizeHelper
			Private textWidth As Integer
			Friend Sub New(ByVal textWidth As Integer)
				Me.textWidth = textWidth
			End Sub
			Friend Function MeasureStringHelper(ByVal g As Graphics, ByVal f As Font, ByVal sf As StringFormat, ByVal text As String) As Size
				' NoWrap is cleared on the passed format so the string wraps at textWidth; Ceiling
				' rounds the fractional measurement up to whole pixels, so text is never clipped
				' by truncation.
				sf.FormatFlags = sf.FormatFlags And Not StringFormatFlags.NoWrap
				Return System.Drawing.Size.Ceiling(DrawUtility.MeasureString(g, text, f, Me.textWidth, sf))
			End Function
		End Class 'AutoSizeHelper


#End Region


#End Region

	End Class

End Namespace
