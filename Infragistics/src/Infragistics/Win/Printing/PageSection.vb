' Describes a rectangular section of a printed page and a header/footer variant that prints text
' in it. The base section keeps margins, border style and sides, padding and an appearance. A
' change to any of these raises a property-change notification, and a change that alters the
' section's size first lets the owning document check it. Printing goes from the outside in:
' margins, then background color, borders and background image, then padding. GetSectionArea uses
' the same nesting to compute inner rectangles. The header/footer section sizes itself from a
' fixed height or from measured text, then draws left, center and right strings with page tokens
' filled in.
#Region "Imports"

Imports Infragistics.Win.Printing
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared.Serialization

#End Region

Namespace Infragistics.Win.Printing
#Region "PageSection"

    ''' <summary>
    ''' Uses custom ISerializable, so only non-default values are written. ExpandableObjectConverter
    ''' lets the section expand into its sub-properties in a property grid.
    ''' </summary>
    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter)), Serializable()> _
    Public Class PageSection
		Inherits Infragistics.Shared.SubObjectBase
		Implements System.Runtime.Serialization.ISerializable, System.Runtime.Serialization.IDeserializationCallback

#Region "Infrastructure"

		''' <summary>
		''' The document is stored only here. A section built by the deserialization constructor has
		''' no document, which is why members check Document for Nothing before using it.
		''' </summary>
		Public Sub New(ByVal document As UltraPrintDocument)
			If document Is Nothing Then
				Throw New ArgumentNullException("document")
			End If

			Me.documentValue = document
		End Sub

		''' <summary>
		''' Reads only the entry names it knows and ignores the rest. Sub-objects read here are not
		''' yet hooked to the change handler; DeserializationCallbackOnDeserialization does that
		''' once the object graph is complete.
		''' </summary>
		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			For Each entry As System.Runtime.Serialization.SerializationEntry In info
				Select Case entry.Name

					Case "Margins"
						Me.marginsValue = DirectCast(Utils.DeserializeProperty(entry, GetType(Margins), Nothing), Margins)
					Case "Padding"
						Me.paddingValue = DirectCast(Utils.DeserializeProperty(entry, GetType(Margins), Nothing), Margins)
					Case "BorderSides"
						borderSidesValue = DirectCast(Utils.DeserializeProperty(entry, GetType(System.Windows.Forms.Border3DSide), Me.borderSidesValue), System.Windows.Forms.Border3DSide)
					Case "BorderStyle"
						borderStyleValue = DirectCast(Utils.DeserializeProperty(entry, GetType(UIElementBorderStyle), Me.borderStyleValue), UIElementBorderStyle)
					' The tag entry goes to the base class's tag handling, matching SerializeTag
					' on the write side.
					Case TagSerializationName
						DeserializeTag(entry)
					Case "Appearance"
						Me.appearanceHolder = DirectCast(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
				End Select
			Next entry
		End Sub

#End Region ' Infrastructure

#Region "Member Variables"

		''' <summary>
		''' Created on demand; Nothing means the section has never had an appearance.
		''' </summary>
		Private appearanceHolder As AppearanceHolder
		''' <summary>
		''' Created on the first read of Padding and then kept, so HasPadding reports only that it
		''' exists, not that any side is nonzero.
		''' </summary>
		Private paddingValue As Margins
		Private marginsValue As Margins
		Private documentValue As UltraPrintDocument
		''' <summary>
		''' ShouldSerialize, serialization and Reset all treat these two initial values as the
		''' defaults.
		''' </summary>
		Private borderStyleValue As UIElementBorderStyle = UIElementBorderStyle.[Default]
		Private borderSidesValue As System.Windows.Forms.Border3DSide = System.Windows.Forms.Border3DSide.All

#End Region

#Region "Properties"

#Region "Appearance"

		''' <summary>
		''' Reading this property creates the holder if needed. Use HasAppearance to test for an
		''' appearance without allocating one.
		''' </summary>
		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_PageSection_P_Appearance")> _
		<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
		Public Property Appearance() As AppearanceBase
			Get
				If Me.appearanceHolder Is Nothing Then
					Me.CreateAppearanceHolder(Me.appearanceHolder)
				End If

				Return appearanceHolder.Appearance
			End Get
			Set(ByVal Value As AppearanceBase)
				' Notifies on every assignment, even when SetAppearanceHolder finds the same
				' instance already held.
				Me.SetAppearanceHolder(Me.appearanceHolder, Value)

				Me.NotifyPropChange(UltraPrintDocumentPropertyIds.Appearance)
			End Set
		End Property

		<System.ComponentModel.Browsable(False)> _
		<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasAppearance() As Boolean
			Get
				' True only when the holder exists and actually holds an appearance; a bare holder
				' counts as none.
				Return Me.appearanceHolder IsNot Nothing AndAlso appearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeAppearance() As Boolean
			Return Me.appearanceHolder IsNot Nothing AndAlso appearanceHolder.ShouldSerialize()
		End Function

		''' <summary>
		''' Notifies only when there was an appearance to clear.
		''' </summary>
		Public Sub ResetAppearance()
			If Me.HasAppearance Then
				Me.appearanceHolder.Reset()

				Me.NotifyPropChange(UltraPrintDocumentPropertyIds.Appearance)
			End If
		End Sub

#End Region '// Appearance

		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_PageSection_P_BorderStyle")> _
		<System.ComponentModel.DefaultValue(UIElementBorderStyle.[Default])> _
		Public Property BorderStyle() As UIElementBorderStyle
			Get
				Return borderStyleValue
			End Get
			Set(ByVal value As UIElementBorderStyle)
				' Returning early on an unchanged value skips both the document check and the
				' notification.
				If value = Me.borderStyleValue Then
					Return
				End If

				' The border takes space from the section, so the document checks the change
				' first. If that call throws, the field keeps its old value.
				If Not Me.Document Is Nothing Then
					Me.Document.VerifyPageSectionSizeChangeSupported()
				End If

				Me.borderStyleValue = value
				Me.NotifyPropChange(UltraPrintDocumentPropertyIds.BorderStyle)
			End Set
		End Property

		<LocalizedDescription("LD_PageSection_P_BorderSides"), System.ComponentModel.DefaultValue(System.Windows.Forms.Border3DSide.All), LocalizedCategory("LC_Appearance")> _
		Public Property BorderSides() As System.Windows.Forms.Border3DSide
			Get
				Return Me.borderSidesValue
			End Get
			Set(ByVal value As System.Windows.Forms.Border3DSide)
				If value = Me.borderSidesValue Then
					Return
				End If

				' Same ordering as BorderStyle: the document checks first, then the value is
				' stored and announced.
				If Not Me.Document Is Nothing Then
					Me.Document.VerifyPageSectionSizeChangeSupported()
				End If

				Me.borderSidesValue = value
				Me.NotifyPropChange(UltraPrintDocumentPropertyIds.BorderSides)
			End Set
		End Property

#Region "Padding"

		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_PageSection_P_Padding")> _
		<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property Padding() As Margins
			Get
				' The new zero padding is hooked to the change handler so that edits to its sides
				' reach OnSubObjectPropChanged, which checks the size change and forwards it as a
				' Padding notification.
				If Me.paddingValue Is Nothing Then
					Me.paddingValue = New Margins(0, 0, 0, 0, False)
					AddHandler Me.paddingValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me.paddingValue
			End Get
		End Property

		<System.ComponentModel.Browsable(False)> _
		<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasPadding() As Boolean
			Get
				Return Not (Me.paddingValue Is Nothing)
			End Get
		End Property

		Protected Function ShouldSerializePadding() As Boolean
			Return Not (Me.paddingValue Is Nothing) AndAlso Me.paddingValue.ShouldSerialize()
		End Function

		''' <summary>
		''' Resets the values but keeps the object, so HasPadding stays True afterwards.
		''' </summary>
		Public Sub ResetPadding()
			If Not (Me.paddingValue Is Nothing) Then
				Me.paddingValue.Reset()
			End If
		End Sub

