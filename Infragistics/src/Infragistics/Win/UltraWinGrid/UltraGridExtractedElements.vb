' Lays out the pieces of a card label and stores the card-view options of a grid band.
' CardLabelUIElement rebuilds its child list on each positioning pass, reusing earlier child
' elements where it can. It carves its inner rectangle into an optional image, then swap, filter
' and sort-indicator elements taken in turn from the right edge, and gives what is left to a
' caption text element. UltraGridCardSettings keeps each option in a private field with matching
' Reset and ShouldSerialize methods. Its setters raise a change notification only when the value
' changes, some after range or enum checks. Serialization writes only non-default values, and
' deserialization restores them with no band attached until InitBand supplies one.
#Region "Imports "
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.Serialization
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinEditors
Imports System.Runtime.InteropServices
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win.Design
#End Region ' Imports

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>
    ''' Header element used as the label of a column inside a card; it resolves selection and
    ''' context through the card's row and cell rather than only through the header.
    ''' </summary>
    Public Class CardLabelUIElement
        Inherits HeaderUIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub




        ''' <summary>
        ''' Themed drawing is attempted only for the XPThemed header style; for any other style the
        ''' base is not even asked and False is returned.
        ''' </summary>
        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
            Return ((Me.HeaderStyle = Infragistics.Win.HeaderStyle.XPThemed) AndAlso _
                     MyBase.DrawTheme(drawParams))
        End Function 'DrawTheme


        ''' <summary>
        ''' Requests for HeaderBase or any subclass are answered straight from PrimaryContext when
        ''' its type equals or derives from the requested type; every other request, and a header
        ''' context of an unrelated type, goes to the base lookup.
        ''' </summary>
        Public Overrides Function GetContext(ByVal type As System.Type, ByVal checkParentElementContexts As Boolean) As Object
            If type IsNot Nothing Then
                ' Both tests matter: the first limits the shortcut to header types, the second
                ' keeps it from returning a header of a type the caller did not ask for, such as a
                ' sibling subclass.
                If type Is GetType(HeaderBase) OrElse type.IsSubclassOf(GetType(HeaderBase)) Then
                    If Me.PrimaryContext IsNot Nothing AndAlso _
                                (Me.PrimaryContext.GetType() Is type OrElse _
                                 Me.PrimaryContext.GetType().IsSubclassOf(type)) Then
                        Return Me.PrimaryContext
                    End If
                End If
            End If

            Return MyBase.GetContext(type, checkParentElementContexts)
        End Function


        Public Overrides ReadOnly Property SelectableItem() As Infragistics.Shared.ISelectableItem
            Get
                ' A header with no column yields no band here, so such headers skip the cell logic
                ' below and use the base selectable item.
                Dim cardBand As UltraGridBand = If(Not Me.Header Is Nothing AndAlso Not Me.Header.Column Is Nothing, Me.Header.Column.Band, Nothing)

                If Not cardBand Is Nothing Then

                    ' Only when labels are drawn beside their values, not in a separate header
                    ' area, is the cell treated as the thing selected when the label is clicked.
                    If Not cardBand.AreColumnHeadersInSeparateLayoutArea Then

                        ' Since the label is merged with the cell return the
                        ' cell as the selectable item
                        Dim row As UltraGridRow = CType(Me.GetContext(GetType(UltraGridRow), True), UltraGridRow)

                        ' If no row is found anywhere up the context chain, selection falls back
                        ' to the base item instead of failing.
                        If Not row Is Nothing Then
                            Return row.Cells(Me.Header.Column)
                        End If
                    End If
                End If

                Return MyBase.SelectableItem
            End Get
        End Property


        ''' <summary>
        ''' Each block below trims rectInside before the next one runs, so the swap button ends up
        ''' rightmost, the filter button to its left, then the sort indicator, and the caption text
        ''' gets only the width that remains.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            ' The band comes from the nearest CardAreaUIElement ancestor and is dereferenced on
            ' the next line without a check, so this element is expected to be positioned inside a
            ' card area.
            Dim cardBand As UltraGridBand = Me.Band

            Me.cardLabelBorderStyle = cardBand.BorderStyleHeaderResolved
            Dim rectInside As Rectangle = Me.RectInsideBorders
            ' The current children are captured before the collection field is cleared, so
            ' ExtractExistingElement can still hand back earlier image, button and text elements
            ' for reuse instead of creating new ones each pass.
            Dim childElementsLocal As UIElementsCollection = Me.ChildElements

            ' We need to reset the child element collection 
            ' so the border element previously used for cells
            ' is not kept when the card style is changed
            childElementsCollection = Nothing

            ' Get the image and the image sizing properties
            '
            Dim imageHAlign As Infragistics.Win.HAlign
            Dim imageVAlign As Infragistics.Win.VAlign
            Dim headerImage As System.Drawing.Image

            Dim appData As New AppearanceData()
            ' Only the image and its two alignments are resolved; text and colour appearance is
            ' not needed for layout.
            Dim requestedProps As AppearancePropFlags = AppearancePropFlags.ImageHAlign Or AppearancePropFlags.ImageVAlign Or AppearancePropFlags.Image

            Me.InitAppearance(appData, requestedProps)

            imageHAlign = appData.ImageHAlign
            imageVAlign = appData.ImageVAlign
            headerImage = appData.Image

            ' A set appearance image only signals that one is wanted; the drawable image is
            ' obtained through GetImage against the grid's ImageList.
            If Not headerImage Is Nothing Then
                headerImage = appData.GetImage(cardBand.Layout.Grid.ImageList)
            End If

            If Not headerImage Is Nothing Then
                ' An earlier image element is reused and just given the new image; a new one is
                ' created only when none was left from the last pass.
                Dim imageElement As ImageUIElement = CType(Infragistics.Win.UIElement.ExtractExistingElement(childElementsLocal, GetType(ImageUIElement), True), ImageUIElement)

                If imageElement Is Nothing Then
                    imageElement = New ImageUIElement(Me, headerImage)
                Else
                    imageElement.Image = headerImage
                End If

                ' Scaled is set because the rectangle computed below can be smaller than the
                ' image's natural size.
                imageElement.Scaled = True

                Dim imageSize As Size = headerImage.Size

                ' Tall images shrink to two pixels less than the inner height, keeping their
                ' proportions; e.g. a 32x32 image in an 18-pixel-high area gets height 16 and
                ' width Fix(32 * 16 / 32) = 16. Areas of two pixels or less are left alone so the
                ' limit never drops to zero or below.
                If Me.RectInsideBorders.Height > 2 Then
                    If imageSize.Height > Me.RectInsideBorders.Height - 2 Then
                        imageSize.Width = CInt(Fix(imageSize.Width * ((Me.RectInsideBorders.Height - 2) / imageSize.Height)))
                        imageSize.Height = (Me.RectInsideBorders.Height - 2)
                    End If
                End If

                ' The width clamp does not rescale the height, so a still-too-wide image is
                ' narrowed on its own; e.g. 16 wide in a 12-pixel area becomes 10 wide.
                If Me.RectInsideBorders.Width > 2 Then
                    If imageSize.Width > Me.RectInsideBorders.Width - 2 Then
                        imageSize.Width = (Me.RectInsideBorders.Width - 2)
                    End If
                End If


                ' The rectangle starts at the inner area's top-left and takes the image size, then
                ' the alignment helpers move it within the inner area.
                Dim rectImage As Rectangle = Me.RectInsideBorders
                rectImage.Width = imageSize.Width
                rectImage.Height = imageSize.Height

                ' Adjust the rectange for imageHAlign and imageVAlign
                '
                Infragistics.Win.DrawUtility.AdjustHAlign(imageHAlign, rectImage, Me.RectInsideBorders)
                Infragistics.Win.DrawUtility.AdjustVAlign(imageVAlign, rectImage, Me.RectInsideBorders)

                ' An image flush with the top or bottom edge is pulled one pixel inward; when it
                ' touches both, only the top case applies.
                If rectImage.Top = Me.RectInsideBorders.Top Then
                    rectImage.Y += 1
                ElseIf rectImage.Bottom = Me.RectInsideBorders.Bottom Then
                    rectImage.Y -= 1
                End If

                ' Rectangle is a structure, so the later changes to rectImage below affect only
                ' the text-area arithmetic, not the image element's bounds set here.
                imageElement.Rect = rectImage

                ' Add the element to the collection
                '
                Me.ChildElements.Add(imageElement)


                ' Adjust the Rect for edges (we will end up adding 1 extra to each side
                ' right below
                '
                Select Case imageHAlign
                    ' A centred image takes no width from rectInside, so the caption is laid out
                    ' across the whole inner area over the image.
                    Case HAlign.Center
                        '  do nothing

                    Case HAlign.Right
                        ' A right-aligned image removes its width plus one pixel from the right
                        ' side of the text area.
                        rectImage.X -= 1
                        rectInside.Width -= (rectImage.Width + 1)

                    ' Left or default alignment moves the text area past the image plus one pixel;
                    ' e.g. inner X 2, width 100 with a 16-pixel image leaves X 19, width 83.
                    Case Else
                        rectImage.X += 1
                        rectInside.Width -= (rectImage.Width + 1)
                        rectInside.X += rectImage.Width + 1

                End Select
            End If


            ' The swap button is placed 10 pixels in from the current right edge and the text area
            ' ends where the button starts; e.g. right edge 102 puts the button at X 92 and leaves
            ' rectInside 73 wide when it starts at 19.
            If Me.Header.AllowSwapping Then
                ' Get button RECT
                Dim rectButton As Rectangle = rectInside
                rectButton.X = rectInside.Right - 10
                rectButton.Width = SwapButtonUIElement.SWAP_DROPDOWN_BUTTON_WIDTH


                rectInside.Width = rectButton.Left - rectInside.Left

                Dim swapDropDownButtonUIElement As SwapButtonUIElement
                ' As with the image, an existing swap button is reused; only its rectangle is
                ' refreshed each pass.
                swapDropDownButtonUIElement = CType(UIElement.ExtractExistingElement(childElementsLocal, GetType(SwapButtonUIElement), True), SwapButtonUIElement)

                If swapDropDownButtonUIElement Is Nothing Then
                    swapDropDownButtonUIElement = New SwapButtonUIElement(Me)
                End If

                swapDropDownButtonUIElement.Rect = rectButton

                Me.ChildElements.Add(swapDropDownButtonUIElement)
            End If

            ' The filter button takes exactly its constant width from the right of whatever area
            ' the image and swap button left.
            If Me.Header.HasFilterIcons Then

                Dim filterButtonElement As FilterDropDownButtonUIElement = Nothing
                filterButtonElement = CType(UIElement.ExtractExistingElement(childElementsLocal, GetType(FilterDropDownButtonUIElement), True), FilterDropDownButtonUIElement)

                If filterButtonElement Is Nothing Then
                    filterButtonElement = New FilterDropDownButtonUIElement(Me)
                End If

                ' Get button RECT
                Dim rectButton As Rectangle = rectInside
                rectButton.X = rectInside.Right - FilterDropDownButtonUIElement.FILTER_DROPDOWN_BUTTON_WIDTH
                rectButton.Width = FilterDropDownButtonUIElement.FILTER_DROPDOWN_BUTTON_WIDTH

                ' Subtracting the button width from rectInside leaves its left edge unchanged and
                ' its right edge at the button's left, so the two do not overlap.
                rectInside.Width = rectInside.Width - rectButton.Width

                filterButtonElement.Rect = rectButton
                Me.ChildElements.Add(filterButtonElement)
            End If



            ' No sort indicator is built when the header is unsorted; both sorted directions share
            ' one element that only differs by its ascending flag.
            Select Case Me.Header.SortIndicator
                Case Infragistics.Win.UltraWinGrid.SortIndicator.Ascending, Infragistics.Win.UltraWinGrid.SortIndicator.Descending
                    ' Get the arrow box RECT
                    Dim rectTemp As Rectangle = rectInside
                    ' The arrow box is 9 pixels wide starting 10 in from the right, leaving one
                    ' spare pixel at the right; e.g. right edge 92 gives a box from 82 to 91 and
                    ' text ending at 82.
                    rectTemp.X = rectInside.Right - 10
                    rectTemp.Width = 9
                    rectInside.Width = rectTemp.Left - rectInside.Left

                    Dim sortArrowBoxUIElement As SortIndicatorUIElement = CType(UIElement.ExtractExistingElement(childElementsLocal, GetType(SortIndicatorUIElement), True), SortIndicatorUIElement)

                    If sortArrowBoxUIElement Is Nothing Then
                        sortArrowBoxUIElement = New SortIndicatorUIElement(Me, Me.Header.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending)
                    Else

                        ' A reused indicator is re-initialised with the current direction, so
                        ' flipping the sort order updates the arrow without a new element.
                        sortArrowBoxUIElement.InitAscending(Me.Header.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending)

                    End If

                    sortArrowBoxUIElement.Rect = rectTemp
                    Me.ChildElements.Add(sortArrowBoxUIElement)
            End Select

            ' The caption text element is reused when present, keeping its identity across layout
            ' passes.
            Dim label As TextUIElement = CType(UIElement.ExtractExistingElement(childElementsLocal, GetType(TextUIElement), True), TextUIElement)

            If label Is Nothing Then
                ' A new label takes the header caption as is, while a reused label is reset to
                ' default alignments and given the trimmed caption.
                label = New TextUIElement(Me, CType(Me.PrimaryContext, HeaderBase).Caption)
            Else
                label.TextHAlign = HAlign.Default
                label.TextVAlign = VAlign.Default

                label.Text = CType(Me.PrimaryContext, HeaderBase).Caption.Trim
            End If


            ' Multi-line text lets a long caption wrap within the narrowed rectangle instead of
            ' being cut to one line.
            label.MultiLine = True
            label.Rect = rectInside

            Me.ChildElements.Add(label)
        End Sub

        ''' <summary>
        ''' Walks up the element tree to the nearest card area; returns Nothing when the label is
        ''' not inside one.
        ''' </summary>
        Friend ReadOnly Property Band() As UltraGridBand
            Get
                Dim cardArea As CardAreaUIElement = TryCast(GetAncestor(GetType(CardAreaUIElement)), CardAreaUIElement)

                If Not cardArea Is Nothing Then
                    Return cardArea.Band
                End If

                Return Nothing
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The UltraGridCardSettings class provides access to properties
    ''' of UltraGridBand.CardSettings
    ''' </summary>
    <Serializable(), TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class UltraGridCardSettings

        Inherits SubObjectBase
        Implements ISerializable

