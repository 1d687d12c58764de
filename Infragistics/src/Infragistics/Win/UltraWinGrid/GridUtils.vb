' Gathers shared helpers for the grid: argument checks that throw standard exceptions, conversions
' between the grid's Case enum and Windows Forms CharacterCasing, type tests, tooltip item reuse,
' and per-pixel bitmap edits. The appearance resolvers all follow one contract. A property in
' AppearanceData is written only while its bit is still set in the ByRef flags value, and that bit
' is then cleared, so later resolvers in a chain skip properties already settled. Two private
' nested classes back the shared methods: one reaches UIElement's extraction helper from inside a
' UIElement subclass, and one is a tooltip item carrying fixed text.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Reflection
Imports System.Collections
Imports Infragistics.Win
Imports Infragistics.Win.Layout

Namespace Infragistics.Win.UltraWinGrid
	''' <summary>
	''' Holds only shared members and is never meant to be instantiated.
	''' </summary>
	Friend Class GridUtils

		''' <summary>
		''' Private so no instance can be created, even from within the assembly.
		''' </summary>
		Private Sub New()
		End Sub

#Region "Validations"


		''' <summary>
		''' Returns true when the enum type carries FlagsAttribute, which allows bitwise
		''' combinations that are not themselves named members.
		''' </summary>
		Private Shared Function IsEnumFlags(ByVal enumType As Type) As Boolean
			Dim attributes As Object() = enumType.GetCustomAttributes(GetType(FlagsAttribute), True)

			Return Not attributes Is Nothing AndAlso attributes.Length > 0
		End Function 'IsEnumFlags

		''' <summary>
		''' Enum.IsDefined accepts only exact named values, so a flags combination such as A Or B
		''' fails it. Such values are let through, and only non-flags enums throw, using the enum
		''' type's name as the argument name.
		''' </summary>
		Friend Shared Sub ValidateEnum(ByVal enumType As Type, ByVal enumVal As Object)
			If System.Enum.IsDefined(enumType, enumVal) = False Then
				' The FlagsAttribute has no validation at present so
				' we can't really fail at this point since what is the test.
				' raise an exception only if it's not a flags enum.
				'
				If Not IsEnumFlags(enumType) Then
					Throw New System.ComponentModel.InvalidEnumArgumentException( _
						enumType.Name, _
						CType(enumVal, Int32), _
						enumType)
				End If
			End If
		End Sub 'Validate

		''' <summary>
		''' Same check as the overload above, but the exception reports the caller-supplied argument
		''' name.
		''' </summary>
		Friend Shared Sub ValidateEnum(ByVal argumentName As String, ByVal enumType As Type, ByVal enumVal As Object)
			If System.Enum.IsDefined(enumType, enumVal) = False Then
				' The FlagsAttribute has no validation at present so
				' we can't really fail at this point since what is the test.
				' raise an exception only if it's not a flags enum.
				'
				If Not IsEnumFlags(enumType) Then
					Throw New System.ComponentModel.InvalidEnumArgumentException( _
						argumentName, _
						CType(enumVal, Int32), _
						enumType)
				End If
			End If
		End Sub 'Validate

		''' <summary>
		''' Throws ArgumentNullException naming the parameter when the value is Nothing; otherwise
		''' does nothing.
		''' </summary>
		Friend Shared Sub ValidateNull(ByVal paramName As String, ByVal val As Object)
			If val Is Nothing Then
				Throw New ArgumentNullException(paramName)
			End If
		End Sub

		''' <summary>
		''' Same null check, but the exception carries no parameter name.
		''' </summary>
		Friend Shared Sub ValidateNull(ByVal val As Object)
			If val Is Nothing Then
				Throw New ArgumentNullException()
			End If
		End Sub