#End Region ' Padding

		<System.ComponentModel.Browsable(False)> _
		<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property Document() As UltraPrintDocument
			Get
				Return Me.documentValue
			End Get
		End Property

#Region "Margins"

		<LocalizedDescription("LD_PageSection_P_Margins"), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), LocalizedCategory("LC_Appearance")> _
		Public ReadOnly Property Margins() As Margins
			Get
				' Created and hooked the same way as Padding; AdjustRect on it shrinks the section
				' in both printing and GetSectionArea.
				If Me.marginsValue Is Nothing Then
					Me.marginsValue = New Margins(0, 0, 0, 0, False)
					AddHandler Me.marginsValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me.marginsValue
			End Get
		End Property

		<System.ComponentModel.Browsable(False)> _
		<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasMargins() As Boolean
			Get
				Return Not (Me.marginsValue Is Nothing)
			End Get
		End Property

		Protected Function ShouldSerializeMargins() As Boolean
			Return Not (Me.marginsValue Is Nothing) AndAlso Me.marginsValue.ShouldSerialize()
		End Function

		Public Sub ResetMargins()
			If Not (Me.marginsValue Is Nothing) Then
				Me.marginsValue.Reset()
			End If
		End Sub

#End Region ' Margins

#End Region ' Properties

#Region "Methods"

#Region "Private"

#Region "CreateAppearanceHolder"

		''' <summary>
		''' Takes the field ByRef so the new holder lands in the caller's field. The handler is
		''' attached only when a holder is created here, so it is never attached twice.
		''' </summary>
		Private Sub CreateAppearanceHolder(ByRef appearanceHolder As AppearanceHolder)
			If appearanceHolder Is Nothing Then
				appearanceHolder = New AppearanceHolder()
				AddHandler appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If
		End Sub

#End Region '//CreateAppearanceHolder

#Region "SetAppearanceHolder"

		''' <summary>
		''' Assigns when there is no holder, when the holder is empty, or when the value is a
		''' different instance, so reassigning the same appearance does nothing.
		''' </summary>
		Private Sub SetAppearanceHolder(ByRef appearanceHolder As AppearanceHolder, ByVal value As AppearanceBase)
			If appearanceHolder Is Nothing OrElse Not appearanceHolder.HasAppearance OrElse value IsNot appearanceHolder.Appearance Then
				If appearanceHolder Is Nothing Then
					CreateAppearanceHolder(appearanceHolder)
				End If

				appearanceHolder.Appearance = value
			End If
		End Sub

#End Region '// SetAppearanceHolder

#End Region ' Private

#Region "Protected"

#Region "OnSubObjectPropChanged"

		''' <summary>
		''' Sorts sub-object changes by their source. Appearance changes are matched on the holder's
		''' RootAppearance. Padding and margin changes ask the document to check the size change
		''' before forwarding under their own id. Any other source goes to the base class.
		''' </summary>
		Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
			If Me.HasAppearance AndAlso propChangeInfo.Source Is Me.appearanceHolder.RootAppearance Then
				Me.NotifyPropChange(UltraPrintDocumentPropertyIds.Appearance, propChangeInfo)
			ElseIf propChangeInfo.Source Is Me.paddingValue Then
				If Not Me.Document Is Nothing Then
					Me.Document.VerifyPageSectionSizeChangeSupported()
				End If

				Me.NotifyPropChange(UltraPrintDocumentPropertyIds.Padding, propChangeInfo)
			ElseIf propChangeInfo.Source Is Me.marginsValue Then
				If Not Me.Document Is Nothing Then
					Me.Document.VerifyPageSectionSizeChangeSupported()
				End If

				Me.NotifyPropChange(UltraPrintDocumentPropertyIds.Margins, propChangeInfo)
			Else
				MyBase.OnSubObjectPropChanged(propChangeInfo)
			End If
		End Sub

#End Region '// OnSubObjectPropChanged

#End Region ' Protected

#Region "Public"

#Region "PrintSection"

		''' <summary>
		''' Margins are applied first, so background and borders fill only the area inside them.
		''' Padding is not applied here, so the padding area still gets the background. The helper's
		''' shrunken rectangle is not used by this method.
		''' </summary>
		Public Overridable Sub PrintSection(ByVal g As System.Drawing.Graphics, ByVal sectionRect As System.Drawing.Rectangle, ByVal clientRect As System.Drawing.Rectangle)
			Dim sectionAppearance As AppearanceBase = If(Me.HasAppearance, Me.Appearance, Nothing)

			If Not (Me.marginsValue Is Nothing) Then
				sectionRect = Me.marginsValue.AdjustRect(sectionRect, False)
			End If

			PrintBackgroundHelper(sectionAppearance, g, sectionRect, clientRect)
		End Sub

