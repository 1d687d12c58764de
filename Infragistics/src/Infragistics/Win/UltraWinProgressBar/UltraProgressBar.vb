' Implements a Windows Forms progress bar control whose range, label, visibility, style, segment
' width and percent settings live in a lazily created ProgressBarEditor, while the current value,
' orientation, border style, percent format and format provider are kept in fields of the control
' itself. Most property setters follow the same sequence: validate, store, invalidate the lazily
' created ProgressBarControlUIElement, raise NotifyPropChange, and then mirror editor-held values
' into a second editor copy, which is the instance handed out through IProvidesEmbeddableEditor.
' The shared FormatText, ResolveAppearance and ResolveFillAppearance methods work on any
' IProgressBarInfo, and the control implements that interface explicitly so it can pass itself to
' them. Changes inside appearances, the appearances collection and the percent settings all arrive
' at one cached handler, which repaints and reports the change under the matching property id.
#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.EmbeddableEditors
Imports Infragistics.Win.EmbeddableEditors.Events
Imports System.Drawing.Design
Imports System.Text
Imports System.Windows.Forms
#End Region ' Imports

Namespace Infragistics.Win.UltraWinProgressBar
    ''' <summary>
    ''' The designer, default property, toolbox bitmap and default event are attached here;
    ''' ValueChanged is the event a designer wires up first, and Value is the property it selects
    ''' first.
    ''' </summary>
    <DesignerAttribute(GetType(UltraProgressBarDesigner), GetType(System.ComponentModel.Design.IDesigner)), _
     DefaultPropertyAttribute("Value"), _
     ToolboxBitmapAttribute(GetType(UltraProgressBar)), _
     DefaultEventAttribute("ValueChanged") _
    > _
    Public Class UltraProgressBar
        Inherits UltraControlBase
        Implements Infragistics.Shared.IUltraLicensedComponent, _
                   IProvidesEmbeddableEditor, _
                   IProgressBarInfoEx, _
                   IProgressBarInfo

#Region "Constructor"

        ''' <summary>
        ''' Reading and writing Text at the end of the constructor goes through ProgressEditor, so
        ''' the editor, its owner and the Appearances collection already exist once construction
        ''' finishes.
        ''' </summary>
        Public Sub New()
            Try
                ' TryCast yields Nothing when the validator returns something that is not an
                ' UltraLicense, and a missing license file is swallowed, so licenseValidator may
                ' stay Nothing; both Dispose and the License property tolerate that.
                licenseValidator = TryCast(LicenseManager.Validate(GetType(UltraProgressBar), Me), UltraLicense)
            Catch generatedExceptionName As System.IO.FileNotFoundException
            End Try

            ' ResizeRedraw makes every resize repaint the whole bar, and AllPaintingInWmPaint
            ' keeps background erasing inside the paint pass; the control is also made
            ' non-selectable and is not treated as a container.
            MyBase.SetStyle(ControlStyles.ResizeRedraw, True)
            MyBase.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            MyBase.SetStyle(ControlStyles.ContainerControl, False)
            MyBase.SetStyle(ControlStyles.DoubleBuffer, False)
            MyBase.SetStyle(ControlStyles.Selectable, False)

            ' This matches the DefaultValue(False) placed on the shadowed TabStop property, so the
            ' designer does not serialize the value assigned here.
            Me.TabStop = False
            ' The default label is the formatted-percent token, which FormatText replaces with the
            ' completed fraction formatted with PercentFormat. If the editor's label already
            ' equals this token, the Text setter does nothing and the copy editor is not created
            ' here.
            Me.Text = LABEL_FORMATTED
        End Sub

#End Region ' Constructor

#Region "Constants"

        Private Const borderStyleDefault As Infragistics.Win.UIElementBorderStyle = UIElementBorderStyle.Inset

        ''' <summary>
        ''' These defaults feed the DefaultValue attributes below, so changing one without matching
        ''' the actual initial value would make the designer serialize or skip the wrong values.
        ''' </summary>
        Friend Const TextVisibleDefault As Boolean = True
        Const orientationDefault As Windows.Forms.Orientation = Windows.Forms.Orientation.Horizontal
        Friend Const MinimumDefault As Integer = 0
        ''' <summary>
        ''' MaximumDefault also acts as the multiplier that turns a 0 to 1 fraction into a 0 to 100
        ''' percent in FormatText and in both appearance resolvers. Changing it alters those
        ''' percentages as well as the default range.
        ''' </summary>
        Friend Const MaximumDefault As Integer = 100

        Const progressValueDefault As Integer = 0
        ''' <summary>
        ''' stepDefault initializes _step and matches the literal DefaultValue(10) on the Step
        ''' property.
        ''' </summary>
        Const stepDefault As Integer = 10
        Friend Const StyleDefault As Infragistics.Win.UltraWinProgressBar.ProgressBarStyle = ProgressBarStyle.Continuous

        ''' <summary>
        ''' P0 formats the fraction as a percentage with no decimal places. It is the fallback
        ''' whenever PercentFormat is empty or throws a FormatException.
        ''' </summary>
        Public Const DEFAULT_PERCENT_FORMAT As String = "P0"
        ''' <summary>
        ''' Each of these bracketed tokens is replaced everywhere it occurs in the label by
        ''' FormatText. None of them is a substring of another, so the order in which they are
        ''' replaced cannot corrupt a longer token.
        ''' </summary>
        Public Const LABEL_PERCENT_COMPLETED As String = "[Percent]"
        Public Const LABEL_PERCENT_REMAINING As String = "[RemainingPercent]"
        Public Const LABEL_FORMATTED As String = "[Formatted]"
        Public Const LABEL_FORMATTED_REMAINING As String = "[RemainingFormatted]"
        Public Const LABEL_AMOUNT_REMAINING As String = "[Remaining]"
        Public Const LABEL_AMOUNT_COMPLETED As String = "[Completed]"
        Public Const LABEL_MINIMUM As String = "[Minimum]"
        Public Const LABEL_MAXIMUM As String = "[Maximum]"
        Public Const LABEL_VALUE As String = "[Value]"
        Public Const LABEL_RANGE As String = "[Range]"

#End Region ' Constants

