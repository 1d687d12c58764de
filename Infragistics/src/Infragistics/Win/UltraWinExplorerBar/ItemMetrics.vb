' Supplies per-item layout metrics for the explorer bar: the padding around item images and text,
' and the pixel height an item needs. Padding is a small four-sided inset that only its
' constructor writes. ItemMetrics builds its default Padding instances lazily on first read and
' keeps them until ResetCachedMetrics clears them, so a view-style-dependent value such as
' TextPadding is re-evaluated only after a reset. GetHeight is the main consumer. It combines
' image padding from GetImagePadding, text padding fetched through the bar's Metrics.Item,
' hot-track border widths and the editor's preferred size into one height.
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinExplorerBar

Namespace Infragistics.Win.UltraWinExplorerBar

    ''' <summary>
    ''' Holds four inset values in pixels with no setters, so a cached instance can be handed to
    ''' many callers without any of them changing it.
    ''' </summary>
    Friend Class Padding


        Friend Sub New(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer)
            Me.leftValue = left
            Me.topValue = top
            Me.rightValue = right
            Me.bottomValue = bottom
        End Sub
        Friend ReadOnly Property Left() As Integer
            Get
                Return Me.leftValue
            End Get
        End Property

        Private leftValue As Integer = 0

        Friend ReadOnly Property Top() As Integer
            Get
                Return Me.topValue
            End Get
        End Property

        Private topValue As Integer = 0

        Friend ReadOnly Property Right() As Integer
            Get
                Return Me.rightValue
            End Get
        End Property

        Private rightValue As Integer = 0

        Friend ReadOnly Property Bottom() As Integer
            Get
                Return Me.bottomValue
            End Get
        End Property

        Private bottomValue As Integer = 0
    End Class

    ''' <summary>
    ''' Keeps one explorer bar reference and three lazily created Padding caches; each cached
    ''' property rebuilds its value whenever the backing field is Nothing.
    ''' </summary>
    Friend Class ItemMetrics

#Region "Constructor"

        Friend Sub New(ByVal explorerBar As UltraExplorerBar)

            Me.explorerBar = explorerBar

        End Sub


#End Region ' Constructor


#Region "Members"

        ''' <summary>
        ''' Owning control. TextPadding reads its view style and ResetCachedMetrics forwards a reset
        ''' to it; ResetCachedMetrics tolerates Nothing here, TextPadding does not check it.
        ''' </summary>
        Private explorerBar As UltraExplorerBar = Nothing

#End Region ' Members