#Region "PrintBackgroundHelper"

		''' <summary>
		''' Paints in a fixed order: back color, then borders over it, then the background image
		''' inside the borders. Returns the rectangle reduced by the border widths. With no document
		''' nothing is painted and the rectangle comes back unchanged.
		''' </summary>
		Private Function PrintBackgroundHelper(ByVal appearance As AppearanceBase, ByVal g As System.Drawing.Graphics, _
			ByVal workRect As System.Drawing.Rectangle, ByVal parentClientRect As System.Drawing.Rectangle) As System.Drawing.Rectangle
			If Me.Document Is Nothing Then
				Return workRect
			End If

			' With no appearance, an empty AppearanceData means nothing is marked as set, so only
			' borders can draw.
			Dim appData As AppearanceData = If(appearance Is Nothing, New AppearanceData(), appearance.Data)

			Dim blendMode As AlphaBlendMode = AlphaBlendMode.Disabled

#Region "BackColor, maybe with gradient"

			If appData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
				Dim parentGradientRect As Rectangle

				' Gradient alignments tied to client, container or form span the whole page client
				' rectangle. Element spans only this section.
				Select Case appData.BackGradientAlignment
					Case GradientAlignment.Client, GradientAlignment.Container, GradientAlignment.Form
						parentGradientRect = parentClientRect

					Case GradientAlignment.Element
						parentGradientRect = workRect

					Case Else
						Debug.Assert(False, "Shouldn't get here")
						parentGradientRect = workRect

				End Select

				' Forces Element alignment so DrawBackColor uses the rectangle chosen above as
				' given.
				appData.BackGradientAlignment = GradientAlignment.Element

				DrawUtility.DrawBackColor(Nothing, g, appData, parentGradientRect, workRect, True, blendMode, Me.Document.PrintColorStyle)
			End If

#End Region '// BackColor, maybe with gradient

#Region "Borders"

			' Both Default and None mean no border is drawn and no width is taken.
			If borderStyleValue <> UIElementBorderStyle.[Default] AndAlso borderStyleValue <> UIElementBorderStyle.None Then
				' Color fallbacks are applied only when the appearance did not set them.
				If Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
					appData.BorderColor = System.Drawing.SystemColors.WindowFrame
				End If

				If Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) Then
					appData.BorderColor3DBase = System.Drawing.SystemColors.Control
				End If

				Dim borderWidths As UIElementBorderWidths = DrawUtility.CalculateBorderWidths(borderStyleValue, borderSidesValue, Nothing)

				DrawUtility.DrawBorders(g, borderStyleValue, borderSidesValue, appData, blendMode, workRect, workRect, Me.Document.PrintColorStyle)

				' For example, one-pixel borders on every side turn a workRect of (10,10,100,50)
				' into (11,11,98,48), the area left for the background image.
				workRect.X += borderWidths.Left
				workRect.Width -= borderWidths.Left + borderWidths.Right

				workRect.Y += borderWidths.Top
				workRect.Height -= borderWidths.Top + borderWidths.Bottom
			End If

#End Region '// Borders

#Region "Image background"

			If appData.HasPropertyBeenSet(AppearancePropFlags.ImageBackground) Then
				Dim positioningRect As Rectangle

				Select Case appData.ImageBackgroundOrigin
					' Same choice as the gradient: page-relative origins position the image
					' against the page client rectangle, Relative against the section.
					Case ImageBackgroundOrigin.Client, ImageBackgroundOrigin.Container, ImageBackgroundOrigin.Form
						positioningRect = parentClientRect

					Case ImageBackgroundOrigin.Relative
						positioningRect = workRect

					Case Else
						Debug.Assert(False, "Shouldn't get here")
						positioningRect = workRect
				End Select

				' we'll take care of positioning the image via the positioningRect
				appData.ImageBackgroundOrigin = ImageBackgroundOrigin.Relative

				DrawUtility.DrawImageBackground(g, appData, blendMode, workRect, Nothing, positioningRect, Nothing, Me.Document.PrintColorStyle)
			End If

#End Region '// Image background

			Return workRect
		End Function

#End Region '// PrintBackgroundHelper

#End Region '// PrintSection

#Region "ShouldSerialize"

		''' <summary>
		''' True when any value differs from its default, including a tag that the base class would
		''' write.
		''' </summary>
		Public Overridable Function ShouldSerialize() As Boolean
			Return borderSidesValue <> System.Windows.Forms.Border3DSide.All OrElse _
				borderStyleValue <> UIElementBorderStyle.[Default] OrElse _
				Me.ShouldSerializeAppearance() OrElse Me.ShouldSerializePadding() OrElse Me.ShouldSerializeMargins() OrElse Me.ShouldSerializeTag()
		End Function

#End Region '// ShouldSerialize

#Region "Reset"

		''' <summary>
		''' Goes through the property setters, so a non-default border can trigger the document's
		''' size check and notifications. Padding and margins are reset in place rather than
		''' discarded.
		''' </summary>
		Public Overridable Sub Reset()
			Me.BorderSides = System.Windows.Forms.Border3DSide.All
			Me.BorderStyle = UIElementBorderStyle.[Default]

			Me.ResetAppearance()
			Me.ResetPadding()
			Me.ResetMargins()
			Me.ResetTag()
		End Sub

#End Region '// Reset

#Region "ToString"

		Public Overrides Function ToString() As String
			Return "Infragistics.Win.UltraWinGrid.Page Section"
		End Function