#Region "Constructor"


        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(ByVal band As UltraGridBand)
            ' The band is stored before Reset so the setters Reset calls can see it; on a fresh
            ' instance every field already holds its default, so each setter finds no change and
            ' raises no notification.
            Me.band = band
            Reset()
        End Sub
#End Region

#Region "Deserialize Constructor"
        ''' <summary>
        ''' The Deserialization ctor for this object - supports load by Xml/Soap and Binary
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            ' initialize private members
            _captionField = Nothing
            ' Fields are forced to their defaults first so any property missing from the stream,
            ' which means it was at its default when saved, keeps that default.
            _allowLabelSizing = True
            _allowSizing = True
            _autoFit = False
            _captionLines = 1
            _labelWidth = 0
            _maxCardAreaRows = 0
            _maxCardAreaCols = 0
            _showCaption = True
            _style = CardStyle.MergedLabels
            _width = 0
            _cardScrollbars = Infragistics.Win.UltraWinGrid.CardScrollbars.Horizontal

            Me.Reset()

            ' With no band, the CaptionField setter stores names without checking them against the
            ' columns and the Style setter skips its width adjustment; these checks only resume
            ' once InitBand attaches a band.
            Me.band = Nothing

            Dim entry As SerializationEntry

            ' Entries are matched by name; names not listed below are ignored, so unknown entries
            ' do not stop loading.
            For Each entry In info

                Select Case entry.Name

                    Case "AllowLabelSizing"
                        Me.AllowLabelSizing = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.AllowLabelSizing), Boolean)
                        Exit Select

                    Case "AllowSizing"
                        Me.AllowSizing = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.AllowSizing), Boolean)
                        Exit Select

                    Case "AutoFit"
                        Me.AutoFit = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.AutoFit), Boolean)
                        Exit Select

                    Case "CaptionField"
                        Me.CaptionField = DirectCast(Utils.DeserializeProperty(entry, GetType(String), Me.CaptionField), String)
                        Exit Select

                    Case "CaptionLines"
                        ' Only values above 1 are ever written, so a stream from GetObjectData
                        ' never hits the setter's rejection of zero or negatives.
                        Me.CaptionLines = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me.CaptionLines), Integer)
                        Exit Select

                    Case "LabelWidth"
                        Me.LabelWidth = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me.LabelWidth), Integer)
                        Exit Select

                    Case "MaxCardAreaCols"
                        ' The setter rejects negative values; zero is the default and is never
                        ' written, so only positive counts arrive here.
                        Me.MaxCardAreaCols = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me.MaxCardAreaCols), Integer)
                        Exit Select

                    Case "MaxCardAreaRows"
                        Me.MaxCardAreaRows = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me.MaxCardAreaRows), Integer)
                        Exit Select

                    Case "ShowCaption"
                        Me.ShowCaption = DirectCast(Utils.DeserializeProperty(entry, GetType(Boolean), Me.ShowCaption), Boolean)
                        Exit Select

                    Case "Style"
                        ' The Style setter throws ArgumentException for a value that is not a
                        ' defined CardStyle member.
                        Me.Style = DirectCast(Utils.DeserializeProperty(entry, GetType(CardStyle), Me.Style), CardStyle)
                        Exit Select

                    Case "Width"
                        Me.Width = DirectCast(Utils.DeserializeProperty(entry, GetType(Integer), Me.Width), Integer)
                        Exit Select

                    Case SubObjectBase.TagSerializationName
                        ' NOTE: We don't check to see if we should deserialize a tag here because if
                        '       we did NOT serialize it, this block would not be executed.
                        '
                        Me.DeserializeTag(entry)
                        Exit Select

                    Case "CardScrollbars"
                        ' The setter throws InvalidEnumArgumentException when the stored value is
                        ' not a defined CardScrollbars member.
                        Me.CardScrollbars = DirectCast(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinGrid.CardScrollbars), Me._cardScrollbars), Infragistics.Win.UltraWinGrid.CardScrollbars)
                        Exit Select

                End Select

            Next entry

        End Sub
