#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design   'These 3 used for custom UI Editor
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.RegularExpressions
Imports System.Drawing.Design
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.Design
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UIElementDrawFilters
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinMaskedEdit
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win.DataVisualization

#End Region

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridLayout
        Inherits KeyedSubObjectBase
        Implements System.ICloneable, ISelectionStrategyProvider, ISerializable, IImageListProvider, ISupportPresets

#Region "Internals"

        ''' <summary>
        ''' Resolves appData for one grid element. The special states are tested in a fixed order.
        ''' Each one except the formula error state merges only its own override appearance and
        ''' returns. So an active cell never also gets the selected, fixed or group-by appearances,
        ''' and reordering these checks changes which state wins when several are true.
        ''' </summary>
        Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext)
            ' first, handle cases where appearance resolution is a bit different
            '
            If context.IsRowPreview Then
                '
                ' RowPreview
                MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.RowPreview)
                Return
            End If
            If context.IsInEdit Then
                '
                ' Edit
                MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.EditCell)
                Return
            End If
            If context.IsActiveCell Then
                '
                ' Active cell
                MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.ActiveCell)
                ' An active cell in the active row takes the active row appearance for anything
                ' the active cell appearance left unset.
                If context.IsActiveRow Then
                    MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.ActiveRow)
                End If
                Return
            End If
            If context.IsActiveRow Then
                '
                ' active cell in a row-active state
                If GetType(CardCaptionUIElement) Is context.ObjectType Then
                    MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.ActiveCardCaption)
                Else
                    MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.ActiveRow)
                End If
                Return
            End If
            If context.IsSelected Then
                '
                ' Selected cell or row

                ' selected card caption?
                If GetType(CardCaptionUIElement) Is context.ObjectType Then
                    MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.SelectedCardCaption)
                Else
                    ' Selected cells merge the selected cell appearance first, and the selected
                    ' row appearance then fills whatever remains.
                    If GetType(UltraGridCell) Is context.ObjectType Then
                        MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.SelectedCell)
                    End If
                    MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.SelectedRow)
                End If

                ' Back and fore colors fall back to the system highlight colors. With selectedPass
                ' True, ResolveColors neither consults the layout default nor sets the border
                ' color, so the WindowFrame value passed here is never applied.
                ResolveColors(appData, context, SystemColors.Highlight, SystemColors.WindowFrame, SystemColors.HighlightText, True)
                Return
            End If
            If context.IsRowSelector Then
                MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.RowSelector)
                Return
            End If
            If context.IsFixedHeader Then
                MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.FixedHeaderAppearance)
                Return
            End If
            If context.IsFixedColumn Then
                MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.FixedCellAppearance)
                Return
            End If

            ' n.b. we want to merge in these settings but not bail out, since we want
            ' them to override some settings like cursor.  we check and bail out later
            ' after merging in the "normal" settings
            If context.IsFormulaError Then
                MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.FormulaErrorAppearance)
            End If

            ' Group-by headers and columns return here, after any formula error appearance was
            ' merged. They get no layout default, system colors or alignment defaults.
            If context.IsGroupByColumnHeader Then
                MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.GroupByColumnHeader)
                Return
            End If

            If context.IsGroupByColumn Then
                MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.GroupByColumn)
                Return
            End If

            ' when we're not in any special state, resolve the remaining appearance
            ' values "normally"
            Dim tmpContext As ResolveAppearanceContext = context
            Dim propsResolved As AppearancePropFlags = 0
            Dim resolveOtherColors As Boolean = True

            ' Each element type merges its own override appearance first. It then drops from the
            ' pending flags the props that must not come from the layout Default appearance, and
            ' propsResolved records those withheld props.
            If GetType(CardCaptionUIElement) Is context.ObjectType Then

                ' beg resolving by merging this element's value with the layout appearance
                MergeOverrideAppearances(appData, tmpContext, UltraGridOverride.OverrideAppearanceIndex.CardCaption)

                ' the others are not overridable by a ce
                tmpContext.UnresolvedProps = tmpContext.UnresolvedProps And Not (AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor)
                tmpContext.UnresolvedProps = tmpContext.UnresolvedProps And Not AppearancePropFlags.ImageBackground

                propsResolved = AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor Or AppearancePropFlags.ImageBackground

            ElseIf GetType(CardAreaUIElement) Is context.ObjectType Then
                MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.CardArea)

                ' the others are not overridable by a ce
                tmpContext.UnresolvedProps = tmpContext.UnresolvedProps And Not (AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor)
                tmpContext.UnresolvedProps = tmpContext.UnresolvedProps And Not AppearancePropFlags.ImageBackground

                propsResolved = AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor Or AppearancePropFlags.ImageBackground

            ElseIf context.ObjectType Is GetType(HeaderBase) Then
                MergeOverrideAppearances(appData, tmpContext, UltraGridOverride.OverrideAppearanceIndex.Header)

                ' the others are not overridable by a ce
                tmpContext.UnresolvedProps = tmpContext.UnresolvedProps And Not (AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor)
                tmpContext.UnresolvedProps = tmpContext.UnresolvedProps And Not AppearancePropFlags.ImageBackground

                propsResolved = AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor Or AppearancePropFlags.ImageBackground

            ElseIf context.ObjectType Is GetType(UltraGridCell) Then
                MergeOverrideAppearances(appData, tmpContext, UltraGridOverride.OverrideAppearanceIndex.Cell)

                ' 2/18/05 BR02445
                ' Allow cell appearance to specify the cursor.
                ' 
                tmpContext.UnresolvedProps = (tmpContext.UnresolvedProps And Not AppearancePropFlags.ImageBackground)
                ' Only ImageBackground is withheld for the cell at this point. The colors are
                ' withheld below, once the row appearance has been merged.
                propsResolved = AppearancePropFlags.ImageBackground


                ' if we're not merging value list appearance props or joining the cell
                ' to the underlying "row" resolve the remaining appearance
                If Not context.IsCellOnly Then
                    If context.IsAlternate Then
                        MergeOverrideAppearances(appData, tmpContext, UltraGridOverride.OverrideAppearanceIndex.RowAlternate)
                    Else
                        MergeOverrideAppearances(appData, tmpContext, UltraGridOverride.OverrideAppearanceIndex.Row)
                    End If

                    ' the others are not overridable by a ce
                    tmpContext.UnresolvedProps = tmpContext.UnresolvedProps And Not (AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor)
                    tmpContext.UnresolvedProps = tmpContext.UnresolvedProps And Not AppearancePropFlags.ImageBackground

                    propsResolved = propsResolved Or AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor
                Else
                    ' don't resolve backcolor or forecolor
                    Return
                End If
            ElseIf context.ObjectType Is GetType(UltraGridRow) Then
                ' Alternate rows use RowAlternate in place of Row, not in addition to it.
                If context.IsAlternate Then
                    MergeOverrideAppearances(appData, tmpContext, UltraGridOverride.OverrideAppearanceIndex.RowAlternate)
                Else
                    MergeOverrideAppearances(appData, tmpContext, UltraGridOverride.OverrideAppearanceIndex.Row)
                End If

                ' the others are not overridable by a ce
                tmpContext.UnresolvedProps = tmpContext.UnresolvedProps And Not (AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor)
                tmpContext.UnresolvedProps = tmpContext.UnresolvedProps And Not AppearancePropFlags.ImageBackground

                propsResolved = AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor Or AppearancePropFlags.ImageBackground

            ElseIf context.ObjectType Is GetType(UltraGridLayout) Then
                ' The layout caption withholds only the two colors. Any other layout context skips
                ' the withholding entirely, so the layout Default appearance may supply every
                ' prop, image background and gradient included.
                If context.IsCaption Then

                    MergeLayoutAppearances(appData, tmpContext, LayoutAppearanceIndex.Caption)

                    tmpContext.UnresolvedProps = tmpContext.UnresolvedProps And Not (AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor)

                    propsResolved = AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor
                Else
                    resolveOtherColors = False
                End If
            ElseIf context.ObjectType Is GetType(SummaryFooterUIElement) Then

                MergeOverrideAppearances(appData, tmpContext, UltraGridOverride.OverrideAppearanceIndex.SummaryFooterAppearance)
                tmpContext.UnresolvedProps = tmpContext.UnresolvedProps And Not (AppearancePropFlags.ImageBackground)

                ' 12/10/01 UWG797
                propsResolved = AppearancePropFlags.ImageBackground

            ElseIf context.ObjectType Is GetType(SummaryFooterCaptionUIElement) Then
                MergeOverrideAppearances(appData, tmpContext, UltraGridOverride.OverrideAppearanceIndex.SummaryFooterCaptionAppearance)
                tmpContext.UnresolvedProps = tmpContext.UnresolvedProps And Not (AppearancePropFlags.ImageBackground)

                ' 12/10/01 UWG797
                propsResolved = AppearancePropFlags.ImageBackground

            ElseIf context.ObjectType Is GetType(SummaryValueUIElement) Then
                MergeOverrideAppearances(appData, tmpContext, UltraGridOverride.OverrideAppearanceIndex.SummaryValueAppearance)

                ' 3/29/06 BR11107
                ' The default value of SummaryDisplayArea is top right and since it's right aligned, the 
                ' result is that summaries are elided. So we need to modify the default value of
                ' ce.TextTrimming from Character to EllipsisCharacter and that could break backwards
                ' compatibility. To avoid that, if the summary's ce.TextTrimming is not resolved 
                ' from the layout summaries appearance, then set appData.TextTrimming = EllipsisCharacter.
                '
                If 0 <> (tmpContext.UnresolvedProps And AppearancePropFlags.TextTrimming) Then
                    appData.TextTrimming = TextTrimming.EllipsisCharacter
                    tmpContext.UnresolvedProps = tmpContext.UnresolvedProps And Not AppearancePropFlags.TextTrimming
                End If

                ' don't resolve the following properties through the summary value
                ' ceAppearances collection
                '
                tmpContext.UnresolvedProps = tmpContext.UnresolvedProps And Not (AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor Or AppearancePropFlags.ImageBackground)

                propsResolved = AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor Or AppearancePropFlags.ImageBackground

            End If

            ' When resolving the colors for this element, keep the resolved props as well
            ' as the image background and gradient settings out of the layout defaults.
            '
            If resolveOtherColors Then
                ' Background image and gradient are withheld from the layout Default merge for
                ' every element type except the plain layout. Without this, a gradient set on the
                ' layout default would be merged into each cell, row and header.
                propsResolved = propsResolved Or AppearancePropFlags.ImageBackground Or _
                    AppearancePropFlags.BackColor2 Or AppearancePropFlags.BackGradientStyle

                tmpContext.UnresolvedProps = tmpContext.UnresolvedProps And Not propsResolved
            End If

            ' if we're not in an alternate (i.e. value list) layout resolve
            ' the layout defaults last
            If Not context.IsAlternate Then
                MergeLayoutAppearances(appData, tmpContext, LayoutAppearanceIndex.Default)
            End If

            ' mask the unresolve flags with those that were resolved in this call
            ' to ResolveAppearance()...If some of the resolvable flags are still
            ' present go get the system colors and possibly other default values.
            '
            propsResolved = propsResolved And context.UnresolvedProps

            'Return bit indicating whether these properties were resolved
            context.UnresolvedProps = tmpContext.UnresolvedProps Or propsResolved

            ' The flag arithmetic works like this. propsResolved is first narrowed to the props
            ' that were pending on entry. Those props are then reported back as still unresolved,
            ' and unresolvedFlags leaves them out. Example: a row enters with BackColor, ForeColor
            ' and TextHAlign pending. propsResolved is BackColor, ForeColor, ImageBackground,
            ' BackColor2 and BackGradientStyle, and narrowing cuts it to BackColor and ForeColor.
            ' If the layout default left TextHAlign unset, unresolvedFlags is TextHAlign alone.
            Dim unresolvedFlags As AppearancePropFlags = (context.UnresolvedProps And Not propsResolved)

            ' When only the withheld props are still pending, none of the color, alignment, alpha
            ' or cursor defaults below are applied.
            If unresolvedFlags = 0 Then
                Return
            End If

            ' 6/29/05 BR04949
            ' No point resolving these if the context object type is row or cell. In that case only resolve
            ' Image, Tag and other non-color values.
            '
            If context.ObjectType Is GetType(UltraGridRow) OrElse context.ObjectType Is GetType(UltraGridCell) Then
                If context.IsAlternate Then
                    Return
                End If
            Else
                ' so if we get here, then we need to resolve the rest of the colors
                ' specifically they are: BackColor, ForeColor, BorderColor
                Dim defaultBackColor As Color = Nothing
                ' 7/24/03 - UWG2440
                Dim defaultBorderColor As Color = SystemColors.WindowFrame
                Dim defaultForeColor As Color = Nothing

                ' Control-level elements use the control system colors. In a print layout they use
                ' black text on white instead.
                If _
                    GetType(CardAreaUIElement) Is context.ObjectType OrElse _
                    context.ObjectType Is GetType(UltraGridLayout) OrElse _
                    GetType(SummaryFooterUIElement) Is context.ObjectType Then

                    ' 10/13/04 - UltraCalc
                    ' Grid has to be part of workspace in order to show up in UltraCalc, therefore,
                    ' also allow control level elements to be printed when printing to UltraCalc or
                    ' writing the grid out as xl.
                    '
                    If Me.IsPrintLayout Then
                        defaultBackColor = Color.White
                        defaultForeColor = Color.Black
                    Else
                        defaultBackColor = SystemColors.Control
                        defaultForeColor = SystemColors.ControlText
                    End If

                ElseIf context.ObjectType Is GetType(UltraGridCell) Then
                    defaultBackColor = SystemColors.Window
                    defaultForeColor = SystemColors.WindowText
                ElseIf GetType(SummaryValueUIElement) Is context.ObjectType Then
                    defaultBackColor = DarkenColor(SystemColors.Window, SUMMARY_FOOTER_SHADE_AMOUNT)
                    defaultForeColor = SystemColors.WindowText
                ElseIf GetType(CardCaptionUIElement) Is context.ObjectType Then
                    defaultBackColor = SystemColors.InactiveCaption
                    defaultForeColor = SystemColors.InactiveCaptionText
                Else
                    defaultBackColor = SystemColors.Control
                    defaultForeColor = SystemColors.ControlText
                End If

                ResolveColors(appData, context, _
                    defaultBackColor, defaultBorderColor, defaultForeColor, False)

            End If

            ' An unset AlphaLevel of 0 is taken as fully opaque, 255. Each Xor below clears a flag
            ' only because that same flag was just tested as set; on a clear flag, Xor would set
            ' it again.
            If (context.UnresolvedProps And AppearancePropFlags.AlphaLevel) <> 0 AndAlso _
                Not appData.HasPropertyBeenSet(AppearancePropFlags.AlphaLevel) AndAlso _
                0 = appData.AlphaLevel Then

                appData.AlphaLevel = 255
                context.UnresolvedProps = context.UnresolvedProps Xor AppearancePropFlags.AlphaLevel
            End If

            If (context.UnresolvedProps And AppearancePropFlags.ImageHAlign) <> 0 AndAlso _
                Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) Then

                appData.ImageHAlign = HAlign.Left
                context.UnresolvedProps = context.UnresolvedProps Xor AppearancePropFlags.ImageHAlign
            End If

            If (context.UnresolvedProps And AppearancePropFlags.ImageVAlign) <> 0 AndAlso _
                 Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) Then

                appData.ImageVAlign = VAlign.Middle
                context.UnresolvedProps = context.UnresolvedProps Xor AppearancePropFlags.ImageVAlign
            End If

            If (context.UnresolvedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso _
                Not appData.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then

                ' Card captions and headers center text horizontally, while cards and all other
                ' elements default to left. The card caption test must stay first.
                If GetType(CardCaptionUIElement) Is context.ObjectType Then
                    appData.TextHAlign = HAlign.Center
                ElseIf context.IsCard OrElse context.ObjectType Is GetType(CardCaptionUIElement) Then
                    appData.TextHAlign = HAlign.Left
                ElseIf context.IsCaption OrElse context.ObjectType Is GetType(HeaderBase) Then
                    appData.TextHAlign = HAlign.Center
                Else
                    appData.TextHAlign = HAlign.Left
                End If

                context.UnresolvedProps = context.UnresolvedProps Xor AppearancePropFlags.TextHAlign
            End If

            If (context.UnresolvedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso _
                Not appData.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then

                ' Captions and headers center text vertically; everything else defaults to top.
                If context.IsCaption OrElse context.ObjectType Is GetType(HeaderBase) Then
                    appData.TextVAlign = VAlign.Middle
                Else
                    appData.TextVAlign = VAlign.Top
                End If
                context.UnresolvedProps = context.UnresolvedProps Xor AppearancePropFlags.TextVAlign
            End If

            If (context.UnresolvedProps And AppearancePropFlags.ImageBackgroundStyle) <> 0 AndAlso _
                Not appData.HasPropertyBeenSet(AppearancePropFlags.ImageBackgroundStyle) Then

                appData.ImageBackgroundStyle = ImageBackgroundStyle.Centered
                context.UnresolvedProps = context.UnresolvedProps Xor AppearancePropFlags.ImageBackgroundStyle
            End If

            ' 4/13/05 - NAS 5.2 Extender - Text Trimming
            ' Set the default TextTrimming to be None (now Character since None is obsolete).
            ' Made it consistent with ClipText property of Cell. Even though setting text appearance's TextTrimming 
            ' to anything other than None will cause ClipText to be false, but it'd be better if users would set
            ' Cell's ClipText property to false.
            ' 
            If (context.UnresolvedProps And AppearancePropFlags.TextTrimming) <> 0 AndAlso _
                Not appData.HasPropertyBeenSet(AppearancePropFlags.TextTrimming) Then

                appData.TextTrimming = TextTrimming.Character
                context.UnresolvedProps = context.UnresolvedProps Xor AppearancePropFlags.TextTrimming
            End If

            If (context.UnresolvedProps And AppearancePropFlags.BackGradientStyle) <> 0 AndAlso _
                Not appData.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then

                appData.BackGradientStyle = GradientStyle.None
                context.UnresolvedProps = context.UnresolvedProps Xor AppearancePropFlags.BackGradientStyle
            End If

            ' 2/15/05 BR02445
            ' Allow appearance to specify the cursor. Basically any property of the control element 
            ' should be resolvable from the appearance, so allow the Cursor to be resolved from the 
            ' appearance.
            ' 
            ' ------------------------------------------------------------------------------------------
            If (context.UnresolvedProps And AppearancePropFlags.Cursor) <> 0 Then

                ' The cursor is filled only from an UltraCombo's own appearance, and only when
                ' that appearance set one. For other grids the Cursor flag stays pending for the
                ' caller.
                Dim combo As UltraCombo = TryCast(Me._grid, UltraCombo)
                If Not combo Is Nothing AndAlso combo.HasAppearance Then
                    If combo.Appearance.Data.HasPropertyBeenSet(AppearancePropFlags.Cursor) Then
                        appData.Cursor = combo.Appearance.Data.Cursor

                        ' Turn the cursor flag off so we don't try and resolve it again later.
                        '
                        context.UnresolvedProps = context.UnresolvedProps Xor AppearancePropFlags.Cursor
                    End If
                End If
            End If
            ' ------------------------------------------------------------------------------------------

        End Sub

        ' 4/12/02
        '
        Friend Sub ResolveColors(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext, _
            ByVal preferenceBack As Color, _
            ByVal preferenceBorder As Color, _
            ByVal preferenceFore As Color, _
            ByVal selectedPass As Boolean)

            ' first we need to figure out what should actually be handled on this pass
            Dim setBackColor As Boolean = _
                (0 <> (context.UnresolvedProps And AppearancePropFlags.BackColor)) _
                AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor)

            ' Like setBackColor, a color is written only while its flag is pending and appData has
            ' not set it. With selectedPass True, only the back and fore colors can be written.
            Dim setBorderColor As Boolean = _
                (0 <> (context.UnresolvedProps And AppearancePropFlags.BorderColor)) _
                AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor)

            Dim setForeColor As Boolean = _
                (0 <> (context.UnresolvedProps And AppearancePropFlags.ForeColor)) _
                AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor)

            ' 3/30/02
            ' Also resolve for the default value from layout.	
            '
            If setForeColor AndAlso Not selectedPass Then
                ' Outside the selected pass, the fore color first comes from the layout Default
                ' appearance. The context asks for ForeColor alone, so this merge pulls in nothing
                ' else. The preference is used only if the default left the color unset.
                Dim tmpContext As ResolveAppearanceContext = context
                tmpContext.UnresolvedProps = AppearancePropFlags.ForeColor
                Me.MergeLayoutAppearances(appData, tmpContext, LayoutAppearanceIndex.Default)
                setForeColor = Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor)
            End If

            ' Same for the border color. The back color gets no such second try here.
            If setBorderColor AndAlso Not selectedPass Then
                Dim tmpContext As ResolveAppearanceContext = context
                tmpContext.UnresolvedProps = AppearancePropFlags.BorderColor
                Me.MergeLayoutAppearances(appData, tmpContext, LayoutAppearanceIndex.Default)
                setBorderColor = Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor)
            End If

            ' 4/12/02
            ' Force resolve the forecolor, backcolor or bordercolor using the
            ' preferred colors here.
            '
            If setBackColor Then
                ' 3/28/05 - NAS 5.2 Extenders - User Interface (UIElement) Traversal
                ' Moved the code returning the system values to this function
                appData.BackColor = preferenceBack
                context.UnresolvedProps = context.UnresolvedProps Xor AppearancePropFlags.BackColor
            End If

            If setForeColor Then
                ' 3/28/05 - NAS 5.2 Extenders - User Interface (UIElement) Traversal
                ' Moved the code returning the system values to this function
                appData.ForeColor = preferenceFore
                context.UnresolvedProps = context.UnresolvedProps Xor AppearancePropFlags.ForeColor
            End If

            ' Selected passes never set a border color. The method also stops here when the border
            ' is already resolved.
            If selectedPass OrElse Not setBorderColor Then
                Return
            End If

            ' preferenceBorder is used only after the layout default failed to give a border
            ' color.
            If setBorderColor Then
                ' 3/28/05 - NAS 5.2 Extenders - User Interface (UIElement) Traversal
                ' Moved the code returning the system values to this function
                appData.BorderColor = preferenceBorder
                context.UnresolvedProps = context.UnresolvedProps Xor AppearancePropFlags.BorderColor
            End If

            If setBackColor Then
                ' 3/28/05 - NAS 5.2 Extenders - User Interface (UIElement) Traversal
                ' Moved the code returning the system values to this function
                appData.BackColor = preferenceBack
                context.UnresolvedProps = context.UnresolvedProps And Not AppearancePropFlags.BackColor
            ElseIf setForeColor Then
                ' 3/28/05 - NAS 5.2 Extenders - User Interface (UIElement) Traversal
                ' Moved the code returning the system values to this function
                appData.ForeColor = preferenceFore
                context.UnresolvedProps = context.UnresolvedProps And Not AppearancePropFlags.ForeColor
            End If

        End Sub

        ''' <summary>
        ''' Leaves appData unchanged when there is no override object or the requested appearance
        ''' was never allocated. GetAppearanceIfAllocated avoids creating an appearance just to read
        ''' it.
        ''' </summary>
        Friend Sub MergeOverrideAppearances(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext, ByVal index As Infragistics.Win.UltraWinGrid.UltraGridOverride.OverrideAppearanceIndex)
            If Me.overrideObj Is Nothing Then
                Return
            End If

            Dim appBase As AppearanceBase = Me.overrideObj.GetAppearanceIfAllocated(index)

            If Not appBase Is Nothing Then
                appBase.MergeData(appData, context.UnresolvedProps)
            End If
        End Sub

        ' 6/8/05
        Friend Sub MergeOverrideAppearances(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags, ByVal index As Infragistics.Win.UltraWinGrid.UltraGridOverride.OverrideAppearanceIndex)
            ' For callers holding bare flags instead of a context; the same no-op rules apply.
            If Me.overrideObj Is Nothing Then
                Return
            End If

            Dim appBase As AppearanceBase = Me.overrideObj.GetAppearanceIfAllocated(index)

            If Not appBase Is Nothing Then
                appBase.MergeData(appData, flags)
            End If
        End Sub

        Friend Function HasOverrideAppearance(ByVal index As Infragistics.Win.UltraWinGrid.UltraGridOverride.OverrideAppearanceIndex) As Boolean
            ' Returns False, without allocating anything, when there is no override object.
            Return Me.overrideObj IsNot Nothing AndAlso Me.overrideObj.HasAppearance(index)
        End Function

        Friend Sub MergeLayoutAppearances(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext, ByVal index As LayoutAppearanceIndex)
            ' 8/19/04
            ' Use GetAppearanceIfAllocated so we don't trigger
            ' allocation of the default appearance
            Dim appBase As AppearanceBase = Me.GetAppearanceIfAllocated(index)

            ' No-op when the requested layout appearance was never allocated.
            If Not appBase Is Nothing Then
                appBase.MergeData(appData, context.UnresolvedProps)
            End If
        End Sub

        Friend Sub OnDeserializationComplete()
            ' The parameterless form behaves as if called from EndInit.
            OnDeserializationComplete(True)
        End Sub

        ''' <summary>
        ''' Re-links loaded parts to this layout. Synchronized column lists are marked dirty so the
        ''' next validation rebuilds them. Appearance holders are set up before value lists, scroll
        ''' regions and bands are re-linked, and loadedBands come before _bands.
        ''' </summary>
        Friend Sub OnDeserializationComplete(ByVal calledFromEndInit As Boolean)
            ' make sure all collections are dirtied so we will resync our colscrollregions
            Me.SynchronizedColListsDirty = True

            Me.InitAppearanceHolders()   ' 10/21/2008 - Optimization

            If Not (Me._valuelists Is Nothing) Then
                ' Value lists are initialized against this layout's appearances collection.
                Me._valuelists.InitAppearances(Me._appearances)
            End If

            If Not (Me._colScrollRegions Is Nothing) Then
                Me._colScrollRegions.InitLayout(Me)
            End If

            If Not (Me._rowScrollRegions Is Nothing) Then
                Me._rowScrollRegions.InitLayout(Me)
            End If

            If Not (Me.loadedBands Is Nothing) Then
                Me.loadedBands.InitLayout(Me, calledFromEndInit)
            End If

            If Not (Me._bands Is Nothing) Then
                Me._bands.InitLayout(Me, calledFromEndInit)
            End If

            '10/21/2008 - Optimization
            If Not _scrollbarLook Is Nothing Then
                _scrollbarLook.InitializeAppearances(Appearances)
            End If
        End Sub

        ''' <summary>
        ''' Releases the editors cached by this layout. Each field is set to Nothing, so a later
        ''' call finds nothing to dispose twice.
        ''' </summary>
        Private Sub DisposeCachedEditors()
            If Not Me._editorWithMask Is Nothing Then
                ' The mask editor's handlers are removed before it is disposed, so it keeps no
                ' reference to this layout's methods.
                RemoveHandler Me._editorWithMask.InvalidChar, AddressOf OnMaskEditControlInvalidChar
                RemoveHandler Me._editorWithMask.InvalidOperation, AddressOf OnMaskEditControlInvalidOperation
                Me._editorWithMask.Dispose()
                Me._editorWithMask = Nothing
            End If

            If Not Me._editorWithText Is Nothing Then
                Me._editorWithText.Dispose()
                Me._editorWithText = Nothing
            End If

            If Not Me._colorPickerEditor Is Nothing Then
                Me._colorPickerEditor.Dispose()
                Me._colorPickerEditor = Nothing
            End If

            If Not Me._checkEditor Is Nothing Then
                Me._checkEditor.Dispose()
                Me._checkEditor = Nothing
            End If

            If Not Me.checkEditorTriState Is Nothing Then
                Me.checkEditorTriState.Dispose()
                Me.checkEditorTriState = Nothing
            End If

            If Not Me._dateTimeEditor Is Nothing Then
                Me._dateTimeEditor.Dispose()
                Me._dateTimeEditor = Nothing
            End If

            ' Dispose the image renderer. Just to be safe, not necessary though.
            If Not Me.imageRenderer Is Nothing Then
                Me.imageRenderer.Dispose()
                Me.imageRenderer = Nothing
            End If

            '3/16/2009 - TFS14310
            If Me._bands IsNot Nothing Then
                ' Each column's default editor is dirtied so it is resolved anew after the cached
                ' editors are released.
                For Each bnd As UltraGridBand In Me._bands
                    For Each col As UltraGridColumn In bnd.Columns
                        col.DirtyDefaultEditor()
                    Next col
                Next bnd
            End If

        End Sub

        ''' <summary>
        ''' Each sub-object's SubObjectPropChanged handler is removed before that object is
        ''' disposed. Bands go last, right before the base class teardown.
        ''' </summary>
        Protected Overrides Sub OnDispose()
            If Me.overrideObj IsNot Nothing Then
                ' RemoveHandler matches on target and method, so a new delegate instance removes
                ' the one added earlier.
                RemoveHandler Me.overrideObj.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.overrideObj.Dispose()
                Me.overrideObj = Nothing
            End If

            If Not (Me._colScrollRegions Is Nothing) Then

                RemoveHandler Me._colScrollRegions.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                Me._colScrollRegions.Dispose()
                Me._colScrollRegions = Nothing
            End If

            If Not (Me._rowScrollRegions Is Nothing) Then
                RemoveHandler Me._rowScrollRegions.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                Me._rowScrollRegions.Dispose()
                Me._rowScrollRegions = Nothing
            End If

            ' 10/21/2008 - Optimization
            If Me._appearanceHolders IsNot Nothing Then
                ' Allocated holders are unhooked, reset and dropped one by one; empty slots are
                ' skipped.
                For index As LayoutAppearanceIndex = LayoutAppearanceIndex.Default To CType(Me._appearanceHolders.Length - 1, LayoutAppearanceIndex)
                    If Me._appearanceHolders(index) IsNot Nothing Then
                        RemoveHandler Me._appearanceHolders(index).SubObjectPropChanged, Me.SubObjectPropChangeHandler
                        Me._appearanceHolders(index).Reset()
                        Me._appearanceHolders(index) = Nothing
                    End If
                Next
            End If

            '10/21/2008 - Optimization
            If Not _scrollbarLook Is Nothing Then
                _scrollbarLook.Dispose()
            End If


            If Not Me.element Is Nothing Then
                Me.element.Dispose()
                Me.element = Nothing
            End If

            If _autoSizeCursor IsNot Nothing Then
                _autoSizeCursor.Dispose()
                _autoSizeCursor = Nothing
            End If

            If _lineUpCursor IsNot Nothing Then
                _lineUpCursor.Dispose()
                _lineUpCursor = Nothing
            End If

            If _lineDownCursor IsNot Nothing Then
                _lineDownCursor.Dispose()
                _lineDownCursor = Nothing
            End If


            If Not sigmaImageFromResource Is Nothing Then
                sigmaImageFromResource.Dispose()
                sigmaImageFromResource = Nothing
            End If

            If Not Me._filterDropDownButtonImageFromResource Is Nothing Then
                Me._filterDropDownButtonImageFromResource.Dispose()
                Me._filterDropDownButtonImageFromResource = Nothing
            End If

            If Not Me.defaultActiveFilterDropDownButtonImage Is Nothing Then
                Me.defaultActiveFilterDropDownButtonImage.Dispose()
                Me.defaultActiveFilterDropDownButtonImage = Nothing
            End If

            Me.ClearFilterRowCache()

            ' Both fixed header image fields are cleared whether or not an image was present.
            If Not Me._fixedHeaderOnImageFromResource Is Nothing Then
                Me._fixedHeaderOnImageFromResource.Dispose()
            End If
            Me._fixedHeaderOnImageFromResource = Nothing

            If Not Me._fixedHeaderOffImageFromResource Is Nothing Then
                Me._fixedHeaderOffImageFromResource.Dispose()
            End If
            Me._fixedHeaderOffImageFromResource = Nothing


            If Not _dataErrorImageFromResource Is Nothing Then
                _dataErrorImageFromResource.Dispose()
                _dataErrorImageFromResource = Nothing
            End If

            ' Cached editors are disposed before the appearances collection, the rows and the
            ' bands.
            Me.DisposeCachedEditors()

            If Not Me._appearances Is Nothing Then
                Me._appearances.Dispose()
                Me._appearances = Nothing
            End If

            If Not Me._rows Is Nothing Then
                Me._rows.Dispose()
            End If

            ' rows is cleared whether or not it was allocated.
            Me._rows = Nothing

            If Not (Me._bands Is Nothing) Then
                RemoveHandler Me._bands.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                Me._bands.Dispose()
                Me._bands = Nothing
            End If

            MyBase.OnDispose()
        End Sub

        Friend Sub InitGrid(ByVal grid As UltraGridBase)
            ' The grid is stored before ClearViewStyle, which refreshes cached grid property
            ' values.
            Me._grid = grid

            ' 4/23/03 - Cached Property Support
            ' Added code to cache certain grid property values for performance reasons.
            '
            Me.ClearViewStyle(True)
        End Sub

        ' 11/18/02 UWG1860
        ' Added UpdateUIElementRect method.
        '
        Friend Sub UpdateUIElementRect()
            ' Without a grid, nothing is resized. The element first takes the grid's client area,
            ' and the scroll regions then check against that new size.
            If Not Me._grid Is Nothing Then
                Me.UIElement.Rect = Me._grid.ClientRectangle
                Me.RowScrollRegions.CheckIfSizeChanged()
                Me.ColScrollRegions.CheckIfSizeChanged()
            End If
        End Sub

        Friend Sub DirtyGridElement()
            ' Defaults: primary metrics dirtied, invalidation on, column metrics untouched.
            DirtyGridElement(True, True)
        End Sub

        Friend Sub DirtyGridElement(ByVal primaryMetricsDirty As Boolean)
            DirtyGridElement(primaryMetricsDirty, True)
        End Sub

        Friend Sub DirtyGridElement(ByVal primaryMetricsDirty As Boolean, ByVal fInvalidate As Boolean)
            DirtyGridElement(primaryMetricsDirty, fInvalidate, False)
        End Sub

        ' 8/28/01
        ' Added overload to allow dirtying of col metrics
        '
        Friend Sub DirtyGridElement(ByVal primaryMetricsDirty As Boolean, ByVal fInvalidate As Boolean, ByVal dirtyColMetrics As Boolean)
            ' Primary metrics dirty only the visible rows in every row scroll region.
            If primaryMetricsDirty Then
                Me.RowScrollRegions.DirtyAllVisibleRows()
            End If

            ' 10/16/03 UWG2708
            ' Added caching of cell elements to speed up everything. If the column
            ' metrics are dirty then need to worry about things like minimum width
            ' and whether the column is visible and all.
            '
            If dirtyColMetrics AndAlso Not Me._colScrollRegions Is Nothing Then

                ' 10/16/03 UWG2758
                ' Don't set primary metrics dirty. All it does is to dirty all the
                ' rows in all the visile row scrollregions.
                ' 
                Me._colScrollRegions.DirtyMetrics()

                ' 10/17/03 UWG2758 UWG2296
                '
                Me.synchronizedColListsDirty = True
            End If

            ' Before the grid's first draw the element tree is not dirtied, though the row and
            ' column flags above are still set.
            If Not (Me._grid Is Nothing) AndAlso Not (Me._grid.FirstDraw) Then
                Me.UIElement.DirtyChildElements(fInvalidate)
            End If
        End Sub

        ' 8/25/04
        ' Added DirtyColMetrics function that's needed to be called when scroll position
        ' of col scroll regions change. This forces the column metrics to be refreshed
        ' after the call (when DirtyChildElements/PositionChildElements gets called 
        ' while generating the elements).
        '
        Friend Sub DirtyColMetrics(ByVal setScrollToBeginning As Boolean)
            ' No-op when no column scroll regions exist.
            If Not Me._colScrollRegions Is Nothing Then
                Me._colScrollRegions.DirtyMetrics(setScrollToBeginning)
            End If
        End Sub

        ' 9/24/03 UWG2361
        ' Dirty the elements of the combo in the case an image is being displayed in the row area
        ' because the row element changes shape and the combo's dropdown button looses its margins.
        '
        Friend Sub DirtyComboArea()
            ' Applies only when the grid is an UltraCombo; otherwise nothing happens.
            Dim combo As UltraCombo = TryCast(Me._grid, UltraCombo)
            If Not combo Is Nothing Then
                Dim uie As UIElement = combo.UIElement
                If Not uie Is Nothing Then
                    uie.DirtyChildElements()
                End If
            End If
        End Sub

        Friend Sub DirtyDataAreaElement()
            ' Defaults: primary metrics left alone, invalidation on, no cell version bump.
            DirtyDataAreaElement(False, True)
        End Sub

        Friend Sub DirtyDataAreaElement(ByVal primaryMetricsDirty As Boolean, ByVal invalidate As Boolean)
            DirtyDataAreaElement(primaryMetricsDirty, invalidate, False)
        End Sub

        ' 5/3/04
        ' Added an overload of DirtyDataAreaElement that takes in bumpCellElemsVersion. This
        ' is native grid code so we only bump cell elemens versions when that parameter is true
        ' which DirtyGridElement uses.
        '
        Friend Sub DirtyDataAreaElement(ByVal primaryMetricsDirty As Boolean, ByVal invalidate As Boolean, _
            ByVal bumpCellElemsVersion As Boolean)

            If primaryMetricsDirty Then
                Me.RowScrollRegions.DirtyAllVisibleRows()
            End If

            If Not (Me._grid Is Nothing) AndAlso Not (Me._grid.FirstDraw) Then
                ' 8/3/01
                ' use dataareaelement if possible. If an element is not 
                ' scrolling in the specified direction, its metrics dont change
                '
                Dim uie As UltraGridUIElement = Me.UIElement

                ' ------------------------------------------------------------------
                Dim targetElement As UIElement = uie

                ' Only the data area's children are dirtied when that element exists; otherwise
                ' the whole grid element is dirtied.
                If Not uie Is Nothing AndAlso Not uie.DataAreaElement Is Nothing Then
                    targetElement = uie.DataAreaElement
                End If

                If Not targetElement Is Nothing Then
                    targetElement.DirtyChildElements(invalidate)
                End If
                ' ------------------------------------------------------------------

                ' 5/3/04
                ' Bump the cell elements version most likely because a row got shifted if 
                ' invalidate is true.
                '
                If bumpCellElemsVersion Then
                    ' The cell elements version is bumped only once the grid exists and has drawn.
                    Me.BumpCellChildElementsCacheVersion()
                End If
            End If
        End Sub

        Friend ReadOnly Property DataAreaElement() As DataAreaUIElement
            Get
                ' Returns Nothing while the grid element does not exist.
                Dim gridElement As UltraGridUIElement = Me.UIElement

                If gridElement Is Nothing Then
                    Return Nothing
                End If

                ' Use the DataAreaElement property
                '
                Return gridElement.DataAreaElement
            End Get
        End Property

        Friend Sub BumpMergedCellVersion()
            If Not Me._bands Is Nothing Then
                For Each band As UltraGridBand In Me._bands
                    band.BumpMergedCellVersion()
                Next band
            End If
        End Sub

        Friend Property BandsOverallExtent() As Integer
            Get
                ' 8/26/03 - UWG2607
                ' Initialize the metrics if they are not already initialized
                ' as we may be getting the BandsOverallExtent while initializing
                ' the metrics through some other means. If we don't we will
                ' be initializing metrics for the same band more than once
                ' indirectly which can result in extra rows getting allocated
                ' in the RowLayout.
                '
                If Not Me.ColScrollRegions.InitializingMetrics Then Me.ColScrollRegions.InitializeMetrics()

                Return Me._bandsOverallExtent
            End Get
            Set(ByVal Value As Integer)
                Me._bandsOverallExtent = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns BandsOverallExtent, widened so that each visible card view band fits its card
        ''' area. When csr.Extent is 0 or less, no card adjustment is made.
        ''' </summary>
        Friend Function GetOverallExtent(ByVal csr As ColScrollRegion) As Integer
            Dim extent As Integer = Me.BandsOverallExtent

            ' 11/3/04 UWG3765
            ' Only if the col scroll region extent is greater than 0 try and adjust for card view bands.
            '
            If csr.Extent > 0 Then
                Dim i As Integer

                For i = 0 To Me.Bands.Count - 1
                    Dim band As UltraGridBand = Me.Bands(i)

                    If band.CardView AndAlso Not band.HiddenResolved Then
                        Dim desiredColCount As Integer

                        ' Card view bands aim for MaxCardAreaCols columns, or 3 when that setting
                        ' is 0 or less.
                        If band.CardSettings.MaxCardAreaCols > 0 Then
                            desiredColCount = band.CardSettings.MaxCardAreaCols
                        Else
                            desiredColCount = 3
                        End If

                        ' first try to get desiredColCount columns in the view,
                        ' but don't allow it to push things to the right of the
                        ' screen...
                        Dim newExtent As Integer = band.CalculateRequiredCardAreaWidth(desiredColCount)

                        If band.CardSettings.AutoFit Then
                            ' AutoFit keeps the desired column count and clamps the width to the
                            ' region.
                            newExtent = Math.Min(newExtent, csr.Extent)
                        Else
                            ' Without AutoFit, columns are dropped one at a time until the width
                            ' fits the region. This stops at 1 even if one column still does not
                            ' fit. Example: a region of 600 with widths 900, 610 and 310 for 3, 2
                            ' and 1 columns ends at 310.
                            While newExtent > csr.Extent AndAlso desiredColCount > 1
                                desiredColCount -= 1
                                newExtent = band.CalculateRequiredCardAreaWidth(desiredColCount)
                            End While
                        End If

                        ' The band's pre-row-area origin is added, so 310 with an origin of 20
                        ' gives 330. The result is never smaller than BandsOverallExtent.
                        extent = Math.Max(extent, newExtent + band.GetOrigin(BandOrigin.PreRowArea))
                    End If
                Next i
            End If

            Return extent
        End Function

        ' 5/28/05 BR04277
        ' Added functionality to disable drop down event fired for auto complete drop down.
        '
        Private Function InProgress(ByVal eventId As [Enum]) As Boolean
            ' Returns False when there is no grid.
            Return Not Me._grid Is Nothing AndAlso Me._grid.IsEventInProgress(eventId)
        End Function

        ''' <summary>
        ''' Skipped while InitializeLayout is in progress; the dirty flag is left set, so a later
        ''' call rebuilds the lists. UltraGrid and the dropdown controls use different event ids.
        ''' </summary>
        Friend Sub ValidateSynchronizedColLists()
            ' 4/1/05 BR03250
            '
            If TypeOf Me._grid Is UltraGrid Then
                If Not Me.synchronizedColListsDirty OrElse Me.InProgress(Infragistics.Win.UltraWinGrid.GridEventIds.InitializeLayout) Then
                    Return
                End If
            Else
                If Not Me.synchronizedColListsDirty OrElse Me.InProgress(DropDownEventIds.InitializeLayout) Then
                    Return
                End If
            End If

            Dim viewStyleObj As ViewStyleBase = Me.ViewStyleImpl

            ' The flag is cleared before the rebuild, and also when _bands is Nothing.
            Me.synchronizedColListsDirty = False

            ' 9/19/01 UWG470
            ' The bands collection could be null when the grid is being
            ' re-loaded and an autosize happens causing match border styles
            ' on the summaries to be resynced. Return before accessing 
            ' bands when it's null.
            '
            If Not Me._bands Is Nothing Then

                Dim count As Integer = 0, i As Integer

                ' 11/24/04
                ' Optimization.
                '
                For i = 0 To Me._bands.Count - 1
                    Dim band As UltraGridBand = Me._bands(i)

                    If Not band.HiddenResolved Then

                        ' count tallies visible bands whose column sizing is not Free. The lists
                        ' are rebuilt from band 0 only when at least one such band exists.
                        If band.AllowColSizingResolved <> Infragistics.Win.UltraWinGrid.AllowColSizing.Free Then
                            count = count + 1
                        End If

                        ' 11/18/04 - Single band display with row selectors and group by
                        ' Make sure to remove the band's columns if it so happens that the band
                        ' is not null and the columns collection is not null.
                        '
                        ' 4/6/05 - Null pointer exception
                        ' Check for whether the band's columns collection is null.
                        ' 
                        If Not band.Columns Is Nothing Then
                            Dim j As Integer
                            ' Every visible band's columns come out of the synchronized lists,
                            ' Free bands included.
                            For j = 0 To band.Columns.Count - 1
                                band.Columns(j).RemoveFromSynchronizedColList()
                            Next j
                        End If

                        ' 11/18/04 - Single band display with row selectors and group by
                        ' This is necessary because we would like to synchronize columns of all the
                        ' bands with same absolute level.
                        '
                        If Not viewStyleObj.IsMultiBandDisplay Then
                            Exit For
                        End If
                    End If
                Next i

                ' 11/18/04 - Single band display with row selectors and group by
                ' Added below synchronizing code.
                '
                If count > 0 AndAlso Me._bands.Count > 0 AndAlso Not Me._bands(0) Is Nothing Then
                    Me._bands(0).BuildSynchronizedColLists(Nothing)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Resets every allocated layout appearance. Each reset raises an Appearance change, and
        ''' resetting index 0 also raises the base font change.
        ''' </summary>
        Public Sub ResetAppearanceHolders()
            If Not Me._appearanceHolders Is Nothing Then
                For i As LayoutAppearanceIndex = LayoutAppearanceIndex.Default To CType((Me._appearanceHolders.Length - 1), LayoutAppearanceIndex)
                    If Not Me._appearanceHolders(i) Is Nothing Then
                        Me.ResetAppearance(i)
                    End If
                Next i
            End If
        End Sub

        <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), BrowsableAttribute(False)> _
        Private ReadOnly Property AppearanceHolders() As AppearanceHolder()
            Get
                ' An upper bound of 3 gives a four-slot array, indices 0 through 3.
                Const SCROLLBAR_LOOK_APPEARANCE_HOLDER_INDEX As Integer = 3
                If Me._appearanceHolders Is Nothing Then
                    Me._appearanceHolders = New AppearanceHolder(SCROLLBAR_LOOK_APPEARANCE_HOLDER_INDEX) {}
                End If

                Return Me._appearanceHolders
            End Get
        End Property

        Friend Function GetHasAppearance(ByVal index As LayoutAppearanceIndex) As Boolean
            Return Me._appearanceHolders IsNot Nothing AndAlso Me._appearanceHolders(index) IsNot Nothing AndAlso Me._appearanceHolders(index).HasAppearance
        End Function

        Private Function ShouldSerializeAppearance(ByVal index As LayoutAppearanceIndex) As Boolean
            ' GetHasAppearance is tested first, so GetAppearance is reached only when an
            ' appearance exists.
            Return GetHasAppearance(index) AndAlso Me.GetAppearance(index).ShouldSerialize()
        End Function

        Private Sub ResetAppearance(ByVal index As LayoutAppearanceIndex)
            If Not (HasLayoutAppearance(index)) Then
                Return
            End If

            If Not Me._appearanceHolders(index) Is Nothing Then
                Me._appearanceHolders(index).Reset()
                ' Resetting index 0 also raises the base font change.
                If CInt(index) = 0 Then
                    OnBaseFontChanged()
                End If

                Me.NotifyPropChange(PropertyIds.Appearance)
            End If
        End Sub

        Private Function HasLayoutAppearance(ByVal index As LayoutAppearanceIndex) As Boolean
            If (Not (Me._appearanceHolders Is Nothing)) AndAlso _
                (Not (Me._appearanceHolders(index) Is Nothing)) AndAlso _
                (Me._appearanceHolders(index).HasAppearance) Then
                Return True
            End If

            Return False
        End Function

        ' 8/18/04
        ' Added GetAppearanceIfAllocated so the grid doesn't
        ' end up allocating these appearances when they're
        ' not needed
        '
        Friend Function GetAppearanceIfAllocated(ByVal index As LayoutAppearanceIndex) As AppearanceBase
            ' Never allocates. Returns Nothing for a missing array, an empty slot or a holder
            ' without an appearance.
            If Not Me._appearanceHolders Is Nothing Then
                Dim appHolder As AppearanceHolder = Me._appearanceHolders(index)

                If Not appHolder Is Nothing AndAlso appHolder.HasAppearance Then
                    Return appHolder.Appearance
                End If
            End If

            Return Nothing
        End Function

#End Region

    End Class

End Namespace