#End Region '// ToString

#End Region '// Public

#Region "Internal"

#Region "GetSectionArea"

		''' <summary>
		''' The area is cumulative. A zero value returns the rectangle untouched. WithinMargins
		''' strips margins, WithinBorders also strips borders, and any other value also strips
		''' padding. Borders count only when the style is neither None nor Default and at least one
		''' side is set.
		''' </summary>
		Friend Function GetSectionArea(ByVal sectionRect As System.Drawing.Rectangle, ByVal area As PageSectionArea) As System.Drawing.Rectangle
			If area = 0 Then
				Return sectionRect
			End If

#Region "Within margins"

			If Not marginsValue Is Nothing Then
				sectionRect = marginsValue.AdjustRect(sectionRect, False)
			End If

			If area = PageSectionArea.WithinMargins Then
				Return sectionRect
			End If

#End Region '// Within margins

#Region "Within borders"

			If borderStyleValue <> UIElementBorderStyle.None AndAlso borderStyleValue <> UIElementBorderStyle.[Default] AndAlso Not borderSidesValue = 0 Then
				Dim widths As UIElementBorderWidths = DrawUtility.CalculateBorderWidths(borderStyleValue, borderSidesValue, Nothing)

				' Same arithmetic as in PrintBackgroundHelper, so the layout rectangles match what
				' was painted.
				sectionRect.X += widths.Left
				sectionRect.Width -= widths.Left + widths.Right

				sectionRect.Y += widths.Top
				sectionRect.Height -= widths.Top + widths.Bottom
			End If

			If area = PageSectionArea.WithinBorders Then
				Return sectionRect
			End If

#End Region '// Within borders

#Region "Padding"

			If Not (Me.paddingValue Is Nothing) Then
				sectionRect = paddingValue.AdjustRect(sectionRect, False)
			End If

#End Region '// Padding

			Return sectionRect
		End Function

#End Region '// GetSectionArea

#Region "ResolveAppearance"

		''' <summary>
		''' The section's own appearance is merged first, then the document's. Both merges get the
		''' same ByRef appearance and flags, which the first MergeData call may update before the
		''' second.
		''' </summary>
		Public Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			If Me.HasAppearance Then
				Me.Appearance.MergeData(appearance, requestedProps)
			End If

			If (Not Me.Document Is Nothing) AndAlso Me.Document.HasAppearance Then
				Me.Document.Appearance.MergeData(appearance, requestedProps)
			End If
		End Sub

#End Region '// ResolveAppearance

#End Region '// Internal

#Region "ISerializable"

#Region "GetObjectData"

		''' <summary>
		''' Hook for subclasses to append entries. It runs after this class has written its own
		''' values.
		''' </summary>
		Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
			ByVal context As System.Runtime.Serialization.StreamingContext)
		End Sub

#End Region ' GetObjectData

#Region "OnDeserialization"

		''' <summary>
		''' Hook run after the deserialized sub-objects have been re-hooked to the change handler.
		''' </summary>
		Protected Overridable Sub OnDeserialization(ByVal sender As Object)
		End Sub

#End Region ' OnDeserialization

#End Region ' ISerializable

#Region "InitializeFrom"

		''' <summary>
		''' Resets first, so properties the source lacks end up at their defaults. Reset is
		''' overridable, so a subclass's own values are cleared too. A Nothing source leaves a
		''' freshly reset section.
		''' </summary>
		Public Overridable Sub InitializeFrom(ByVal source As PageSection)
			Me.Reset()

			If source Is Nothing Then
				' nothing to copy, just bail
				Return
			End If

#Region "Appearance"

			' A holder is needed only if either side has an appearance. When only this section had
			' one, it is cleared to match the source.
			If Me.HasAppearance OrElse source.HasAppearance Then
				If Me.appearanceHolder Is Nothing Then
					Me.appearanceHolder = New AppearanceHolder()
					AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				If source.HasAppearance Then
					Me.appearanceHolder.InitializeFrom(source.appearanceHolder)
				Else
					Me.appearanceHolder.Reset()
				End If
			End If

#End Region '// Appearance

#Region "Padding"

			' The Padding property creates the object if needed. Values are copied side by side
			' rather than sharing the source's instance, so the two sections stay independent.
			If Me.HasPadding OrElse source.HasPadding Then
				Me.Padding.Reset()

				If source.HasPadding Then
					Me.Padding.Left = source.Padding.Left
					Me.Padding.Top = source.Padding.Top
					Me.Padding.Right = source.Padding.Right
					Me.Padding.Bottom = source.Padding.Bottom
					Me.Padding.Tag = source.Padding.Tag
				End If
			End If

#End Region '// Padding

#Region "Margins"

			If Me.HasMargins OrElse source.HasMargins Then
				Me.Margins.Reset()

				If source.HasMargins Then
					Me.Margins.Left = source.Margins.Left
					Me.Margins.Top = source.Margins.Top
					Me.Margins.Right = source.Margins.Right
					Me.Margins.Bottom = source.Margins.Bottom
					Me.Margins.Tag = source.Margins.Tag
				End If
			End If

#End Region '// Margins

			' Assigning the fields directly skips the document size check and the notifications
			' that the setters would raise.
			Me.borderSidesValue = source.borderSidesValue
			Me.borderStyleValue = source.borderStyleValue
			Me.tagValue = source.tagValue
		End Sub

#End Region '// InitializeFrom

#Region "OnDispose"

		''' <summary>
		''' Only the appearance holder is unhooked and cleared here; the padding and margin objects
		''' keep their handlers.
		''' </summary>
		Protected Overrides Sub OnDispose()
			If Not Me.appearanceHolder Is Nothing Then
				RemoveHandler Me.appearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
				Me.appearanceHolder.Reset()
				Me.appearanceHolder = Nothing
			End If

			MyBase.OnDispose()
		End Sub

#End Region '// OnDispose

#End Region ' Methods

#Region "ISerializable"

		''' <summary>
		''' The entry names written here must match the Case labels in the deserialization
		''' constructor. Defaults are left out, and the overridable GetObjectData runs last so
		''' subclasses can append.
		''' </summary>
		Private Sub SerializableGetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
			If Me.ShouldSerializeMargins() Then
				Utils.SerializeProperty(info, "Margins", Me.Margins)
			End If

			If Me.ShouldSerializePadding() Then
				Utils.SerializeProperty(info, "Padding", Me.Padding)
			End If

			If Me.BorderSides <> System.Windows.Forms.Border3DSide.All Then
				Utils.SerializeObjectProperty(info, "BorderSides", Me.BorderSides)
			End If

			If Me.BorderStyle <> UIElementBorderStyle.[Default] Then
				Utils.SerializeObjectProperty(info, "BorderStyle", Me.BorderStyle)
			End If

			If Me.ShouldSerializeAppearance() Then
				Utils.SerializeProperty(info, "Appearance", DirectCast(Me.appearanceHolder, System.Runtime.Serialization.ISerializable))
			End If

			If Me.ShouldSerializeTag() Then
				Me.SerializeTag(info)
			End If

			Me.GetObjectData(info, context)
		End Sub

		''' <summary>
		''' Runs after the whole graph is deserialized, restoring the change routing that the
		''' constructors and lazy getters set up for live objects.
		''' </summary>
		Private Sub DeserializationCallbackOnDeserialization(ByVal sender As Object) Implements System.Runtime.Serialization.IDeserializationCallback.OnDeserialization
			If Not Me.appearanceHolder Is Nothing Then
				AddHandler Me.appearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
			End If

			If Not (Me.marginsValue Is Nothing) Then
				AddHandler Me.marginsValue.SubObjectPropChanged, SubObjectPropChangeHandler
			End If

			If Not (Me.paddingValue Is Nothing) Then
				AddHandler Me.paddingValue.SubObjectPropChanged, SubObjectPropChangeHandler
			End If

			Me.OnDeserialization(sender)

		End Sub