#Region "Member Variables"

        ''' <summary>
        ''' This stays Nothing if license validation failed to find its file, and it is disposed and
        ''' cleared in Dispose.
        ''' </summary>
        Private licenseValidator As UltraLicense = Nothing

        ''' <summary>
        ''' The root UI element is created on first access through ControlUIElement and disposed,
        ''' together with its child elements, in Dispose.
        ''' </summary>
        Dim progressControlElement As ProgressBarControlUIElement = Nothing
        ''' <summary>
        ''' Default is never handed to the element tree directly; BorderStyleResolved converts it
        ''' into a concrete style depending on theming.
        ''' </summary>
        Dim _borderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
        Dim _orientation As Windows.Forms.Orientation = Windows.Forms.Orientation.Horizontal
        ''' <summary>
        ''' This raw field may hold a value outside Minimum..Maximum, because Value accepts any
        ''' number before the control is created. The Value getter clamps the field on read.
        ''' </summary>
        Dim progressValue As Integer = 0
        ''' <summary>
        ''' Both appearance holders are created lazily by their property getters and are subscribed
        ''' to the shared sub-object handler at creation.
        ''' </summary>
        Dim appearanceHolder As AppearanceHolder = Nothing
        Dim fillAppearanceHolder As AppearanceHolder = Nothing
        ''' <summary>
        ''' The collection is created lazily by the Appearances property and is also assigned to the
        ''' percent settings of the editor, so main, fill and per-percent appearances can all refer
        ''' to the same named appearances.
        ''' </summary>
        Dim _appearances As AppearancesCollection = Nothing
        ''' <summary>
        ''' The delegate is cached so that every AddHandler and RemoveHandler in this class uses the
        ''' same handler instance.
        ''' </summary>
        Dim _subObjectPropChangeHandler As SubObjectPropChangeEventHandler = Nothing
        ''' <summary>
        ''' Step is stored without validation; PerformStep clamps the result, so any integer,
        ''' including a negative one, is usable.
        ''' </summary>
        Dim _step As Integer = stepDefault
        Dim _percentFormat As String = DEFAULT_PERCENT_FORMAT
        ''' <summary>
        ''' When this is Nothing, the numeric ToString calls in FormatText fall back to the current
        ''' culture.
        ''' </summary>
        Dim _formatInfo As System.IFormatProvider = Nothing

        ''' <summary>
        ''' _progressEditor holds the live settings. _progressEditorCopy is what
        ''' IProvidesEmbeddableEditor.Editor returns, and the setters copy each changed editor
        ''' property into it. _progressBarOwner is the one owner that both editors and the
        ''' accessibility child are built with.
        ''' </summary>
        Private _progressEditorCopy As ProgressBarEditor = Nothing
        Private _progressEditor As ProgressBarEditor = Nothing
        Private _progressBarOwner As ProgressBarEmbeddableOwner = Nothing

#End Region ' Member Variables

#Region "Inherited properties to hide from intellisense and designer"

        ''' <summary>
        ''' These inherited members only forward to the base control. They are hidden from the
        ''' property grid and IntelliSense because the bar's look is driven through Appearance and
        ''' FillAppearance.
        ''' </summary>
        <Browsable(False), _
         EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property BackColor() As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(ByVal value As Color)
                MyBase.BackColor = value
            End Set
        End Property

        <Browsable(False), _
         EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property BackgroundImage() As Image
            Get
                Return MyBase.BackgroundImage
            End Get
            Set(ByVal value As Image)
                MyBase.BackgroundImage = value
            End Set
        End Property

        <Browsable(False), _
         EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property Font() As Font
            Get
                Return MyBase.Font
            End Get
            Set(ByVal value As Font)
                MyBase.Font = value
            End Set
        End Property

        <Browsable(False), _
         EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property ForeColor() As Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(ByVal value As Color)
                MyBase.ForeColor = value
            End Set
        End Property

        <Browsable(False), _
         EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property Cursor() As Cursor
            Get
                Return MyBase.Cursor
            End Get
            Set(ByVal value As Cursor)
                MyBase.Cursor = value
            End Set
        End Property

        ''' <summary>
        ''' The property is shadowed only so it can carry DefaultValue(False), which matches the
        ''' constructor setting TabStop to False.
        ''' </summary>
        <DefaultValue(False)> _
        Public Shadows Property TabStop() As Boolean
            Get
                Return MyBase.TabStop
            End Get
            Set(ByVal value As Boolean)
                MyBase.TabStop = value
            End Set
        End Property

        ''' <summary>
        ''' Input method editors are disabled by default because the control accepts no text input.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultImeMode() As System.Windows.Forms.ImeMode
            Get
                Return Windows.Forms.ImeMode.Disable
            End Get
        End Property

#End Region ' Inherited properties to hide from intellisense and designer

#Region "Base Class Overrides"

        ''' <summary>
        ''' Only managed cleanup happens inside the disposing branch, and MyBase.Dispose is always
        ''' called last so the base control can release its own resources after the element tree and
        ''' the holders are gone.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then

                ' Dispose of the progress bar ctrl element (all its child elements)
                If progressControlElement IsNot Nothing Then
                    progressControlElement.Dispose()
                    progressControlElement = Nothing
                End If

                If Me.appearanceHolder IsNot Nothing Then
                    ' The handler is detached before Reset, so any change notification raised by
                    ' the reset is not routed back into a control that is being disposed.
                    RemoveHandler appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    appearanceHolder.Reset()
                    Me.appearanceHolder = Nothing
                End If

                If Me.fillAppearanceHolder IsNot Nothing Then
                    RemoveHandler fillAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    fillAppearanceHolder.Reset()
                    Me.fillAppearanceHolder = Nothing
                End If

                If licenseValidator IsNot Nothing Then
                    licenseValidator.Dispose()
                    licenseValidator = Nothing
                End If
            End If

            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Any Invalidate or DirtyChildElements call made through this property creates the element
        ''' tree on first use, so setters may call it before the control is shown.
        ''' </summary>
        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                If progressControlElement Is Nothing Then
                    progressControlElement = New ProgressBarControlUIElement(Me)
                End If
                Return progressControlElement
            End Get
        End Property

        ''' <summary>
        ''' BorderStyleResolved depends on SupportThemes, so a SupportThemes change dirties the
        ''' child elements to rebuild them with the newly resolved border before the base class
        ''' handles the notification.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            If TypeOf e.ChangeInfo.PropId Is UltraControlPropIds AndAlso _
                UltraControlPropIds.SupportThemes = CType(e.ChangeInfo.PropId, UltraControlPropIds) Then
                ControlUIElement.DirtyChildElements()
            End If
            MyBase.OnPropertyChanged(e)
        End Sub

#End Region ' Base Class Overrides

#Region "IProgressBarInfo"

