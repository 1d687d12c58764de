' Models the group-by box of an UltraWinGrid layout: the band holding one button per group-by
' column, plus optional band labels and a prompt. GetButtons walks the layout's bands to build
' ButtonDefinition entries. GetButtonSize measures each entry through the resolve methods, and
' CalcRequiredSize lays the entries out to get the box's needed size. ShowBandLabelsResolved and
' IdealHeight feed that size back into layout decisions. Two lazily created appearance holders,
' for band labels and the prompt, are hooked to the shared SubObjectPropChangeHandler and must be
' unhooked on dispose. Non-default values are persisted through ISerializable and reported to the
' presets system.
#Region "Namespaces"

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinGrid
Imports System.Security.Permissions
Imports Infragistics.Shared.Serialization


#End Region

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>
    ''' Adds band-label and prompt appearances, border styles, a band-label mode and a layout style
    ''' to the behaviour inherited from SpecialBoxBase. Its shown state is held in the fields near
    ''' the end of the class.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter)), Serializable()> _
    Public NotInheritable Class GroupByBox
        Inherits Infragistics.Win.UltraWinGrid.SpecialBoxBase
        Implements ISerializable, ISupportPresets

#Region "Constructor"
        ''' <summary>
        ''' Reset runs before Hidden is set, so the box ends up visible even if a reset path leaves
        ''' Hidden at another default.
        ''' </summary>
        Public Sub New(ByVal layout As UltraGridLayout)
            MyBase.New(layout)
            Me.Reset()

            ' This code will make the box show up by default whereever 
            ' it is being used (both in printing and in grid display).
            '
            Me.Hidden = False
        End Sub
#End Region ' Constructor

#Region "InitializeFrom"

        ''' <summary>
        ''' Copies only the General category; when that bit is absent in categories, only the base
        ''' class copies anything.
        ''' </summary>
        Friend Overrides Sub InitializeFrom(ByVal source As SpecialBoxBase, ByVal categories As Infragistics.Win.UltraWinGrid.PropertyCategories)
            MyBase.InitializeFrom(source, categories)

            ' General.
            '
            If (categories And PropertyCategories.General) = 0 Then
                Return
            End If

            ' A source of any other SpecialBoxBase type copies nothing past the base call, because
            ' TryCast yields Nothing.
            Dim src As GroupByBox = TryCast(source, GroupByBox)
            If Not src Is Nothing Then

                Debug.Assert(Not src Is Nothing)


                ' The current holder is unhooked before being replaced by a clone. Otherwise the
                ' discarded holder would keep raising change notifications into this box.
                If Not src.bandLabelAppearanceHolder Is Nothing Then
                    If Me.bandLabelAppearanceHolder IsNot Nothing Then
                        RemoveHandler Me.bandLabelAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    Me.bandLabelAppearanceHolder = src.bandLabelAppearanceHolder.Clone()
                    AddHandler Me.bandLabelAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' Band label and button border styles and ShowBandLabels go through their property
                ' setters, so they validate and notify; Style is copied straight into its field
                ' without a notification.
                Me.BandLabelBorderStyle = src.BandLabelBorderStyle
                Me.ShowBandLabels = src.ShowBandLabels
                Me.ButtonBorderStyle = src.buttonBorderStyleValue
                Me.styleValue = src.styleValue


                ' The source prompt appearance is copied only when it holds real data; otherwise
                ' any prompt appearance already on this box is cleared, so the result always
                ' mirrors the source.
                If Not src.promptAppearanceHolder Is Nothing AndAlso src.promptAppearanceHolder.HasAppearance Then
                    ' Lazy create the prompt appearance.
                    '
                    Dim foo As AppearanceBase = Me.PromptAppearance

                    Me.promptAppearanceHolder.InitializeFrom(src.promptAppearanceHolder)

                ElseIf Not Me.promptAppearanceHolder Is Nothing AndAlso _
                       Me.promptAppearanceHolder.HasAppearance Then

                    Me.promptAppearanceHolder.Reset()
                End If

            End If
        End Sub

#End Region ' InitializeFrom

#Region "ShouldSerialize"

        Public Overrides Function ShouldSerialize() As Boolean
            ' True as soon as the base box or any one of this box's own settings differs from its
            ' default; the OrElse chain stops at the first hit.
            Return MyBase.ShouldSerialize() OrElse _
                    Me.ShouldSerializeBandLabelAppearance() OrElse _
                    Me.ShouldSerializeBandLabelBorderStyle() OrElse _
                    Me.ShouldSerializeShowBandLabels() OrElse _
                    Me.ShouldSerializeButtonBorderStyle() OrElse _
                    Me.ShouldSerializePromptAppearance() OrElse _
                    Me.ShouldSerializeStyle()
        End Function

#End Region ' ShouldSerialize

#Region "Reset"

        ''' <summary>
        ''' Style is not reset here, so a box keeps its Style across Reset.
        ''' </summary>
        Public Overrides Sub Reset()
            MyBase.Reset()

            ' General
            '
            Me.ResetBandLabelAppearance()
            Me.ResetBandLabelBorderStyle()
            Me.ResetShowBandLabels()
            Me.ResetButtonBorderStyle()

            Me.ResetPromptAppearance()
        End Sub

#End Region ' Reset