#End Region '// ISerializable

	End Class

#End Region '// PageSection

#Region "HeaderFooterPageSection"

    ''' <summary>
    ''' Adds three text slots, a height and an even-page mirroring option. Whether it acts as a
    ''' header or a footer decides only where CalculateSectionRect anchors it.
    ''' </summary>
    <Serializable()> _
    Public Class HeaderFooterPageSection
		Inherits PageSection

#Region "Member Variables"

		''' <summary>
		''' -1 means the height is computed from the text and the section chrome; any other value is
		''' used as the height.
		''' </summary>
		Private Const SectionHeightDefault As Integer = -1

		Private textLeftValue As String
		Private textCenterValue As String
		Private textRightValue As String
		''' <summary>
		''' Set only by the public constructor and neither serialized nor copied. A deserialized
		''' instance therefore has False here and anchors like a footer.
		''' </summary>
		Private isHeader As Boolean
		Private reverseTextOnEvenPagesValue As Boolean = False
		Private heightValue As Integer = SectionHeightDefault

#End Region

#Region "Constructors"

		Public Sub New(ByVal document As UltraPrintDocument, ByVal isHeader As Boolean)
			MyBase.New(document)
			Me.isHeader = isHeader
		End Sub

		''' <summary>
		''' The base constructor reads the shared entries first; this loop walks the same info again
		''' for the subclass's entries.
		''' </summary>
		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
			For Each entry As System.Runtime.Serialization.SerializationEntry In info
				Select Case entry.Name
					Case "ReverseTextOnEvenPages"
						Me.reverseTextOnEvenPagesValue = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.reverseTextOnEvenPagesValue), Boolean)
					Case "TextLeft"
						Me.textLeftValue = DirectCast(Utils.DeserializeProperty(entry, GetType(String), Me.textLeftValue), String)
					Case "TextRight"
						Me.textRightValue = DirectCast(Utils.DeserializeProperty(entry, GetType(String), Me.textRightValue), String)
					Case "TextCenter"
						Me.textCenterValue = DirectCast(Utils.DeserializeProperty(entry, GetType(String), Me.textCenterValue), String)
					Case "Height"
						Me.heightValue = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me.heightValue), Integer)
				End Select
			Next entry
		End Sub

#End Region '// Constructors

