' Divides the navigation pane's vertical space. The splitter and the overflow button strip are
' subtracted from the control's inner height. Visible group headers are then taken from the top
' for as long as the current group area stays above its minimum. Groups that don't get a header
' become overflow buttons for as long as their width fits. Each layout getter calls VerifyMetrics
' first, which rebuilds all values while metricsDirty is set; ResetCachedMetrics sets that flag.
' The lazily created button paddings are cleared during a rebuild, so they follow the current view
' style.
Imports System.Windows.Forms
Imports System.Drawing

Namespace Infragistics.Win.UltraWinExplorerBar

    Friend Class NavigationPaneMetrics

#Region "Constructor"

        Friend Sub New(ByVal explorerBar As UltraExplorerBar)
            Me.explorerBar = explorerBar
        End Sub 'New

#End Region ' Constructor


#Region "Members"

        Private explorerBar As UltraExplorerBar = Nothing
        ''' <summary>
        ''' Starts True so the first layout getter triggers a full computation in VerifyMetrics;
        ''' ResetCachedMetrics sets it back to True.
        ''' </summary>
        Private metricsDirty As Boolean = True

        ''' <summary>
        ''' Outputs of VerifyMetrics; each one is zeroed at the start of a rebuild and then
        ''' accumulated.
        ''' </summary>
        Private currentGroupAreaHeightValue As Integer = 0
        Private navigationGroupHeaderAreaHeightValue As Integer = 0
        Private navigationGroupHeaderCountValue As Integer = 0
        Private navigationOverflowButtonCountValue As Integer = 0

#End Region ' Members


#Region "Constants"

        ''' <summary>
        ''' Fixed splitter height, subtracted from the available height before any header is placed.
        ''' </summary>
        Private Shared ReadOnly DEFAULT_SPLITTER_HEIGHT As Integer = 7

#End Region ' Constants


#Region "Properties"

#Region "Navigation Pane"

        ''' <summary>
        ''' Height left for the current group after the headers, the splitter and the overflow
        ''' strip. It is never below NavigationCurrentGroupAreaMinHeight, because VerifyMetrics
        ''' clamps it and stops adding headers before crossing that limit.
        ''' </summary>
        Friend ReadOnly Property CurrentGroupAreaHeight() As Integer
            Get
                Me.VerifyMetrics()

                Return currentGroupAreaHeightValue
            End Get
        End Property

        Friend ReadOnly Property NavigationGroupHeaderAreaHeight() As Integer
            Get
                Me.VerifyMetrics()

                Return navigationGroupHeaderAreaHeightValue
            End Get
        End Property

        Friend ReadOnly Property NavigationGroupHeaderCount() As Integer
            Get
                Me.VerifyMetrics()

                Return navigationGroupHeaderCountValue
            End Get
        End Property

#End Region ' Navigation Pane