#Region "OnSubObjectPropChanged"

        ''' <summary>
        ''' The base helper is offered the change first; only when it does not consume it is the
        ''' change routed here.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            If Not MyBase.OnSubObjectPropChangedHelper(propChange) Then
                ' A change whose source is the band-label root appearance is reported as
                ' BandLabelAppearance; every other change, including prompt appearance edits, is
                ' reported as a general GroupByBox change.
                If Me.HasBandLabelAppearance AndAlso _
                    Me.bandLabelAppearanceHolder.RootAppearance Is propChange.Source Then

                    Me.NotifyPropChange(PropertyIds.BandLabelAppearance, propChange)
                Else

                    Me.NotifyPropChange(PropertyIds.GroupByBox, propChange)

                End If
            End If

        End Sub

#End Region ' OnSubObjectPropChanged


#Region "Base class overrides"

#Region "DefaultPrompt"

        ''' <summary>
        ''' Picks one of three localized prompts: a single-band card-view prompt when band 0 is in
        ''' card view, a multi-band card-view prompt when a multi-band view has a visible child band
        ''' in card view, and the ordinary prompt otherwise or when there is no layout.
        ''' </summary>
        Friend Overrides ReadOnly Property DefaultPrompt() As String
            Get
                If Not Me.Layout Is Nothing Then
                    Dim bands As Infragistics.Win.UltraWinGrid.BandsCollection = Me.Layout.Bands
                    If 0 < bands.Count Then
                        If bands(0).CardView Then
                            Return SR.GetString("GroupByBoxDefaultPromptSingleBandCardView")
                        ElseIf 1 < bands.Count AndAlso _
                            Layout.ViewStyleImpl.IsMultiBandDisplay Then

                            Dim i As Integer
                            ' Starts at 1 because band 0 was already tested above; hidden bands
                            ' are skipped so a card view the user cannot see does not change the
                            ' prompt.
                            For i = 1 To bands.Count - 1
                                If Not bands(i).HiddenResolved AndAlso _
                                    bands(i).CardView Then

                                    Return SR.GetString("GroupByBoxDefaultPromptMultiBandCardView")
                                End If
                            Next
                        End If
                    End If
                End If

                Return SR.GetString("GroupByBoxDefaultPrompt")
            End Get
        End Property

#End Region ' DefaultPrompt

#Region "DefaultHidden"

        Friend Overrides ReadOnly Property DefaultHidden() As Boolean
            Get
                Return False
            End Get
        End Property

#End Region ' DefaultHidden

#End Region ' Base class overrides


#Region "New Properties"


#Region " BandLabelAppearance "

        ''' <summary>
        ''' Reading the property creates the holder on first use and hooks it to the change handler,
        ''' so simply reading it counts as creating an appearance.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
                LocalizedDescription("LD_GroupByBox_P_BandLabelAppearance"), _
                DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
            Public Property BandLabelAppearance() As AppearanceBase
            Get
                If Me.bandLabelAppearanceHolder Is Nothing Then
                    Me.bandLabelAppearanceHolder = New AppearanceHolder
                    AddHandler Me.bandLabelAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.Layout Is Nothing Then
                    ' The holder is pointed at the layout's appearance collection on every read so
                    ' the returned appearance belongs to the layout it is used in.
                    Me.bandLabelAppearanceHolder.Collection = Me.Layout.Appearances
                End If

                Return Me.bandLabelAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' The setter does nothing when the holder already holds this very instance; any
                ' other case assigns and raises BandLabelAppearance.
                If Me.bandLabelAppearanceHolder Is Nothing OrElse _
                    Me.bandLabelAppearanceHolder.HasAppearance = False OrElse _
                    Me.bandLabelAppearanceHolder.Appearance Is Value = False Then

                    If Me.bandLabelAppearanceHolder Is Nothing Then
                        Me.bandLabelAppearanceHolder = New AppearanceHolder
                        AddHandler Me.bandLabelAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Not Me.Layout Is Nothing Then
                        Me.bandLabelAppearanceHolder.Collection = Me.Layout.Appearances
                    End If

                    Me.bandLabelAppearanceHolder.Appearance = Value
                    Me.NotifyPropChange(PropertyIds.BandLabelAppearance, Nothing)
                End If
            End Set
        End Property

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasBandLabelAppearance() As Boolean
            Get
                ' Unlike reading BandLabelAppearance, this test never creates the holder, so
                ' callers can check for an appearance without allocating one.
                Return Not Me.bandLabelAppearanceHolder Is Nothing AndAlso _
                    Me.bandLabelAppearanceHolder.HasAppearance
            End Get
        End Property

#End Region ' BandLabelAppearance

#Region " PromptAppearance "

        ''' <summary>
        ''' Follows the same lazy-create, attach-to-layout and same-instance-check pattern as
        ''' BandLabelAppearance, but notifies with PromptAppearance.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
        LocalizedDescription("LD_GroupByBox_P_PromptAppearance")> _
        Public Property PromptAppearance() As AppearanceBase
            Get
                If Me.promptAppearanceHolder Is Nothing Then
                    Me.promptAppearanceHolder = New AppearanceHolder
                    AddHandler Me.promptAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.Layout Is Nothing Then
                    Me.promptAppearanceHolder.Collection = Me.Layout.Appearances
                End If

                Return Me.promptAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                If Me.promptAppearanceHolder Is Nothing OrElse _
                    Me.promptAppearanceHolder.HasAppearance = False OrElse _
                    Me.promptAppearanceHolder.Appearance Is Value = False Then

                    If Me.promptAppearanceHolder Is Nothing Then

                        Me.promptAppearanceHolder = New AppearanceHolder
                        AddHandler Me.promptAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                    End If

                    If Not Me.Layout Is Nothing Then
                        Me.promptAppearanceHolder.Collection = Me.Layout.Appearances
                    End If

                    Me.promptAppearanceHolder.Appearance = Value
                    Me.NotifyPropChange(PropertyIds.PromptAppearance, Nothing)
                End If
            End Set
        End Property

        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasPromptAppearance() As Boolean
            Get
                Return Not Me.promptAppearanceHolder Is Nothing AndAlso _
                        Me.promptAppearanceHolder.HasAppearance
            End Get
        End Property

        Public Function ShouldSerializePromptAppearance() As Boolean
            ' Checks HasPromptAppearance first, so a holder that was never created is never asked
            ' whether it should serialize.
            Return Me.HasPromptAppearance AndAlso Me.promptAppearanceHolder.ShouldSerialize()
        End Function

        Public Sub ResetPromptAppearance()
            If Not Me.promptAppearanceHolder Is Nothing Then
                Me.promptAppearanceHolder.Reset()
            End If
        End Sub

#End Region ' PromptAppearance