#Region "IProgressBarInfo"

        ''' <summary>
        ''' These explicit implementations expose the public properties under the IProgressBarInfo
        ''' names so the shared FormatText and resolver methods can read this control like any other
        ''' implementer. Label maps to Text, and ShowLabel maps to TextVisible.
        ''' </summary>
        Private ReadOnly Property IProgressBarInfo_Appearance() As AppearanceBase Implements IProgressBarInfo.Appearance
            Get
                Return Me.Appearance
            End Get
        End Property

        Private ReadOnly Property IProgressBarInfo_FillAppearance() As AppearanceBase Implements IProgressBarInfo.FillAppearance
            Get
                Return Me.FillAppearance
            End Get
        End Property

        Private ReadOnly Property IProgressBarInfo_Minimum() As Integer Implements IProgressBarInfo.Minimum
            Get
                Return Me.Minimum
            End Get
        End Property

        Private ReadOnly Property IProgressBarInfo_Maximum() As Integer Implements IProgressBarInfo.Maximum
            Get
                Return Me.Maximum
            End Get
        End Property

        Private ReadOnly Property IProgressBarInfo_Value() As Integer Implements IProgressBarInfo.Value
            Get
                Return Me.Value
            End Get
        End Property

        Private ReadOnly Property IProgressBarInfo_Label() As String Implements IProgressBarInfo.Label
            Get
                Return Me.Text
            End Get
        End Property


        Private ReadOnly Property IProgressBarInfo_ShowLabel() As Boolean Implements IProgressBarInfo.ShowLabel
            Get
                Return Me.TextVisible
            End Get
        End Property

        Private ReadOnly Property IProgressBarInfo_Orientation() As System.Windows.Forms.Orientation Implements IProgressBarInfo.Orientation
            Get
                Return Me.Orientation
            End Get
        End Property

        ''' <summary>
        ''' The resolved border style is returned rather than the raw one, so consumers of the
        ''' interface never see UIElementBorderStyle.Default.
        ''' </summary>
        Private ReadOnly Property IProgressBarInfo_BorderStyle() As Infragistics.Win.UIElementBorderStyle Implements IProgressBarInfo.BorderStyle
            Get
                Return Me.BorderStyleResolved
            End Get
        End Property

        ''' <summary>
        ''' The raw field is returned, which may be an empty string; FormatText substitutes P0 in
        ''' that case.
        ''' </summary>
        Private ReadOnly Property IProgressBarInfo_PercentFormat() As String Implements IProgressBarInfo.PercentFormat
            Get
                Return Me._percentFormat
            End Get
        End Property

        Private ReadOnly Property IProgressBarInfo_Style() As ProgressBarStyle Implements IProgressBarInfo.Style
            Get
                Return Me.Style
            End Get
        End Property

#End Region ' IProgressBarInfo


        ''' <summary>
        ''' This calls the three-argument Shared overload directly, so overriding the instance
        ''' ResolveAppearance overload does not change what the interface returns.
        ''' </summary>
        Private Sub IProgressBarInfo_ResolveAppearance( _
            ByRef appearance As AppearanceData, _
            ByRef requestedProps As AppearancePropFlags _
            ) Implements IProgressBarInfo.ResolveAppearance
            UltraProgressBar.ResolveAppearance(Me, appearance, requestedProps)
        End Sub

        ''' <summary>
        ''' The Shared fill resolver calls back into IProgressBarInfo.ResolveAppearance for font and
        ''' alignment properties, which lands in the method above. The fill text therefore uses the
        ''' same font and alignment as the main appearance.
        ''' </summary>
        Private Sub IProgressBarInfo_ResolveFillAppearance( _
            ByRef appearance As AppearanceData, _
            ByRef requestedProps As AppearancePropFlags _
            ) Implements IProgressBarInfo.ResolveFillAppearance
            UltraProgressBar.ResolveFillAppearance(Me, appearance, requestedProps)
        End Sub

#Region "IProgressBarInfoEx"

        ''' <summary>
        ''' A Nothing provider means the current culture is used for number formatting.
        ''' </summary>
        Private ReadOnly Property IProgressBarInfo_FormatInfo() As System.IFormatProvider Implements IProgressBarInfo.FormatInfo
            Get
                Return Me._formatInfo
            End Get
        End Property

        Private ReadOnly Property IProgressBarInfo_SegmentWidth() As Integer Implements IProgressBarInfo.SegmentWidth
            Get
                Return Me.SegmentWidth
            End Get
        End Property


        ''' <summary>
        ''' Exposing percent settings through IProgressBarInfoEx is what lets the Shared resolvers
        ''' pick an appearance for the current percent.
        ''' </summary>
        Private ReadOnly Property IProgressBarInfoEx_PercentSettings() As PercentSettingsCollection Implements IProgressBarInfoEx.PercentSettings
            Get
                Return Me.PercentSettings
            End Get
        End Property

#End Region ' IProgressBarInfoEx

        ''' <summary>
        ''' This lets other types in the assembly read the protected DesignMode flag.
        ''' </summary>
        Friend ReadOnly Property IsDesignMode() As Boolean
            Get
                Return Me.DesignMode
            End Get
        End Property

#End Region ' IProgressBarInfo

