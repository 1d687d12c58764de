' Draws an item of separator style as one or two straight lines across the middle of its rect. The
' second line, one pixel to the right of or below the first, appears only in Office2000 or
' Office2003 view style when the control is not in flat mode. Appearance is resolved with every
' interactive state off.
Imports Infragistics.Win
Imports System.Drawing

Namespace Infragistics.Win.UltraWinExplorerBar

Public Class SeparatorUIElement
    Inherits ItemUIElementBase

#Region "Constants"

    ''' <summary>
    ''' Inset in pixels from the ends of the line, used outside the Office2003 view style.
    ''' </summary>
    Private Shared ReadOnly LINE_PADDING As Integer = 2

#End Region	' Constants

#Region "Constructors"

    Public Sub New(ByVal parent As ItemAreaInnerUIElement, ByVal item As UltraExplorerBarItem)
        MyBase.New(parent, item)

        Me.InitializeElement(item)
    End Sub
#End Region 'Constructors

#Region "Drawing"

    ''' <summary>
    ''' Left empty so no background image is drawn for a separator.
    ''' </summary>
    Protected Overrides Sub DrawImageBackground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)

    End Sub

    ''' <summary>
    ''' Uses only the resolved ForeColor for the first line. The pen is created per paint and
    ''' disposed after each line is drawn.
    ''' </summary>
    Protected Overrides Sub DrawForeground(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
        Dim appData As New AppearanceData
        Dim requestedProps As AppearancePropFlags = AppearancePropFlags.ForeColor
        Me.InitAppearance(appData, requestedProps)

        Dim linePen As Pen = Infragistics.Win.Utilities.CreatePen(appData.ForeColor)
        Dim pt1 As New Point(0, 0)
        Dim pt2 As New Point(0, 0)
        Dim isViewStyleOffice2003 As Boolean = Me.Item.ExplorerBar.IsViewStyleOffice2003
        ' Office2003 lines run to the edges. Other styles inset them by LINE_PADDING.
        Dim flatModeLinePadding As Integer = If(isViewStyleOffice2003 = TRUE _
            , 0 _
            , SeparatorUIElement.LINE_PADDING)

        If Me.Item.SettingsResolved.SeparatorStyle = SeparatorStyle.Vertical Then
            pt1 = New Point(Me.Rect.Left + Me.Rect.Width \ 2, _
                Me.Rect.Top + flatModeLinePadding)

            pt2 = New Point(Me.Rect.Left + Me.Rect.Width \ 2, _
                Me.Rect.Bottom - flatModeLinePadding)
        Else
            ' For a rect at (0,0) of size 100x10 outside Office2003, the line runs from (2,5) to
            ' (99,5). The right end is Right-1 without padding.
            pt1 = New Point(Me.Rect.Left + flatModeLinePadding, _
                Me.Rect.Top + Me.Rect.Height \ 2)

            pt2 = New Point(Me.Rect.Right - 1, _
                Me.Rect.Top + Me.Rect.Height \ 2)
        End If

        drawParams.Graphics.DrawLine(linePen, pt1, pt2)

        linePen.Dispose()

        Dim ctrl As UltraControlBase = TryCast(Me.Control, UltraControlBase)

        ' In Office2000 the second line uses ControlLightLight. In Office2003 it reuses ForeColor,
        ' which makes the line two pixels thick.
        If Me.Item.ExplorerBar.IsViewStyleOffice2000 OrElse Me.Item.ExplorerBar.IsViewStyleOffice2003 Then

            ' Draw the second line only when the control is not in flat mode
            If Not ctrl Is Nothing AndAlso ctrl.FlatMode = FALSE Then
                linePen = Infragistics.Win.Utilities.CreatePen( _
                    If(isViewStyleOffice2003 _
                    , appData.ForeColor _
                    , SystemColors.ControlLightLight))

                If Me.Item.SettingsResolved.SeparatorStyle = SeparatorStyle.Vertical Then
                    pt1 = New Point( _
                        Me.Rect.Left + Me.Rect.Width \ 2 + 1, _
                        Me.Rect.Top + flatModeLinePadding)

                    pt2 = New Point( _
                        Me.Rect.Left + Me.Rect.Width \ 2 + 1, _
                        Me.Rect.Bottom - flatModeLinePadding)
                Else
                    ' With the same 100x10 rect outside Office2003, this line runs from (2,6) to
                    ' (98,6), inset at both ends.
                    pt1 = New Point(Me.Rect.Left + flatModeLinePadding, _
                        Me.Rect.Top + Me.Rect.Height \ 2 + 1)

                    pt2 = New Point( _
                        Me.Rect.Right - flatModeLinePadding, _
                        Me.Rect.Top + Me.Rect.Height \ 2 + 1)
                End If
                drawParams.Graphics.DrawLine(linePen, pt1, pt2)
                linePen.Dispose()
            End If
        End If

    End Sub

#End Region ' Drawing

    ''' <summary>
    ''' Resolves with every state flag False, so a separator never takes a hot tracked, active or
    ''' checked look.
    ''' </summary>
    Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
        If (Nothing Is Me.Item) OrElse (Nothing Is Me.Item.ExplorerBar) Then
            Return
        End If

        Me.Item.ResolveAppearance(appearance, requestedProps, _
            FALSE, _
            FALSE, _
            FALSE, _
            FALSE, _
            Me.Item.IsDisplayingLargeImages)
    End Sub
End Class

End Namespace