#End Region ' Validations

		' Created this method to check whether a given point is over the GroupByBox
		'
		Friend Shared Function IsPointInGroupByBox(ByVal grid As UltraGridBase, ByVal pointInControlCoords As Point) As Boolean

			' If we're currently hiding the GroupByBox element, then the point cannot
			' be inside it.
			if grid.DisplayLayout.GroupByBox.HiddenResolved Then
				return False
			End If

			' Use ElementFromPoint to find the element under the point
			Dim element As UIElement = grid.DisplayLayout.UIElement.ElementFromPoint(pointInControlCoords)

			' No element under the point (for example, outside the layout element) means it cannot
			' be in the group-by box.
			If element Is Nothing Then
				Return False
			End If

			' Get the first element of type 'GroupByBoxUIElement' in the chain
			element = element.GetAncestor(GetType(GroupByBoxUIElement))

			' True when the element under the point has a GroupByBoxUIElement in its ancestor
			' chain, so hits on elements nested inside the box also count.
			Return Not element Is Nothing
		End Function

		Friend Shared ReadOnly Property IsControlKeyDown() As Boolean
			Get
				' ModifierKeys is a bitmask, so this is true whenever Control is held, even
				' together with Shift or Alt.
				Return (Control.ModifierKeys And Keys.Control) <> 0
			End Get
		End Property


		' Converts a Case value to a CharacterCasing value.  Case.Capitalize will be converted
		' to Forms.CharacterCasing.Normal since there is no matching Forms.CharacterCasing. The problem
		' is since the text gets capitalized as it is inserted, then the Capitalize char requirement
		' (i.e. look ahead to see changed CharacterCasing) does not make sense
		Friend Shared Function CaseToCharacterCasing(ByVal textCase As [Case]) As System.Windows.Forms.CharacterCasing
			' Only Upper and Lower have direct equivalents. Capitalize and any other value fall to
			' Normal.
			Select Case textCase
				Case [Case].Upper
					Return CharacterCasing.Upper

				Case [Case].Lower
					Return CharacterCasing.Lower

				Case Else
					Return CharacterCasing.Normal
			End Select
		End Function

		' Converts a CharacterCasing value to a Case value.
		Friend Shared Function CharacterCasingToCase(ByVal characterCasing As System.Windows.Forms.CharacterCasing) As [Case]
			' Normal, or anything other than Upper or Lower, maps back to Case.Unchanged.
			Select Case characterCasing

				Case System.Windows.Forms.CharacterCasing.Upper
					Return [Case].Upper

				Case System.Windows.Forms.CharacterCasing.Lower
					Return [Case].Lower

				Case Else
					Return [Case].Unchanged
			End Select
		End Function

		''' <summary>
		''' Reads arr(i) first, so if j is out of range the exception is raised before anything in
		''' the array is changed.
		''' </summary>
		Friend Shared Sub Swap(ByVal arr() As Object, ByVal i As Integer, ByVal j As Integer)
			Dim temp As Object = arr(i)
			arr(i) = arr(j)
			arr(j) = temp
		End Sub

		Friend Shared Sub Swap(ByVal arr() As Long, ByVal i As Integer, ByVal j As Integer)
			Dim temp As Long = arr(i)
			arr(i) = arr(j)
			arr(j) = temp
		End Sub


		''' <summary>
		''' A Nothing object yields False rather than failing on GetType.
		''' </summary>
		Friend Shared Function IsObjectOfType(ByVal obj As Object, ByVal type As Type) As Boolean
			' This should just do the non-null check itself.
			'
			Return Not obj Is Nothing AndAlso GridUtils.IsObjectOfType(obj.GetType, type)
		End Function

		Friend Shared Function IsObjectOfType(ByVal objectType As Type, ByVal typeToCheck As Type) As Boolean
			' The identity test short-circuits the common case. IsAssignableFrom also accepts
			' derived classes and implemented interfaces, so a Button type checked against Control
			' returns True.
			Return objectType Is typeToCheck OrElse typeToCheck.IsAssignableFrom(objectType)
		End Function

        ' Performance Enhancement
        Friend Shared Function ExtractExistingElement(ByVal list As UIElementsCollection, ByVal type As Type, ByVal removeExtractedElement As Boolean) As Object

            ' Instead of creating an instance of a UIElement here, use a private class that inherits from UIElement
            Return DummyUIElement.ExtractExistingElementHelper(list, type, removeExtractedElement)
        End Function

		''' <summary>
		''' Resolves all four background colors to Transparent. The fore and border colors passed
		''' are Empty but are never written, because their bits are outside the mask.
		''' </summary>
		Friend Shared Sub ResolveBackColorsToTransparent(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)
			Dim init As System.Drawing.Color = System.Drawing.Color.Transparent
			ResolveColors(appData, flags, AppearancePropFlags.BackColor Or AppearancePropFlags.BackColorDisabled Or AppearancePropFlags.BackColor2 Or AppearancePropFlags.BackColorDisabled2, init, init, init, init, System.Drawing.Color.Empty, System.Drawing.Color.Empty, System.Drawing.Color.Empty, System.Drawing.Color.Empty)
		End Sub

		''' <summary>
		''' Writes each color whose bit is in both requestedPropFlags and onlyResolveTheseProps,
		''' then clears exactly those bits from requestedPropFlags. Requested bits outside the mask,
		''' or for properties not handled here, are left set for another resolver.
		''' </summary>
		Friend Shared Sub ResolveColors(ByRef appData As AppearanceData, _
			ByRef requestedPropFlags As AppearancePropFlags, ByVal onlyResolveTheseProps As AppearancePropFlags, _
			ByVal backColor As System.Drawing.Color, ByVal backColor2 As System.Drawing.Color, ByVal backColorDisabled As System.Drawing.Color, ByVal backColorDisabled2 As System.Drawing.Color, _
			ByVal foreColor As System.Drawing.Color, ByVal foreColorDisabled As System.Drawing.Color, ByVal borderColor As System.Drawing.Color, ByVal borderColor3DBase As System.Drawing.Color)

			' Start with all the props we want to resolve and remove the ones that 
			' aren't set in our requested flags
			Dim unresolvedPropsToProcess As AppearancePropFlags = requestedPropFlags And onlyResolveTheseProps

			' Each block handles one property. It tests the bit in the working set, drops it with
			' Xor (safe because the bit is known to be set), and writes the supplied color.
			If AppearancePropFlags.BackColor = (unresolvedPropsToProcess And AppearancePropFlags.BackColor) Then
				unresolvedPropsToProcess = unresolvedPropsToProcess Xor AppearancePropFlags.BackColor
				appData.BackColor = backColor
			End If

			If AppearancePropFlags.BackColor2 = (unresolvedPropsToProcess And AppearancePropFlags.BackColor2) Then
				unresolvedPropsToProcess = unresolvedPropsToProcess Xor AppearancePropFlags.BackColor2
				appData.BackColor2 = backColor2
			End If

			If AppearancePropFlags.ForeColor = (unresolvedPropsToProcess And AppearancePropFlags.ForeColor) Then
				unresolvedPropsToProcess = unresolvedPropsToProcess Xor AppearancePropFlags.ForeColor
				appData.ForeColor = foreColor
			End If

			If AppearancePropFlags.BorderColor = (unresolvedPropsToProcess And AppearancePropFlags.BorderColor) Then
				unresolvedPropsToProcess = unresolvedPropsToProcess Xor AppearancePropFlags.BorderColor
				appData.BorderColor = borderColor
			End If

			If AppearancePropFlags.BorderColor3DBase = (unresolvedPropsToProcess And AppearancePropFlags.BorderColor3DBase) Then
				unresolvedPropsToProcess = unresolvedPropsToProcess Xor AppearancePropFlags.BorderColor3DBase
				appData.BorderColor3DBase = borderColor3DBase
			End If

			If AppearancePropFlags.BackColorDisabled = (unresolvedPropsToProcess And AppearancePropFlags.BackColorDisabled) Then
				unresolvedPropsToProcess = unresolvedPropsToProcess Xor AppearancePropFlags.BackColorDisabled
				appData.BackColorDisabled = backColorDisabled
			End If

			If AppearancePropFlags.BackColorDisabled2 = (unresolvedPropsToProcess And AppearancePropFlags.BackColorDisabled2) Then
				unresolvedPropsToProcess = unresolvedPropsToProcess Xor AppearancePropFlags.BackColorDisabled2
				appData.BackColorDisabled2 = backColorDisabled2
			End If

			If AppearancePropFlags.ForeColorDisabled = (unresolvedPropsToProcess And AppearancePropFlags.ForeColorDisabled) Then
				unresolvedPropsToProcess = unresolvedPropsToProcess Xor AppearancePropFlags.ForeColorDisabled
				appData.ForeColorDisabled = foreColorDisabled
			End If

			' Clears from the caller's flags only the bits that were resolved. Example: requested
			' is BackColor Or ForeColor Or TextHAlign and the mask is BackColor Or
			' BackColorDisabled. The working set starts as BackColor and ends empty. (requested
			' And mask) Xor empty gives BackColor, so requested becomes ForeColor Or TextHAlign.
			requestedPropFlags = requestedPropFlags And Not ((requestedPropFlags And onlyResolveTheseProps) Xor unresolvedPropsToProcess)

		End Sub

		''' <summary>
		''' Returns Nothing for Nothing or empty text, so the element shows no tooltip. An existing
		''' item of this private type is re-initialized to avoid allocation. Any other IToolTipItem
		''' implementation is replaced by a new one.
		''' </summary>
		Friend Shared Function CreateToolTipItem(ByVal toolTipText As String, ByVal existingToolTipItem As IToolTipItem) As IToolTipItem
			Dim toolTipItem As UIElementToolTipItem = Nothing

			' set the tooltip info
			'
			If Not toolTipText Is Nothing AndAlso toolTipText.Length > 0 Then
				toolTipItem = TryCast(existingToolTipItem, UIElementToolTipItem)

				' create a new one if necessary
				'
				If toolTipItem Is Nothing Then
					toolTipItem = New GridUtils.UIElementToolTipItem(toolTipText)
				Else
					toolTipItem.Initialize(toolTipText)
				End If
			End If

			Return toolTipItem
		End Function

		''' <summary>
		''' Visits every pixel with GetPixel and SetPixel and replaces those equal to source with
		''' target. This is a linear scan over width times height and modifies the bitmap in place.
		''' </summary>
		Friend Shared Sub ReplaceColor(ByVal bmp As System.Drawing.Bitmap, ByVal source As System.Drawing.Color, ByVal target As System.Drawing.Color)
			Dim x As Integer, y As Integer
			Dim pixel As System.Drawing.Color

			' Loop through the rows of the bitmap.
			For y = 0 To bmp.Height - 1
				' Loop through the columns of the rows.
				For x = 0 To bmp.Width - 1
					pixel = bmp.GetPixel(x, y)
					If pixel = source Then
						bmp.SetPixel(x, y, target)
					End If
				Next x
			Next y
		End Sub

		''' <summary>
		''' Unlike ResolveColors there is no restricting mask. Every requested alignment bit is
		''' written from the arguments and cleared from flags, and all other bits are left
		''' untouched.
		''' </summary>
		Friend Shared Sub ResolveAlignments(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags, ByVal textHAlign As HAlign, ByVal textVAlign As VAlign, ByVal imageHAlign As HAlign, ByVal imageVAlign As VAlign)
			If 0 <> (flags And AppearancePropFlags.TextHAlign) Then
				flags = flags Xor AppearancePropFlags.TextHAlign
				appData.TextHAlign = textHAlign
			End If

			If 0 <> (flags And AppearancePropFlags.TextVAlign) Then
				flags = flags Xor AppearancePropFlags.TextVAlign
				appData.TextVAlign = textVAlign
			End If

			If 0 <> (flags And AppearancePropFlags.ImageHAlign) Then
				flags = flags Xor AppearancePropFlags.ImageHAlign
				appData.ImageHAlign = imageHAlign
			End If

			If 0 <> (flags And AppearancePropFlags.ImageVAlign) Then
				flags = flags Xor AppearancePropFlags.ImageVAlign
				appData.ImageVAlign = imageVAlign
			End If
		End Sub

		''' <summary>
		''' Only the Environment.NewLine sequence is replaced; a line break written with another
		''' sequence stays in the text.
		''' </summary>
		Friend Shared Function ToSingleLine(ByVal text As String) As String
			Return text.Replace(Environment.NewLine, " ")
		End Function

		''' <summary>
		''' The Bitmap constructor draws the image scaled to the larger size. Every pixel is then
		''' overwritten: the border with paddingColor and the interior copied unscaled from the
		''' source. Example: a 10x8 image with left 2, right 1, top 3, bottom 0 gives 13x11, and
		''' pixel (2,3) takes source pixel (0,0).
		''' </summary>
		Friend Shared Function AddPadding(ByVal image As Bitmap, ByVal padding As Insets, ByVal paddingColor As Color) As Bitmap
			Dim bitmap As Bitmap = New Bitmap(image, image.Width + padding.Left + padding.Right, image.Height + padding.Top + padding.Bottom)

			Dim bitmapWidth As Integer = bitmap.Width
			Dim bitmapHeight As Integer = bitmap.Height

			For y As Integer = 0 To bitmapHeight - 1
				For x As Integer = 0 To bitmapWidth - 1
					' A pixel is padding when it lies left of or above the inset, or at or beyond
					' the far edge of the copied image area.
					If x < padding.Left OrElse y < padding.Top OrElse x >= padding.Left + image.Width OrElse y >= padding.Top + image.Height Then
						bitmap.SetPixel(x, y, paddingColor)
					Else
						bitmap.SetPixel(x, y, image.GetPixel(x - padding.Left, y - padding.Top))
					End If
				Next
			Next

			Return bitmap
		End Function

		''' <summary>
		''' Searches direct children only, not deeper descendants, and returns the first that is of
		''' the type or derives from it. Returns Nothing when there are no children or no match.
		''' </summary>
		Friend Shared Function GetChild(ByVal parent As UIElement, ByVal type As Type) As UIElement
			If parent.HasChildElements Then
				Dim children As UIElementsCollection = parent.ChildElements
                For i As Integer = 0 To children.Count - 1
                    Dim child As UIElement = children(i)

                    If GridUtils.IsObjectOfType(child, type) Then

                        Return child
                    End If
                Next
			End If

			Return Nothing
		End Function

		''' <summary>
		''' Calls UIElement.ExtractExistingElement from inside a UIElement subclass without creating
		''' a UIElement instance. The private constructor keeps it from ever being instantiated.
		''' </summary>
		Private Class DummyUIElement
			Inherits UIElement
			Private Sub New()
				MyBase.New(Nothing)
			End Sub
			Friend Shared Function ExtractExistingElementHelper(ByVal list As UIElementsCollection, ByVal type As Type, ByVal removeExtractedElement As Boolean) As Object
				Return UIElement.ExtractExistingElement(list, type, removeExtractedElement)
			End Function
		End Class


		''' <summary>
		''' Tooltip item whose text is set at construction and can be replaced through Initialize
		''' when CreateToolTipItem reuses it.
		''' </summary>
		Private Class UIElementToolTipItem
			Implements IToolTipItem

			Friend Sub New(ByVal toolTipText As String)
				Me.toolTipText = toolTipText
			End Sub

			Friend Sub Initialize(ByVal toolTipText As String)
				Me.toolTipText = toolTipText
			End Sub

			''' <summary>
			''' Writes the stored text into the default info it is handed and returns that same
			''' object, leaving its other settings as supplied.
			''' </summary>
			Private Function GetToolTipInfo(ByVal mousePosition As System.Drawing.Point, ByVal element As UIElement, ByVal previousToolTipElement As UIElement, ByVal toolTipInfoDefault As ToolTipInfo) As ToolTipInfo Implements IToolTipItem.GetToolTipInfo
				toolTipInfoDefault.ToolTipText = toolTipText
				Return toolTipInfoDefault
			End Function

			''' <summary>
			''' Text supplied by the constructor or Initialize and copied into each ToolTipInfo
			''' request.
			''' </summary>
			Private toolTipText As String = Nothing
		End Class
	End Class
End Namespace