#Region "Properties"

        ''' <summary>
        ''' The property always returns Nothing. It exists only so the designer shows an about entry
        ''' that opens AboutDialogEditor, and it is never serialized.
        ''' </summary>
        <Editor(GetType(AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor)), _
            LocalizedCategory("LC_Design"), _
            EditorBrowsable(EditorBrowsableState.Never), _
            ParenthesizePropertyName(True), _
            LocalizedDescription("LD_UltraProgressBar_P_About"), _
            DesignOnly(True), _
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property About() As Object
            Get
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property IUltraLicensedComponent_License() As UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
            Get
                Return licenseValidator
            End Get
        End Property

        ''' <summary>
        ''' The enum check runs only when the value differs, and the child elements are dirtied
        ''' rather than just invalidated so they are rebuilt with the new border.
        ''' </summary>
        <DefaultValue(UIElementBorderStyle.Default), _
         LocalizedDescription("LD_UltraProgressBar_P_BorderStyle"), _
         LocalizedCategory("LC_Appearance") _
        > _
        Public Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me._borderStyle
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If Me._borderStyle <> value Then
                    If Not System.Enum.IsDefined(GetType(UIElementBorderStyle), value) Then
                        Throw New InvalidEnumArgumentException("value", CInt(value), GetType(UIElementBorderStyle))
                    End If
                    Me._borderStyle = value
                    Me.ControlUIElement.DirtyChildElements()

                    Me.NotifyPropChange(ProgressBarPropertyIds.BorderStyle)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Default resolves to None when SupportThemes is on, themes are supported and application
        ''' controls are themed; otherwise it resolves to Inset. For example, an unthemed
        ''' application gets Inset, and an explicit Raised is always returned unchanged.
        ''' </summary>
        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden) _
         > _
        Public ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
            Get
                If Me._borderStyle = UIElementBorderStyle.Default Then
                    If Me.SupportThemes AndAlso XPThemes.ThemesSupported AndAlso XPThemes.AppControlsThemeThemed Then
                        Return UIElementBorderStyle.None
                    End If
                    Return UIElementBorderStyle.Inset
                Else
                    Return Me._borderStyle
                End If

            End Get
        End Property

        ''' <summary>
        ''' The value lives in the primary editor. The setter changes that editor, repaints and
        ''' notifies before mirroring the value into the copy editor, and the same pattern is
        ''' repeated for Minimum, Maximum, Text, Style and SegmentWidth.
        ''' </summary>
        <LocalizedDescription("LD_UltraProgressBar_P_TextVisible"), _
         LocalizedCategory("LC_Appearance"), _
         DefaultValue(True) _
        > _
        Public Property TextVisible() As Boolean
            Get
                Return Me.ProgressEditor.LabelVisible
            End Get
            Set(ByVal value As Boolean)
                If Me.TextVisible <> value Then
                    Me.ProgressEditor.LabelVisible = value
                    ControlUIElement.Invalidate()

                    Me.NotifyPropChange(ProgressBarPropertyIds.TextVisible)

                    'update copy after notifying property change so that 
                    'IgnoreChanges is set properly.
                    Me.ProgressEditorCopy.LabelVisible = Me.ProgressEditor.LabelVisible

                End If
            End Set
        End Property

        ''' <summary>
        ''' Orientation is kept in a field of the control rather than in the editor, so unlike the
        ''' editor-held properties it is not mirrored into the copy editor.
        ''' </summary>
        <LocalizedDescription("LD_UltraProgressBar_P_Orientation"), _
         LocalizedCategory("LC_Appearance"), _
         DefaultValue(orientationDefault) _
        > _
        Public Property Orientation() As Windows.Forms.Orientation
            Get
                Return Me._orientation
            End Get
            Set(ByVal value As Windows.Forms.Orientation)
                If value <> Me._orientation Then
                    If Not System.Enum.IsDefined(GetType(Windows.Forms.Orientation), value) Then
                        Throw New InvalidEnumArgumentException("value", CInt(value), GetType(Windows.Forms.Orientation))
                    End If
                    Me._orientation = value

                    Me.ControlUIElement.Invalidate()
                    Me.NotifyPropChange(ProgressBarPropertyIds.Orientation)
                End If
            End Set
        End Property

        ''' <summary>
        ''' A new minimum above Maximum throws, while one equal to Maximum is allowed and produces a
        ''' zero range that FormatText reports as 0 percent.
        ''' </summary>
        <LocalizedDescription("LD_UltraProgressBar_P_Minimum"), _
         LocalizedCategory("LC_Behavior"), _
         DefaultValue(MinimumDefault), _
         RefreshProperties(RefreshProperties.All) _
        > _
        Public Property Minimum() As Integer
            Get
                Return Me.ProgressEditor.Minimum
            End Get
            Set(ByVal value As Integer)
                If Me.Minimum <> value Then
                    If value > Me.Maximum Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_102"), SR.GetString("LE_ArgumentOutOfRangeException_103"))
                    End If

                    ' The stored value is raised directly, without ValueChanged or accessibility
                    ' notifications. For example, with Value at 5 and Minimum set to 20, the field
                    ' becomes 20 silently.
                    If Me.progressValue < value Then
                        Me.progressValue = value
                    End If

                    Me.ProgressEditor.Minimum = value
                    ControlUIElement.Invalidate()

                    Me.NotifyPropChange(ProgressBarPropertyIds.Minimum)

                    'update copy after notifying property change so that 
                    'IgnoreChanges is set properly.
                    Me.ProgressEditorCopy.Minimum = Me.ProgressEditor.Minimum
                End If
            End Set
        End Property

        ''' <summary>
        ''' This mirrors Minimum: a maximum below Minimum throws, and the stored value is lowered
        ''' silently when it exceeds the new maximum.
        ''' </summary>
        <DefaultValue(MaximumDefault), _
         LocalizedDescription("LD_UltraProgressBar_P_Maximum"), _
         LocalizedCategory("LC_Behavior"), _
         RefreshProperties(RefreshProperties.All) _
        > _
        Public Property Maximum() As Integer
            Get
                Return Me.ProgressEditor.Maximum
            End Get
            Set(ByVal value As Integer)
                If Me.Maximum <> value Then
                    If value < Me.Minimum Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_173"), SR.GetString("LE_ArgumentOutOfRangeException_173"))
                    End If

                    ' For example, with Value at 90 and Maximum set to 50, the field becomes 50
                    ' with no ValueChanged event.
                    If Me.progressValue > value Then
                        Me.progressValue = value
                    End If

                    Me.ProgressEditor.Maximum = value
                    ControlUIElement.Invalidate()

                    Me.NotifyPropChange(ProgressBarPropertyIds.Maximum)

                    'update copy after notifying property change so that 
                    'IgnoreChanges is set properly.
                    Me.ProgressEditorCopy.Maximum = Me.ProgressEditor.Maximum
                End If
            End Set
        End Property

        ''' <summary>
        ''' The value is not stored in either editor; consumers read it through
        ''' IProgressBarInfo.Value, which calls this getter.
        ''' </summary>
        <DefaultValue(progressValueDefault), _
         LocalizedCategory("LC_Behavior"), _
         Bindable(True), _
         LocalizedDescription("LD_UltraProgressBar_P_Value"), _
         Editor(GetType(ProgressBarValueTypeEditor), GetType(UITypeEditor)) _
        > _
        Public Property Value() As Integer
            Get
                ' The getter clamps and writes the clamped value back to the field. For example, a
                ' value of 150 stored before creation with Maximum 100 is read back as 100 and
                ' stays 100 afterwards.
                If Me.progressValue > Maximum Then
                    progressValue = Maximum
                ElseIf progressValue < Minimum Then
                    progressValue = Minimum
                End If
                Return Me.progressValue
            End Get
            Set(ByVal value As Integer)
                ' The comparison is against the raw field, so setting a value equal to an
                ' unclamped field value is also a no-op.
                If Me.progressValue = value Then
                    Return
                End If

                ' The range check runs only after the control is created, so initialization code
                ' may assign Value before Minimum and Maximum without throwing. Out-of-range
                ' values stored that way are clamped on the next read.
                If Me.Created Then
                    If value > Me.Maximum OrElse value < Minimum Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_106"), SR.GetString("LE_ArgumentOutOfRangeException_107"))
                    End If
                End If

                Me.progressValue = value
                ControlUIElement.Invalidate()

                ' Notifications go out in a fixed order: repaint, property change, accessibility
                ' event (only once a window handle exists), and finally ValueChanged, so handlers
                ' of ValueChanged already see the repaint requested.
                Me.NotifyPropChange(ProgressBarPropertyIds.Value)

                If Me.IsHandleCreated Then
                    Me.AccessibilityNotifyClients(AccessibleEvents.ValueChange, -1)
                End If

                Me.OnValueChanged(EventArgs.Empty)
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
         LocalizedDescription("LD_UltraProgressBar_P_Appearance"), _
         LocalizedCategory("LC_Appearance") _
        > _
        Public Property Appearance() As AppearanceBase
            Get
                ' make a new appearance holder if necessary
                '
                If Me.appearanceHolder Is Nothing Then
                    ' The holder is created even by a plain read, so reading Appearance makes
                    ' HasAppearance depend only on whether the holder then holds an appearance.
                    Me.appearanceHolder = New AppearanceHolder

                    AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' The collection is reassigned on every read so the holder always resolves against
                ' the current Appearances collection, even if that collection was created after
                ' the holder.
                Me.appearanceHolder.Collection = Me._appearances

                ' return the appearance object
                '
                Return Me.appearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' The assignment is skipped only when the holder already holds this same
                ' appearance instance; any other value, including Nothing, is applied, repainted
                ' and reported.
                If appearanceHolder Is Nothing OrElse Not appearanceHolder.HasAppearance OrElse value IsNot appearanceHolder.Appearance Then
                    If appearanceHolder Is Nothing Then
                        appearanceHolder = New AppearanceHolder
                        AddHandler appearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                    End If

                    appearanceHolder.Collection = _appearances
                    appearanceHolder.Appearance = value
                    ControlUIElement.Invalidate()

                    NotifyPropChange(ProgressBarPropertyIds.Appearance)
                End If
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
         Browsable(False)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                ' This checks the holder without creating it, unlike the Appearance getter.
                Return Me.appearanceHolder IsNot Nothing AndAlso Me.appearanceHolder.HasAppearance
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializeAppearance() As Boolean
            ' Serialization is skipped when no appearance is held, even if the holder exists.
            Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppearance()
            ' Reset, repaint and notification all happen only when an appearance is actually held.
            If Me.HasAppearance Then
                Me.appearanceHolder.Reset()
                ControlUIElement.Invalidate()

                Me.NotifyPropChange(ProgressBarPropertyIds.Appearance)
            End If
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
         LocalizedDescription("LD_UltraProgressBar_P_FillAppearance"), _
         LocalizedCategory("LC_Appearance") _
        > _
        Public Property FillAppearance() As AppearanceBase
            Get
                ' make a new appearance holder if necessary
                '
                If Me.fillAppearanceHolder Is Nothing Then
                    ' The fill holder follows the same lazy creation, collection reassignment and
                    ' identity check as the main appearance holder.
                    Me.fillAppearanceHolder = New AppearanceHolder

                    AddHandler Me.fillAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me.fillAppearanceHolder.Collection = Me._appearances

                ' return the appearance object
                '
                Return Me.fillAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                If fillAppearanceHolder Is Nothing OrElse Not fillAppearanceHolder.HasAppearance OrElse value IsNot fillAppearanceHolder.Appearance Then
                    If fillAppearanceHolder Is Nothing Then
                        fillAppearanceHolder = New AppearanceHolder
                        AddHandler fillAppearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                    End If

                    fillAppearanceHolder.Collection = _appearances
                    fillAppearanceHolder.Appearance = value
                    ControlUIElement.Invalidate()

                    NotifyPropChange(ProgressBarPropertyIds.FillAppearance)
                End If
            End Set
        End Property

        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasFillAppearance() As Boolean
            Get
                ' This checks the holder without creating it.
                Return Me.fillAppearanceHolder IsNot Nothing AndAlso Me.fillAppearanceHolder.HasAppearance
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function ShouldSerializeFillAppearance() As Boolean
            Return HasFillAppearance AndAlso Me.fillAppearanceHolder.ShouldSerialize()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetFillAppearance()
            If HasFillAppearance Then
                Me.fillAppearanceHolder.Reset()
                ControlUIElement.Invalidate()

                Me.NotifyPropChange(ProgressBarPropertyIds.FillAppearance)
            End If
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
         LocalizedDescription("LD_UltraProgressBar_P_Appearances"), _
         LocalizedCategory("LC_Appearance")> _
        Public ReadOnly Property Appearances() As AppearancesCollection
            Get
                If _appearances Is Nothing Then
                    ' The collection is created with a Nothing owner argument and subscribed to
                    ' the shared handler, so edits inside it repaint the bar and are reported as
                    ' Appearances changes.
                    _appearances = New AppearancesCollection(Nothing)
                    AddHandler _appearances.SubObjectPropChanged, SubObjectPropChangeHandler
                End If
                Return _appearances
            End Get
        End Property

        <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeAppearances() As Boolean
            ' An existing but empty collection is not serialized.
            Return _appearances IsNot Nothing AndAlso _appearances.Count > 0
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overridable Sub ResetAppearances()
            If _appearances IsNot Nothing Then
                ' Clearing does not drop the collection instance, so holders and percent settings
                ' that refer to it keep pointing at the same object.
                _appearances.Clear()
                ControlUIElement.Invalidate()

                NotifyPropChange(ProgressBarPropertyIds.Appearances)
            End If
        End Sub

        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
         LocalizedDescription("LD_UltraProgressBar_P_UIElement")> _
        Public ReadOnly Property UIElement() As ProgressBarControlUIElement
            Get
                ' This cast always succeeds because ControlUIElement only ever creates a
                ' ProgressBarControlUIElement.
                Return CType(ControlUIElement, ProgressBarControlUIElement)
            End Get
        End Property

        Private ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
            Get
                If _subObjectPropChangeHandler Is Nothing Then
                    ' The delegate is created once on first use and reused for every subscription
                    ' and removal.
                    _subObjectPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf OnSubObjectPropChange)
                End If
                Return _subObjectPropChangeHandler
            End Get
        End Property

        <LocalizedDescription("LD_UltraProgressBar_P_PercentFormat"), _
         LocalizedCategory("LC_Appearance"), _
         DefaultValue(DEFAULT_PERCENT_FORMAT) _
        > _
        Public Property PercentFormat() As String
            Get
                Return Me._percentFormat
            End Get
            Set(ByVal value As String)
                ' Nothing is stored as an empty string, which FormatText treats as the default P0
                ' format.
                If value Is Nothing Then
                    value = String.Empty
                End If

                If Me._percentFormat <> value Then
                    Me._percentFormat = value

                    ' The control repaints only when the label is visible, since the format only
                    ' affects label text. The format itself reaches renderers through
                    ' IProgressBarInfo.PercentFormat rather than through the editor.
                    If Me.TextVisible Then
                        Me.Invalidate()
                    End If

                    Me.NotifyPropChange(ProgressBarPropertyIds.PercentFormat)
                End If
            End Set
        End Property

        <LocalizedCategory("LC_Appearance"), _
         LocalizedDescription("LD_UltraProgressBar_P_Text") _
        > _
        Public Overrides Property Text() As String
            Get
                ' The label is kept in the primary editor instead of in the base Control.Text.
                Return Me.ProgressEditor.Label
            End Get
            Set(ByVal value As String)
                If Me.Text <> value Then
                    Me.ProgressEditor.Label = value
                    ControlUIElement.Invalidate()

                    Me.NotifyPropChange(ProgressBarPropertyIds.Text)

                    'update copy after notifying property change so that 
                    'IgnoreChanges is set properly.
                    Me.ProgressEditorCopy.Label = Me.ProgressEditor.Label
                End If
            End Set
        End Property

        ''' <summary>
        ''' Setting Step raises no property notification and causes no repaint, because it only
        ''' affects later PerformStep calls.
        ''' </summary>
        <DefaultValue(10), _
         LocalizedCategory("LC_Behavior"), _
         LocalizedDescription("LD_UltraProgressBar_P_Step") _
        > _
        Public Property [Step]() As Integer
            Get
                Return Me._step
            End Get
            Set(ByVal value As Integer)
                Me._step = value
            End Set
        End Property

        <LocalizedDescription("LD_UltraProgressBar_P_Style"), _
         LocalizedCategory("LC_Appearance"), _
         DefaultValue(StyleDefault) _
        > _
        Public Property Style() As ProgressBarStyle
            Get
                Return Me.ProgressEditor.Style
            End Get
            Set(ByVal value As ProgressBarStyle)
                If value <> Me.Style Then
                    If Not System.Enum.IsDefined(GetType(ProgressBarStyle), value) Then
                        Throw New InvalidEnumArgumentException("value", CInt(value), GetType(ProgressBarStyle))
                    End If

                    ' The style change repaints through Me.Invalidate rather than through the
                    ' element tree, then follows the usual notify-then-mirror sequence.
                    Me.ProgressEditor.Style = value
                    Me.Invalidate()

                    Me.NotifyPropChange(ProgressBarPropertyIds.Style)

                    'update copy after notifying property change so that 
                    'IgnoreChanges is set properly.
                    Me.ProgressEditorCopy.Style = Me.ProgressEditor.Style
                End If
            End Set
        End Property

        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)> _
        Public Property FormatInfo() As System.IFormatProvider
            Get
                Return Me._formatInfo
            End Get
            Set(ByVal value As System.IFormatProvider)
                ' The comparison is by reference, so assigning an equivalent but distinct provider
                ' still repaints and notifies.
                If Me._formatInfo Is value Then
                    Return
                End If

                Me._formatInfo = value

                Me.ControlUIElement.Invalidate()
                Me.NotifyPropChange(ProgressBarPropertyIds.FormatInfo)
            End Set
        End Property

        ''' <summary>
        ''' This value is used as the designer default for SegmentWidth.
        ''' </summary>
        Public Const DefaultSegmentWidth As Integer = -1

        <LocalizedCategory("LC_Appearance"), _
         LocalizedDescription("LD_UltraProgressBar_P_SegmentWidth"), _
         DefaultValue(DefaultSegmentWidth) _
        > _
        Public Property SegmentWidth() As Integer
            Get
                ' SegmentWidth is stored in the editor and mirrored into the copy editor after
                ' notification, like the other editor-held properties.
                Return Me.ProgressEditor.SegmentWidth
            End Get
            Set(ByVal value As Integer)
                If Me.SegmentWidth <> value Then
                    Me.ProgressEditor.SegmentWidth = value
                    ControlUIElement.Invalidate()

                    Me.NotifyPropChange(ProgressBarPropertyIds.SegmentWidth)

                    'update copy after notifying property change so that 
                    'IgnoreChanges is set properly.
                    Me.ProgressEditorCopy.SegmentWidth = Me.ProgressEditor.SegmentWidth
                End If
            End Set
        End Property

        <LocalizedCategory("LC_Appearance"), _
         System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
         LocalizedDescription("LD_UltraProgressBar_P_PercentSettings")> _
        Public ReadOnly Property PercentSettings() As PercentSettingsCollection
            Get
                ' Reading this creates the primary editor if needed, and its collection is the one
                ' subscribed to the shared handler.
                Return Me.ProgressEditor.PercentSettings
            End Get
        End Property

        Protected Function ShouldSerializePercentSettings() As Boolean
            ' The field is checked first so asking whether to serialize never creates the editor
            ' by itself.
            Return Me._progressEditor IsNot Nothing AndAlso PercentSettings.Count > 0
        End Function

        Public Sub ResetPercentSettings()
            If ShouldSerializePercentSettings() Then
                ' Clearing raises no explicit NotifyPropChange here; any repaint depends on the
                ' collection reporting the change through the shared handler.
                PercentSettings.Clear()
            End If
        End Sub

#End Region ' Properties

#Region "Methods"

        ''' <summary>
        ''' Every sub-object change repaints. The source is then matched in order against the main
        ''' appearance root, the fill appearance root, the Appearances collection and the percent
        ''' settings, and only the first match is reported. A change from any other source only
        ''' repaints.
        ''' </summary>
        Private Sub OnSubObjectPropChange(ByVal propChangeInfo As PropChangeInfo)
            Me.ControlUIElement.Invalidate()

            If Me.HasAppearance AndAlso propChangeInfo.Source Is Me.appearanceHolder.RootAppearance Then
                Me.NotifyPropChange(ProgressBarPropertyIds.Appearance, propChangeInfo)
            ElseIf Me.HasFillAppearance AndAlso propChangeInfo.Source Is Me.fillAppearanceHolder.RootAppearance Then
                Me.NotifyPropChange(ProgressBarPropertyIds.FillAppearance, propChangeInfo)
            ElseIf Me._appearances IsNot Nothing AndAlso propChangeInfo.Source Is Me._appearances Then
                Me.NotifyPropChange(ProgressBarPropertyIds.Appearances, propChangeInfo)
            ElseIf _progressEditor IsNot Nothing AndAlso _progressEditor.PercentSettings Is propChangeInfo.Source Then
                Me.NotifyPropChange(ProgressBarPropertyIds.PercentSettings, propChangeInfo)
            End If
        End Sub

        Public Sub PerformStep()
            ' The step is added to the raw field and the result is clamped into range before
            ' assignment, which raises ValueChanged. For example, with Value 95, Step 10 and
            ' Maximum 100 the value becomes 100, and with Step -10 and Value 5 it becomes Minimum
            ' 0. Update then paints immediately.
            Value = Math.Max(Math.Min(progressValue + _step, Maximum), Minimum)
            Update()

        End Sub

        Public Sub IncrementValue(ByVal amount As Integer)
            ' This works like PerformStep with a caller-supplied amount, so a negative amount
            ' moves the bar backwards and is stopped at Minimum.
            Value = Math.Max(Math.Min(progressValue + amount, Maximum), Minimum)
            Update()
        End Sub

#End Region ' Methods

#Region "Shared methods"

#Region "FormatText"

        ''' <summary>
        ''' This returns an empty string for a Nothing control or a hidden label, and uses the
        ''' control's Label when no label is passed. Otherwise it computes the completed fraction
        ''' and replaces every token. For example, with Minimum 20, Maximum 70 and Value 45 the
        ''' fraction is 0.5, so Completed, Remaining and Percent all become 25, 25 and 50, and Range
        ''' becomes 50.
        ''' </summary>
        Public Shared Function FormatText(ByVal ctrl As IProgressBarInfo, ByVal label As String) As String
            If ctrl Is Nothing Then
                Return String.Empty
            Else
                If Not ctrl.ShowLabel Then
                    Return String.Empty
                End If

                If label Is Nothing Then
                    label = ctrl.Label
                End If

                Dim percentage As Decimal

                ' Decimal arithmetic is used, and a zero range gives a fraction of 0 instead of
                ' dividing by zero, so such a bar reports 0 completed and 100 percent remaining.
                Dim diff As Decimal = ctrl.Maximum - ctrl.Minimum
                If diff = 0 Then
                    percentage = 0
                Else
                    percentage = (CDec(ctrl.Value - ctrl.Minimum) / diff)
                End If

                Dim remaining As Decimal = (1.0D - percentage)

                ' StringBuilder.Replace replaces every occurrence, so a token repeated in the
                ' label is expanded each time it appears.
                Dim sb As New StringBuilder(label)

                'Amount completed
                sb.Replace(LABEL_AMOUNT_COMPLETED, (ctrl.Value - ctrl.Minimum).ToString(ctrl.FormatInfo))

                'Amount remaining
                sb.Replace(LABEL_AMOUNT_REMAINING, (ctrl.Maximum - ctrl.Value).ToString(ctrl.FormatInfo))


                Dim fmt As String

                ' An empty or Nothing PercentFormat falls back to P0.
                If ctrl.PercentFormat Is Nothing OrElse ctrl.PercentFormat.Length = 0 Then
                    fmt = DEFAULT_PERCENT_FORMAT
                Else
                    fmt = ctrl.PercentFormat
                End If

                'Formatted percent completion
                Try
                    ' An invalid custom format throws a FormatException here, and that token is
                    ' then rendered with P0 instead, so a bad format never breaks the label.
                    sb.Replace(LABEL_FORMATTED, percentage.ToString(fmt, ctrl.FormatInfo))
                Catch ex As FormatException
                    'Default to the default ctor formatting.
                    sb.Replace(LABEL_FORMATTED, percentage.ToString(DEFAULT_PERCENT_FORMAT, ctrl.FormatInfo))
                End Try

                'Formatted percent remaining
                Try
                    sb.Replace(LABEL_FORMATTED_REMAINING, remaining.ToString(fmt, ctrl.FormatInfo))
                Catch ex As FormatException
                    'Default to the default ctor formatting.
                    sb.Replace(LABEL_FORMATTED_REMAINING, remaining.ToString(DEFAULT_PERCENT_FORMAT, ctrl.FormatInfo))
                End Try


                'Range
                sb.Replace(LABEL_RANGE, (ctrl.Maximum - ctrl.Minimum).ToString(ctrl.FormatInfo))
                'Value
                sb.Replace(LABEL_VALUE, ctrl.Value.ToString(ctrl.FormatInfo))
                'Min
                sb.Replace(LABEL_MINIMUM, ctrl.Minimum.ToString(ctrl.FormatInfo))
                'Max
                sb.Replace(LABEL_MAXIMUM, ctrl.Maximum.ToString(ctrl.FormatInfo))

                'Percent Completed
                Dim tmp As Integer = CInt(Fix(MaximumDefault * percentage))
                ' Fix truncates toward zero instead of rounding. For example, a fraction of two
                ' thirds gives 66 completed and 33 remaining, which sum to 99 rather than 100.
                sb.Replace(LABEL_PERCENT_COMPLETED, tmp.ToString(ctrl.FormatInfo))

                'Percent Remaining
                Dim tmpRemaining As Integer = CInt(Fix(MaximumDefault * remaining))
                sb.Replace(LABEL_PERCENT_REMAINING, tmpRemaining.ToString(ctrl.FormatInfo))

                Return sb.ToString()

            End If
        End Function