#Region "Properties"

		<LocalizedCategory("LC_Appearance")> _
		<System.ComponentModel.DefaultValue(False), LocalizedDescription("LD_HeaderFooterPageSection_P_ReverseTextOnEvenPages")> _
		Public Property ReverseTextOnEvenPages() As Boolean
			Get
				Return Me.reverseTextOnEvenPagesValue
			End Get
			Set(ByVal value As Boolean)
				If value = Me.reverseTextOnEvenPagesValue Then
					Return
				End If

				Me.reverseTextOnEvenPagesValue = value
				Me.NotifyPropChange(UltraPrintDocumentPropertyIds.ReverseTextOnEvenPages)
			End Set
		End Property

		<System.ComponentModel.DefaultValue(DirectCast(Nothing, String)), System.ComponentModel.Editor(GetType(Infragistics.Win.Design.MultiLineTextEditor), GetType(System.Drawing.Design.UITypeEditor)), LocalizedDescription("LD_HeaderFooterPageSection_P_TextLeft"), LocalizedCategory("LC_Appearance")> _
		Public Property TextLeft() As String
			Get
				Return Me.textLeftValue
			End Get
			Set(ByVal value As String)
				' The shared String.Equals handles Nothing, and Nothing differs from an empty
				' string, so switching between them still notifies.
				If String.Equals(value, Me.textLeftValue) Then
					Return
				End If

				Me.textLeftValue = value
				Me.NotifyPropChange(UltraPrintDocumentPropertyIds.TextLeft)
			End Set
		End Property

		''' <summary>
		''' An empty string counts as no text for printing and measuring. ShouldSerialize and
		''' GetObjectData treat only Nothing as unset.
		''' </summary>
		Private ReadOnly Property HasTextLeft() As Boolean
			Get
				Return Not (Me.textLeftValue Is Nothing) AndAlso Me.textLeftValue.Length > 0
			End Get
		End Property

		<System.ComponentModel.DefaultValue(DirectCast(Nothing, String)), System.ComponentModel.Editor(GetType(Infragistics.Win.Design.MultiLineTextEditor), GetType(System.Drawing.Design.UITypeEditor)), LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_HeaderFooterPageSection_P_TextCenter")> _
		Public Property TextCenter() As String
			Get
				Return Me.textCenterValue
			End Get
			Set(ByVal value As String)
				If String.Equals(value, Me.textCenterValue) Then
					Return
				End If

				Me.textCenterValue = value
				Me.NotifyPropChange(UltraPrintDocumentPropertyIds.TextCenter)
			End Set
		End Property

		Private ReadOnly Property HasTextCenter() As Boolean
			Get
				Return Not (Me.textCenterValue Is Nothing) AndAlso Me.textCenterValue.Length > 0
			End Get
		End Property

		<LocalizedCategory("LC_Appearance"), System.ComponentModel.DefaultValue(DirectCast(Nothing, String)), System.ComponentModel.Editor(GetType(Infragistics.Win.Design.MultiLineTextEditor), GetType(System.Drawing.Design.UITypeEditor)), LocalizedDescription("LD_HeaderFooterPageSection_P_TextRight")> _
		Public Property TextRight() As String
			Get
				Return Me.textRightValue
			End Get
			Set(ByVal value As String)
				If String.Equals(value, Me.textRightValue) Then
					Return
				End If

				Me.textRightValue = value
				Me.NotifyPropChange(UltraPrintDocumentPropertyIds.TextRight)
			End Set
		End Property

		Private ReadOnly Property HasTextRight() As Boolean
			Get
				Return Not (Me.textRightValue Is Nothing) AndAlso Me.textRightValue.Length > 0
			End Get
		End Property

		Private ReadOnly Property HasText() As Boolean
			Get
				Return Me.HasTextLeft OrElse Me.HasTextCenter OrElse Me.HasTextRight
			End Get
		End Property

		<System.ComponentModel.DefaultValue(HeaderFooterPageSection.SectionHeightDefault), LocalizedDescription("LD_HeaderFooterPageSection_P_Height"), LocalizedCategory("LC_Appearance")> _
		Public Property Height() As Integer
			Get
				Return Me.heightValue
			End Get
			Set(ByVal value As Integer)
				If value = Me.heightValue Then
					Return
				End If

				' Height changes the section's size, so the document checks it before the value is
				' stored.
				If Not (Me.Document Is Nothing) AndAlso Not Me.heightValue = value Then
					Me.Document.VerifyPageSectionSizeChangeSupported()
				End If

				Me.heightValue = value
				Me.NotifyPropChange(UltraPrintDocumentPropertyIds.Height)
			End Set
		End Property

#End Region '// Properties

#Region "Methods"

#Region "ShouldSerialize"

		''' <summary>
		''' Any non-Nothing text, including an empty string, makes the section worth serializing.
		''' </summary>
		Public Overrides Function ShouldSerialize() As Boolean
			Return MyBase.ShouldSerialize() OrElse Me.reverseTextOnEvenPagesValue OrElse Me.textLeftValue IsNot Nothing OrElse _
				Me.textCenterValue IsNot Nothing OrElse Me.heightValue <> HeaderFooterPageSection.SectionHeightDefault OrElse _
				Me.textRightValue IsNot Nothing
		End Function

#End Region '// ShouldSerialize

#Region "Reset"

		''' <summary>
		''' Clears the subclass values through their setters, which notify, before the base reset.
		''' </summary>
		Public Overrides Sub Reset()
			Me.TextLeft = Nothing
			Me.TextRight = Nothing
			Me.TextCenter = Nothing
			Me.ReverseTextOnEvenPages = False
			Me.Height = HeaderFooterPageSection.SectionHeightDefault

			MyBase.Reset()
		End Sub

#End Region '// Reset