#Region "ShowBandLabelsResolved"

        ''' <summary>
        ''' Turns the Default band-label mode into a concrete one: None in SingleBand view style,
        ''' None when the grid's inner width is narrower than the width needed with
        ''' IntermediateBandsOnly, otherwise IntermediateBandsOnly. Any explicit setting is returned
        ''' unchanged.
        ''' </summary>
        Friend ReadOnly Property ShowBandLabelsResolved() As Infragistics.Win.UltraWinGrid.ShowBandLabels
            Get
                If Infragistics.Win.UltraWinGrid.ShowBandLabels.Default = Me.ShowBandLabels Then
                    If ViewStyle.SingleBand = Me.Layout.ViewStyle Then
                        Return Infragistics.Win.UltraWinGrid.ShowBandLabels.None
                    End If

                    Dim gridElement As UIElement = Me.Layout.GetUIElement(False)
                    If Not gridElement Is Nothing Then
                        ' Passes an explicit mode to CalcRequiredSize, which avoids calling back
                        ' into this property. Example: inner width 300 and a required width of 320
                        ' give None, so labels are dropped instead of overflowing.
                        Dim requiredSize As Size = Me.CalcRequiredSize(Infragistics.Win.UltraWinGrid.ShowBandLabels.IntermediateBandsOnly)
                        If gridElement.RectInsideBorders.Width < requiredSize.Width Then
                            Return Infragistics.Win.UltraWinGrid.ShowBandLabels.None
                        End If
                    End If

                    Return Infragistics.Win.UltraWinGrid.ShowBandLabels.IntermediateBandsOnly
                End If

                Return Me.ShowBandLabels
            End Get
        End Property

#End Region ' ShowBandLabelsResolved

#Region "LastBandWithGroupByColumns"

        ''' <summary>
        ''' Scans from the last band backward and returns the highest-index band with group-by
        ''' columns, or Nothing if no band has any. GetButtons uses it to decide which bands count
        ''' as intermediate.
        ''' </summary>
        Private ReadOnly Property LastBandWithGroupByColumns() As UltraGridBand
            Get
                Dim bands As Infragistics.Win.UltraWinGrid.BandsCollection = Me.Layout.Bands
                Dim i As Integer
                For i = bands.Count - 1 To 0 Step -1
                    If bands(i).HasGroupBySortColumns Then
                        Return bands(i)
                    End If
                Next

                Return Nothing
            End Get
        End Property

#End Region ' LastBandWithGroupByColumns

#Region "FirstBandWithGroupByColumns"

        ''' <summary>
        ''' Scans forward and returns the lowest-index band with group-by columns, or Nothing.
        ''' GetButtons only tests whether any such band exists.
        ''' </summary>
        Private ReadOnly Property FirstBandWithGroupByColumns() As UltraGridBand
            Get
                Dim bands As Infragistics.Win.UltraWinGrid.BandsCollection = Me.Layout.Bands
                Dim i As Integer
                For i = 0 To bands.Count - 1
                    If bands(i).HasGroupBySortColumns Then
                        Return bands(i)
                    End If
                Next

                Return Nothing
            End Get
        End Property

#End Region ' FirstBandWithGroupByColumns


#End Region ' New Properties


#Region "Nested Structure ButtonDefinition"

        ''' <summary>
        ''' One entry in the box: a group-by column button when column is set, or a band label when
        ''' only band is set.
        ''' </summary>
        Friend Structure ButtonDefinition
            Friend captionValue As String
            Friend column As UltraGridColumn
            Friend band As UltraGridBand

            Friend Sub New(ByVal band As UltraGridBand, ByVal column As UltraGridColumn, ByVal buttonCaption As String)
                Me.band = band
                Me.column = column
                Me.captionValue = buttonCaption
            End Sub

            ''' <summary>
            ''' Caption falls back in order: an explicit caption, then the column header caption,
            ''' then the band's add-button caption. Empty string is returned only when none of them
            ''' is available.
            ''' </summary>
            Friend ReadOnly Property Caption() As String
                Get
                    If Not Me.captionValue Is Nothing Then
                        Return Me.captionValue
                    ElseIf Not Me.column Is Nothing Then
                        Return Me.column.Header.Caption
                    ElseIf Not Me.band Is Nothing Then
                        Return Me.band.AddButtonCaptionResolved
                    Else
                        Debug.Assert(False)
                        Return String.Empty
                    End If
                End Get
            End Property
        End Structure

#End Region ' Nested Structure ButtonDefinition

#Region "Methods"

#Region "GetButtons"

        ''' <summary>
        ''' Builds the entries in display order: for each visible band by index, its group-by
        ''' columns in sorted-column order, then that band's label if the mode asks for one.
        ''' </summary>
        Friend Function GetButtons( _
            ByVal bandLablesToShow As ShowBandLabels _
            ) As GroupByBox.ButtonDefinition()
            Dim buttonSet As New ArrayList
            Dim bands As Infragistics.Win.UltraWinGrid.BandsCollection = Me.Layout.Bands
            Dim i As Integer
            For i = 0 To bands.Count - 1
                Dim band As UltraGridBand = bands(i)

                ' Hidden bands contribute neither column buttons nor labels, even when they hold
                ' group-by columns.
                If band.HiddenResolved Then
                    Continue For
                End If

                If band.HasGroupBySortColumns Then
                    Dim j As Integer
                    For j = 0 To band.SortedColumns.Count - 1
                        If band.SortedColumns(j).IsGroupByColumn Then
                            Dim caption As String = band.SortedColumns(j).Header.Caption
                            ' Multi-line header captions are flattened to one line. CrLf is
                            ' replaced before lone Lf and Cr, so "Order" CrLf "Date" becomes
                            ' "Order Date" with one space rather than two.
                            If -1 <> caption.IndexOf( ControlChars.Cr ) OrElse _
                                -1 <> caption.IndexOf( ControlChars.Lf ) Then

                                caption = caption.Replace( ControlChars.CrLf, " " )
                                caption = caption.Replace( ControlChars.Lf, " " )
                                caption = caption.Replace( ControlChars.Cr, " " )
                            End If
                            buttonSet.Add(New ButtonDefinition(Nothing, band.SortedColumns(j), caption))
                        End If
                    Next j
                End If

                Dim addAddButton As Boolean = False
                Select Case bandLablesToShow
                    Case Infragistics.Win.UltraWinGrid.ShowBandLabels.All
                        addAddButton = True
                        Exit Select

                    Case Infragistics.Win.UltraWinGrid.ShowBandLabels.AllWithGroupByColumnsOnly
                        ' With AllWithGroupByColumnsOnly, every visible band gets a label as soon
                        ' as any band has group-by columns; with none anywhere, no labels appear.
                        addAddButton = Not Nothing Is Me.FirstBandWithGroupByColumns
                        Exit Select

                    Case Infragistics.Win.UltraWinGrid.ShowBandLabels.IntermediateBandsOnly
                        ' IntermediateBandsOnly labels only bands before the last band with
                        ' group-by columns. Example: group-by columns only in band 2 give labels
                        ' for bands 0 and 1 but not band 2, and no group-by columns at all give no
                        ' labels.
                        Dim bandWithColumns As UltraGridBand = Me.LastBandWithGroupByColumns

                        If Not bandWithColumns Is Nothing AndAlso _
                            band.Index < bandWithColumns.Index Then

                            addAddButton = True
                        End If
                        Exit Select

                    Case Infragistics.Win.UltraWinGrid.ShowBandLabels.None
                        addAddButton = False
                        Exit Select
                End Select

                If addAddButton Then
                    buttonSet.Add(New ButtonDefinition(band, Nothing, band.AddButtonCaptionResolved))

                End If
            Next i

            ' ArrayList.ToArray with the element type produces a typed array, so the DirectCast to
            ' ButtonDefinition() succeeds.
            Return DirectCast(buttonSet.ToArray(GetType(ButtonDefinition)), ButtonDefinition())
        End Function

