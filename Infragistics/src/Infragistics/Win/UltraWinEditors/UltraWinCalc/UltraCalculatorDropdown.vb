#Region "Imports"
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Collections.ObjectModel

Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinEditors
#End Region

Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc

#Region "UltraCalculator"

#Region "UltraCalculatorDropDown"

    ''' <summary>
    ''' Represents a full calculator that is hosted in a UltraCalculatorDropDown object.
    ''' </summary>
    <DesignerAttribute(GetType(UltraCalculatorDropDownDesigner), GetType(IDesigner))> _
    <DefaultProperty("Buttons")> _
    <DefaultEvent("ValueChanged")> _
    <ToolboxBitmap(GetType(UltraCalculatorDropDown))> _
    Public Class UltraCalculatorDropDown
        Inherits Infragistics.Win.UltraWinEditors.EditorWithTextDropDownControlBase
        Implements Infragistics.Shared.IUltraLicensedComponent

#Region "Member Variables"

        ''' <summary>
        ''' This is the baseline for ShouldSerializeCalculatorDropDownStyle and
        ''' ResetCalculatorDropDownStyle. CalculatorDropDownStyle is written out only when it
        ''' differs from ResetToZero.
        ''' </summary>
        Private Const defaultCalculatorDropDownStyle As CalculatorDropDownStyle = CalculatorDropDownStyle.ResetToZero

        Private components As System.ComponentModel.Container
        ''' <summary>
        ''' This is the baseline for ShouldSerializeDropDownSize and ResetDropDownSize. DropDownSize
        ''' is written out only when its width or height differs from this.
        ''' </summary>
        Private ReadOnly defaultDropDownSize As Size
        ''' <summary>
        ''' The size is held on this control rather than on the host, so it can be set before the
        ''' host exists. CalcDropDownHost copies it across on each access.
        ''' </summary>
        Private dropDownSizeValue As Size
        Private licenseValue As UltraLicense

#Region "added for backward compat"

        Private autoCloseUpOnEqualsValue As Boolean

#End Region ' added for backward compat

        ''' <summary>
        ''' Being Protected, this can be assigned by a subclass before first access. The
        ''' CalcDropDownHost getter constructs a host only while this is still Nothing.
        ''' </summary>
        Protected calcDropDownHostValue As CalcDropDownHost
        Private calculatorDropDownStyleValue As CalculatorDropDownStyle

#End Region

#Region "Events "