#End Region ' FormatText


#Region "ResolveAppearance"

        ''' <summary>
        ''' The font and text alignment properties are resolved from the main appearance, so fill
        ''' text matches the bar's own text. They are removed from the caller's requestedProps
        ''' first; flags is a local copy, so whatever the main resolution consumes never reaches the
        ''' caller. The remaining properties come from the percent setting, then FillAppearance, and
        ''' finally Highlight and HighlightText defaults for any colours still unset.
        ''' </summary>
        Public Shared Sub ResolveFillAppearance(ByVal progressInfo As IProgressBarInfo, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If progressInfo Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_108"))
            Else
                Dim flags As AppearancePropFlags = AppearancePropFlags.FontName _
                                            Or AppearancePropFlags.TextHAlign _
                                            Or AppearancePropFlags.TextVAlign _
                                            Or AppearancePropFlags.FontBold _
                                            Or AppearancePropFlags.FontItalic _
                                            Or AppearancePropFlags.FontUnderline _
                                            Or AppearancePropFlags.FontStrikeout _
                                            Or AppearancePropFlags.FontSize _
                                            Or AppearancePropFlags.TextTrimming
                ' Clearing these bits stops the fill appearances below from also supplying font or
                ' alignment values.
                requestedProps = requestedProps And _
                    Not flags

                progressInfo.ResolveAppearance(appearance, flags)

                If TypeOf progressInfo Is IProgressBarInfoEx Then
                    Dim ctrl As IProgressBarInfoEx = CType(progressInfo, IProgressBarInfoEx)
                    Dim settingsColl As PercentSettingsCollection = ctrl.PercentSettings

                    If settingsColl IsNot Nothing Then
                        Dim diff As Decimal = progressInfo.Maximum - progressInfo.Minimum
                        Dim percentage As Decimal
                        If diff = 0 Then
                            percentage = 0
                        Else
                            percentage = (CDec(progressInfo.Value - progressInfo.Minimum) / diff)
                        End If

                        ' The fraction is scaled to a 0 to 100 percent before the lookup. For
                        ' example, Value 30 in a range of 0 to 60 looks up the setting for 50.
                        percentage *= MaximumDefault
                        Dim setting As PercentSetting = settingsColl.Item(percentage)

                        If setting IsNot Nothing AndAlso setting.HasFillAppearance Then
                            setting.FillAppearance.MergeData(appearance, requestedProps)
                        End If
                    End If
                End If

                ' The control's fill appearance is merged after the percent-specific one.
                If progressInfo.FillAppearance IsNot Nothing Then
                    progressInfo.FillAppearance.MergeData(appearance, requestedProps)
                End If

                ' Defaults apply only to properties that were requested and are still unset, and
                ' each default clears its bit from requestedProps so callers know it has been
                ' satisfied.
                If (appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) = False) AndAlso (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                    appearance.BackColor = System.Drawing.SystemColors.Highlight
                    requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                End If

                If (appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) = False) AndAlso (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then
                    appearance.ForeColor = System.Drawing.SystemColors.HighlightText
                    requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
                End If
            End If
        End Sub

        ''' <summary>
        ''' Values come from the percent setting for the current percent, then the control's
        ''' Appearance, and finally fixed defaults: Control background and border base, ControlText
        ''' text, WindowFrame border, centred and middle-aligned text, and character trimming. Each
        ''' default is applied only if it was requested and not yet set.
        ''' </summary>
        Public Shared Sub ResolveAppearance(ByVal progressInfo As IProgressBarInfo, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If progressInfo Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_108"))
            Else
                If TypeOf progressInfo Is IProgressBarInfoEx Then
                    Dim ctrl As IProgressBarInfoEx = CType(progressInfo, IProgressBarInfoEx)
                    Dim settingsColl As PercentSettingsCollection = ctrl.PercentSettings

                    If settingsColl IsNot Nothing Then
                        Dim diff As Decimal = progressInfo.Maximum - progressInfo.Minimum
                        Dim percentage As Decimal
                        If diff = 0 Then
                            percentage = 0
                        Else
                            percentage = (CDec(progressInfo.Value - progressInfo.Minimum) / diff)
                        End If

                        ' As in the fill resolver, the 0 to 1 fraction is scaled to 0 to 100
                        ' before selecting a setting; a zero range always selects the setting for
                        ' 0.
                        percentage *= MaximumDefault
                        Dim setting As PercentSetting = settingsColl.Item(percentage)

                        If setting IsNot Nothing AndAlso setting.HasAppearance Then
                            setting.Appearance.MergeData(appearance, requestedProps)
                        End If
                    End If
                End If

                If progressInfo.Appearance IsNot Nothing Then
                    progressInfo.Appearance.MergeData(appearance, requestedProps)
                End If

                ' From here on each default both sets the property and clears its requested bit,
                ' so a later resolver in the caller's chain will not overwrite it.
                If (appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) = False) AndAlso (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                    appearance.BackColor = System.Drawing.SystemColors.Control
                    requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                End If

                If (appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) = False) AndAlso (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then
                    appearance.ForeColor = System.Drawing.SystemColors.ControlText
                    requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
                End If

                If (appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) = False) AndAlso (requestedProps And AppearancePropFlags.BorderColor3DBase) <> 0 Then
                    appearance.BorderColor3DBase = System.Drawing.SystemColors.Control
                    requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
                End If

                If (appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) = False) AndAlso (requestedProps And AppearancePropFlags.BorderColor) <> 0 Then
                    appearance.BorderColor = System.Drawing.SystemColors.WindowFrame
                    requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
                End If

                If (appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) = False) AndAlso (requestedProps And AppearancePropFlags.TextHAlign) <> 0 Then
                    appearance.TextHAlign = HAlign.Center
                    requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
                End If

                If (appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) = False) AndAlso (requestedProps And AppearancePropFlags.TextVAlign) <> 0 Then
                    appearance.TextVAlign = VAlign.Middle
                    requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
                End If

                If (appearance.HasPropertyBeenSet(AppearancePropFlags.TextTrimming) = False) AndAlso (requestedProps And AppearancePropFlags.TextTrimming) <> 0 Then
                    appearance.TextTrimming = TextTrimming.Character
                    requestedProps = requestedProps And Not AppearancePropFlags.TextTrimming
                End If

            End If
        End Sub

        ''' <summary>
        ''' These overridable wrappers pass the control to the Shared methods. The IProgressBarInfo
        ''' implementations call the Shared methods directly, so overriding these wrappers does not
        ''' affect what the element tree receives through the interface.
        ''' </summary>
        Public Overridable Sub ResolveFillAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ResolveFillAppearance(Me, appearance, requestedProps)
        End Sub

        Public Overridable Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ResolveAppearance(Me, appearance, requestedProps)
        End Sub