#End Region ' GetButtons

#Region "GetButtons()"

        ''' <summary>
        ''' Convenience overload that uses the resolved band-label mode, so Default is already
        ''' turned into a concrete mode.
        ''' </summary>
        Friend Function GetButtons() As ButtonDefinition()
            Return Me.GetButtons(Me.ShowBandLabelsResolved)
        End Function

#End Region ' GetButtons()


#Region "CalcRequiredSize()"

        ''' <summary>
        ''' Lays the entries out left to right from a margin of BTN_BAND_HEIGHT_OFFSET, placing each
        ''' BTN_MIN_SPACING_HORZ after the previous one's right edge, then adds the margin again on
        ''' the right and bottom.
        ''' </summary>
        Friend Function CalcRequiredSize(ByVal bandLabelsToShow As ShowBandLabels) As Size
            Dim ret As Size
            Dim promptTextSize As Size
            Dim buttonsRect As Rectangle
            Dim i As Integer

            promptTextSize = Me.PromptSize

            Dim unit As UIElement = Me.Layout.GetUIElement(False)
            Dim borders As Integer = Me.Layout.GetBorderThickness(unit.BorderStyle)

            ' buttonsRect starts at 0,0 with the grid element width minus both borders. Only its
            ' left and top and, in the empty case, its width feed the result.
            buttonsRect = New Rectangle(0, 0, unit.Rect.Width - 2 * borders, Me.Layout.Grid.Height - 2 * borders)

            Dim defs As ButtonDefinition() = GetButtons(bandLabelsToShow)

            ' With no entries, the full available width and MIN_HEIGHT (35) are returned, so the
            ' prompt still has room.
            If defs Is Nothing OrElse defs.Length <= 0 Then
                ' The callers expect the returned minimum height to be 
                ' at least MIN_HEIGHT.
                '
                Return New Size(buttonsRect.Width, MIN_HEIGHT)
            End If

            Dim currentButtonRect As Rectangle = New Rectangle( _
                buttonsRect.Left + BTN_BAND_HEIGHT_OFFSET, _
                buttonsRect.Top + BTN_BAND_HEIGHT_OFFSET, _
                2 + promptTextSize.Width, _
                2 + promptTextSize.Height)

            ' Zero width makes the first button start exactly BTN_MIN_SPACING_HORZ past the
            ' margin; the prompt-based height is kept as the starting height.
            currentButtonRect.Width = 0
            ' Compact style raises the start by half the prompt height so that the first button,
            ' which drops by that half height below, lines up with the margin.
            If Style = GroupByBoxStyle.Compact Then
                currentButtonRect.Y -= currentButtonRect.Height \ 2
            End If

            If Not defs Is Nothing AndAlso 0 < defs.Length Then
                For i = 0 To defs.Length - 1
                    If Not defs(i).Caption Is Nothing Then
                        Dim buttonSize As Size = Me.GetButtonSize(defs(i))
                        ' In Compact style each button sits half of the previous rectangle's
                        ' height lower, giving a staircase. Example, Full style: a prompt height
                        ' of 13 gives a start rectangle of 6,6 with height 15; buttons of 60x20
                        ' and 40x20 land at x 16 and 86, so width is 126+6=132 and height 26+6=32.
                        Dim newRect As New Rectangle( _
                            currentButtonRect.Right + BTN_MIN_SPACING_HORZ, _
                            currentButtonRect.Top + If(Style = GroupByBoxStyle.Compact, currentButtonRect.Height \ 2, 0), _
                            buttonSize.Width, _
                            buttonSize.Height)

                        currentButtonRect = newRect
                    End If
                Next i
            End If


            ret = Size.Empty
            ' Height comes from the last button's bottom only. In Compact style, with the same
            ' numbers, the start Y is 6-7=-1, the buttons' tops are 6 and 16, and the height is
            ' 36+6=42.
            ret.Width = currentButtonRect.Right - buttonsRect.Left + BTN_BAND_HEIGHT_OFFSET
            ret.Height = currentButtonRect.Bottom - buttonsRect.Top + BTN_BAND_HEIGHT_OFFSET

            Return ret
        End Function

#End Region ' CalcRequiredSize

#Region "IdealHeight"

        Friend ReadOnly Property IdealHeight() As Integer
            Get
                ' Uses the resolved band-label mode, so the height reflects whether labels will
                ' actually be shown.
                Return Me.CalcRequiredSize(ShowBandLabelsResolved).Height
            End Get
        End Property

#End Region ' IdealHeight

#Region "HiddenResolved"

        ''' <summary>
        ''' The box counts as hidden whenever the layout's band view style is not OutlookGroupBy,
        ''' whatever Hidden says; only in OutlookGroupBy does Hidden decide.
        ''' </summary>
        Friend ReadOnly Property HiddenResolved() As Boolean
            Get
                If ViewStyleBand.OutlookGroupBy <> Me.Layout.ViewStyleBand Then

                    Return True
                End If

                Return Me.Hidden
            End Get
        End Property

#End Region ' HiddenResolved

#Region "ResolveBandLabelAppearance"

        ''' <summary>
        ''' Requests every render and cursor property so callers get a fully resolved band-label
        ''' appearance.
        ''' </summary>
        Public Sub ResolveBandLabelAppearance(ByRef appData As AppearanceData)
            Me.ResolveBandLabelAppearance(appData, AppearancePropFlags.AllRenderAndCursor)
        End Sub

#End Region ' ResolveBandLabelAppearance

#Region "GetButtonSize"

        ''' <summary>
        ''' Measures the caption in the resolved font, then adds padding, borders and room for an
        ''' image.
        ''' </summary>
        Friend Function GetButtonSize(ByVal buttonDef As ButtonDefinition) As Size
            Dim retSize As Size = Size.Empty
            Dim appData As New AppearanceData

            Me.ResolveGroupByButtonAppearance(appData, _
                AppearancePropFlags.AllRender, _
                buttonDef)

            Dim s As String

            s = buttonDef.Caption

            ' An empty caption is measured with fixed sample text so the button keeps a usable
            ' size instead of collapsing.
            If s.Length > 0 Then
                retSize = Me.Layout.CalculateFontSize(appData, s)
            Else
                ' If there is no caption, then we should use some sample text to
                ' calculate the size of the button.
                '
                retSize = Me.Layout.CalculateFontSize(appData, "WWWWy")
            End If

            Dim borderThickness As Integer
            ' The TypeOf test is false when column is Nothing, so band labels use the band-label
            ' border style and column buttons use the button border style.
            If Not TypeOf buttonDef.column Is UltraGridColumn Then
                Dim border As UIElementBorderStyle
                border = Me.BandLabelBorderStyleResolved

                borderThickness = Me.Layout.GetBorderThickness(border)
            Else
                Dim border As UIElementBorderStyle
                border = Me.ButtonBorderStyleResolved

                borderThickness = Me.Layout.GetBorderThickness(border)
            End If

            ' Example: text 40x13 with a border thickness of 1 gives height 2+13+2=17. A column
            ' button is then max(50, 14+2+40)=56 wide and a band label max(35, 2+2+40)=44 wide.
            retSize.Height = 2 + retSize.Height + 2 * borderThickness
            If TypeOf buttonDef.column Is UltraGridColumn Then
                retSize.Width = Math.Max(50, 14 + 2 * borderThickness + retSize.Width)
            Else
                retSize.Width = Math.Max(35, 2 + 2 * borderThickness + retSize.Width)
            End If

            Dim imageSize As Size = Size.Empty

            Dim buttonImage As Image = Nothing

            ' The image is scaled to fit inside the button height just computed, so image height
            ' never grows the button.
            Me.CalcDisplayedImageSize(appData, retSize.Height, buttonImage, imageSize)

            ' A centred image shares space with the text; any other horizontal alignment places it
            ' beside the text, adding its width plus a gap of 2.
            If HAlign.Center <> appData.ImageHAlign Then
                retSize.Width = retSize.Width + 2 + imageSize.Width
            End If

            Return retSize
        End Function

        ''' <summary>
        ''' Returns Nothing and an empty size when the appearance has no image or the image cannot
        ''' be fetched from the grid's ImageList.
        ''' </summary>
        Friend Sub CalcDisplayedImageSize(ByVal appData As AppearanceData, ByVal maxHeight As Integer, ByRef displayImage As Image, ByRef displaySize As Size)
            displayImage = Nothing
            displaySize = Size.Empty

            If Not appData.Image Is Nothing Then

                displayImage = appData.GetImage(Me.Layout.Grid.ImageList)

                If Not displayImage Is Nothing Then

                    displaySize = displayImage.Size

                    ' Images taller than maxHeight-2 are shrunk to that height with the aspect
                    ' ratio kept. Example: a 20x40 image with maxHeight 22 becomes 10x20. A
                    ' maxHeight of 2 or less leaves the image at full size.
                    If maxHeight > 2 AndAlso displaySize.Height > maxHeight - 2 Then
                        displaySize.Width = CInt(Math.Truncate(displaySize.Width * ((maxHeight - 2) / displaySize.Height)))
                        displaySize.Height = maxHeight - 2
                    End If
                End If
            End If
        End Sub

#End Region ' GetButtonSize


#Region "Resolve Methods"

#Region "ResolveGroupByButtonAppearance"

        ''' <summary>
        ''' Column buttons take the column header's resolved appearance; band labels take the
        ''' band-label chain.
        ''' </summary>
        Friend Sub ResolveGroupByButtonAppearance(ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags, ByVal buttonDef As ButtonDefinition)
            If Not buttonDef.column Is Nothing Then
                buttonDef.column.Header.ResolveAppearance(appData, requestedProps)
            Else
                Me.ResolveBandLabelAppearance(appData, requestedProps)
            End If
        End Sub

#End Region ' ResolveGroupByButtonAppearance

#Region "ResolvePromptAppearance"

        ''' <summary>
        ''' Routes the base class's prompt resolution to this class's public
        ''' ResolvePromptAppearance.
        ''' </summary>
        Friend Overrides Sub InternalResolvePromptAppearance(ByRef appData As AppearanceData, ByVal flags As AppearancePropFlags)
            Me.ResolvePromptAppearance(appData, flags)
        End Sub

        Public Sub ResolvePromptAppearance(ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags)
            ' The prompt's own appearance is merged first, ahead of the fixed back colour and the
            ' general box appearance below.
            If Me.HasPromptAppearance Then
                Me.PromptAppearance.MergeData(appData, requestedProps)
            End If

            ' When the lowest flag bit is requested, BackColor is set to the system control colour
            ' here.
            If 0L <> (CLng(requestedProps) And 1L) Then

                Debug.Assert(Not Me.Layout Is Nothing, "Layout is nothing in SpecialBox.ResolvePromptAppearance!")

                appData.BackColor = SystemColors.Control
            End If

            ' The requested flags are narrowed with a fixed mask before the rest of the resolution
            ' is handed to the box's general ResolveAppearance.
            requestedProps = requestedProps And CType(-470810626L, AppearancePropFlags)
            Me.ResolveAppearance(appData, requestedProps)
        End Sub

#End Region ' ResolvePromptAppearance

#Region "ResolveAppearance"


        Public Sub ResolveBandLabelAppearance(ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags)
            ' The context tracks which requested properties are still unresolved; it starts with
            ' requestedProps.
            Dim resolveContext As New ResolveAppearanceContext(GetType(SpecialBoxBase), requestedProps)
            If Not Me.bandLabelAppearanceHolder Is Nothing Then
                ' Use the BandLabelAppearance
                '
                Me.BandLabelAppearance.MergeData(appData, resolveContext.UnresolvedProps)
            End If

            ' Each default below is applied only if the property was requested and nothing earlier
            ' set it, so values from BandLabelAppearance always win over these defaults.
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appData.ForeColor = SystemColors.ControlText
            End If
            If (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                appData.BorderColor = SystemColors.Control
            End If
            If (requestedProps And AppearancePropFlags.ImageHAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) Then
                appData.ImageHAlign = HAlign.Left
            End If
            If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appData.TextVAlign = VAlign.Middle
            End If
            If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appData.TextVAlign = VAlign.Middle
            End If
            If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                appData.TextHAlign = HAlign.Center
            End If
            If (requestedProps And AppearancePropFlags.ImageBackgroundStyle) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageBackgroundStyle) Then
                appData.ImageBackgroundStyle = ImageBackgroundStyle.Centered
            End If
            ' Only font data is left for the layout to resolve, so band labels take their font
            ' from the layout but none of the other layout properties.
            resolveContext.UnresolvedProps = resolveContext.UnresolvedProps And AppearancePropFlags.FontData

            Me.Layout.ResolveAppearance(appData, resolveContext)
        End Sub

#End Region ' ResolveAppearance

#End Region ' Resolve Methods

#End Region ' Methods

#Region "ShouldSerialize/Reset/Dispose"

#Region "BandLabelAppearance"

        Public Function ShouldSerializeBandLabelAppearance() As Boolean
            ' Same guard pattern as prompt appearance: a holder that does not exist or holds
            ' nothing is never serialized.
            Return HasBandLabelAppearance AndAlso Me.bandLabelAppearanceHolder.ShouldSerialize()
        End Function

        Public Sub ResetBandLabelAppearance()
            If Not bandLabelAppearanceHolder Is Nothing Then
                Me.bandLabelAppearanceHolder.Reset()
            End If
        End Sub

#End Region ' BandLabelAppearance

#Region "OnDispose"
        ''' <summary>
        ''' Each holder is unhooked before being reset and released, so the reset does not raise a
        ''' notification into a box being disposed; the base cleanup runs last.
        ''' </summary>
        Protected Overrides Sub OnDispose()
            If Not bandLabelAppearanceHolder Is Nothing Then

                RemoveHandler Me.bandLabelAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                Me.bandLabelAppearanceHolder.Reset()

                Me.bandLabelAppearanceHolder = Nothing
            End If

            If Not promptAppearanceHolder Is Nothing Then

                RemoveHandler Me.promptAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                Me.promptAppearanceHolder.Reset()

                Me.promptAppearanceHolder = Nothing
            End If

            MyBase.OnDispose()
        End Sub
#End Region


#End Region ' ShouldSerialize/Reset/Dispose

#Region "New properties"


#Region "Border Styles"


#Region "BandLabelBorderStyleResolved"
        ''' <summary>
        ''' A Default band-label border draws as Solid.
        ''' </summary>
        Friend ReadOnly Property BandLabelBorderStyleResolved() As Infragistics.Win.UIElementBorderStyle
            Get
                If Infragistics.Win.UIElementBorderStyle.Default = Me.BandLabelBorderStyle Then
                    Return UIElementBorderStyle.Solid
                Else
                    Return Me.BandLabelBorderStyle
                End If
            End Get
        End Property