#End Region

#Region "GetObjectData"

        ''' <summary>
        ''' For Xml, Binary and Xml serialization
        ''' </summary>
        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData


            Dim categories As PropertyCategories = PropertyCategories.All

            If TypeOf context.Context Is PropertyCategories Then

                categories = DirectCast(context.Context, PropertyCategories)

            End If


            ' Each property is written only when its ShouldSerialize method reports a non-default
            ' value, which is what lets the deserialization constructor rely on defaults for
            ' absent entries.
            If Me.ShouldSerializeAllowLabelSizing() Then
                Utils.SerializeProperty(info, "AllowLabelSizing", _allowLabelSizing)
            End If

            If Me.ShouldSerializeAllowSizing() Then
                Utils.SerializeProperty(info, "AllowSizing", _allowSizing)
            End If

            If Me.ShouldSerializeAutoFit() Then
                Utils.SerializeProperty(info, "AutoFit", _autoFit)
            End If

            If Me.ShouldSerializeCaptionField() Then
                Utils.SerializeProperty(info, "CaptionField", _captionField)
            End If

            If Me.ShouldSerializeCaptionLines() Then
                Utils.SerializeProperty(info, "CaptionLines", _captionLines)
            End If

            If Me.ShouldSerializeLabelWidth() Then
                Utils.SerializeProperty(info, "LabelWidth", _labelWidth)
            End If

            If Me.ShouldSerializeMaxCardAreaCols() Then
                Utils.SerializeProperty(info, "MaxCardAreaCols", _maxCardAreaCols)
            End If

            If Me.ShouldSerializeMaxCardAreaRows() Then
                Utils.SerializeProperty(info, "MaxCardAreaRows", _maxCardAreaRows)
            End If

            If Me.ShouldSerializeShowCaption() Then
                Utils.SerializeProperty(info, "ShowCaption", _showCaption)
            End If

            If Me.ShouldSerializeStyle() Then
                Utils.SerializeProperty(info, "Style", Me._style)
            End If

            If Me.ShouldSerializeWidth() Then
                Utils.SerializeProperty(info, "Width", Me._width)
            End If

            If Me.ShouldSerializeCardScrollbars() Then
                Utils.SerializeProperty(info, "CardScrollbars", Me.CardScrollbars)
            End If


            ' The tag goes through the base class helper, which the deserialization constructor
            ' matches with DeserializeTag.
            Me.SerializeTag(info)

        End Sub

#End Region

#Region "SubObjectBase"
        ''' <summary>
        ''' Every property is reset through its public setter, so real changes raise notifications.
        ''' ResetStyle runs before ResetWidth, so any width adjustment made when leaving the
        ''' Compressed style is then overwritten by the reset to 0.
        ''' </summary>
        Public Sub Reset()
            Me.ResetAllowLabelSizing()
            Me.ResetAllowSizing()
            Me.ResetAutoFit()
            Me.ResetCaptionField()
            Me.ResetCaptionLines()
            Me.ResetLabelWidth()
            Me.ResetMaxCardAreaCols()
            Me.ResetMaxCardAreaRows()
            Me.ResetShowCaption()
            Me.ResetStyle()
            Me.ResetWidth()
            Me.ResetCardScrollbars()
        End Sub 'Reset

        ''' <summary>
        ''' Horizontal is the default scrollbar setting and matches both the field initialiser and
        ''' ShouldSerializeCardScrollbars.
        ''' </summary>
        Public Sub ResetCardScrollbars()
            Me.CardScrollbars = Infragistics.Win.UltraWinGrid.CardScrollbars.Horizontal
        End Sub