#End Region ' ResolveAppearance


#End Region ' Shared methods

#Region "Create AcccesibilityObject"

        ''' <summary>
        ''' Creates an instance of the accessibility object for the control
        ''' </summary>
        ''' <returns>An AccessibleObject.</returns>
        Protected Overrides Function CreateAccessibilityInstance() As System.Windows.Forms.AccessibleObject
            ' The accessible object exposes the editor's accessibility instance as its only child
            ' and forwards the accessible value to it.
            Return New UltraProgressBarAccessibleObject(Me)
        End Function

#End Region ' Create AcccesibilityObject

#Region "Events"

#Region "ValueChanged"

        ''' <summary>
        ''' The event is raised only from the Value setter, never by the silent clamping in Minimum,
        ''' Maximum or the Value getter.
        ''' </summary>
        <LocalizedDescription("LD_UltraProgressBar_E_ValueChanged")> _
        Public Event ValueChanged As EventHandler

        Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
            ' The handler is read into a local before the Nothing check, so a handler removed in
            ' between cannot cause a null invocation.
            Dim handler As EventHandler = Me.ValueChangedEvent

            If handler IsNot Nothing Then
                Try
                    ' Exceptions thrown by a handler propagate unchanged to whoever assigned
                    ' Value.
                    handler.Invoke(Me, e)
                Catch ex As Exception
                    Throw
                End Try
            End If
        End Sub