#Region "Navigation Overflow Button Area"

        ''' <summary>
        ''' Not stored by VerifyMetrics; it is computed on each read as border + button padding +
        ''' image padding + overflow image height. With IsViewStyleOffice2000 and a 16-pixel image:
        ''' 2 + (4+4) + (2+2) + 16 = 30. With IsViewStyleXP: 0 + (7+7) + (2+2) + 16 = 34.
        ''' </summary>
        Friend ReadOnly Property NavigationOverflowButtonAreaHeight() As Integer
            Get
                Dim border As Integer = 0
                If Me.explorerBar.IsViewStyleOffice2000 Then
                    border = 2
                End If

                Return border + Me.NavigationOverflowButtonPaddingVertTotal + Me.NavigationOverflowButtonImagePaddingVertTotal + Me.explorerBar.NavigationOverflowButtonImageSize.Height
            End Get
        End Property

        Friend ReadOnly Property NavigationOverflowButtonCount() As Integer
            Get
                Me.VerifyMetrics()

                Return navigationOverflowButtonCountValue
            End Get
        End Property

        ''' <summary>
        ''' Chosen lazily: 4 above and below for IsViewStyleOffice2000, 7 otherwise, and 2 left and
        ''' right in both cases. VerifyMetrics clears it so a style change is picked up.
        ''' </summary>
        Friend ReadOnly Property NavigationOverflowButtonPadding() As Padding
            Get
                If Me.navigationOverflowButtonPaddingValue Is Nothing Then
                    If Me.explorerBar.IsViewStyleOffice2000 Then
                        Me.navigationOverflowButtonPaddingValue = New Padding(2, 4, 2, 4)
                    Else
                        Me.navigationOverflowButtonPaddingValue = New Padding(2, 7, 2, 7)
                    End If
                End If

                Return Me.navigationOverflowButtonPaddingValue
            End Get
        End Property

        Friend ReadOnly Property NavigationOverflowButtonPaddingHorzTotal() As Integer
            Get
                Return Me.NavigationOverflowButtonPadding.Left + Me.NavigationOverflowButtonPadding.Right
            End Get
        End Property

        Friend ReadOnly Property NavigationOverflowButtonPaddingVertTotal() As Integer
            Get
                Return Me.NavigationOverflowButtonPadding.Top + Me.NavigationOverflowButtonPadding.Bottom
            End Get
        End Property

        ''' <summary>
        ''' Two pixels on every side for IsViewStyleOffice2000 or IsViewStyleXP; no padding for
        ''' other styles.
        ''' </summary>
        Friend ReadOnly Property NavigationOverflowButtonImagePadding() As Padding
            Get
                If Me.navigationOverflowButtonImagePaddingValue Is Nothing Then
                    If Me.explorerBar.IsViewStyleOffice2000 OrElse Me.explorerBar.IsViewStyleXP Then
                        Me.navigationOverflowButtonImagePaddingValue = New Padding(2, 2, 2, 2)
                    Else
                        Me.navigationOverflowButtonImagePaddingValue = New Padding(0, 0, 0, 0)
                    End If
                End If

                Return Me.navigationOverflowButtonImagePaddingValue
            End Get
        End Property

        Friend ReadOnly Property NavigationOverflowButtonImagePaddingHorzTotal() As Integer
            Get
                Return Me.NavigationOverflowButtonImagePadding.Left + Me.NavigationOverflowButtonImagePadding.Right
            End Get
        End Property

        Friend ReadOnly Property NavigationOverflowButtonImagePaddingVertTotal() As Integer
            Get
                Return Me.NavigationOverflowButtonImagePadding.Top + Me.NavigationOverflowButtonImagePadding.Bottom
            End Get
        End Property

        ''' <summary>
        ''' Width of one overflow button: the large or small image width, chosen by
        ''' UseLargeNavigationOverflowButtonImages, plus both horizontal paddings. For example, 16 +
        ''' 4 + 4 = 24 for a small image in the XP style. Returns 0 when there is no bar.
        ''' </summary>
        Friend ReadOnly Property NavigationOverflowButtonWidth() As Integer
            Get
                If Not Me.explorerBar Is Nothing Then
                    If Me.explorerBar.UseLargeNavigationOverflowButtonImages Then
                        Return Me.explorerBar.ImageSizeLarge.Width + Me.NavigationOverflowButtonPaddingHorzTotal + Me.NavigationOverflowButtonImagePaddingHorzTotal
                    End If

                    Return Me.explorerBar.ImageSizeSmall.Width + Me.NavigationOverflowButtonPaddingHorzTotal + Me.NavigationOverflowButtonImagePaddingHorzTotal
                End If

                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Same as the overflow button padding, except 1 left and right outside
        ''' IsViewStyleOffice2000.
        ''' </summary>
        Friend ReadOnly Property NavigationOverflowQuickCustomizeButtonPadding() As Padding
            Get
                If Me.navigationOverflowQuickCustomizeButtonPaddingValue Is Nothing Then
                    If Me.explorerBar.IsViewStyleOffice2000 Then
                        Me.navigationOverflowQuickCustomizeButtonPaddingValue = New Padding(2, 4, 2, 4)
                    Else
                        Me.navigationOverflowQuickCustomizeButtonPaddingValue = New Padding(1, 7, 1, 7)
                    End If
                End If

                Return Me.navigationOverflowQuickCustomizeButtonPaddingValue
            End Get
        End Property

        Private navigationOverflowButtonPaddingValue As Padding = Nothing
        Private navigationOverflowButtonImagePaddingValue As Padding = Nothing
        Private navigationOverflowQuickCustomizeButtonPaddingValue As Padding = Nothing


        Friend ReadOnly Property NavigationOverflowQuickCustomizeButtonPaddingHorzTotal() As Integer
            Get
                Return Me.NavigationOverflowQuickCustomizeButtonPadding.Left + Me.NavigationOverflowQuickCustomizeButtonPadding.Right
            End Get
        End Property

        Friend ReadOnly Property NavigationOverflowQuickCustomizeButtonPaddingVertTotal() As Integer
            Get
                Return Me.NavigationOverflowQuickCustomizeButtonPadding.Top + Me.NavigationOverflowQuickCustomizeButtonPadding.Bottom
            End Get
        End Property

        ''' <summary>
        ''' The quick customize image width plus its own horizontal padding and the overflow button
        ''' image padding; VerifyMetrics reserves this width at the right end of the strip.
        ''' </summary>
        Friend ReadOnly Property NavigationQuickCustomizeButtonWidth() As Integer
            Get
                Return Me.explorerBar.NavigationOverflowQuickCustomizeImage.Width + Me.NavigationOverflowQuickCustomizeButtonPaddingHorzTotal + Me.NavigationOverflowButtonImagePaddingHorzTotal
            End Get
        End Property

#End Region ' Navigation Overflow Button Area

#Region "Navigation Pane Splitter (Vertical Bar)"

        Friend ReadOnly Property SplitterHeight() As Integer
            Get
                Return NavigationPaneMetrics.DEFAULT_SPLITTER_HEIGHT
            End Get
        End Property

#End Region ' Navigation Pane Splitter (Vertical Bar)

#End Region ' Properties