#End Region ' "BandLabelBorderStyleResolved"

#Region "BandLabelBorderStyle"
        <LocalizedCategory("LC_Display"), _
        LocalizedDescription("LD_ButtonDefinition_P_BandLabelBorderStyle")> _
        Public Property BandLabelBorderStyle() As Infragistics.Win.UIElementBorderStyle
            Get
                Return Me.bandLabelBorderStyleValue
            End Get
            Set(ByVal value As Infragistics.Win.UIElementBorderStyle)
                ' Validation happens only when the value changes; an undefined enum value throws
                ' ArgumentException and leaves the old value in place.
                If Me.bandLabelBorderStyleValue <> value Then
                    If Not System.Enum.IsDefined(GetType(Infragistics.Win.UIElementBorderStyle), value) Then
                        Throw New ArgumentException(SR.GetString("LE_ArgumentException_143"))
                    End If

                    Me.bandLabelBorderStyleValue = value

                    Me.NotifyPropChange(PropertyIds.BandLabelBorderStyle, Nothing)
                End If
            End Set
        End Property

        Public Function ShouldSerializeBandLabelBorderStyle() As Boolean
            ' Default is the only value not persisted; ResetBandLabelBorderStyle sets it back
            ' through the setter, so a reset also raises a notification.
            Return UIElementBorderStyle.Default <> Me.BandLabelBorderStyle
        End Function

        Public Sub ResetBandLabelBorderStyle()
            Me.BandLabelBorderStyle = UIElementBorderStyle.Default
        End Sub

        Private bandLabelBorderStyleValue As UIElementBorderStyle

