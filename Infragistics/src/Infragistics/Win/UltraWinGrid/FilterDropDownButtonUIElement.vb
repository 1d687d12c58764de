' Draws the filter drop-down button on a grid header and opens the header's filter drop-down when
' it is pressed. Each member looks up the header through the Header property, because the element
' keeps no header of its own. BorderStyle works out a pressed, hover or flat border from the live
' mouse position and from whether the grid's filter drop-down is open for this header.
' DrawForeground chooses the active or the inactive image from the filter state of the rows in
' context, shrinks it to fit, and recolors the built-in resource images to the header's colors.
' Mouse enter, leave and down all invalidate the element, so the border is worked out again on the
' next paint.
#Region "Using directives"

Imports System
Imports System.Drawing
Imports Infragistics.Win
Imports System.ComponentModel

#End Region ' Using directives

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>
    ''' UI element that displays a filter drop-down button on a column header.
    ''' </summary>
    Public Class FilterDropDownButtonUIElement
        Inherits UIElement
        ''' <summary>
        ''' Shared and not a Const, so assigning it changes the value seen by every instance.
        ''' </summary>
        Friend Shared FILTER_DROPDOWN_BUTTON_WIDTH As Integer = 13

        ''' <summary>
        ''' Initializes a new Instance of the FilterDropDownButtonUIElement class.
        ''' </summary>
        ''' <param name="parent">The Parent uielement</param>
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

#Region "Public methods and properties"


#Region "GetContext"
        Private ReadOnly Property Header() As HeaderBase
            Get
                ' Resolved on every read, so it is Nothing when no HeaderBase is in this element's
                ' context; each caller here checks for that before use.
                Return CType(Me.GetContext(GetType(HeaderBase), True), HeaderBase)
            End Get
        End Property
#End Region ' GetContext

#Region "BorderStyle"

        ''' <summary>
        ''' Returns the border style.
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                Dim currentHeader As Infragistics.Win.UltraWinGrid.HeaderBase = Me.Header
                Dim grid As UltraGrid = Nothing
                If Not currentHeader Is Nothing Then
                    ' TryCast gives Nothing when the layout's Grid is not an UltraGrid, and that
                    ' case falls through to the borderless return below.
                    grid = TryCast(currentHeader.Band.Layout.Grid, UltraGrid)
                End If
                ' At design time or without a grid the button stays flat, and the mouse position
                ' is never read.
                If grid Is Nothing OrElse grid.DesignMode Then
                    Return UIElementBorderStyle.None
                End If

                Dim isHit As Boolean = False
                Dim isInEditMode As Boolean = False
                ' FilterDropDown is read only after HasFilterDropDown confirms that a drop-down
                ' exists.
                If grid.HasFilterDropDown Then
                    Dim owner As ColumnHeader.RowFilterDropDownOwner = TryCast(grid.FilterDropDown.Owner, ColumnHeader.RowFilterDropDownOwner)
                    ' The pressed look needs an open drop-down whose owner is this exact header,
                    ' so a drop-down open on another column leaves this button hovered or flat.
                    isInEditMode = owner IsNot Nothing AndAlso _
                        CType(grid.FilterDropDown, IValueList).IsDroppedDown AndAlso owner.ColumnHeader Is currentHeader
                End If

                Dim style As UIElementBorderStyle = UIElementBorderStyle.None

                ' MousePosition is in screen coordinates and is converted to the control's client
                ' coordinates to match the element's Rect; because it is read at paint time, the
                ' mouse handlers below must invalidate.
                Dim mousePoint As Point = Control.PointToClient(System.Windows.Forms.Control.MousePosition)
                If Me.PointInElement(mousePoint) Then
                    isHit = True
                End If

                ' An open drop-down wins over hover: it shows InsetSoft even while the mouse is
                ' over the button, hover alone shows RaisedSoft, and otherwise there is no border.
                If isInEditMode Then
                    style = UIElementBorderStyle.InsetSoft
                ElseIf isHit Then
                    style = UIElementBorderStyle.RaisedSoft
                End If

                Return style
            End Get
        End Property

#End Region ' BorderStyle

#End Region ' Public methods and properties

#Region "Overridden methods"

        ''' <summary>
        ''' Draws the filter button image
        ''' </summary>
        ''' <param name="drawParams">Parameters used for drawing</param>
        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            Dim currentHeader As HeaderBase = Me.Header
            If currentHeader Is Nothing Then
                Return
            End If

            Dim layout As UltraGridLayout = currentHeader.Band.Layout
            If layout Is Nothing Then
                Return
            End If


            ' The image area is always inset by the RaisedSoft border thickness, whatever border
            ' is showing; for example, a 13x17 rect with thickness 1 leaves 11x15.
            Dim bounds As Rectangle = Me.Rect
            Dim borderThickness As Integer = layout.GetBorderThickness(UIElementBorderStyle.RaisedSoft)
            bounds.Inflate(-borderThickness, -borderThickness)

            Dim isFiltered As Boolean = False
            Dim ch As ColumnHeader = TryCast(currentHeader, ColumnHeader)
            If ch IsNot Nothing Then
                ' Headers that are not column headers never count as filtered and always use the
                ' inactive image.
                Dim rows As RowsCollection = CType(Me.GetContext(GetType(RowsCollection), True), RowsCollection)
                If ch.AreFiltersActive(rows) Then
                    isFiltered = True
                End If
            End If

            Dim buttonImage As Image = If(isFiltered, layout.FilterDropDownButtonImageActive, layout.FilterDropDownButtonImage)
            ' With no image configured for this state, nothing is drawn.
            If buttonImage Is Nothing Then
                Return
            End If

            Dim srcWidth As Integer = buttonImage.Width
            Dim srcHeight As Integer = buttonImage.Height

            ' Images are only ever scaled down. For example, a 16x16 image in an 11x15 area gives
            ' ratio min(11/16, 15/16) = 0.6875, so it is drawn 11x11.
            If srcWidth > bounds.Width OrElse srcHeight > bounds.Height Then

                ' Scale the image down to fit the button.
                Dim ratio As Double = Math.Min((CDbl(bounds.Width)) / (CDbl(srcWidth)), (CDbl(bounds.Height)) / (CDbl(srcHeight)))

                srcWidth = CInt(Fix(ratio * srcWidth))
                srcHeight = CInt(Fix(ratio * srcHeight))
            End If

            ' Integer division centers the image, and any odd pixel goes to the right or bottom;
            ' in the 11x15 example the 11x11 image is offset (0, 2).
            Dim dest As Rectangle = New Rectangle(bounds.X + (bounds.Width - srcWidth) \ 2, bounds.Y + (bounds.Height - srcHeight) \ 2, srcWidth, srcHeight)

            ' Only the built-in resource images are recolored; custom images are drawn unchanged
            ' in the Else branch.
            If buttonImage Is layout.FilterDropDownButtonImageFromResource OrElse buttonImage Is layout.FilterDropDownButtonImageFromResourceActive Then
                Dim appData As AppearanceData = Nothing
                Const flags As AppearancePropFlags = AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor _
                                    Or AppearancePropFlags.ForeColorDisabled Or AppearancePropFlags.BackColorDisabled

                ' Get a resolved appearance data. We'll need backcolor and forecolor and their disabled colors.
                ch.ResolveAppearance(appData, flags)

                ' Any color the header's appearance leaves unset falls back to a system color, so
                ' the remap below always has a value to use.
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                    appData.BackColor = SystemColors.Control
                End If
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                    appData.ForeColor = SystemColors.WindowText
                End If
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColorDisabled) Then
                    appData.BackColorDisabled = SystemColors.Control
                End If
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColorDisabled) Then
                    appData.ForeColorDisabled = SystemColors.WindowText
                End If
                Dim foreColor As Color = appData.ForeColor
                ' White pixels are made transparent by the color key below, so a white fore color
                ' is moved to 254 red to keep the glyph visible.
                If foreColor.R = Byte.MaxValue AndAlso foreColor.G = Byte.MaxValue AndAlso foreColor.B = Byte.MaxValue Then
                    ' Tweak the foreColor a little so it won't remap to pure white.
                    appData.ForeColor = Color.FromArgb(foreColor.A, Byte.MaxValue - 1, Byte.MaxValue, Byte.MaxValue)
                End If

                Dim iAtt As New System.Drawing.Imaging.ImageAttributes()
                ' The upper bound is 0 for the active image (one entry, black only) and 3 for the
                ' inactive image (four entries), which matches the number of entries filled below.
                Dim colorMap(If(isFiltered, 0, 3)) As System.Drawing.Imaging.ColorMap
                Dim iColorMap As Integer = 0

                Dim cm As System.Drawing.Imaging.ColorMap

                ' black
                cm = New System.Drawing.Imaging.ColorMap()
                cm.OldColor = Color.FromArgb(0, 0, 0)
                cm.NewColor = appData.ForeColor
                colorMap(iColorMap) = cm
                iColorMap += 1

                If Not isFiltered Then
                    ' dark-gray
                    cm = New System.Drawing.Imaging.ColorMap()
                    cm.OldColor = Color.FromArgb(120, 120, 120)
                    ' The gray levels of the inactive image become shades of the fore color,
                    ' lightened by amounts equal to each gray's level.
                    cm.NewColor = UltraGridLayout.LightenColor(appData.ForeColor, 120)
                    colorMap(iColorMap) = cm
                    iColorMap += 1

                    ' gray
                    cm = New System.Drawing.Imaging.ColorMap()
                    cm.OldColor = Color.FromArgb(220, 220, 220)
                    cm.NewColor = UltraGridLayout.LightenColor(appData.ForeColor, 220)
                    colorMap(iColorMap) = cm
                    iColorMap += 1


                    ' light-gray
                    cm = New System.Drawing.Imaging.ColorMap()
                    cm.OldColor = Color.FromArgb(240, 240, 240)
                    ' The lightest gray follows the back color instead of the fore color, darkened
                    ' slightly so it stays distinct from the background.
                    cm.NewColor = UltraGridLayout.DarkenColor(appData.BackColor, 20)
                    colorMap(iColorMap) = cm
                    iColorMap += 1
                End If

                ' With equal low and high key colors, only exact white becomes transparent.
                iAtt.SetColorKey(Color.FromArgb(255, 255, 255), Color.FromArgb(255, 255, 255))
                iAtt.SetRemapTable(colorMap)

                ' The whole source image is drawn into dest, which applies the scaling worked out
                ' above.
                drawParams.DrawImage(buttonImage, dest, New Rectangle(Point.Empty, buttonImage.Size), iAtt)

                ' The ImageAttributes is disposed right after drawing, since it is used for only
                ' this one draw.
                If Not iAtt Is Nothing Then
                    iAtt.Dispose()
                End If
                iAtt = Nothing

            Else
                drawParams.DrawImage(buttonImage, dest, New Rectangle(Point.Empty, buttonImage.Size), Nothing)
            End If
        End Sub

        ''' <summary>
        ''' No back color is drawn for the button.
        ''' </summary>
        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
        End Sub

        ''' <summary>
        ''' No background image is drawn for the button.
        ''' </summary>
        Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
        End Sub

        ''' <summary>
        ''' No focus rectangle is drawn for the button.
        ''' </summary>
        Protected Overrides Sub DrawFocus(ByRef drawParams As UIElementDrawParams)
        End Sub

        Protected Overloads Overrides Sub OnMouseEnter()
            MyBase.OnMouseEnter()
            ' The repaint lets BorderStyle pick up the new hover state.
            Me.Invalidate()
        End Sub
        Protected Overloads Overrides Sub OnMouseLeave()
            MyBase.OnMouseLeave()
            Me.Invalidate()
        End Sub

        ''' <summary>
        ''' Overriden. Ends cell editing if needed and calls OnClickFilterDropDown on the header.
        ''' </summary>
        ''' <param name="e">Mouse coordinates, button, clicks, states</param>
        ''' <param name="adjustableArea">Indicates whether the mouse is over an adjustable area.</param>
        ''' <param name="captureMouseForElement">Gets or sets the element that should capture the mouse</param>
        ''' <returns>
        ''' True to stop further processing. The method returns True by default.
        ''' </returns>
        Protected Overloads Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            Dim currentHeader As HeaderBase = Me.Header

            If Not currentHeader Is Nothing Then
                ' When the active cell is editing and ExitEditMode returns True, the press ends
                ' here and no drop-down opens.
                If Not currentHeader.Band.Layout.ActiveCell Is Nothing AndAlso currentHeader.Band.Layout.ActiveCell.IsInEditMode AndAlso _
                    currentHeader.Band.Layout.ActiveCell.ExitEditMode() Then
                    Return True
                End If
            End If

            ' A disabled button still invalidates and returns True, but it opens nothing.
            If Me.Enabled Then

                ' The header is read again after the edit-mode step and checked for Nothing before
                ' use.
                Dim header2 As HeaderBase = Me.Header
                If header2 Is Nothing Then
                    Return True
                End If


                Dim headerElem As HeaderUIElement = CType(Me.GetAncestor(GetType(HeaderUIElement)), HeaderUIElement)

                If Not headerElem Is Nothing Then
                    Dim headerRect As Rectangle = headerElem.Rect

                    ' The second argument is True only while the Alt key is held during the press.
                    header2.OnClickFilterDropDown(headerElem, (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Alt) = System.Windows.Forms.Keys.Alt)
                End If
            End If
            ' No element captures the mouse after this press.
            captureMouseForElement = Nothing
            Me.Invalidate()
            ' Returning True whatever the path stops any further handling of the press.
            Return True
        End Function

#End Region ' Overridden methods

    End Class

End Namespace