#End Region ' SubObjectBase

#Region "Private Variables"

        ''' <summary>
        ''' Owning band; Nothing until set by the constructor or InitBand. CaptionField, Style and
        ''' StyleResolved consult it and behave differently without it.
        ''' </summary>
        Private band As UltraGridBand

#End Region ' Private Variables

#Region "Reset Methods"

        Public Sub ResetWidth()
            Me.Width = 0
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetStyle()
            Me.Style = CardStyle.MergedLabels
        End Sub

        Public Sub ResetShowCaption()
            Me.ShowCaption = True
        End Sub

        Public Sub ResetMaxCardAreaRows()
            Me.MaxCardAreaRows = 0
        End Sub

        Public Sub ResetMaxCardAreaCols()
            Me.MaxCardAreaCols = 0
        End Sub

        Public Sub ResetLabelWidth()
            Me.LabelWidth = 0
        End Sub

        Public Sub ResetCaptionLines()
            Me.CaptionLines = 1
        End Sub

        Public Sub ResetCaptionField()
            Me.CaptionField = Nothing
        End Sub

        Public Sub ResetAutoFit()
            Me.AutoFit = False
        End Sub

        Public Sub ResetAllowSizing()
            Me.AllowSizing = True
        End Sub

        Public Sub ResetAllowLabelSizing()
            Me.AllowLabelSizing = True
        End Sub

