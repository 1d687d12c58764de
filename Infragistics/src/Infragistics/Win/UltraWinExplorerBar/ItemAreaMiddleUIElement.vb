' Paints and lays out the middle layer of a group's item area, which sits inside an
' ItemAreaOuterUIElement and holds a single ItemAreaInnerUIElement. For a gradient back color with
' Default or Element alignment, or a background image with Default origin, it resolves the
' parent's appearance for the same properties. When its own values match the parent's, it draws
' over the parent's rectangle, so the fill is computed across the parent's bounds rather than
' restarting inside this smaller element. Otherwise it falls back to the base drawing. Appearance
' resolution is delegated to the group, and layout insets the inner container by the group's
' resolved inner margins.
Imports System.Drawing.Imaging

Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinExplorerBar


	''' <summary>
	''' Area between the outer borders and the inner containers within each group.
	''' </summary>
	Public Class ItemAreaMiddleUIElement
		Inherits UIElement


		''' <summary>
		''' Constructor.
		''' </summary>
		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
		End Sub


		''' <summary>
		''' Draws background color.
		''' </summary>
        Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' ok to draw?
            '
            If drawParams.DrawPhaseAlphaLevel < 1 Then
                ' Below alpha level 1 nothing is painted in this phase, and the base routine is
                ' not reached either.
                Return
            End If

            ' custom gradient background
            '
            If drawParams.AppearanceData.BackGradientStyle <> Infragistics.Win.GradientStyle.Default AndAlso _
               drawParams.AppearanceData.BackGradientStyle <> Infragistics.Win.GradientStyle.None AndAlso _
               Not drawParams.AppearanceData.BackColor2.IsEmpty Then

                ' if alignment is default or element-level, then let
                ' our parent element draw it
                '
                If drawParams.AppearanceData.BackGradientAlignment = Infragistics.Win.GradientAlignment.Default OrElse _
                                 drawParams.AppearanceData.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element Then
                    ' Both the group and an outer parent are required before this path is taken;
                    ' if either is missing, drawing falls through to the base routine.
                    Dim group As UltraExplorerBarGroup = Me.Group
                    Dim parentElement As ItemAreaOuterUIElement = TryCast(Me.Parent, ItemAreaOuterUIElement)

                    If parentElement IsNot Nothing AndAlso group IsNot Nothing Then

                        ' set up the criteria
                        Dim criteria As AppearanceData = New AppearanceData()
                        ' Only the four background properties are requested, so the parent
                        ' resolves just what the comparison below needs.
                        Dim propFlags As AppearancePropFlags = AppearancePropFlags.BackColor Or _
                                                               AppearancePropFlags.BackColor2 Or _
                                                               AppearancePropFlags.BackGradientStyle Or _
                                                               AppearancePropFlags.BackGradientAlignment

                        ' Fills criteria with the parent's resolved values for those four flags.
                        parentElement.InternalInitAppearance(criteria, propFlags)

                        ' if our properties will match up with the drawparams appearance properties, then
                        ' we can let our parent draw the background
                        If drawParams.AppearanceData.BackGradientAlignment = criteria.BackGradientAlignment AndAlso _
                           drawParams.AppearanceData.BackGradientStyle = criteria.BackGradientStyle AndAlso _
                           drawParams.AppearanceData.BackColor = criteria.BackColor AndAlso _
                           drawParams.AppearanceData.BackColor2 = criteria.BackColor2 Then

                            ' Passing parentElement.Rect rather than this element's rect makes the
                            ' gradient span the parent's bounds, so this element paints its part
                            ' of the parent's gradient.
                            DrawUtility.DrawBackColor(group.ExplorerBar, drawParams.Graphics, _
                                                        drawParams.AppearanceData, parentElement.Rect, _
                                                        drawParams.InvalidRect, group.EnabledResolved, _
                                                        drawParams.AlphaBlendMode)
                            ' Returning here skips the base call, which would draw the gradient
                            ' again over this element's own rectangle.
                            Return
                        End If
                    End If
                End If

            End If

            ' Reached for solid or empty-second-color fills, explicit alignments other than
            ' Default and Element, a missing parent or group, or any mismatch with the parent.
            MyBase.DrawBackColor(drawParams)
        End Sub

		''' <summary>
		''' Draws background image.
		''' </summary>
        Protected Overrides Sub DrawImageBackground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' ok to draw?
            '
            If drawParams.DrawPhaseAlphaLevel < 1 OrElse drawParams.AppearanceData.ImageBackground Is Nothing Then
                ' Without an image there is nothing to draw, and the base routine is skipped as
                ' well.
                Return
            End If

            ' default origin?
            '
            If drawParams.AppearanceData.ImageBackgroundOrigin = ImageBackgroundOrigin.Default Then
                Dim parentElement As ItemAreaOuterUIElement = TryCast(Me.Parent, ItemAreaOuterUIElement)
                ' Only an ItemAreaOuterUIElement parent takes part in the shared drawing; any
                ' other parent goes to the base routine.
                If parentElement IsNot Nothing Then
                    Dim groupContainerCriteria As AppearanceData = New AppearanceData()
                    Dim propFlags As AppearancePropFlags = AppearancePropFlags.ImageBackgroundOrigin Or _
                                                           AppearancePropFlags.ImageBackgroundStyle Or _
                                                           AppearancePropFlags.ImageBackground

                    ' Resolves the parent's image, origin and style so they can be compared with
                    ' this element's.
                    parentElement.InternalInitAppearance(groupContainerCriteria, propFlags)

                    ' The image is compared by reference with Is, so an equal but separate image
                    ' object counts as a mismatch.
                    If drawParams.AppearanceData.ImageBackground Is groupContainerCriteria.ImageBackground AndAlso _
                       drawParams.AppearanceData.ImageBackgroundOrigin = groupContainerCriteria.ImageBackgroundOrigin AndAlso _
                       drawParams.AppearanceData.ImageBackgroundStyle = groupContainerCriteria.ImageBackgroundStyle Then
                        ' The parent element is passed so the image is placed relative to the
                        ' parent, not restarted at this element's corner.
                        DrawUtility.DrawImageBackground(drawParams.Graphics, drawParams.AppearanceData, drawParams.AlphaBlendMode, drawParams.InvalidRect, parentElement, Nothing)
                        Return
                    End If
                End If
            End If

            MyBase.DrawImageBackground(drawParams)

        End Sub

		''' <summary>
		''' Resolves appearance.
		''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)

            ' get the group
            Dim group As UltraExplorerBarGroup = Me.Group

            ' With no group or control, the appearance is left as it was and requestedProps is not
            ' stripped.
            If group Is Nothing OrElse Me.ExplorerBar Is Nothing Then
                Return
            End If

            ' strip the props that this element does not resolve
            requestedProps = requestedProps And CType(-65011721L, AppearancePropFlags)

            group.ResolveInnerItemAreaAppearance(appearance, requestedProps)
        End Sub

		''' <summary>
		''' Positions child elements.
		''' </summary>
        Protected Overrides Sub PositionChildElements()
            ' Initialize variables
            '
            Dim borderRect As System.Drawing.Rectangle = Me.RectInsideBorders
            ' Placeholder only; it is replaced by the margin-adjusted rectangle below.
            Dim containerRect As System.Drawing.Rectangle = New System.Drawing.Rectangle(0, 0, 0, 0)

            ' The old children are captured before the collection is cleared so an existing inner
            ' element can be reused instead of rebuilt.
            Dim elements As UIElementsCollection = Me.ChildElements

            ' Clear the child elements
            childElementsCollection = Nothing

            ' Get the scroll container
            ' 
            Dim scrollContainer As ItemAreaInnerUIElement = CType(UIElement.ExtractExistingElement(elements, GetType(ItemAreaInnerUIElement), True), ItemAreaInnerUIElement)

            If scrollContainer Is Nothing Then
                ' On the first layout there is nothing to reuse, so a new inner element is created
                ' with this element as parent.
                scrollContainer = New ItemAreaInnerUIElement(Me)
            End If

            ' Subtract out the margins
            containerRect = UltraExplorerBarUtility.RectMinusMargins(borderRect, Me.Group.SettingsResolved.ItemAreaInnerMargins)

            ' Set the scroll container elem's rect
            '
            scrollContainer.Rect = containerRect

            ' Add the container elem
            '
            Me.ChildElements.Add(scrollContainer)
        End Sub


		''' <summary>
		''' Cached group of the explorer bar element.
		''' </summary>
		Friend ReadOnly Property Group() As UltraExplorerBarGroup
			Get
				' Looked up from the element context on every access; it is Nothing when no group
				' is found.
				Return CType(Me.GetContext(GetType(UltraExplorerBarGroup), True), UltraExplorerBarGroup)
			End Get
		End Property

		''' <summary>
		''' Cached UltraExplorerBar.
		''' </summary>
		Friend ReadOnly Property ExplorerBar() As UltraExplorerBar
			Get
                ' Returns Nothing unless a group with a control exists; after that, the element's
                ' own Control is returned only if it is an UltraExplorerBar.
                If Me.Group Is Nothing OrElse Me.Group.ExplorerBar Is Nothing Then
					Return Nothing
                End If
                Return TryCast(Me.Control, UltraExplorerBar)

			End Get
		End Property
	End Class
End Namespace