#End Region ' "BandLabelBorderStyle"

#End Region ' Border Styles

#Region "Style"

        ''' <summary>
        ''' Full is treated as the default style, matching the field initializer, so only Compact is
        ''' persisted.
        ''' </summary>
        Public Function ShouldSerializeStyle() As Boolean
            Return GroupByBoxStyle.Full <> Me.Style
        End Function

        Public Sub ResetStyle()
            Me.Style = GroupByBoxStyle.Full
        End Sub

#End Region ' "Style"

#Region "ShowBandLabels"
        <LocalizedDescription("LD_ButtonDefinition_P_ShowBandLabels"), LocalizedCategory("LC_Display")> Public Property ShowBandLabels() As Infragistics.Win.UltraWinGrid.ShowBandLabels
            Get
                Return Me.showBandLabelsValue
            End Get
            Set(ByVal Value As Infragistics.Win.UltraWinGrid.ShowBandLabels)
                ' Besides validating and notifying, the setter dirties the grid element, because
                ' the band-label mode changes the set of buttons and thus the box's layout.
                If Me.showBandLabelsValue <> Value Then
                    If Not System.Enum.IsDefined(GetType(Infragistics.Win.UltraWinGrid.ShowBandLabels), Value) Then
                        Throw New ArgumentException(SR.GetString("LE_ArgumentException_144"))
                    End If

                    Me.showBandLabelsValue = Value
                    Me.Layout.DirtyGridElement()

                    Me.NotifyPropChange(PropertyIds.ShowBandLabels, Nothing)
                End If
            End Set
        End Property