#End Region ' Reset Methods

#Region "Should Serialize Methods"

        ''' <summary>
        ''' True when any property differs from its default or a tag is set, giving one check over
        ''' the whole object.
        ''' </summary>
        Protected Friend Function ShouldSerialize() As Boolean

            Return _
                Me.ShouldSerializeAllowLabelSizing() OrElse _
                Me.ShouldSerializeAllowSizing() OrElse _
                Me.ShouldSerializeAutoFit() OrElse _
                Me.ShouldSerializeCaptionField() OrElse _
                Me.ShouldSerializeCaptionLines() OrElse _
                Me.ShouldSerializeLabelWidth() OrElse _
                Me.ShouldSerializeMaxCardAreaCols() OrElse _
                Me.ShouldSerializeMaxCardAreaRows() OrElse _
                Me.ShouldSerializeShowCaption() OrElse _
                Me.ShouldSerializeStyle() OrElse _
                Me.ShouldSerializeTag() OrElse _
                Me.ShouldSerializeWidth() OrElse _
                Me.ShouldSerializeCardScrollbars()


        End Function

        ''' <summary>
        ''' Each ShouldSerialize test below compares the field, not the property getter, so resolved
        ''' or fallback values such as the ScrollTipCol caption are never written.
        ''' </summary>
        Protected Function ShouldSerializeCardScrollbars() As Boolean
            Return Me._cardScrollbars <> Infragistics.Win.UltraWinGrid.CardScrollbars.Horizontal
        End Function

        Protected Function ShouldSerializeWidth() As Boolean
            Return Me._width <> 0
        End Function

        Protected Function ShouldSerializeStyle() As Boolean
            Return Me._style <> CardStyle.MergedLabels
        End Function

        Protected Function ShouldSerializeShowCaption() As Boolean
            Dim DefaultValue As Boolean = True

            Return DefaultValue <> Me._showCaption
        End Function

        Protected Function ShouldSerializeMaxCardAreaRows() As Boolean
            ' Because the setter rejects negatives, greater than zero here means the same as
            ' non-default.
            Return Me._maxCardAreaRows > 0
        End Function

        Protected Function ShouldSerializeMaxCardAreaCols() As Boolean
            Return Me._maxCardAreaCols > 0
        End Function

        Protected Function ShouldSerializeLabelWidth() As Boolean
            Return Me._labelWidth <> 0
        End Function

        Protected Function ShouldSerializeCaptionLines() As Boolean
            ' CaptionLines can never be below 1 through its setter, so greater than 1 is exactly
            ' non-default.
            Return Me._captionLines > 1
        End Function

        Protected Function ShouldSerializeAllowSizing() As Boolean
            Dim DefaultValue As Boolean = True

            Return DefaultValue <> Me._allowSizing
        End Function

        Protected Function ShouldSerializeAllowLabelSizing() As Boolean
            Dim DefaultValue As Boolean = True
            Return DefaultValue <> Me._allowLabelSizing
        End Function

        Protected Function ShouldSerializeCaptionField() As Boolean
            ' An empty string counts as default and is not written, even though the setter accepts
            ' it as a value distinct from Nothing.
            Return Me._captionField IsNot Nothing AndAlso Me._captionField.Length > 0
        End Function