#End Region ' ValueChanged

#End Region ' Events

#Region "EmbeddableEditorOwner"

        Friend ReadOnly Property ProgressBarOwner() As ProgressBarEmbeddableOwner
            Get

                If _progressBarOwner Is Nothing Then

                    ' One owner instance is created and shared by the primary editor, the copy
                    ' editor and the accessibility child.
                    _progressBarOwner = New ProgressBarEmbeddableOwner(Me)

                End If

                Return _progressBarOwner
            End Get
        End Property

#End Region 'EmbeddableEditorOwner

#Region "ProgressBarEditor"

        Friend ReadOnly Property ProgressEditor() As ProgressBarEditor
            Get
                If _progressEditor Is Nothing Then

                    ' On creation the editor's percent settings are subscribed to the shared
                    ' handler and pointed at the control's Appearances collection, so per-percent
                    ' appearances resolve against the same named appearances as the control.
                    _progressEditor = New ProgressBarEditor(Me.ProgressBarOwner)

                    AddHandler _progressEditor.PercentSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                    ' Reading Me.Appearances here creates the collection if needed, so creating
                    ' the editor always creates it as well.
                    _progressEditor.PercentSettings.Appearances = Me.Appearances

                End If

                Return _progressEditor
            End Get
        End Property

        Friend ReadOnly Property ProgressEditorCopy() As ProgressBarEditor
            Get
                If Me._progressEditorCopy Is Nothing Then

                    If Me._progressEditor IsNot Nothing Then
                        ' When the primary editor exists, the copy starts as a clone of it with
                        ' the same owner; setters then keep individual properties in step. A fresh
                        ' editor is created only if the primary has never been built.
                        Me._progressEditorCopy = Me._progressEditor.CloneWithOwner(Me.ProgressBarOwner)
                    Else
                        Me._progressEditorCopy = New ProgressBarEditor(Me.ProgressBarOwner)
                    End If
                End If

                Return Me._progressEditorCopy
            End Get
        End Property

        ''' <summary>
        ''' Returns the editor copy
        ''' </summary>
        Private ReadOnly Property IProvidesEmbeddableEditor_Editor() As EmbeddableEditorBase Implements IProvidesEmbeddableEditor.Editor
            Get
                ' Embedding consumers receive the copy rather than the primary editor, which the
                ' control's own properties edit directly.
                Return Me.ProgressEditorCopy
            End Get
        End Property

#End Region 'ProgressBarEditor

#Region "DataFilter property"
        ''' <summary>
        ''' <see cref="EmbeddableEditorBase.DataFilter"/>.
        ''' </summary>
        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
        <DefaultValue(CType(Nothing, String))> _
        Public Property DataFilter() As IEditorDataFilter
            Get
                Return ProgressEditor.DataFilter
            End Get
            Set(ByVal value As IEditorDataFilter)
                ' The filter is assigned to both editors with no comparison or notification, so
                ' the copy never lags behind for this property.
                ProgressEditor.DataFilter = value
                ProgressEditorCopy.DataFilter = value
            End Set
        End Property