#End Region 'ShowBandLabels

        <LocalizedDescription("LD_ButtonDefinition_P_Style"), LocalizedCategory("LC_Display")> _
        Public Property Style() As GroupByBoxStyle
            Get
                Return Me.styleValue
            End Get
            Set(ByVal value As GroupByBoxStyle)
                ' An undefined value throws InvalidEnumArgumentException carrying the raw integer
                ' and the enum type.
                If Me.styleValue <> value Then
                    If Not System.Enum.IsDefined(GetType(GroupByBoxStyle), value) Then
                        Throw New System.ComponentModel.InvalidEnumArgumentException( _
                            SR.GetString("LE_ArgumentException_330"), _
                            CInt(value), _
                            GetType(GroupByBoxStyle) _
                            )
                    End If

                    Me.styleValue = value
                    Me.NotifyPropChange(PropertyIds.GroupByBoxStyle, Nothing)
                End If

                Me.styleValue = value
            End Set
        End Property


        ''' <summary>
        ''' Searches the grid's element tree for the GroupByBoxUIElement whose context is this box;
        ''' the result is Nothing when no such element exists.
        ''' </summary>
        Friend ReadOnly Property UIElement() As UIElement
            Get
                Dim elemUnit As UIElement = Me.Layout.GetUIElement(False)
                Return elemUnit.GetDescendant(GetType(GroupByBoxUIElement), Me)
            End Get
        End Property

#Region "ShouldSerializeShowBandLabels"
        Public Function ShouldSerializeShowBandLabels() As Boolean
            ' Reads the field, not the property, so it does not depend on the setter's side
            ' effects.
            Return Infragistics.Win.UltraWinGrid.ShowBandLabels.Default <> Me.showBandLabelsValue
        End Function
#End Region 'ShouldSerializeShowBandLabels

#Region "ResetShowBandLabels"
        Public Sub ResetShowBandLabels()
            Me.ShowBandLabels = Infragistics.Win.UltraWinGrid.ShowBandLabels.Default
        End Sub
#End Region 'ResetShowBandLabels

#Region "ButtonBorderStyle"

        <LocalizedCategory("LC_Display"), _
        LocalizedDescription("LD_ButtonDefinition_P_ButtonBorderStyle")> _
        Public Property ButtonBorderStyle() As Infragistics.Win.UIElementBorderStyle

            Get
                Return Me.buttonBorderStyleValue
            End Get
            Set(ByVal value As Infragistics.Win.UIElementBorderStyle)
                ' Same validate-on-change pattern as the other enum properties; a change is
                ' reported as PropertyIds.BorderStyle.
                If value <> Me.buttonBorderStyleValue Then
                    If Not System.Enum.IsDefined(GetType(Infragistics.Win.UIElementBorderStyle), value) Then
                        Throw New ArgumentException(SR.GetString("LE_ArgumentException_163"))
                    End If

                    Me.buttonBorderStyleValue = value
                    Me.NotifyPropChange(PropertyIds.BorderStyle, Nothing)
                End If
            End Set
        End Property

        Private buttonBorderStyleValue As UIElementBorderStyle = UIElementBorderStyle.Default

#Region "ShouldSerializeButtonBorderStyle, ResetButtonBorderStyle"
        Public Function ShouldSerializeButtonBorderStyle() As Boolean
            Return Me.buttonBorderStyleValue <> UIElementBorderStyle.Default
        End Function

        Public Sub ResetButtonBorderStyle()
            Me.ButtonBorderStyle = UIElementBorderStyle.Default
        End Sub
#End Region ' "ShouldSerializeButtonBorderStyle, ResetButtonBorderStyle"

#End Region '' ButtonBorderStyle 

#Region "ButtonBorderStyleResolved"
        ''' <summary>
        ''' A Default button border draws as Raised, unlike band labels, which resolve to Solid.
        ''' </summary>
        Friend ReadOnly Property ButtonBorderStyleResolved() As UIElementBorderStyle
            Get
                If UIElementBorderStyle.Default <> Me.ButtonBorderStyle Then
                    Return Me.ButtonBorderStyle
                End If
                Return UIElementBorderStyle.Raised
            End Get
        End Property
#End Region ' ButtonBorderStyleResolved

#End Region ' New properties

#Region "ISerializable implementation"

#Region "GetObjectData"
        ''' <summary>
        ''' Writes only properties whose ShouldSerialize check passes, after the base data, so
        ''' default values never appear in the stream.
        ''' </summary>
        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            MyBase.GetObjectData(info, context)

#Region "Serialization"
            If Me.ShouldSerializeBandLabelAppearance Then
                Utils.SerializeProperty(info, "BandLabelAppearance", Me.bandLabelAppearanceHolder)
            End If

            If Me.ShouldSerializePromptAppearance Then
                Utils.SerializeProperty(info, "PromptAppearance", Me.promptAppearanceHolder)
            End If

            If Me.ShouldSerializeBandLabelBorderStyle Then
                Utils.SerializeProperty(info, "BandLabelBorderStyle", Me.bandLabelBorderStyleValue)
            End If

            If Me.ShouldSerializeShowBandLabels Then
                Utils.SerializeProperty(info, "ShowBandLabels", Me.showBandLabelsValue)
            End If

            If Me.ShouldSerializeButtonBorderStyle Then
                Utils.SerializeProperty(info, "ButtonBorderStyle", Me.ButtonBorderStyle)
            End If

            If Me.ShouldSerializeStyle Then
                Utils.SerializeProperty(info, "Style", Me.Style)
            End If


#End Region ' Serialization

        End Sub
#End Region ' GetObjectData

#Region "deserialization constructor"
        ''' <summary>
        ''' Entries are matched by name and any other name is ignored. Each enum value falls back to
        ''' its current field value, so a missing entry leaves the default in place.
        ''' </summary>
        Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            For Each entry As SerializationEntry In info

                Select Case entry.Name
                    Case "BandLabelAppearance"
                        ' The restored holders are assigned straight to the fields, without the
                        ' handler hookup done by the property getters.
                        Me.bandLabelAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                        Continue For

                    Case "PromptAppearance"
                        Me.promptAppearanceHolder = CType(Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                        Continue For

                    Case "BandLabelBorderStyle"
                        Me.bandLabelBorderStyleValue = CType(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UIElementBorderStyle), Me.bandLabelBorderStyleValue), Infragistics.Win.UIElementBorderStyle)
                        Continue For

                    Case "ShowBandLabels"
                        Me.showBandLabelsValue = CType(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UltraWinGrid.ShowBandLabels), Me.showBandLabelsValue), Infragistics.Win.UltraWinGrid.ShowBandLabels)
                        Continue For

                    Case "ButtonBorderStyle"
                        Me.buttonBorderStyleValue = CType(Utils.DeserializeProperty(entry, GetType(Infragistics.Win.UIElementBorderStyle), Me.buttonBorderStyleValue), Infragistics.Win.UIElementBorderStyle)
                        Continue For

                    Case "Style"
                        Me.styleValue = CType(Utils.DeserializeProperty(entry, GetType(GroupByBoxStyle), Me.styleValue), GroupByBoxStyle)
                        Continue For
                End Select
            Next
        End Sub
#End Region ' deserialization constructor

#Region "OnInitLayout"
        ''' <summary>
        ''' After deserialization, the band-label holder is attached to the layout's appearance
        ''' collection. When there is no layout, both this step and the base initialization are
        ''' skipped.
        ''' </summary>
        Friend Overrides Sub OnInitLayout()
            If Not Me.Layout Is Nothing Then
                If Not Me.bandLabelAppearanceHolder Is Nothing Then
                    Me.bandLabelAppearanceHolder.Collection = Me.Layout.Appearances
                End If

                MyBase.OnInitLayout()
            End If
        End Sub