#End Region ' Should Serialize Methods

#Region "Public Properties"

        ''' <summary>
        ''' Gets or sets the name for the field in the datasource to take the place of the column header in card labels.
        ''' </summary>
        <LocalizedDescription("LD_UltraGridCardSettings_P_CaptionField"), _
            LocalizedCategory("LC_Appearance")> _
        Public Property CaptionField() As String
            Get
                ' Return the ScrollTipCol when style is Compressed.
                '
                If Nothing Is Me._captionField AndAlso CardStyle.Compressed = Me.Style AndAlso Not Nothing Is Me.band Then
                    ' With no explicit caption field, Compressed style and a band, the band's
                    ' ScrollTipCol key stands in as the caption field. An empty string is not
                    ' Nothing, so it does not trigger this fallback.
                    Dim column As UltraGridColumn = Me.band.ScrollTipCol
                    If Not Nothing Is column Then
                        Return column.Key
                    End If
                End If

                Return Me._captionField
            End Get

            Set(ByVal Value As String)
                ' Assigning the current value returns early, so it neither validates nor notifies.
                If String.Equals(Me._captionField, Value) Then
                    Return
                End If

                ' Without a band or layout there are no columns to check against, so the value is
                ' stored as is and no notification is raised.
                If Nothing Is Me.band OrElse Nothing Is Me.band.Layout Then
                    Me._captionField = Value
                    Return
                End If

                Try
                    ' Allow empty string
                    '
                    If Value Is Nothing OrElse Value.Length < 1 OrElse Me.band.Columns.Exists(Value) Then
                        Me._captionField = Value
                        Me.NotifyPropChange(PropertyIds.CaptionField)
                    Else
                        Throw New ArgumentException(SR.GetString("LER_Exception_315", Value))
                    End If
                Catch
                    ' Any exception from the lookup, and the one thrown just above, surfaces as an
                    ' ArgumentException with the same message naming the rejected value.
                    Throw New ArgumentException(SR.GetString("LER_Exception_315", Value))
                End Try
            End Set

        End Property

        ''' <summary>
        ''' Gets or Sets a value that allows the label portion of the card area to be resized.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
            LocalizedDescription("LD_UltraGridCardSettings_P_AllowLabelSizing")> _
        Public Property AllowLabelSizing() As Boolean
            Get
                Return Me._allowLabelSizing
            End Get
            Set(ByVal Value As Boolean)
                ' This compare-then-notify pattern, repeated by the boolean and width setters
                ' below, raises PropertyIds notifications only on real changes.
                If Value <> Me._allowLabelSizing Then
                    Me._allowLabelSizing = Value
                    Me.NotifyPropChange(PropertyIds.AllowLabelSizing)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets whether the cards and tracks can be resized by the end user.
        ''' </summary>
        <LocalizedDescription("LD_UltraGridCardSettings_P_AllowSizing"), _
            LocalizedCategory("LC_Behavior")> _
        Public Property AllowSizing() As Boolean
            Get
                Return Me._allowSizing
            End Get
            Set(ByVal Value As Boolean)
                If Value <> Me._allowSizing Then
                    Me._allowSizing = Value
                    Me.NotifyPropChange(PropertyIds.AllowSizing)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value that determines whether the cards are automatically sized to fit the display area no matter how much space is available or how many columns are displayed.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
            LocalizedDescription("LD_UltraGridCardSettings_P_AutoFit")> _
        Public Property AutoFit() As Boolean
            Get
                Return Me._autoFit
            End Get
            Set(ByVal Value As Boolean)
                If Value <> Me._autoFit Then
                    Me._autoFit = Value
                    Me.NotifyPropChange(PropertyIds.AutoFit)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the number of lines of text used to display column headers in each card. It is also used in the card area.
        ''' </summary>
        <LocalizedDescription("LD_UltraGridCardSettings_P_CaptionLines"), _
            LocalizedCategory("LC_Appearance")> _
        Public Property CaptionLines() As Integer
            Get
                Return Me._captionLines
            End Get
            Set(ByVal Value As Integer)
                If Value <> Me._captionLines Then
                    ' The range check runs only for a changed value, so reassigning the current
                    ' value never throws; e.g. changing 1 to 0 throws ArgumentOutOfRangeException.
                    If Value <= 0 Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_24"), SR.GetString("LE_ArgumentOutOfRangeException_306"))
                    End If

                    Me._captionLines = Value
                    Me.NotifyPropChange(PropertyIds.CaptionLines)
                End If
            End Set
        End Property

        ''' <summary>Gets or sets the width (in pixels) of the left-hand column in card style 'LabeledColumns' defaulting the column's  preferred width.</summary>
        <LocalizedCategory("LC_Appearance"), _
            LocalizedDescription("LD_UltraGridCardSettings_P_LabelWidth")> _
        Public Property LabelWidth() As Integer
            Get
                Return Me._labelWidth
            End Get
            Set(ByVal Value As Integer)
                ' No range check is made here; 0 is the default and is the value
                ' ShouldSerializeLabelWidth treats as unset.
                If Value <> Me._labelWidth Then
                    Me._labelWidth = Value
                    Me.NotifyPropChange(PropertyIds.LabelWidth)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a fixed number of rows to be displayed in each card.
        ''' </summary>
        <LocalizedDescription("LD_UltraGridCardSettings_P_MaxCardAreaRows"), _
            LocalizedCategory("LC_Appearance")> _
        Public Property MaxCardAreaRows() As Integer
            Get
                Return Me._maxCardAreaRows
            End Get
            Set(ByVal Value As Integer)
                If Value <> Me._maxCardAreaRows Then
                    ' Zero is allowed and is the default; only negatives are rejected, and only
                    ' when the value actually changes.
                    If Value < 0 Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_26"), SR.GetString("LE_ArgumentOutOfRangeException_307"))
                    End If
                    Me._maxCardAreaRows = Value
                    Me.NotifyPropChange(PropertyIds.MaxCardAreaRows)
                End If
            End Set
        End Property

        ''' <summary>Gets or sets the maximum number of column headers to display in each card.</summary>
        ''' <remarks>
        ''' <p class="body">If set to Zero (default) then UltraWinGrid attempts to display as many columns as are visible.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraGridCardSettings_P_MaxCardAreaCols"), _
            LocalizedCategory("LC_Appearance")> _
        Public Property MaxCardAreaCols() As Integer
            Get
                Return Me._maxCardAreaCols
            End Get
            Set(ByVal Value As Integer)
                If Value <> Me._maxCardAreaCols Then
                    ' Same rule as MaxCardAreaRows: zero allowed, negatives throw.
                    If Value < 0 Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_28"), SR.GetString("LE_ArgumentOutOfRangeException_308"))
                    End If
                    Me._maxCardAreaCols = Value
                    Me.NotifyPropChange(PropertyIds.MaxCardAreaCols)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets whether the column header is displayed on each card.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
            LocalizedDescription("LD_UltraGridCardSettings_P_ShowCaption")> _
        Public Property ShowCaption() As Boolean
            Get
                ' The resolved Compressed style forces True whatever the stored flag, while the
                ' setter still stores the flag and ShouldSerializeShowCaption still reads it.
                If CardStyle.Compressed = Me.StyleResolved Then
                    Return True
                End If

                Return Me._showCaption
            End Get
            Set(ByVal Value As Boolean)
                If Value <> Me._showCaption Then
                    Me._showCaption = Value
                    Me.NotifyPropChange(PropertyIds.ShowCaption)
                End If
            End Set
        End Property

        ''' <summary>Gets or sets the width (in pixels) of each card.  Setting it to zero (default) uses either the preferred layouts or the column values automatically.</summary>
        <LocalizedDescription("LD_UltraGridCardSettings_P_Width"), _
            LocalizedCategory("LC_Appearance")> _
        Public Property Width() As Integer
            Get
                Return Me._width
            End Get
            Set(ByVal Value As Integer)
                ' No range check is made; 0 is the default and ShouldSerializeWidth writes any
                ' other value.
                If Value <> Me._width Then
                    Me._width = Value
                    Me.NotifyPropChange(PropertyIds.Width)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets who the card area is displayed. The card area is typicaly displayed with the column (card) headers on the left and the column (card) values on the right. The primary layout is set the "Merged Labels".
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
            LocalizedDescription("LD_UltraGridCardSettings_P_Style")> _
        Public Property Style() As CardStyle
            Get
                Return Me._style
            End Get
            Set(ByVal Value As CardStyle)

                ' The enum check runs before the equality test, so an undefined value throws even
                ' before any comparison with the current style.
                If Not [Enum].IsDefined(GetType(CardStyle), Value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_86"))
                End If

                If Me._style <> Value Then

                    ' A non-zero explicit width is adjusted only when a band with a layout is
                    ' present and row layout is not in effect.
                    If Not (Me.band Is Nothing) AndAlso Not (Me.band.Layout Is Nothing) AndAlso Me._width <> 0 _
                    AndAlso (Me.band Is Nothing OrElse Not Me.band.UseRowLayoutResolved) Then

                        ' The resolved widths are read while _style still holds the old style,
                        ' since the field is assigned only afterwards; e.g. resolved width 200
                        ' with label width 80 gives 280 when leaving Compressed and 120 when
                        ' entering it. The Width setter raises its own notification before the
                        ' style notification below.
                        If Me._style = CardStyle.Compressed Then
                            ' increase the card's width by the label width because 
                            ' compressed labels don't show the card labels
                            Me.Width = Me.band.CardWidthResolved + Me.band.CardLabelWidthResolved

                        ElseIf Value = CardStyle.Compressed Then
                            ' reduce the card's width by the label width because 
                            ' compressed labels don't show the card labels
                            Me.Width = Me.band.CardWidthResolved - Me.band.CardLabelWidthResolved
                        End If
                    End If


                    Me._style = Value
                    Me.NotifyPropChange(PropertyIds.CardStyle, Nothing)
                End If
            End Set

        End Property

        ''' <summary>
        ''' Row layout turns VariableHeight into StandardLabels here, while Style itself keeps
        ''' returning VariableHeight; ShowCaption reads this resolved value.
        ''' </summary>
        Friend ReadOnly Property StyleResolved() As CardStyle
            Get
                ' if cardstyle is VariableHeight and rowlayout is in effect,
                ' just treat it StandardLabels style.
                If Me.Style = CardStyle.VariableHeight AndAlso _
                   Not Me.band Is Nothing AndAlso Me.band.UseRowLayoutResolved Then

                    Return CardStyle.StandardLabels
                Else
                    Return Me.Style
                End If
            End Get
        End Property

#End Region ' Public Properties

#Region "Private Members"

        ''' <summary>
        ''' The initialisers match the defaults restored by the Reset methods and tested by the
        ''' ShouldSerialize methods, so all three must change together.
        ''' </summary>
        Private _captionField As String = Nothing
        Private _allowLabelSizing As Boolean = True
        Private _allowSizing As Boolean = True
        Private _autoFit As Boolean = False
        Private _captionLines As Integer = 1
        Private _labelWidth As Integer = 0
        Private _maxCardAreaRows As Integer = 0
        Private _maxCardAreaCols As Integer = 0

        'By default, the caption (header text) is displayed for each column in every card. If ShowCaption is set to 
        'False, the header text is not displayed.
        Private _showCaption As Boolean = True

        Private _style As CardStyle = CardStyle.MergedLabels

        Private _width As Integer = 0

#End Region ' Private Members

#Region " Implementation for CardScrollbars "

        ''' <summary>
        ''' Initialised to Horizontal, the same default used by ResetCardScrollbars and
        ''' ShouldSerializeCardScrollbars.
        ''' </summary>
        Private _cardScrollbars As CardScrollbars = Infragistics.Win.UltraWinGrid.CardScrollbars.Horizontal

        Public Property CardScrollbars() As CardScrollbars
            Get
                Return Me._cardScrollbars
            End Get
            Set(ByVal value As CardScrollbars)
                ' Enum validation happens only for a changed value, then the field is stored and a
                ' change notification follows.
                If Me._cardScrollbars <> value Then
                    If Not [Enum].IsDefined(GetType(CardScrollbars), value) Then
                        Throw New System.ComponentModel.InvalidEnumArgumentException("CardScrollbars", CInt(value), GetType(CardScrollbars))
                    End If

                    Me._cardScrollbars = value

                    Me.NotifyPropChange(PropertyIds.CardScrollbars)
                End If
            End Set
        End Property


#End Region ' Implementation for CardScrollbars

#Region " Private/Internal Methods "

        ''' <summary>
        ''' Attaches the owning band without raising notifications; the caption column check and the
        ''' style width adjustment only take effect after this on an instance built with no band.
        ''' </summary>
        Friend Sub InitBand(ByVal band As UltraGridBand)
            Me.band = band
        End Sub

        ' Initializes this object from another object.
        '
        Friend Sub InitializeFrom(ByVal source As UltraGridCardSettings, ByVal propertyCategories As PropertyCategories)
            ' Fields are copied directly, bypassing the setters, so no validation, width
            ' adjustment or notification happens and the band reference is not copied.
            Me._allowLabelSizing = source._allowLabelSizing
            Me._allowSizing = source._allowSizing
            Me._autoFit = source._autoFit
            Me._captionField = source._captionField
            Me._captionLines = source._captionLines
            Me._labelWidth = source._labelWidth
            Me._maxCardAreaCols = source._maxCardAreaCols
            Me._maxCardAreaRows = source._maxCardAreaRows
            Me._showCaption = source._showCaption
            Me._style = source._style
            Me._width = source._width
            Me._cardScrollbars = source._cardScrollbars

            ' The tag is copied only when the source would serialize one; otherwise this object's
            ' current tag is left as it was.
            If source.ShouldSerializeTag() Then
                Me.tagValue = source.Tag
            End If
        End Sub

#End Region ' Private/Internal Methods

#Region "ToString()"

        ''' <summary>
        ''' Returns an empty string, so text conversion through the ExpandableObjectConverter
        ''' declared on the class shows no summary for the object.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Empty
        End Function
#End Region ' ToString()

    End Class ' UltraGridCardSettings

End Namespace