#Region "Methods"

        ''' <summary>
        ''' Only raises the flag; the rebuild is deferred to the next getter that calls
        ''' VerifyMetrics.
        ''' </summary>
        Friend Sub ResetCachedMetrics()
            Me.metricsDirty = True
        End Sub

        ''' <summary>
        ''' Rebuilds the header and overflow layout from the control's rectangle inside its borders,
        ''' minus the resolved margins. The order matters. The splitter and the strip are subtracted
        ''' before any header is placed. Header placement must finish before overflow buttons are
        ''' counted, because the buttons start at the first group without a header.
        ''' </summary>
        Private Sub VerifyMetrics()
            If Not Me.metricsDirty Then
                Return
            End If

            ' These counters are accumulated below, so each rebuild has to start them from zero.
            Me.currentGroupAreaHeightValue = 0
            Me.navigationGroupHeaderAreaHeightValue = 0
            Me.navigationGroupHeaderCountValue = 0
            Me.navigationOverflowButtonCountValue = 0

            ' Dropping the paddings makes NavigationOverflowButtonAreaHeight and the width getters
            ' rebuild them from the current view style.
            Me.navigationOverflowButtonPaddingValue = Nothing
            Me.navigationOverflowButtonImagePaddingValue = Nothing
            Me.navigationOverflowQuickCustomizeButtonPaddingValue = Nothing

            Dim navigationAreaBounds As Rectangle = UltraExplorerBarUtility.RectMinusMargins(Me.explorerBar.UIElement.RectInsideBorders, Me.explorerBar.MarginsResolved)
            Dim availableHeight As Integer = navigationAreaBounds.Height



            ' FIRST, calculate the height consumed by various elements.


            ' Deduct the splitter height.
            availableHeight -= Me.SplitterHeight

            ' Deduct the overflow button area height.
            availableHeight -= Me.NavigationOverflowButtonAreaHeight

            ' Never allow less than MinCurrentGroupAreaHeight.
            If availableHeight <= Me.explorerBar.NavigationCurrentGroupAreaMinHeight Then
                ' Because of this clamp, a very short control still reports the minimum current
                ' group area, even when less real height remains.
                availableHeight = Me.explorerBar.NavigationCurrentGroupAreaMinHeight
            End If


            ' Then, enumerate the groups and count the group headers that fit.
            Dim groupCount As Integer = 0

            ' -1 means no header limit; any other value is capped at the number of visible groups.
            If Me.explorerBar.NavigationMaxGroupHeaders = -1 Then
                groupCount = Me.explorerBar.VisibleGroups.Count
            Else
                groupCount = System.Math.Min(Me.explorerBar.NavigationMaxGroupHeaders, Me.explorerBar.VisibleGroups.Count)
            End If

            For i As Integer = 0 To groupCount - 1
                ' Headers are measured at the navigation area width; the IsViewStyleExplorerBar
                ' style adds one extra pixel to each.
                Dim groupHeight As Integer = Me.explorerBar.Metrics.Header.GetHeight(Me.explorerBar.VisibleGroups(i), navigationAreaBounds.Width)

                If Me.explorerBar.IsViewStyleExplorerBar Then
                    groupHeight += 1
                End If

                ' A header is placed only if more than the minimum current group area remains
                ' afterwards. The first header that doesn't fit ends the loop, so headers always
                ' cover a leading run of the visible groups. Example: available 300, minimum 100,
                ' headers 30 each; after 6 headers 120 remains, and a 7th would leave 90 ≤ 100, so
                ' 6 are placed.
                If availableHeight - groupHeight <= Me.explorerBar.NavigationCurrentGroupAreaMinHeight Then
                    Exit For
                End If

                Me.navigationGroupHeaderCountValue += 1
                Me.navigationGroupHeaderAreaHeightValue += groupHeight
                availableHeight -= groupHeight
            Next i

            ' Set the current group area height to the amount of area left.
            Me.currentGroupAreaHeightValue = availableHeight

            ' If there are more groups that did not fit in the area, check if they will fit in overflow
            ' button area.
            If Me.navigationGroupHeaderCountValue < Me.explorerBar.VisibleGroups.Count Then
                ' Overflow buttons share the strip with the quick customize button, so its width
                ' is reserved first.
                Dim availableWidth As Integer = navigationAreaBounds.Width - Me.NavigationQuickCustomizeButtonWidth
                Dim usedWidth As Integer = 0

                For i As Integer = Me.navigationGroupHeaderCountValue To Me.explorerBar.VisibleGroups.Count - 1
                    ' Buttons are counted from the first group without a header until the next one
                    ' would exceed the remaining width; groups past that point get neither a
                    ' header nor a button. Example: strip 200, quick customize 20, buttons 24: 7
                    ' buttons use 168, and an 8th would need 192 > 180.
                    If usedWidth + Me.NavigationOverflowButtonWidth > availableWidth Then
                        Exit For
                    End If

                    usedWidth += Me.NavigationOverflowButtonWidth
                    Me.navigationOverflowButtonCountValue += 1
                Next i
            End If
        End Sub

#End Region ' Methods

    End Class 'NavigationPaneMetrics

End Namespace