#End Region ' OnInitLayout

#End Region ' ISerializable implementation

#Region "ISupportPresets Implementation"
        ''' <summary>
        ''' Lists property names by preset category: appearance-related names for Appearance and
        ''' Hidden for Behavior. Flags are tested separately, so a request with both gets both
        ''' lists.
        ''' </summary>
        Private Function GetPresetProperties(ByVal requestedTypes As PresetType) As String() Implements ISupportPresets.GetPresetProperties
            Dim propList As New ArrayList

            If (requestedTypes And PresetType.Appearance) = PresetType.Appearance Then
                propList.Add("Appearance")
                propList.Add("BandLabelAppearance")
                propList.Add("BandLabelBorderStyle")
                propList.Add("BorderStyle")
                propList.Add("ButtonBorderStyle")
                propList.Add("ButtonConnectorStyle")
                propList.Add("ButtonConnectorStyle")
                propList.Add("Prompt")
                propList.Add("PromptAppearance")
                propList.Add("ShowBandLabels")
                propList.Add("Style")
            End If

            If (requestedTypes And PresetType.Behavior) = PresetType.Behavior Then
                propList.Add("Hidden")
            End If

            Return DirectCast(propList.ToArray(GetType(String)), String())
        End Function

        ''' <summary>
        ''' The name presets use to match this box type.
        ''' </summary>
        Private Function GetPresetTargetTypeName() As String Implements ISupportPresets.GetPresetTargetTypeName
            Return "GroupByBox"
        End Function
#End Region

#Region "Member variables, constants"

#Region "Constants"
        Friend Shared ReadOnly BTN_CONNECTOR_LEFT_INDENT As Integer = 8
        Friend Shared ReadOnly BTN_CONNECTOR_BOTTOM_INDENT As Integer = 4
        ''' <summary>
        ''' Margin used by CalcRequiredSize on the left and top before the first button and again on
        ''' the right and bottom after the last.
        ''' </summary>
        Friend Shared ReadOnly BTN_BAND_HEIGHT_OFFSET As Integer = 6
        Friend Shared ReadOnly BTN_BAND_HEIGHT_OFFSET_COMPACT As Integer = 2
        Friend Shared ReadOnly BTN_MIN_SPACING_HORZ As Integer = 10
        Friend Shared ReadOnly BTN_MIN_SPACING_HORZ_COMPACT As Integer = 10
        Friend Shared ReadOnly BTN_MIN_SPACING_VERT As Integer = 6
        Friend Shared ReadOnly BTN_MIN_SPACING_VERT_COMPACT As Integer = 3

        ''' <summary>
        ''' Height CalcRequiredSize returns when the box has no buttons at all.
        ''' </summary>
        Friend Shared ReadOnly MIN_HEIGHT As Integer = 35
#End Region ' Constants

#Region "Privates"
        ''' <summary>
        ''' Both holders stay Nothing until an appearance is first read, assigned, copied or
        ''' deserialized.
        ''' </summary>
        Private bandLabelAppearanceHolder As AppearanceHolder = Nothing
        Private promptAppearanceHolder As AppearanceHolder = Nothing

        ' ShowBandLabels
        ' 
        Private showBandLabelsValue As Infragistics.Win.UltraWinGrid.ShowBandLabels

        ''' <summary>
        ''' Starts as Full so a new box matches ShouldSerializeStyle's default.
        ''' </summary>
        Private styleValue As GroupByBoxStyle = GroupByBoxStyle.Full


#End Region ' Privates

#End Region ' Member variables, constants

    End Class

#Region "PromptProvider"
    ''' <summary>
    ''' Supplies the prompt text to the dependent text element of a group-by box element by reading
    ''' the box's Prompt on each request.
    ''' </summary>
    Friend Class GroupByBoxPromptProvider
        Inherits Infragistics.Win.TextProviderBase

        Friend Sub New(ByVal groupByBoxElement As GroupByBoxUIElement)
            MyBase.New(groupByBoxElement)

            Me.groupByBoxElement = groupByBoxElement
        End Sub

        Private ReadOnly Property GroupByBox() As GroupByBox
            Get
                If Me.groupByBoxElement Is Nothing Then
                    Return Nothing
                End If

                Return Me.groupByBoxElement.GroupByBox
            End Get
        End Property

        ''' <summary>
        ''' Returns an empty string when there is no element or the element has no box, so text
        ''' rendering never receives Nothing from this provider.
        ''' </summary>
        Public Overrides Function GetText(ByVal element As Infragistics.Win.DependentTextUIElement) As String
            If Me.GroupByBox Is Nothing Then
                Return String.Empty
            End If

            Return Me.GroupByBox.Prompt
        End Function

        Private groupByBoxElement As GroupByBoxUIElement = Nothing
    End Class

#End Region ' PromptProvider

End Namespace