#Region "PrintSection"

		''' <summary>
		''' Height 0 hides the whole section, background included; -1 still prints. The base paints
		''' the background first. The text box then comes from GetSectionArea on the original
		''' rectangle, which strips margins, borders and padding itself.
		''' </summary>
		Public Overrides Sub PrintSection(ByVal g As System.Drawing.Graphics, ByVal sectionRect As System.Drawing.Rectangle, ByVal clientRect As System.Drawing.Rectangle)
			If Me.Height = 0 Then
				Return
			End If

			MyBase.PrintSection(g, sectionRect, clientRect)

			If Me.Document Is Nothing Then
				Return
			End If

			Dim workRect As System.Drawing.Rectangle = Me.GetSectionArea(sectionRect, PageSectionArea.WithinPadding)

			' nothing to draw if the work rect is crushed
			If workRect.Width <= 0 OrElse workRect.Height <= 0 Then
				Return
			End If

			' BaseFont is a shared font and must not be disposed. CreateFont may return a new
			' font, and the Finally block disposes it only when it differs from the original.
			Dim resolvedFont As System.Drawing.Font = Me.BaseFont
			Dim originalFont As System.Drawing.Font = resolvedFont

			' get the appearance of the item
			Dim resolvedAppearance As New AppearanceData()
			Dim requestedProps As AppearancePropFlags = AppearancePropFlags.AllRender

			Me.ResolveAppearance(resolvedAppearance, requestedProps)

			Dim resolvedForeColor As System.Drawing.Color = System.Drawing.Color.Empty

			resolvedFont = resolvedAppearance.CreateFont(originalFont)
			If resolvedFont Is Nothing Then
				resolvedFont = originalFont
			End If

			' An empty color falls back to ControlText. A system color is turned into a plain ARGB
			' color with its current value before AdjustColor applies the document's print color
			' style.
			resolvedForeColor = resolvedAppearance.ForeColor
			If resolvedForeColor.IsEmpty Then
				resolvedForeColor = System.Drawing.SystemColors.ControlText
			End If
			If resolvedForeColor.IsSystemColor Then
				resolvedForeColor = System.Drawing.Color.FromArgb(resolvedForeColor.ToArgb())
			End If

			resolvedForeColor = DrawUtility.AdjustColor(resolvedForeColor, Me.Document.PrintColorStyle, False)

			Dim textFormat As System.Drawing.StringFormat = Nothing
			Dim foreBrush As System.Drawing.SolidBrush = Nothing
			Dim savedGraphicsState As System.Drawing.Drawing2D.GraphicsState = Nothing

			Try
				' The graphics state is saved so the Finally block can restore it even if drawing
				' throws.
				savedGraphicsState = g.Save()

				textFormat = HeaderFooterPageSection.CreateStringFormat(resolvedAppearance)
				foreBrush = New System.Drawing.SolidBrush(resolvedForeColor)

				' Mirroring applies only when the option is on and the page number is even. On
				' page 4 the left text aligns far and the right text aligns near; on page 3 both
				' keep their normal sides. Center text is never mirrored.
				Dim isEvenPage As Boolean = (Me.reverseTextOnEvenPagesValue AndAlso Me.Document.PageNumber Mod 2 = 0)

				If Me.HasTextLeft Then
					If Not textFormat Is Nothing Then
						textFormat.Alignment = If(isEvenPage, StringAlignment.Far, StringAlignment.Near)
					End If

					' All three strings share one rectangle, one font and one brush. Only the
					' StringFormat alignment changes between them, and the format is reused in
					' turn.
					DrawUtility.DrawString(g, Me.GetFormattedString(Me.textLeftValue), resolvedFont, foreBrush, workRect, textFormat)
				End If

				If Me.HasTextCenter Then
					If Not textFormat Is Nothing Then
						textFormat.Alignment = StringAlignment.Center
					End If

					DrawUtility.DrawString(g, Me.GetFormattedString(Me.textCenterValue), resolvedFont, foreBrush, workRect, textFormat)
				End If

				If Me.HasTextRight Then
					If Not textFormat Is Nothing Then
						textFormat.Alignment = If(isEvenPage, StringAlignment.Near, StringAlignment.Far)
					End If

					DrawUtility.DrawString(g, Me.GetFormattedString(Me.textRightValue), resolvedFont, foreBrush, workRect, textFormat)
				End If

			Finally
				If Not savedGraphicsState Is Nothing Then
					g.Restore(savedGraphicsState)
				End If

				If resolvedFont IsNot originalFont Then
					resolvedFont.Dispose()
				End If

				If Not foreBrush Is Nothing Then
					foreBrush.Dispose()
				End If

				If Not textFormat Is Nothing Then
					textFormat.Dispose()
				End If
			End Try
		End Sub

#End Region '// PrintSection

#Region "GetObjectData"

		''' <summary>
		''' Writes only non-default subclass values, then calls the base hook.
		''' </summary>
		Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

			If Me.ReverseTextOnEvenPages Then
				Utils.SerializeProperty(info, "ReverseTextOnEvenPages", Me.ReverseTextOnEvenPages)
			End If

			If Not Me.TextLeft Is Nothing Then
				Utils.SerializeProperty(info, "TextLeft", Me.TextLeft)
			End If

			If Not Me.TextRight Is Nothing Then
				Utils.SerializeProperty(info, "TextRight", Me.TextRight)
			End If

			If Not Me.TextCenter Is Nothing Then
				Utils.SerializeProperty(info, "TextCenter", Me.TextCenter)
			End If

			If Not Me.Height = HeaderFooterPageSection.SectionHeightDefault Then
				Utils.SerializeProperty(info, "Height", Me.Height)
			End If

			MyBase.GetObjectData(info, context)
		End Sub

#End Region '// GetObjectData

#Region "InitializeFrom"

		''' <summary>
		''' The base call runs the overridden Reset first, so the text and height are cleared even
		''' when the source is a plain PageSection. Fields are then copied directly without
		''' notifications. The header/footer role is not copied.
		''' </summary>
		Public Overrides Sub InitializeFrom(ByVal source As PageSection)
			MyBase.InitializeFrom(source)

			Dim sourceHeaderFooterPageSection As HeaderFooterPageSection = TryCast(source, HeaderFooterPageSection)

			If sourceHeaderFooterPageSection Is Nothing Then
				Return
			End If

			Me.textCenterValue = sourceHeaderFooterPageSection.textCenterValue
			Me.textLeftValue = sourceHeaderFooterPageSection.textLeftValue
			Me.textRightValue = sourceHeaderFooterPageSection.textRightValue
			Me.reverseTextOnEvenPagesValue = sourceHeaderFooterPageSection.reverseTextOnEvenPagesValue
			Me.heightValue = sourceHeaderFooterPageSection.heightValue
		End Sub

#End Region '// InitializeFrom

#Region "Private"

#Region "GetFormattedString"

		''' <summary>
		''' Replaces page, date, user and time tokens at print time. For example, "Page [Page #]" on
		''' page 3 becomes "Page 3", and "&lt;#&gt;" is a second spelling of the page number. Date
		''' and time use the short formats "d" and "t" of the current culture, taken from the print
		''' start time. Without a document the text is returned unchanged.
		''' </summary>
		Private Function GetFormattedString(ByVal original As String) As String
			If original Is Nothing OrElse Me.Document Is Nothing OrElse original.Length = 0 Then
				Return original
			End If

			Dim dest As New System.Text.StringBuilder(original)

			dest.Replace("[Page #]", Me.Document.PageNumber.ToString())
			dest.Replace("<#>", Me.Document.PageNumber.ToString())

			dest.Replace("[Date Printed]", Me.Document.PrintStartTime.ToString("d"))

			dest.Replace("[User Name]", System.Environment.UserName)

			dest.Replace("[Time Printed]", Me.Document.PrintStartTime.ToString("t"))

			Return dest.ToString()
		End Function

#End Region ' GetFormattedString

#Region "CalculateTextHeight"

		''' <summary>
		''' Returns the tallest of the three strings, each measured at maxWidth with the same font
		''' and format used for printing and then rounded. The raw text is measured, with tokens not
		''' yet replaced. With no non-empty text it returns 0 without creating a font.
		''' </summary>
		Private Function CalculateTextHeight(ByVal g As System.Drawing.Graphics, ByVal maxWidth As Integer) As Integer
			If Not Me.HasText Then
				Return 0
			End If

			Dim textHeight As Double = 0

			Dim resolvedFont As System.Drawing.Font = Me.BaseFont
			Dim originalFont As System.Drawing.Font = resolvedFont
			Dim textFormat As System.Drawing.StringFormat = Nothing

			Dim resolvedAppearance As New AppearanceData()
			Dim requestedProps As AppearancePropFlags = AppearancePropFlags.AllRender

			Me.ResolveAppearance(resolvedAppearance, requestedProps)

			Try
				resolvedFont = resolvedAppearance.CreateFont(originalFont)

				If resolvedFont Is Nothing Then
					resolvedFont = originalFont
				End If

				textFormat = HeaderFooterPageSection.CreateStringFormat(resolvedAppearance)

				If Not Me.textLeftValue Is Nothing Then
					textHeight = System.Math.Max(textHeight, System.Math.Round(DrawUtility.MeasureString(g, Me.textLeftValue, resolvedFont, maxWidth, textFormat).Height))
				End If

				If Not Me.textCenterValue Is Nothing Then
					textHeight = System.Math.Max(textHeight, System.Math.Round(DrawUtility.MeasureString(g, Me.textCenterValue, resolvedFont, maxWidth, textFormat).Height))
				End If

				If Not Me.textRightValue Is Nothing Then
					textHeight = System.Math.Max(textHeight, System.Math.Round(DrawUtility.MeasureString(g, Me.textRightValue, resolvedFont, maxWidth, textFormat).Height))
				End If
			Finally
				If resolvedFont IsNot originalFont Then
					resolvedFont.Dispose()
				End If

				If Not (textFormat Is Nothing) Then
					textFormat.Dispose()
				End If
			End Try

			Return CInt(textHeight)
		End Function