#Region "Properties"

        ''' <summary>
        ''' Two pixels on every side of a large image, created on first read and kept until
        ''' ResetCachedMetrics runs.
        ''' </summary>
        Friend ReadOnly Property ImagePaddingLarge() As Padding
            Get
                If Me.imagePaddingLargeValue Is Nothing Then
                    Me.imagePaddingLargeValue = New Padding(2, 2, 2, 2)
                End If

                Return Me.imagePaddingLargeValue
            End Get
        End Property

        ''' <summary>
        ''' Vertical sum of the large-image padding, 2 + 2 = 4 with the default values.
        ''' </summary>
        Friend ReadOnly Property ImagePaddingLargeVertTotal() As Integer
            Get
                Return Me.ImagePaddingLarge.Top + Me.ImagePaddingLarge.Bottom
            End Get
        End Property

        ''' <summary>
        ''' Only Bottom (2) is read in this file, as the gap GetHeight adds between image and text
        ''' in the LargeImagesWithTextBelow layout.
        ''' </summary>
        Friend ReadOnly Property PaddingBetweenTextAndImage() As Padding
            Get
                If Me.paddingBetweenTextAndImageValue Is Nothing Then
                    Me.paddingBetweenTextAndImageValue = New Padding(0, 2, 0, 2)
                End If

                Return Me.paddingBetweenTextAndImageValue
            End Get
        End Property

        ''' <summary>
        ''' Chosen once per cache lifetime: a horizontal inset of 2 for the IsViewStyleExplorerBar
        ''' style and 3 otherwise, with 1 above and below in both cases. A view style change takes
        ''' effect only after ResetCachedMetrics clears the field.
        ''' </summary>
        Friend ReadOnly Property TextPadding() As Padding
            Get
                If Me.textPaddingValue Is Nothing Then
                    If Me.explorerBar.IsViewStyleExplorerBar Then
                        Me.textPaddingValue = New Padding(2, 1, 2, 1)
                    Else
                        Me.textPaddingValue = New Padding(3, 1, 3, 1)
                    End If
                End If

                Return Me.textPaddingValue
            End Get
        End Property

        ''' <summary>
        ''' Left plus right, which is 4 or 6 depending on which TextPadding variant was cached.
        ''' </summary>
        Friend ReadOnly Property TextPaddingHorzTotal() As Integer
            Get
                Return Me.TextPadding.Left + Me.TextPadding.Right
            End Get
        End Property

        Friend ReadOnly Property TextPaddingVertTotal() As Integer
            Get
                Return Me.TextPadding.Top + Me.TextPadding.Bottom
            End Get
        End Property

#End Region ' Properties


#Region "Methods"

        ''' <summary>
        ''' Returns an item's pixel height. Horizontal separators get a fixed 5. Items without a bar
        ''' or group, hidden items and items in ControlContainer groups get 0. Image-only groups get
        ''' the image height plus the image padding. Text styles take either the larger of image and
        ''' text height (side by side) or their sum plus a gap (text below), add the hot-track
        ''' border, and are then raised to at least the editor's preferred height plus 4.
        ''' </summary>
        Friend Function GetHeight(ByVal item As UltraExplorerBarItem) As Integer

            ' A null item throws ArgumentException, unlike the other degenerate cases below, which
            ' return 0.
            If item Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_23"))
            End If

            ' If it's a horizontal separator, then return the default height
            ' for horizontal separators. If it's not, then proceed.
            ' Separators of other styles are not supported.
            If item.SettingsResolved.Style = ItemStyle.Separator AndAlso item.SettingsResolved.SeparatorStyle = SeparatorStyle.Horizontal Then
                Return ItemMetrics.DEFAULT_SEPARATOR_HEIGHT
            End If

            Dim bar As UltraExplorerBar = item.ExplorerBar

            ' An item not attached to both a bar and a group has no layout width, so it occupies
            ' no height.
            If bar Is Nothing OrElse item.Group Is Nothing Then
                Return 0
            End If

            ' we need to compute the height based on the width
            Dim width As Integer = item.Group.ItemAreaWidth

            If bar Is Nothing Then
                Return 0
            End If

            ' Hidden items take no vertical space.
            If Not item.VisibleResolved Then
                Return 0
            End If

            ' Store the image padding
            Dim imagePadding As Padding = Me.GetImagePadding(item)

            ' Items in ControlContainer groups contribute no height.
            If item.Group.SettingsResolved.Style = GroupStyle.ControlContainer Then
                Return 0

            ElseIf item.Group.SettingsResolved.Style = GroupStyle.LargeImages Then

                ' Example: a 32-pixel large image with the default 2/2 large padding gives 32 + 2
                ' + 2 = 36.
                Return item.ImageSize.Height + imagePadding.Top + imagePadding.Bottom

            ElseIf item.Group.SettingsResolved.Style = GroupStyle.SmallImages Then

                ' For small images, GetImagePadding returns the item's own ImagePaddingSmall
                ' instead of the cached large padding.
                Return item.ImageSize.Height + imagePadding.Top + imagePadding.Bottom

            End If

            ' Otherwise the rest of the styles
            '
            Dim textHeight As Integer = 0
            Dim imageHeight As Integer = 0

            ' Get the resolved text height
            '
            Dim textAppData As New AppearanceData
            ' Only the font flags and Image are requested. The font fields drive the text
            ' measurement, and Image decides below whether image space is counted.
            Dim textPropReq As AppearancePropFlags = AppearancePropFlags.FontName Or AppearancePropFlags.Image Or AppearancePropFlags.FontBold Or _
                AppearancePropFlags.FontItalic Or AppearancePropFlags.FontUnderline Or AppearancePropFlags.FontStrikeout Or AppearancePropFlags.FontSize

            item.ResolveAppearance(textAppData, textPropReq)

            ' Text is measured against the group's ItemAreaWidth, so text that wraps yields a
            ' taller item.
            textHeight = UltraExplorerBarUtility.GetItemTextHeight(item, width, textAppData)
            Dim itemTextPadding As Padding = bar.Metrics.Item.GetTextPadding(item)

            textHeight = textHeight + itemTextPadding.Top + itemTextPadding.Bottom

            ' Image height is counted when an image is resolved, when a default image is used, or
            ' when image space is reserved without one; otherwise imageHeight stays 0 and only the
            ' text drives the height.
            If Not (textAppData.Image Is Nothing) OrElse item.SettingsResolved.UseDefaultImage OrElse item.SettingsResolved.ReserveImageSpace Then
                imageHeight = item.ImageSize.Height

                ' Both branches give the same padding for a large-image item, because
                ' GetImagePadding returns ImagePaddingLarge in that case.
                If item.IsDisplayingLargeImages Then
                    imageHeight = imageHeight + Me.ImagePaddingLargeVertTotal
                Else
                    imageHeight = imageHeight + imagePadding.Top + imagePadding.Bottom
                End If
            End If

            ' Use the optional border sides parameter to specify all sides. This is so
            ' that it includes the border on the right side.
            '
            Dim borderWidths As Infragistics.Win.UIElementBorderWidths = _
                Infragistics.Win.DrawUtility.CalculateBorderWidths(item.SettingsResolved.GetHotTrackBorderStyle(True), _
                  Border3DSide.Top Or Border3DSide.Left Or Border3DSide.Right Or _
                  Border3DSide.Bottom Or Border3DSide.Middle)

            ' Get the total vertical border width
            '

            Dim hotTrackVertBorders As Integer = borderWidths.Top + borderWidths.Bottom


            ' Determine the total height.
            '
            Dim totalHeight As Integer = 0

            ' Example for the side-by-side styles: image 16 + padding 4 = 20, text 13 + padding 2
            ' = 15, and a hot-track border of 1 + 1 give Max(20, 15) + 2 = 22.
            If item.Group.SettingsResolved.Style = GroupStyle.LargeImagesWithText _
            OrElse item.Group.SettingsResolved.Style = GroupStyle.SmallImagesWithText Then
                totalHeight = Math.Max(imageHeight, textHeight) + hotTrackVertBorders

            ElseIf item.Group.SettingsResolved.Style = GroupStyle.LargeImagesWithTextBelow Then
                ' Text below the image stacks the two heights and adds only the Bottom value of
                ' PaddingBetweenTextAndImage (2).
                Dim betweenPadding As Padding = Me.PaddingBetweenTextAndImage
                totalHeight = imageHeight + textHeight + hotTrackVertBorders + betweenPadding.Bottom
            End If

            ' For group styles not matched above, totalHeight is still 0 here, so the editor size
            ' below decides the height on its own.
            Dim tempWidth As Integer = UltraExplorerBarUtility.GetWidthAvailableForItemText(item, textAppData)

            ' The editor's preferred height at the available text width, plus 4, acts as a floor
            ' under the layout height.
            totalHeight = Math.Max(totalHeight, _
                item.SettingsResolved.Editor.GetSize(item.ExplorerBar.EditorOwner, item, False, True, False, tempWidth).Height + 4)


            Return totalHeight
        End Function

        ''' <summary>
        ''' A null item yields a new zero Padding, a large-image item shares the cached
        ''' ImagePaddingLarge, and any other item uses its ImagePaddingSmall.
        ''' </summary>
        Friend Function GetImagePadding(ByVal item As UltraExplorerBarItem) As Padding
            If item Is Nothing Then
                Return New Padding(0, 0, 0, 0)
            End If

            If item.IsDisplayingLargeImages Then
                Return Me.ImagePaddingLarge
            End If

            Return item.ImagePaddingSmall
        End Function

        ''' <summary>
        ''' Label items on IsViewStyleOffice2003 bars get a new Padding(5, 3, 0, 3) on each call;
        ''' every other item shares the cached TextPadding.
        ''' </summary>
        Friend Function GetTextPadding(ByVal item As UltraExplorerBarItem) As Padding
            ' Provide larger padding between text and elements when in Outlook Navigation Style.
            '
            If item.IsLabel AndAlso Not item.ExplorerBar Is Nothing AndAlso item.ExplorerBar.IsViewStyleOffice2003 Then
                Return New Padding(5, 3, 0, 3)
            End If

            Return Me.TextPadding
        End Function

        ''' <summary>
        ''' Indentation applies only to groups with side-by-side images and text. Ordinary items in
        ''' the IsOutlookNavigationPaneStyle layout of IsViewStyleOffice2003 get 10, while labels
        ''' and separators there get 0. The listbar style gets 1, and anything else gets 0.
        ''' </summary>
        Friend Function GetDefaultIndentation(ByVal item As UltraExplorerBarItem) As Integer
            If item.ExplorerBar Is Nothing OrElse item.Group Is Nothing Then
                Return 0
            End If

            If Not (item.Group.SettingsResolved.Style = GroupStyle.LargeImagesWithText OrElse item.Group.SettingsResolved.Style = GroupStyle.SmallImagesWithText) Then
                Return 0
            End If

            ' This check comes before the listbar check, so when both styles apply, the
            ' navigation-pane values win.
            If item.ExplorerBar.IsViewStyleOffice2003 AndAlso item.ExplorerBar.IsOutlookNavigationPaneStyle Then
                If Not item.IsLabelStyle AndAlso Not item.IsSeparatorStyle Then

                    ' Keep it in line with how the TreeView behaves.
                    '
                    Return 10
                Else
                    Return 0
                End If
            End If

            If item.ExplorerBar.IsListbarStyle Then
                Return 1
            End If

            Return 0
        End Function

        ''' <summary>
        ''' Clears the three lazily built paddings so the next read recomputes them from the current
        ''' view style, and asks the bar to reset the small image padding of all its groups.
        ''' </summary>
        Friend Sub ResetCachedMetrics()

            If Not Me.explorerBar Is Nothing Then
                Me.explorerBar.ResetAllGroupImagePaddingSmall()
            End If

            Me.imagePaddingLargeValue = Nothing
            Me.textPaddingValue = Nothing
            Me.paddingBetweenTextAndImageValue = Nothing
        End Sub

#End Region ' Methods

        Private imagePaddingLargeValue As Padding = Nothing

        Private textPaddingValue As Padding = Nothing
        Private paddingBetweenTextAndImageValue As Padding = Nothing


#Region "Constants"

        Private Shared ReadOnly DEFAULT_SEPARATOR_HEIGHT As Integer = 5


#End Region ' Constants

    End Class 'ItemMetrics

End Namespace