#End Region ' DataFilter property

#Region "UltraProgressBarAccessibleObject"
        ''' <summary>
        ''' The accessible role is ProgressBar, and exactly one child, the editor's accessible
        ''' object, is reported.
        ''' </summary>
        Protected Class UltraProgressBarAccessibleObject
            Inherits System.Windows.Forms.Control.ControlAccessibleObject

            Public Sub New(ByVal ownerControl As UltraProgressBar)
                MyBase.New(ownerControl)
            End Sub

            Private ReadOnly Property ProgressBar() As UltraProgressBar
                Get
                    ' TryCast yields Nothing if the owner is not an UltraProgressBar; the
                    ' constructor only accepts one, so the owner normally casts.
                    Return TryCast(Me.Owner, UltraProgressBar)
                End Get
            End Property

            Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
                Get
                    Return System.Windows.Forms.AccessibleRole.ProgressBar
                End Get
            End Property

            ''' <summary>
            ''' The child accessible object is cached after its first creation in GetChild.
            ''' </summary>
            Private progressEditor As System.Windows.Forms.AccessibleObject = Nothing

            Public Overrides Function GetChild(ByVal index As Integer) As System.Windows.Forms.AccessibleObject
                Select Case index
                    Case 0
                        If Me.progressEditor Is Nothing Then
                            ' The child is built from the primary editor and the shared owner, and
                            ' this accessible object is passed in as its parent.
                            Me.progressEditor = Me.ProgressBar.ProgressEditor.CreateAccessibilityInstance(Me, Me.ProgressBar.ProgressBarOwner, Me.ProgressBar)
                        End If
                        Return Me.progressEditor
                    Case Else
                        ' Any index other than 0 is delegated to the base implementation, even
                        ' though GetChildCount reports only one child.
                        Return MyBase.GetChild(index)
                End Select
            End Function

            Public Overrides Function GetChildCount() As Integer
                ' The count is fixed at one child, the editor's accessible object.
                Return 1
            End Function

            Public Overrides Property Value() As String
                Get
                    ' Because GetChildCount always returns 1, the value always comes from the
                    ' editor's accessible child.
                    If GetChildCount() > 0 Then
                        Return GetChild(0).Value
                    Else
                        Return MyBase.Value
                    End If
                End Get
                Set(ByVal value As String)
                    If GetChildCount() > 0 Then
                        ' The value is written to the child and then also to the base accessible
                        ' object, so both report the same text.
                        GetChild(0).Value = value
                    End If
                    MyBase.Value = value
                End Set
            End Property

        End Class
#End Region ' UltraProgressBarAccessibleObject

    End Class
End Namespace