#End Region '// CalculateTextHeight

#End Region '// Private

#Region "Internal"

#Region "BaseFont"

		''' <summary>
		''' Every measurement and print starts from Control.DefaultFont; the appearance can only
		''' change it through CreateFont.
		''' </summary>
		Private ReadOnly Property BaseFont() As System.Drawing.Font
			Get
				Return System.Windows.Forms.Control.DefaultFont
			End Get
		End Property

#End Region '// BaseFont

#End Region '// Internal

#Region "Private"

#Region "CreateStringFormat"

		''' <summary>
		''' Builds a format with FitBlackBox, trimming mapped one-to-one from the appearance, and
		''' line alignment from the vertical alignment. Trimming defaults to Character for any value
		''' not listed. Horizontal alignment is left for the caller to set per text slot, and the
		''' caller owns and disposes the result.
		''' </summary>
		Private Shared Function CreateStringFormat(ByRef appearance As AppearanceData) As System.Drawing.StringFormat
			Dim formatFlags As System.Drawing.StringFormatFlags = System.Drawing.StringFormatFlags.FitBlackBox

			Dim trimming As System.Drawing.StringTrimming = System.Drawing.StringTrimming.Character

			Select Case appearance.TextTrimming

				Case Infragistics.Win.TextTrimming.Character
					trimming = System.Drawing.StringTrimming.Character

				Case Infragistics.Win.TextTrimming.EllipsisCharacter
					trimming = System.Drawing.StringTrimming.EllipsisCharacter

				Case Infragistics.Win.TextTrimming.EllipsisPath
					trimming = System.Drawing.StringTrimming.EllipsisPath

				Case Infragistics.Win.TextTrimming.EllipsisWord
					trimming = System.Drawing.StringTrimming.EllipsisWord

				Case Infragistics.Win.TextTrimming.Word
					trimming = System.Drawing.StringTrimming.Word

				Case Infragistics.Win.TextTrimming.None
					trimming = System.Drawing.StringTrimming.None

			End Select

			Dim textFormat As New System.Drawing.StringFormat(formatFlags)
			textFormat.Trimming = trimming

			Select Case appearance.TextVAlign

				' Default vertical alignment is treated as Top.
				Case VAlign.[Default], VAlign.Top
					textFormat.LineAlignment = StringAlignment.Near

				Case VAlign.Middle
					textFormat.LineAlignment = StringAlignment.Center

				Case VAlign.Bottom
					textFormat.LineAlignment = StringAlignment.Far

			End Select

			Return textFormat

		End Function

#End Region '// CreateStringFormat

#End Region '// Private

#Region "Internal"

		''' <summary>
		''' An explicit Height is used as is. With -1 the height is the measured text plus the
		''' vertical space that margins, borders and padding take. For example, an available height
		''' of 500 whose inner area is 480 adds 20 to a 14-pixel text height, giving 34. The
		''' rectangle keeps the available width. Headers stay at the top; footers are moved to the
		''' bottom.
		''' </summary>
		Friend Function CalculateSectionRect(ByVal availableRect As System.Drawing.Rectangle, ByVal g As System.Drawing.Graphics) As System.Drawing.Rectangle
			Dim sectionHeight As Integer


			If Me.Height <> HeaderFooterPageSection.SectionHeightDefault Then
				sectionHeight = Me.Height
			Else
				Dim sectionRect As System.Drawing.Rectangle = Me.GetSectionArea(availableRect, PageSectionArea.WithinPadding)
				sectionHeight = Me.CalculateTextHeight(g, sectionRect.Width)
				sectionHeight += availableRect.Height - sectionRect.Height
			End If

			Dim sectionRect2 As New System.Drawing.Rectangle(availableRect.X, availableRect.Y, availableRect.Width, sectionHeight)

			If Not Me.isHeader Then
				' if it's not a header, then anchor it to the bottom
				DrawUtility.AdjustVAlign(VAlign.Bottom, sectionRect2, availableRect)
			End If

			Return sectionRect2
		End Function

#End Region '// Internal

#End Region '// Methods

	End Class

#End Region '// HeaderFooterPageSection

End Namespace