#Region "Overriden Event Overrides"
        <LocalizedDescription("LD_UltraCalculatorDropDown_P_About")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <DesignOnly(True)> _
        <LocalizedCategory("LC_Design")> _
        <Editor(GetType(Infragistics.Shared.AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        <ParenthesizePropertyName(True)> _
        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public ReadOnly Property About() As Object
            Get
                ' This exists only to attach the About dialog editor in the property grid. It is
                ' design-only, hidden from serialization, and carries no value.
                Return Nothing
            End Get
        End Property
#End Region ' Overriden Event Overrides

#Region "License"

        Private ReadOnly Property License() As UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
            Get
                ' This is reachable only through IUltraLicensedComponent, because it is Private
                ' here.
                Return licenseValue
            End Get
        End Property

#End Region ' License

#Region "Not Used"

        Private Sub InitializeComponent()
            components = New System.ComponentModel.Container
        End Sub

#End Region

#End Region ' Events

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new UltraCalculatorDropDown. The drop-down starts at its default size:
        ''' the calculator (256 x 216) inside a pad of 4, with the OK and Cancel buttons (22 high)
        ''' a pad below it.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            Try
                Me.licenseValue = TryCast(System.ComponentModel.LicenseManager.Validate(GetType(UltraCalculatorDropDown), Me), UltraLicense)
            Catch ex As System.IO.FileNotFoundException
                'Microsoft uses FileNotFoundException to indicate no OleTypeLibConverter was found. At this time do nothing.
            End Try

            Me.InitializeComponent()

            Me.defaultDropDownSize = New Size(256 + 2 * 4, 216 + 3 * 4 + 22)
            Me.dropDownSizeValue = Me.defaultDropDownSize
        End Sub

#End Region ' Constructor

#Region "UltraCalculatorDropDown Events"

#Region "UltraCalculatorDropDown Events  (Moved Over from Editor)"

#Region "UltraCalculatorDropDown Events  (Moved Over from Editor) - Declarations"

        <LocalizedDescription("LD_UltraCalculator_E_BeforeButtonClicked"), _
        LocalizedCategory("LC_Action")> _
        Public Event BeforeButtonClicked As BeforeButtonClickedEventHandler

        <LocalizedCategory("LC_Action"), _
        LocalizedDescription("LD_UltraCalculator_E_AfterCalculationComplete")> _
        Public Event AfterCalculationComplete As EventHandler

        <LocalizedDescription("LD_UltraCalculator_E_BeforeCalculatePending"), _
        LocalizedCategory("LC_Action")> _
        Public Event BeforeCalculatePending As BeforeCalculatePendingEventHandler

        <LocalizedCategory("LC_Action"), _
        LocalizedDescription("LD_UltraCalculator_E_AfterCalculatePending")> _
        Public Event AfterCalculatePending As EventHandler

        <LocalizedDescription("LD_UltraCalculator_E_BeforeCalculateImmediate"), _
        LocalizedCategory("LC_Action")> _
        Public Event BeforeCalculateImmediate As BeforeCalculateImmediateEventHandler

        <LocalizedCategory("LC_Action"), _
        LocalizedDescription("LD_UltraCalculator_E_AfterCalculateImmediate")> _
        Public Event AfterCalculateImmediate As EventHandler

        <LocalizedCategory("LC_Action"), _
        LocalizedDescription("LD_UltraCalculator_E_DefaultCalculationFail")> _
        Public Event DefaultCalculationFail As BeforeDefaultCalculationFailEventHandler

        <LocalizedCategory("LC_Action"), _
        LocalizedDescription("LD_UltraCalculator_E_BeforeActionButtonPressed")> _
        Public Event BeforeActionButtonPressed As BeforeCalculateImmediateEventHandler

        <LocalizedCategory("LC_Action"), _
        LocalizedDescription("LD_UltraCalculator_E_AfterActionButtonPressed")> _
        Public Event AfterActionButtonPressed As EventHandler

        <LocalizedCategory("LC_Action"), _
        LocalizedDescription("LD_UltraCalculator_E_AfterButtonClicked")> _
        Public Event AfterButtonClicked As CalculatorButtonEventHandler

#End Region ' UltraCalculatorDropDown Events  (Moved Over from Editor) - Declarations

#Region "UltraCalculatorDropDown Events  (Moved Over from Editor) - OnXXX Methods"

        ''' <summary>
        ''' Raises the AfterCalculationComplete event.
        ''' </summary>
        ''' <param name="sender">Caller</param>
        ''' <param name="e">Event Arg</param>
        Protected Friend Overridable Sub OnAfterCalculationComplete(ByVal sender As Object, ByVal e As EventArgs)
            ' Raising is skipped silently when no handler is attached or the control is not yet
            ' created. The null-argument check therefore fires only when someone would receive the
            ' event. The sender parameter is ignored, and handlers always see this control as
            ' sender.
            If Not (AfterCalculationCompleteEvent Is Nothing) Then

                ' Events that arrive before the control is created are dropped, not held for
                ' later.
                If Not Me.Created Then Return

                If e Is Nothing Then
                    ' Reached only with handlers attached and Created true. With no handlers, a
                    ' null argument passes without error.
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                Else
                    RaiseEvent AfterCalculationComplete(Me, e)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Raises the BeforeButtonClicked event.
        ''' </summary>
        ''' <param name="sender">Caller</param>
        ''' <param name="e">Event Arg</param>
        Protected Friend Overridable Sub OnBeforeButtonClicked(ByVal sender As Object, ByVal e As OnBeforeButtonClickedEventArgs)
            ' Same order as OnAfterCalculationComplete: no handlers, or not created, means return.
            ' A null e throws only after both pass, and the passed sender is replaced by Me.
            If Not (BeforeButtonClickedEvent Is Nothing) Then

                If Not Me.Created Then Return

                If e Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                Else
                    RaiseEvent BeforeButtonClicked(Me, e)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Raises the BeforeCalculatePending event.
        ''' </summary>
        ''' <param name="sender">Caller</param>
        ''' <param name="e">Event Arg</param>
        Protected Friend Overridable Sub OnBeforeCalculatePending(ByVal sender As Object, ByVal e As OnCalculatePendingEventArgs)
            ' Same handler, Created and null-argument order as the other raisers; the event goes
            ' out with Me as sender.
            If Not (BeforeCalculatePendingEvent Is Nothing) Then

                If Not Me.Created Then Return

                If e Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                Else
                    RaiseEvent BeforeCalculatePending(Me, e)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Raises the AfterCalculatePending event.
        ''' </summary>
        ''' <param name="sender">Caller</param>
        ''' <param name="e">Event Arg</param>
        Protected Friend Overridable Sub OnAfterCalculatePending(ByVal sender As Object, ByVal e As EventArgs)
            ' Same handler, Created and null-argument order as the other raisers.
            If Not (AfterCalculatePendingEvent Is Nothing) Then

                If Not Me.Created Then Return

                If e Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                Else
                    RaiseEvent AfterCalculatePending(Me, e)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Raises the BeforeCalculateImmediate event.
        ''' </summary>
        ''' <param name="sender">Caller</param>
        ''' <param name="e">Event Arg</param>
        Protected Friend Overridable Sub OnBeforeCalculateImmediate(ByVal sender As Object, ByVal e As OnCalculateImmediateEventArgs)
            If Not (BeforeCalculateImmediateEvent Is Nothing) Then

                ' Same rule as the other raisers: nothing is raised before the control is created.
                If Not Me.Created Then
                    Return
                End If

                If e Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                Else
                    RaiseEvent BeforeCalculateImmediate(Me, e)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Raises the AfterCalculateImmediate event.
        ''' </summary>
        ''' <param name="sender">Caller</param>
        ''' <param name="e">Event Arg</param>
        Protected Friend Overridable Sub OnAfterCalculateImmediate(ByVal sender As Object, ByVal e As EventArgs)
            If Not (AfterCalculateImmediateEvent Is Nothing) Then

                ' Same rule as the other raisers: nothing is raised before the control is created,
                ' and null e throws only when handlers exist.
                If Not Me.Created Then
                    Return
                End If

                If e Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                Else
                    RaiseEvent AfterCalculateImmediate(Me, e)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Raises the BeforeActionButtonPressed event.
        ''' </summary>
        ''' <param name="sender">Caller</param>
        ''' <param name="e">Event Arg</param>
        Protected Friend Overridable Sub OnBeforeActionButtonPressed(ByVal sender As Object, ByVal e As OnCalculateImmediateEventArgs)
            If Not (BeforeActionButtonPressedEvent Is Nothing) Then

                ' Same handler, Created and null-argument order as the other raisers.
                If Not Me.Created Then
                    Return
                End If

                If e Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                Else
                    RaiseEvent BeforeActionButtonPressed(Me, e)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Raises the AfterActionButtonPressed event.
        ''' </summary>
        ''' <param name="sender">Caller</param>
        ''' <param name="e">Event Arg</param>
        Protected Friend Overridable Sub OnAfterActionButtonPressed(ByVal sender As Object, ByVal e As EventArgs)
            If Not (AfterActionButtonPressedEvent Is Nothing) Then

                ' Same handler, Created and null-argument order as the other raisers.
                If Not Me.Created Then
                    Return
                End If

                If e Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                Else
                    RaiseEvent AfterActionButtonPressed(Me, e)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Fires the DefaultCalculationFail event
        ''' </summary>
        ''' <param name="sender">Caller</param>
        ''' <param name="e">Event Arg</param>
        Protected Friend Overridable Sub OnDefaultCalculationFail(ByVal sender As Object, ByVal e As OnDefaultCalculationFailEventArgs)
            If Not (DefaultCalculationFailEvent Is Nothing) Then

                ' Same handler, Created and null-argument order as the other raisers; sender is
                ' always this control.
                If Not Me.Created Then
                    Return
                End If

                If e Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                Else
                    RaiseEvent DefaultCalculationFail(Me, e)
                End If
            End If
        End Sub

        Protected Friend Overridable Sub OnAfterButtonClicked(ByVal e As CalculatorButtonEventArgs)
            ' Unlike the other raisers, this one has no Created check and no null-argument check.
            ' Handlers can run before the control is created, and they receive e exactly as
            ' passed, including Nothing.
            RaiseEvent AfterButtonClicked(Me, e)
        End Sub

#End Region

#End Region ' UltraCalculatorDropDown Events  (Moved Over from Editor)

#End Region ' UltraCalculatorDropDown Events

#Region "Properties"

#Region "CalcDropDownHost"

        Friend ReadOnly Property CalcDropDownHost() As CalcDropDownHost
            Get
                ' Every calculator-facing member reads this property, so the host and its
                ' calculator are built on first use, even when only a design-time property such as
                ' DecimalSymbol is read. The size is copied on every access, not only at creation.
                ' That is how a DropDownSize change made after the host exists still reaches it,
                ' because the DropDownSize setter itself only stores the field.
                If calcDropDownHostValue Is Nothing Then
                    ' Instantiate UltraCalculatorDropDownHost and set the size of the drop down.
                    calcDropDownHostValue = New CalcDropDownHost(Me)
                End If

                ' Set the size of the drop down 
                calcDropDownHostValue.Size = dropDownSizeValue

                Return calcDropDownHostValue
            End Get
        End Property

#End Region

#Region "Not Used"
        <Browsable(False)> _
        <LocalizedCategory("LC_Misc")> _
        <LocalizedDescription("LD_UltraTextEditor_P_UIElement")> _
        Public ReadOnly Property UIElement() As UIElement
            Get
                Return MyBase.ControlUIElement
            End Get
        End Property

#End Region

#Region "AutoCloseUpOnEquals for backward compat"

        ''' <summary>
        ''' Gets/sets whether calculator drop down closes up automatically after clicking on = button ['AutoCloseUpOnEquals' property is obsolete. Please use 'AutoCloseUp' property on the calculator instead.]
        ''' </summary>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_UltraCalculatorDropDown_P_AutoCloseUpOnEquals")> _
        Public Property AutoCloseUpOnEquals() As Boolean
            Get
                Return autoCloseUpOnEqualsValue
            End Get
            Set(ByVal Value As Boolean)
                autoCloseUpOnEqualsValue = Value
            End Set
        End Property

#End Region ' AutoCloseUpOnEquals for backward compat

#Region "CalculatorDropDownStyle"

        ''' <summary>
        ''' Gets/Sets a value that specifies whether calculator's value is reset when dropped down
        ''' </summary>
        <LocalizedDescription("LDR_UltraCalculator_P_CaclulatorDropDownStyle")> _
        <LocalizedCategory("LC_Appearance")> _
        Public Property CalculatorDropDownStyle() As CalculatorDropDownStyle
            Get
                Return calculatorDropDownStyleValue
            End Get
            Set(ByVal value As CalculatorDropDownStyle)
                calculatorDropDownStyleValue = value
            End Set
        End Property

#End Region ' CalculatorDropDownStyle

#Region "CaclulatorDropDownStyle (Obsolete)"

        ''' <summary>
        ''' Gets or sets a value that specifies whether calculator's value is reset when dropped down
        ''' </summary>
        <LocalizedDescription("LDR_UltraCalculator_P_CaclulatorDropDownStyle")> _
        <Browsable(False)> _
        <LocalizedCategory("LC_Appearance")> _
        <EditorBrowsable(EditorBrowsableState.Never)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property CaclulatorDropDownStyle() As CaclulatorDropDownStyle
            Get

                ' The obsolete enum is mapped by name, not cast. ResetToZero maps to ResetToZero,
                ' and every other CalculatorDropDownStyle value reads back as KeepCurrentValue.
                If calculatorDropDownStyleValue = CalculatorDropDownStyle.ResetToZero Then
                    Return CaclulatorDropDownStyle.ResetToZero
                Else
                    Return CaclulatorDropDownStyle.KeepCurrentValue
                End If
            End Get
            Set(ByVal value As CaclulatorDropDownStyle)

                ' This property keeps no state of its own. Any old value other than ResetToZero is
                ' stored as KeepCurrentValue, so a write shows at once through
                ' CalculatorDropDownStyle.
                If value = CaclulatorDropDownStyle.ResetToZero Then
                    calculatorDropDownStyleValue = CalculatorDropDownStyle.ResetToZero
                Else
                    calculatorDropDownStyleValue = CalculatorDropDownStyle.KeepCurrentValue
                End If
            End Set
        End Property

#End Region ' CaclulatorDropDownStyle

#End Region

#Region "Public Properties used for Code Gen (Internal Property)"
        <EditorAttribute(GetType(System.Drawing.Design.UITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), LocalizedDescription("LDR_UltraCalculatorDropDown_P_Buttons"), LocalizedCategory("LC_Appearance")> _
        Public ReadOnly Property Buttons() As CalculatorButtonCollection
            Get
                ' The property is read-only. DesignerSerializationVisibility.Content makes the
                ' designer serialize the items into the calculator's existing collection instead
                ' of assigning a new collection.
                Return CalcDropDownHost.UltraCalculator.Buttons
            End Get
        End Property
#End Region ' Public Properties used for Code Gen

#Region "Public Readonly Properties (Exposed internal properties of the UltraCalculator)"

#Region "AutoDetectDecimalSymbol"

        ''' <summary>
        ''' Gets or sets whether the DecimalSymbol is automatically picked from windows regional settings or not
        ''' </summary>
        <LocalizedDescription("LD_UltraCalculator_P_AutoDetectDecimalSymbol"), _
         LocalizedCategory("LC_Behavior")> _
         Public Property AutoDetectDecimalSymbol() As Boolean
            Get
                ' No copy is kept on this control. The value lives in the host's calculator, and
                ' the calculator's own ShouldSerialize/Reset pair decides what the designer
                ' writes.
                Return CalcDropDownHost.UltraCalculator.AutoDetectDecimalSymbol
            End Get
            Set(ByVal Value As Boolean)
                CalcDropDownHost.UltraCalculator.AutoDetectDecimalSymbol = Value
            End Set
        End Property

        ''' <summary>
        ''' The designer finds ShouldSerialize&lt;Name&gt; and Reset&lt;Name&gt; by property name,
        ''' so these must match this control's property names exactly, even where the calculator
        ''' member is named differently.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeAutoDetectDecimalSymbol() As Boolean

            Return CalcDropDownHost.UltraCalculator.ShouldSerializeAutoDetectDecimalSymbol()
        End Function
        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetAutoDetectDecimalSymbol()

            CalcDropDownHost.UltraCalculator.ResetAutoDetectDecimalSymbol()
        End Sub

#End Region

#Region "AutoDetectGroupSymbol"

        ''' <summary>
        ''' Gets or sets whether the GroupSymbol is automatically picked from windows regional settings or not
        ''' </summary>
        <LocalizedDescription("LD_UltraCalculator_P_AutoDetectGroupSymbol"), _
         LocalizedCategory("LC_Behavior")> _
         Public Property AutoDetectGroupSymbol() As Boolean
            Get
                Return CalcDropDownHost.UltraCalculator.AutoDetectGroupSymbol
            End Get
            Set(ByVal Value As Boolean)
                CalcDropDownHost.UltraCalculator.AutoDetectGroupSymbol = Value
            End Set
        End Property

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeAutoDetectGroupSymbol() As Boolean

            Return CalcDropDownHost.UltraCalculator.ShouldSerializeAutoDetectGroupSymbol()
        End Function

#End Region ' AutoDetectGroupSymbol

#Region "Reset and ShouldSerialize functions for calculatorDropDownStyle, Autocloseup and autigroupsymbol"

#Region "CaclulatorDropDownStyle for obsolete"

        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Function ShouldSerializeCaclulatorDropDownStyle() As Boolean
            ' Both names share calculatorDropDownStyleValue, so the obsolete name gives the same
            ' answer as the current one. Its property is marked Hidden for serialization, so the
            ' value is written only once, under CalculatorDropDownStyle.
            Return ShouldSerializeCalculatorDropDownStyle()
        End Function
        <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        Public Sub ResetCaclulatorDropDownStyle()

            ' Resetting either name resets the single shared field to
            ' defaultCalculatorDropDownStyle.
            ResetCalculatorDropDownStyle()
        End Sub

#End Region

#Region "CalculatorDropDownStyle"

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeCalculatorDropDownStyle() As Boolean

            ' The comparison is with defaultCalculatorDropDownStyle, so the designer writes the
            ' property only for KeepCurrentValue or any other non-default style.
            Return Me.CalculatorDropDownStyle <> defaultCalculatorDropDownStyle
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetCalculatorDropDownStyle()

            Me.CalculatorDropDownStyle = defaultCalculatorDropDownStyle
        End Sub

#End Region ' CalculatorDropDownStyle

#Region "AutoCloseUpOnEquals for backward compat"

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAutoCloseUpOnEquals()
            ' False is the value restored here. The flag is stored only in
            ' autoCloseUpOnEqualsValue on this control.
            AutoCloseUpOnEquals = False
        End Sub

#End Region ' AutoCloseUpOnEquals for backward compat

#Region "GroupSymbol"

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetAutoDetectGroupSymbol()

            CalcDropDownHost.UltraCalculator.ResetAutoDetectGroupSymbol()
        End Sub

#End Region ' GroupSymbol

#End Region ' Reset and ShouldSerialize functions for calculatorDropDownStyle, Autocloseup and autigroupsymbol

#Region "ShouldSerialize and reset functions for private properties"

        ''' <summary>
        ''' This is named after CalculatorMemoryDisplayText on this control, not MemoryDisplayText
        ''' on the calculator, because the designer matches these methods to properties by name.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeCalculatorMemoryDisplayText() As Boolean

            Return CalcDropDownHost.UltraCalculator.ShouldSerializeMemoryDisplayText()
        End Function

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetCalculatorMemoryDisplayText()

            CalcDropDownHost.UltraCalculator.ResetMemoryDisplayText()
        End Sub

#End Region ' ShouldSerialize and reset functions for private properties

#Region "CalculatorMemoryDisplayText"

        ''' <summary>
        ''' Gets or sets the text to be used as the label on the memory display
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LDR_UltraCalculatorDropDown_P_CalculatorMemoryText")> _
        Public Property CalculatorMemoryDisplayText() As String
            Get

                Return CalcDropDownHost.UltraCalculator.MemoryDisplayText
            End Get
            Set(ByVal Value As String)
                CalcDropDownHost.UltraCalculator.MemoryDisplayText = Value
            End Set
        End Property

#End Region ' CalculatorMemoryDisplayText

#Region "CalculatorShowCustomButtons"

        ''' <summary>
        ''' Also matched by name, to CalculatorShowCustomButtons. Without EditorBrowsable it shows
        ''' in IntelliSense, unlike most of the other pairs.
        ''' </summary>
        Public Function ShouldSerializeCalculatorShowCustomButtons() As Boolean

            Return CalcDropDownHost.UltraCalculator.ShouldSerializeShowCustomButtons()
        End Function

        Public Sub ResetCalculatorShowCustomButtons()

            CalcDropDownHost.UltraCalculator.ResetShowCustomButtons()
        End Sub

        ''' <summary>
        ''' Gets or sets whether the custom buttons added to the buttons collection show up in the calculator or not
        ''' </summary>
        <LocalizedDescription("LDR_UltraCalculatorDropDown_P_CalculatorShowCustomButtons"), _
        LocalizedCategory("LC_Appearance")> _
        Public Property CalculatorShowCustomButtons() As Boolean
            Get

                Return CalcDropDownHost.UltraCalculator.ShowCustomButtons
            End Get
            Set(ByVal Value As Boolean)
                CalcDropDownHost.UltraCalculator.ShowCustomButtons = Value
            End Set
        End Property

#End Region ' CalculatorShowCustomButtons

#Region "CalculatorAppearance"

        ''' <summary>
        ''' Gets or sets the appearance for the calculator.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
        LocalizedDescription("LD_UltraCalculatorDropDown_P_CalculatorAppearance")> _
        Public Property CalculatorAppearance() As AppearanceBase
            Get
                ' The instance is handed straight to the calculator. Whether it is written out is
                ' decided by ShouldSerializeCalculatorAppearance, not by the Visible attribute
                ' alone.
                Return CalcDropDownHost.UltraCalculator.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                CalcDropDownHost.UltraCalculator.Appearance = Value
            End Set
        End Property

#End Region ' CalculatorAppearance

#Region "CalculatorButtonHotTrackingAppearance"

        ''' <summary>
        ''' Gets or sets the hot tracking appearance for the buttons of the calculator.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalculatorDropDown_P_CalculatorButtonHotTrackingAppearance"), _
         LocalizedCategory("LC_Appearance"), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
         Public Property CalculatorButtonHotTrackingAppearance() As AppearanceBase
            Get
                Return CalcDropDownHost.UltraCalculator.ButtonHotTrackingAppearance
            End Get
            Set(ByVal Value As AppearanceBase)
                CalcDropDownHost.UltraCalculator.ButtonHotTrackingAppearance = Value
            End Set
        End Property

#End Region ' CalculatorButtonHotTrackingAppearance

#Region "CalculatorButtonAppearance"

        ''' <summary>
        ''' Gets or sets the appearance for the buttons of the calculator.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalculatorDropDown_P_CalculatorButtonAppearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
        LocalizedCategory("LC_Appearance")> _
        Public Property CalculatorButtonAppearance() As AppearanceBase
            Get
                Return CalcDropDownHost.UltraCalculator.ButtonAppearance
            End Get
            Set(ByVal Value As AppearanceBase)
                CalcDropDownHost.UltraCalculator.ButtonAppearance = Value
            End Set
        End Property

#End Region ' CalculatorButtonAppearance

#Region "CalculatorEditAppearance"

        ''' <summary>
        ''' Gets or sets the appearance for the edit area of the calculator.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
         LocalizedDescription("LD_UltraCalculatorDropDown_P_CalculatorEditAppearance"), _
         LocalizedCategory("LC_Appearance")> _
         Public Property CalculatorEditAppearance() As AppearanceBase
            Get
                Return CalcDropDownHost.UltraCalculator.EditAppearance
            End Get
            Set(ByVal Value As AppearanceBase)
                CalcDropDownHost.UltraCalculator.EditAppearance = Value
            End Set
        End Property

#Region "HasAppearance functions"

        ''' <summary>
        ''' These report the calculator's Has* flags to code in this assembly. They are hidden from
        ''' the designer and never serialized.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced), _
         Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Friend ReadOnly Property HasCalculatorButtonHotTrackingAppearance() As Boolean
            Get
                Return CalcDropDownHost.UltraCalculator.HasButtonHotTrackingAppearance
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced), _
         Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Friend ReadOnly Property HasCalculatorButtonAppearance() As Boolean
            Get
                Return CalcDropDownHost.UltraCalculator.HasButtonAppearance
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced), _
         Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Friend ReadOnly Property HasCalculatorAppearance() As Boolean
            Get
                Return CalcDropDownHost.UltraCalculator.HasAppearance
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced), _
         Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Friend ReadOnly Property HasCalculatorEditAppearance() As Boolean
            Get
                Return CalcDropDownHost.UltraCalculator.HasEditAppearance
            End Get
        End Property

#End Region ' HasAppearance functions

#Region "ShouldSerialize and Reset functions"

        ''' <summary>
        ''' The appearance pairs forward one-to-one. The Calculator prefix is on this control's
        ''' names only, so each pair matches its property here.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeCalculatorButtonAppearance() As Boolean

            Return CalcDropDownHost.UltraCalculator.ShouldSerializeButtonAppearance()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeCalculatorButtonHotTrackingAppearance() As Boolean

            Return CalcDropDownHost.UltraCalculator.ShouldSerializeButtonHotTrackingAppearance()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeCalculatorAppearance() As Boolean

            Return CalcDropDownHost.UltraCalculator.ShouldSerializeAppearance()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeCalculatorEditAppearance() As Boolean

            Return CalcDropDownHost.UltraCalculator.ShouldSerializeEditAppearance()
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetCalculatorAppearance()

            CalcDropDownHost.UltraCalculator.ResetAppearance()
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetCalculatorButtonAppearance()

            CalcDropDownHost.UltraCalculator.ResetButtonAppearance()
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetCalculatorButtonHotTrackingAppearance()

            CalcDropDownHost.UltraCalculator.ResetButtonHotTrackingAppearance()
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetCalculatorEditAppearance()

            CalcDropDownHost.UltraCalculator.ResetEditAppearance()
        End Sub

#End Region ' ShouldSerialize and Reset functions

#End Region

#Region "CalculatorShowMemoryButtons"

        <LocalizedDescription("LDR_UltraCalculatorDropDown_P_CalculatorShowMemoryButtons"), _
        LocalizedCategory("LC_Appearance")> _
        Public Property CalculatorShowMemoryButtons() As Boolean
            Get

                Return CalcDropDownHost.UltraCalculator.ShowMemoryButtons
            End Get
            Set(ByVal Value As Boolean)

                CalcDropDownHost.UltraCalculator.ShowMemoryButtons = Value
            End Set
        End Property

        ''' <summary>
        ''' This matches CalculatorShowMemoryButtons by name and forwards to the calculator's
        ''' ShowMemoryButtons pair.
        ''' </summary>
        Public Function ShouldSerializeCalculatorShowMemoryButtons() As Boolean

            Return CalcDropDownHost.UltraCalculator.ShouldSerializeShowMemoryButtons()
        End Function

        Public Sub ResetCalculatorShowMemoryButtons()

            CalcDropDownHost.UltraCalculator.ResetShowMemoryButtons()
        End Sub

#End Region ' CalculatorShowMemoryButtons

#Region "DecimalSymbol"

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetDecimalSymbol()

            CalcDropDownHost.UltraCalculator.ResetDecimalSymbol()
        End Sub

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeDecimalSymbol() As Boolean

            Return CalcDropDownHost.UltraCalculator.ShouldSerializeDecimalSymbol()
        End Function

        ''' <summary>
        ''' Gets or sets the character to be used as a decimal symbol separating whole and fractional part of a decimal value.
        ''' </summary>
        <LocalizedDescription("LDR_UltraCalculator_P_DecimalSymbol"), _
        LocalizedCategory("LC_Appearance")> _
        Public Property DecimalSymbol() As String
            Get
                Return CalcDropDownHost.UltraCalculator.DecimalSymbol
            End Get
            Set(ByVal Value As String)

                ' The guard fires only at design time, only outside initialization, and only while
                ' AutoDetectDecimalSymbol is on. At run time the value is always passed on.
                ' Because it is skipped while IsInitializing is true, values assigned during
                ' component initialization still reach the calculator even with auto-detect on.
                ' AndAlso stops at the first False, so the design-mode checks are not evaluated
                ' when auto-detect is off.
                If AutoDetectDecimalSymbol AndAlso MyBase.DesignMode AndAlso Not MyBase.IsInitializing Then
                    ' Throw an exception when user tries to set DecimalSymbol property at designtime
                    Throw New Exception(SR.GetString("LE_UltraCalculator_Exception_DecimalSymbol"))
                End If

                CalcDropDownHost.UltraCalculator.DecimalSymbol = Value
            End Set
        End Property

#End Region ' DecimalSymbol

#Region "DigitGrouping"

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetDigitGrouping()

            CalcDropDownHost.UltraCalculator.ResetDigitGrouping()
        End Sub

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeDigitGrouping() As Boolean

            Return CalcDropDownHost.UltraCalculator.ShouldSerializeDigitGrouping()
        End Function

        ''' <summary>
        ''' Gets or sets whether the UltraCalculator groups numerals on the left of the DecimalSymbol according to the grouping specified by GroupSize and GroupSymbol
        ''' </summary>
        <LocalizedDescription("LDR_UltraCalculator_P_DigitGrouping"), _
        LocalizedCategory("LC_Appearance")> _
        Public Property DigitGrouping() As Boolean
            Get
                Return CalcDropDownHost.UltraCalculator.DigitGrouping
            End Get
            Set(ByVal Value As Boolean)

                CalcDropDownHost.UltraCalculator.DigitGrouping = Value
            End Set
        End Property

#End Region ' DigitGrouping

#Region "DropDownSizeSubObjectProperty"

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeDropDownSize() As Boolean

            ' A difference in either dimension is enough. For example, a width change with the
            ' same height is still serialized.
            If Me.DropDownSize.Height <> defaultDropDownSize.Height OrElse Me.DropDownSize.Width <> defaultDropDownSize.Width Then
                Return True
            Else
                Return False
            End If
        End Function

        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraCalculatorDropDown_P_DropDownSize")> _
        Public Property DropDownSize() As Size
            Get
                Return dropDownSizeValue
            End Get
            Set(ByVal Value As Size)
                ' Only the field changes here. The host picks up the new size the next time
                ' CalcDropDownHost is read, which any forwarded property, PushButton or drop-down
                ' does.
                dropDownSizeValue = Value
            End Set
        End Property
        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetDropDownSize()

            ' This goes through the DropDownSize setter, so the restored size reaches the host on
            ' the next CalcDropDownHost read, like any other change.
            DropDownSize = defaultDropDownSize
        End Sub
#End Region ' DropDownSizeSubObjectProperty 

#Region "GroupSize"

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetGroupSize()

            CalcDropDownHost.UltraCalculator.ResetGroupSize()
        End Sub

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeGroupSize() As Boolean

            Return CalcDropDownHost.UltraCalculator.ShouldSerializeGroupSize()
        End Function

        ''' <summary>
        ''' Gets or sets the grouping to be applied for whole number part of the value. It represents number of digits to be grouped together using the GroupSymbol.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraCalculatorDropDown_P_GroupSize")> _
        Public Property GroupSize() As Integer
            Get

                Return CalcDropDownHost.UltraCalculator.GroupSize
            End Get
            Set(ByVal Value As Integer)

                CalcDropDownHost.UltraCalculator.GroupSize = Value
            End Set
        End Property

#End Region ' GroupSize

#Region "GroupSymbol"

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetGroupSymbol()

            CalcDropDownHost.UltraCalculator.ResetGroupSymbol()
        End Sub

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeGroupSymbol() As Boolean

            Return CalcDropDownHost.UltraCalculator.ShouldSerializeGroupSymbol()
        End Function

        ''' <summary>
        ''' Gets or sets the character for separating groups of numerals on the left of the DecimalSymbol.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LDR_UltraCalculator_P_DecimalSymbol")> _
        Public Property GroupSymbol() As String
            Get
                Return CalcDropDownHost.UltraCalculator.GroupSymbol
            End Get
            Set(ByVal Value As String)

                ' Same rule as DecimalSymbol, keyed on AutoDetectGroupSymbol: it throws only in
                ' design mode outside initialization, and the value is always applied at run time.
                If AutoDetectGroupSymbol AndAlso MyBase.DesignMode AndAlso Not MyBase.IsInitializing Then
                    ' Throw an exception when user tries to set GroupSymbol property at designtime
                    Throw New Exception(SR.GetString("LE_UltraCalculator_Exception_GroupSymbol"))
                End If

                CalcDropDownHost.UltraCalculator.GroupSymbol = Value
            End Set
        End Property

#End Region ' GroupSymbol

#End Region

#Region "UltraCalculatorDropDown Properties (Moved from Editor (Overriden))"

#Region "Editor"

        <EditorBrowsable(EditorBrowsableState.Advanced), _
         Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides ReadOnly Property Editor() As EmbeddableEditorBase
            Get
                Return MyBase.ProvidedEditor
            End Get
        End Property

#Region "CreateEditor"

        Protected Overrides Function CreateEditorWithText() As EditorWithText
            ' Both overloads pass this control to CalcDropDownEditor. They differ only in whether
            ' an owner is supplied as well.
            Return New CalcDropDownEditor(Me)
        End Function

#Region "CreateEditorWithText"

        Protected Overrides Function CreateEditorWithText(ByVal owner As EmbeddableEditorOwnerBase) As EditorWithText
            Return New CalcDropDownEditor(owner, Me)
        End Function

#End Region ' CreateEditorWithText

#End Region ' CreateEditor

#End Region ' Editor

#End Region ' UltraCalculatorDropDown Properties (Moved from Editor (Overriden))

#Region "Calculator Display Value (used in CodeGen)"

        ''' <summary>
        ''' Gets the value in Calculator
        ''' </summary>
        ''' <remarks>
        ''' <P class="body">When user drops down the calculator a complete calculator is shown. The value typed in the calculator display area can be retrieved using this property.</P>
        ''' </remarks>
        <LocalizedDescription("LDR_UltraCalculatorDropDown_P_CalculatorDisplayValue"), _
           LocalizedCategory("LC_Appearance"), _
           Browsable(False)> _
           Public ReadOnly Property CalculatorDisplayValue() As Decimal
            Get
                ' This is the calculator's live value. It becomes the editor's Value only when
                ' committed, for example by CloseUp(False), so the two can differ while the
                ' drop-down is open.
                Return CalcDropDownHost.UltraCalculator.DisplayValue
            End Get
        End Property

#End Region ' Calculator Display Value (used in CodeGen)

#Region "CloseUp"

        ''' <summary>
        ''' Closes the drop-down portion of an UltraCalculatorDropDown control.
        ''' </summary>
        ''' <param name="cancel">A Boolean value that determines whether user input should be canceled.</param>
        ''' <remarks>
        ''' <p class="body">Passing a parameter of False when calling the CloseUp method indicates that you want to close and commit any user input at the same time. Setting a parameter value of True when calling the CloseUp method indicates that you do not want to commit input.</p>
        ''' </remarks>
        Public Overloads Sub CloseUp(ByVal cancel As Boolean) ' Overload for backward compatibility.
            ' With cancel False, the calculator's DisplayValue is assigned to the editor's Value
            ' before the drop-down closes. With cancel True, the editor keeps its previous Value.
            If Not cancel Then
                ControlEditor.Value = CalcDropDownHost.UltraCalculator.DisplayValue
            End If
            ' The drop-down is closed in both cases; cancel decides only whether the value is
            ' committed.
            ControlEditor.CloseUp()
        End Sub

#End Region ' CloseUp

#Region "PushButton"

        ''' <summary>
        ''' Imitates as if the specified button is clicked.
        ''' </summary>
        ''' <param name="key">Key of the button to be clicked.</param>
        ''' <remarks>
        ''' <p class="body">Imitates as if the button with specified key is clicked.</p>
        ''' </remarks>
        Public Sub PushButton(ByVal key As String)

            ' The key is passed to the calculator unchanged, and the host is created first if
            ' needed.
            CalcDropDownHost.UltraCalculator.PushButton(key)
        End Sub

#End Region ' PushButton

#Region "IsDroppedDown"

        ''' <summary>
        ''' Gets whether drop down is dropped down or not. Returns true if the UltraCalculatorDropDown is currently dropped down, otherwise it returns false.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Gets whether drop down is dropped down or not. Returns true if the drop down control is currently dropped down, otherwise returns false.</p>
        ''' </remarks>
        <Browsable(False)> _
        Public ReadOnly Property IsDroppedDown() As Boolean
            Get
                ' This reads the editor's state, not the host's. The host exists from first use
                ' whether or not the drop-down is open.
                Return ControlEditor.IsDroppedDown
            End Get
        End Property

#End Region ' IsDroppedDown

#Region "Calculator Methods"

        ''' <summary>
        ''' Clears the whole calculator and makes 0 value the current value
        ''' </summary>
        Public Sub CalculatorClear()

            CalcDropDownHost.UltraCalculator.Clear()
        End Sub

        ''' <summary>
        ''' Clears the current entry of the calculator
        ''' </summary>
        Public Sub CalculatorClearEntry()

            CalcDropDownHost.UltraCalculator.ClearEntry()
        End Sub

        ''' <summary>
        ''' Backspaces a value/removes the rightmost character from the current value.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">This method is used to remove the last character from the current number being input.</p>
        ''' </remarks>            
        Public Sub CalculatorBackspace()

            CalcDropDownHost.UltraCalculator.BackSpace()
        End Sub

#Region "MemoryAdd"

        ''' <summary>
        ''' Adds the value to the contents of the memory of the calculator.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Use this method to add the value to the memory of the calculator.</p>
        ''' </remarks>
        Public Sub CalculatorMemoryAdd()

            CalcDropDownHost.UltraCalculator.MemoryAdd()
        End Sub

        ''' <summary>
        ''' Adds the specified number to the contents of the memory of the calculator.
        ''' </summary>
        ''' <param name="number">Number to be added to the memory of calculator</param>
        ''' <remarks>
        ''' Use this method to add the specified number to the memory of the calculator.
        ''' </remarks>
        Public Sub CalculatorMemoryAdd(ByVal number As Decimal)

            CalcDropDownHost.UltraCalculator.MemoryAdd(number)
        End Sub

#End Region

        ''' <summary>
        ''' Recalls the value stored in the memory of the calculator.
        ''' </summary>
        Public Sub CalculatorMemoryRecall()

            CalcDropDownHost.UltraCalculator.MemoryRecall()
        End Sub

#Region "MemoryStore"

        ''' <summary>
        ''' Stores the current value on the display into memory.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Use this method to clear the memory and store the current display into memory.</p>
        ''' </remarks>
        Public Sub CalculatorMemoryStore()

            CalcDropDownHost.UltraCalculator.MemoryStore()
        End Sub

        ''' <summary>
        ''' Stores the specified number into memory.
        ''' </summary>
        ''' <param name="number">Number to be stored into memory of the calculator</param>
        ''' <remarks>
        ''' Use this method to clear the memory and store the specified number into memory.
        ''' </remarks>
        Public Sub CalculatorMemoryStore(ByVal number As Decimal)

            CalcDropDownHost.UltraCalculator.MemoryStore(number)
        End Sub

#End Region ' MemoryStore

        ''' <summary>
        ''' Clears the memory of the calculator.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Use this method to clear the contents stored in the memory of the calculator.</p>
        ''' </remarks>            
        Public Sub CalculatorMemoryClear()

            CalcDropDownHost.UltraCalculator.MemoryClear()
        End Sub

#End Region ' Calculator Methods

#Region "Methods"

#Region "OnBeforeDropDown"

        Protected Overrides Sub OnBeforeDropDown(ByVal sender As Object, ByVal args As CancelEventArgs)

            If Not CalcDropDownHost Is Nothing Then
                ' SupportThemes is copied onto the host and onto its inner drop-down just before
                ' the base drop-down processing runs. A change made since the last drop-down
                ' therefore takes effect on the next one.
                CalcDropDownHost.SupportThemes = SupportThemes
                If Not CalcDropDownHost.UltraCalculatorDropDown Is Nothing Then
                    CalcDropDownHost.UltraCalculatorDropDown.SupportThemes = SupportThemes
                End If
            End If
            MyBase.OnBeforeDropDown(sender, args)
        End Sub

#End Region ' OnBeforeDropDown

#Region "CreateOwner"

        Protected Overrides Function CreateOwner() As EmbeddableEditorOwnerBase
            ' The owner wraps this control, so embedded-editor queries are answered from its
            ' settings.
            Return New UltraCalculatorDropDownOwnerInfo(Me)
        End Function

#End Region ' CreateOwner

#Region "OnBeginInit"

        Protected Overrides Sub OnBeginInit()

            Dim isupportInitializable As System.ComponentModel.ISupportInitialize
            ' Reading CalcDropDownHost here creates the host if it does not exist yet, so the
            ' calculator always joins the same BeginInit/EndInit bracket as this control. The
            ' calculator's BeginInit runs before the base's, and in OnEndInit its EndInit also
            ' runs before the base's. The null check covers a host whose UltraCalculator is
            ' Nothing.
            isupportInitializable = Me.CalcDropDownHost.UltraCalculator
            If Not isupportInitializable Is Nothing Then

                isupportInitializable.BeginInit()
            End If

            MyBase.OnBeginInit()
        End Sub

#End Region

#Region "OnEndInit"

        Protected Overrides Sub OnEndInit()

            Dim isupportInitializable As System.ComponentModel.ISupportInitialize
            ' EndInit reaches the calculator before the base finishes initializing. Settings
            ' forwarded to the calculator while initializing are therefore completed there before
            ' this control completes.
            isupportInitializable = Me.CalcDropDownHost.UltraCalculator
            If Not isupportInitializable Is Nothing Then

                isupportInitializable.EndInit()
            End If

            MyBase.OnEndInit()
        End Sub

#End Region

#End Region ' Methods

    End Class

#End Region ' UltraCalculatorDropDown

#End Region

End Namespace
