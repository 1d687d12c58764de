Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization

Imports Infragistics.Shared


Namespace Infragistics.Win.UltraWinEditors.UltraWinCalc

    ''' <summary>
    ''' A windows forms control that can be used as a calculator.
    ''' </summary>
    <DefaultProperty("Buttons"), _
     ToolboxBitmap(GetType(UltraCalculator)), _
     Designer(GetType(UltraCalculatorDesigner), GetType(IDesigner)), _
     DefaultEvent("AfterCalculationComplete")> _
    Public Class UltraCalculator
        Implements IUltraLicensedComponent
        Implements System.ComponentModel.ISupportInitialize

#Region "Member Variables"

        ''' <summary>
        ''' Shared by the _showFocus initializer and ResetShowFocus.
        ''' </summary>
        Private Const showFocusDefault As Boolean = False

#End Region 'Member Variables

#Region "Events"

        ''' <summary>
        ''' Occurs when a calculator button is clicked.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalculator_E_BeforeButtonClicked"), _
         LocalizedCategory("LC_Action")> _
        Public Event BeforeButtonClicked As BeforeButtonClickedEventHandler

        ''' <summary>
        ''' Occurs after the calculator has recalculated values and updated its display.
        ''' </summary>
        <LocalizedCategory("LC_Action"), _
         LocalizedDescription("LD_UltraCalculator_E_AfterCalculationComplete")> _
        Public Event AfterCalculationComplete As EventHandler

        ''' <summary>
        ''' Occurs when determining if the calculator can be set to a pending calculation state.
        ''' </summary>
        <LocalizedCategory("LC_Action"), _
         LocalizedDescription("LD_UltraCalculator_E_BeforeCalculatePending")> _
        Public Event BeforeCalculatePending As BeforeCalculatePendingEventHandler

        ''' <summary>
        ''' Occurs after some event (i.e. BeforeCalculatePending) stops a calculation from occurring.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalculator_E_AfterCalculatePending"), _
         LocalizedCategory("LC_Action")> _
        Public Event AfterCalculatePending As EventHandler

        ''' <summary>
        ''' Occurs before a calculation is made based on internal stored values inside a the calculator engine.
        ''' </summary>
        <LocalizedCategory("LC_Action"), _
         LocalizedDescription("LD_UltraCalculator_E_BeforeCalculateImmediate")> _
        Public Event BeforeCalculateImmediate As BeforeCalculateImmediateEventHandler

        ''' <summary>
        ''' Occurs after a calculation is made based on internal stored values inside the calculator engine.
        ''' </summary>
        <LocalizedCategory("LC_Action"), _
         LocalizedDescription("LD_UltraCalculator_E_AfterCalculateImmediate")> _
        Public Event AfterCalculateImmediate As EventHandler

        ''' <summary>
        ''' Occurs when a calculation throws an overflow or divide-by-zero exception.  
        ''' </summary>
        <LocalizedCategory("LC_Action"), _
         LocalizedDescription("LD_UltraCalculator_E_DefaultCalculationFail")> _
        Public Event DefaultCalculationFail As BeforeDefaultCalculationFailEventHandler

        ''' <summary>
        ''' Occurs before a special action button (i.e. percent, memory functions, sqare root) is pressed.  
        ''' </summary>
        <LocalizedDescription("LD_UltraCalculator_E_BeforeActionButtonPressed"), _
         LocalizedCategory("LC_Action")> _
        Public Event BeforeActionButtonPressed As BeforeCalculateImmediateEventHandler

        ''' <summary>
        ''' Occurs after a special action button (i.e. percent, memory functions, sqare root) is pressed.  
        ''' </summary>
        <LocalizedCategory("LC_Action"), _
         LocalizedDescription("LD_UltraCalculator_E_AfterActionButtonPressed")> _
        Public Event AfterActionButtonPressed As EventHandler

        ''' <summary>
        ''' Occurs after a calculator button is clicked and handled.  
        ''' </summary>
        <LocalizedCategory("LC_Action"), _
         LocalizedDescription("LD_UltraCalculator_E_AfterButtonClicked")> _
        Public Event AfterButtonClicked As CalculatorButtonEventHandler

#End Region 'Events

#Region "Constants for basic layout"
        ''' <summary>
        ''' Indices in the button collection of buttons in the basic theme's Memory 
        ''' Operations grouping.
        ''' </summary>
        Friend Const BasicMemoryButtonFirst As Integer = 0
        ''' <summary>
        ''' Ranges are inclusive: memory 0 to 3, standard 4 to 23, custom 24 to 31 and special 32 to
        ''' 34, 35 buttons in all. They must match the order InitializeBasicButtonCollection adds
        ''' buttons and the entries of BasicButtonLayout.
        ''' </summary>
        Friend Const BasicMemoryButtonLast As Integer = 3

        ''' <summary>
        ''' Indices in the button collection of buttons in the basic theme's Standard 
        ''' Button grouping.
        ''' </summary>
        Friend Const BasicStandardButtonFirst As Integer = 4
        Friend Const BasicStandardButtonLast As Integer = 23

        ''' <summary>
        ''' Indices in the button collection of buttons in the basic theme's Custom Button 
        ''' grouping.
        ''' </summary>
        Friend Const BasicCustomButtonFirst As Integer = 24
        Friend Const BasicCustomButtonLast As Integer = 31

        ''' <summary>
        ''' Indices in the button collection of buttons in the basic theme's Special Button 
        ''' Button grouping.
        ''' </summary>
        Friend Const BasicSpecialButtonFirst As Integer = 32
        Friend Const BasicSpecialButtonLast As Integer = 34

        ''' <summary>
        ''' Clear, Clear Entry and Backspace are the three special buttons, listed from the top of
        ''' that range down.
        ''' </summary>
        Friend Const BasicClearButton As Integer = 34
        Friend Const BasicClearEntryButton As Integer = 33
        Friend Const BasicBackspaceButton As Integer = 32

        ''' <summary>
        ''' Special entries of the basic button layout matrix.
        ''' </summary>
        Private Const EditAreaIndex As Integer = -3
        ''' <summary>
        ''' Negative so that no special entry can match a position in Buttons.
        ''' </summary>
        Private Const MemoryIndicatorIndex As Integer = -2
        ''' <summary>
        ''' Must stay -1: NavigateChildren tests for empty cells with the literal -1, and the layout
        ''' writes -1 directly. All three special entries are negative, so none of them can equal a
        ''' collection index.
        ''' </summary>
        Private Const EmptySpaceIndex As Integer = -1
#End Region

#Region "PushButton"

        ''' <summary>
        ''' Activates a button according to a string, lookint at the buttons semantic key, "*" 
        ''' for Times, ":c" for Clear, etc.
        ''' </summary>
        ''' <param name="key">Semantic key name, across locales</param>
        Public Sub PushButton(ByVal key As String)
            ' GetButtonFromKey yields Nothing when no button has this Key, and that Nothing is
            ' passed on unchanged.
            PushButton(GetButtonFromKey(key))
        End Sub


        ''' <summary>
        ''' Pushes on a button on a calculator.
        ''' </summary>
        ''' <param name="button">Button to push on</param>
        Friend Sub PushButton(ByVal button As CalculatorButton)
            ' The memory indicator text is compared before and after the push, so the element tree
            ' is redrawn only when the indicator appears or disappears; the number itself is
            ' updated through Text. Storing into empty memory changes "" to "M" and redraws;
            ' storing again leaves "M" and skips the redraw.
            Dim original As String = GetMemoryText()

            DefaultCalculatorEngine.PushButton(button)
            Text = DefaultCalculatorEngine.DisplayString

            If original <> GetMemoryText() Then
                ControlUIElement.DirtyChildElements(True)
            End If
        End Sub

#End Region

#Region "ParseString"

        ''' <summary>
        ''' Parses a string, converting it into a series of button pushes.
        ''' </summary>
        ''' <param name="text">string to parse.  Characters should be ones in your current locale that 
        ''' the user would use to perform a calculation.
        ''' </param>
        Public Sub ParseString(ByVal text As String)
            ' Parsing always starts from a cleared engine, so the result depends only on text and
            ' not on what was shown before. Text is not refreshed here; it changes only when a key
            ' is pushed below or when the parse-error handler supplies new text.
            DefaultCalculatorEngine.ClearAll()

            Dim keys() As String = SplitParseString(text)

            ' Nothing means the splitter met a character it could not place. When HandleParseError
            ' returns False the display text is left as it was.
            If keys Is Nothing Then
                Dim newDisplayText As String = String.Empty

                If DefaultCalculatorEngine.HandleParseError(text, newDisplayText) Then
                    Me.Text = newDisplayText

                    If Not Me.UIElement Is Nothing Then
                        Me.UIElement.DirtyChildElements(True)
                    End If
                End If
                Exit Sub
            End If

            Dim button As CalculatorButton = Nothing
            Dim i As Integer

            ' Each key goes through the same path as a clicked button.
            For i = 0 To keys.GetUpperBound(0)
                button = GetButtonFromKey(keys(i))

                ' An unknown key ends parsing. Keys already pushed stay applied and the remaining
                ' ones are dropped.
                If button Is Nothing Then
                    Exit Sub
                End If

                OnCalcButtonClick(button)
            Next
        End Sub


#End Region

#Region "Clear, ClearEntry, Backspace"


        ''' <summary>
        ''' Clears the calculator.
        ''' </summary>
        Public Sub Clear()
            ' Text is refreshed after each engine call so the display follows the engine;
            ' ClearEntry and BackSpace below do the same.
            DefaultCalculatorEngine.ClearAll()
            Text = DefaultCalculatorEngine.DisplayString
        End Sub


        ''' <summary>
        ''' Press the clear entry button as if it was physically pushed by the user.
        ''' </summary>
        Public Sub ClearEntry()
            DefaultCalculatorEngine.ClearEntry()
            Text = DefaultCalculatorEngine.DisplayString
        End Sub

        ''' <summary>
        ''' Press the backspace button as if it was physically pushed by the user.
        ''' </summary>
        Public Sub BackSpace()
            DefaultCalculatorEngine.BackSpace()
            Text = DefaultCalculatorEngine.DisplayString
        End Sub

#End Region

#Region "ShowFocus"

        ''' <summary>
        ''' Determines whether the calculator will show when it has focus.
        ''' </summary>
        <LocalizedDescription("LDR_UltraCalculator_P_ShowFocus"), _
         LocalizedCategory("LC_Appearance")> _
        Public Property ShowFocus() As Boolean
            Get
                Return _showFocus
            End Get
            Set(ByVal Value As Boolean)
                _showFocus = Value
            End Set
        End Property

#Region "ShouldSerialize, Reset"

        ''' <summary>
        ''' Resets the ShowFocus property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetShowFocus()
            _showFocus = showFocusDefault
        End Sub

#End Region 'ShouldSerialize, Reset

#End Region

#Region "HasCalculationErrorOccured"

        ''' <summary>
        ''' Determines if an exception was caught during the last calculation, or if a calculation should not have taken place (division by 0).
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
         Browsable(False)> _
        Protected Friend ReadOnly Property HasCalculationErrorOccured() As Boolean
            Get
                Return DefaultCalculatorEngine.HasErrorOccurred
            End Get
        End Property

#End Region

#Region "BackgroundImage,BackColor, ForeColor, Font"

        ''' <summary>
        ''' Overridden. Background image won't work for now.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced), _
         Browsable(False)> _
        Overrides Property BackgroundImage() As System.Drawing.Image
            Get
                ' Hidden from the property grid and IntelliSense only; as with BackColor,
                ' ForeColor and Font below, the value still reaches the base control.
                Return MyBase.BackgroundImage
            End Get
            Set(ByVal Value As System.Drawing.Image)
                MyBase.BackgroundImage = Value
            End Set
        End Property


        ''' <summary>
        ''' Overridden. BackColor cannot be set on a calculator control.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced), _
         Browsable(False)> _
        Overrides Property BackColor() As System.Drawing.Color
            Get
                Return MyBase.BackColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                MyBase.BackColor = Value
            End Set
        End Property

        ''' <summary>
        ''' Overridden. ForeColor cannot be set on a calculator control.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced), _
         Browsable(False)> _
        Overrides Property ForeColor() As System.Drawing.Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                MyBase.ForeColor = Value
            End Set
        End Property

        ''' <summary>
        ''' Overridden. Text font should be set via the editbox appearance.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced), _
         Browsable(False)> _
        Public Overrides Property Font() As System.Drawing.Font
            Get
                Return MyBase.Font
            End Get
            Set(ByVal value As System.Drawing.Font)
                MyBase.Font = value
            End Set
        End Property

#End Region 'BackgroundImage,BackColor, ForeColor, Font

#Region "DisplayValue"

        ''' <summary>
        ''' Returns a decimal representation of the current string that is being shown as an 
        ''' output of the calculator.
        ''' </summary>
        <RefreshProperties(RefreshProperties.All), _
         LocalizedDescription("LDR_UltraCalculator_P_DisplayValue"), _
         LocalizedCategory("LC_Appearance"), _
         Browsable(False)> _
        Public ReadOnly Property DisplayValue() As Decimal
            Get
                ' Read from the engine, not parsed from Text, so text written directly to Text
                ' does not affect it.
                Return DefaultCalculatorEngine.DisplayValue
            End Get
        End Property


        ''' <summary>
        ''' Translates the current displayed numeric state of the control into a string
        ''' used to change the current state.
        ''' </summary>
        <LocalizedDescription("LDR_UltraCalculator_P_DisplayValue"), _
         LocalizedCategory("LC_Appearance"), _
         Browsable(False)> _
        Public ReadOnly Property DisplayString() As String
            Get
                Return DefaultCalculatorEngine.DisplayString
            End Get
        End Property

#End Region 'DisplayValue

#Region "Text"

        ''' <summary>
        ''' Returns or sets the text to be displayed for the calculator.
        ''' </summary>
        <Browsable(False), _
         RefreshProperties(RefreshProperties.All), _
         LocalizedDescription("LDR_UltraCalculator_P_Text"), _
         LocalizedCategory("LC_Appearance")> _
        Public Overrides Property Text() As String
            Get
                ' The text lives in the display's text element, not in the base Control.Text.
                ' Reading it creates the main UI element if it does not exist yet.
                Return Me.UltraCalculatorUIElement.TextElement.Text
            End Get
            Set(ByVal Value As String)
                ' TextChanged is raised only on a real change, so the many places that reassign
                ' DisplayString after each engine call do not raise it repeatedly.
                If Not Me.UltraCalculatorUIElement.TextElement.Text = Value Then
                    Me.UltraCalculatorUIElement.TextElement.Text = Value

                    MyBase.OnTextChanged(New EventArgs())
                End If
            End Set
        End Property

#End Region 'Text

#Region "MemoryDisplayText"

        ''' <summary>
        ''' The default "M" is repeated in ShouldSerializeMemoryDisplayText and
        ''' ResetMemoryDisplayText. All three must agree, or the designer will serialize the default
        ''' or reset to a different value.
        ''' </summary>
        Dim memoryText As String = "M"

        ''' <summary>
        ''' Sets the character representing whether or not the calculator has a value stored in its memory.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
         LocalizedDescription("LDR_UltraCalculator_P_MemoryText")> _
        Public Property MemoryDisplayText() As String
            Get
                Return memoryText
            End Get
            Set(ByVal Value As String)
                memoryText = Value
                ' The indicator is drawn from this text, so the elements are redrawn at once.
                ' UIElement is never Nothing here, because ControlUIElement creates the element on
                ' demand.
                Me.UIElement.DirtyChildElements(True)
            End Set
        End Property


#Region "ShouldSerialize, Reset"

        ''' <summary>
        ''' Returns true if the MemoryDisplayText property has been changed.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeMemoryDisplayText() As Boolean
            Return Not Me.memoryText = "M"
        End Function

        ''' <summary>
        ''' Resets the MemoryDisplayText property back to its desfault value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMemoryDisplayText()
            Me.memoryText = "M"
            Me.ControlUIElement.DirtyChildElements(True)
        End Sub

#End Region 'ShouldSerialize, Reset

#End Region 'MemoryDisplayText

#Region "AutoDetectDecimalSymbol"

        ''' <summary>
        ''' Returns or sets a boolean value that determines whether or not the control will
        ''' auto-detect a locale-specific decimal symbol.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalculator_P_AutoDetectDecimalSymbol"), _
         LocalizedCategory("LC_Behavior"), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property AutoDetectDecimalSymbol() As Boolean
            Get
                Return DefaultCalculatorEngine.AutoDetectDecimalSymbol
            End Get
            Set(ByVal Value As Boolean)
                DefaultCalculatorEngine.AutoDetectDecimalSymbol = Value
            End Set
        End Property

#Region "ShouldSerialize, Reset"

        ''' <summary>
        ''' Returns whether or not to serialize the control's AutoDetectDecimalSymbol
        ''' property. It should only serialize if it is not set to a custom value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeAutoDetectDecimalSymbol() As Boolean
            Return DefaultCalculatorEngine.ShouldSerializeAutoDetectDecimalSymbol()
        End Function


        ''' <summary>
        ''' Resets the AutoDetectDecimalSymbol property to its default value. If AutoDetectDecimalSymbol 
        ''' is set to a custom value (auto-detection is off), the property is reset to true.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAutoDetectDecimalSymbol()
            DefaultCalculatorEngine.ResetAutoDetectDecimalSymbol()
        End Sub

#End Region 'ShouldSerialize, Reset

#End Region 'AutoDetectDecimalSymbol

#Region "DecimalSymbol"

        ''' <summary>
        ''' Returns or sets the decimal symbol (DecimalSymbol) that is used by the control.
        ''' </summary>
        ''' <remarks>
        ''' If AutoDetectDecimalSymbol is enabled, the DecimalSymbol is set based on the current thread 
        ''' thread, and can not be set in code.
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), _
         LocalizedDescription("LDR_UltraCalculator_P_DecimalSymbol")> _
        Public Property DecimalSymbol() As String
            Get
                Return DefaultCalculatorEngine.DecimalSymbol
            End Get
            Set(ByVal Value As String)
                ' Only the designer rejects a manual symbol while auto-detection is on; at run
                ' time the value goes to the engine. Between BeginInit and EndInit, while
                ' designer-generated code is loading, the check is skipped. The order in which
                ' AutoDetectDecimalSymbol and DecimalSymbol are restored therefore does not
                ' matter.
                If Me.AutoDetectDecimalSymbol AndAlso _
                    Me.DesignMode AndAlso _
                    Not Me.isInitializing Then
                    Throw New Exception(SR.GetString("LE_UltraCalculator_Exception_DecimalSymbol"))
                End If

                DefaultCalculatorEngine.DecimalSymbol = Value
                ' The display is rebuilt so the current number shows with the new symbol.
                Text = DefaultCalculatorEngine.DisplayString
            End Set
        End Property

#Region "ShouldSerialize, Reset"

        ''' <summary>
        ''' Returns whether or not to serialize the control's DecimalSymbol
        ''' property. It should only serialize if it is not set to a custom value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeDecimalSymbol() As Boolean
            Return DefaultCalculatorEngine.ShouldSerializeDecimalSymbol()
        End Function


        ''' <summary>
        ''' Resets the Decimal property to its default value based on the Regional 
        ''' and Language settings of the Control Panel on the current computer.
        ''' If AutoDetectDecimalSymbol is disabled, the DecimalSymbol is reset based on the 
        ''' current thread.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDecimalSymbol()
            DefaultCalculatorEngine.ResetDecimalSymbol()
        End Sub

#End Region 'ShouldSerialize, Reset

#End Region 'DecimalSymbol

#Region "AutoDetectGroupSymbol"

        ''' <summary>
        ''' Returns or sets a boolean value that determines whether or not the control will
        ''' auto-detect a locale-specific group symbol.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalculator_P_AutoDetectGroupSymbol"), _
         LocalizedCategory("LC_Behavior"), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property AutoDetectGroupSymbol() As Boolean
            Get
                Return DefaultCalculatorEngine.AutoDetectGroupSymbol
            End Get
            Set(ByVal Value As Boolean)
                DefaultCalculatorEngine.AutoDetectGroupSymbol = Value
            End Set
        End Property


#Region "ShouldSerialize, Reset"

        ''' <summary>
        ''' Returns whether or not to serialize the control's AutoDetectGroupSymbol
        ''' property. It should only serialize if it is not set to a custom value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeAutoDetectGroupSymbol() As Boolean
            Return DefaultCalculatorEngine.ShouldSerializeAutoDetectGroupSymbol()
        End Function


        ''' <summary>
        ''' Resets the AutoDetectGroupSymbol property to its default value. If AutoDetectGroupSymbol 
        ''' is set to a custom value (auto-detection is off), the property is reset to true.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAutoDetectGroupSymbol()
            DefaultCalculatorEngine.ResetAutoDetectGroupSymbol()
        End Sub

#End Region 'ShouldSerialize, Reset

#End Region 'AutoDetectGroupSymbol

#Region "GroupSymbol"

        ''' <summary>
        ''' Returns or sets the group symbol (GroupSymbol) that is used by the control. If
        ''' DigitGrouping is enabled, then the elements of the number will be separated by GroupSymbol.
        ''' </summary>
        ''' <remarks>
        ''' If AutoDetectGroupSymbol is enabled, the GroupSymbol is set based on the current thread,
        ''' and can not be set in code.
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), _
         LocalizedDescription("LDR_UltraCalculator_P_DecimalSymbol")> _
        Public Property GroupSymbol() As String
            Get
                Return DefaultCalculatorEngine.GroupSymbol
            End Get
            Set(ByVal Value As String)
                ' Same rule as DecimalSymbol: the check applies in the designer only and is
                ' skipped during initialization.
                If Me.AutoDetectGroupSymbol AndAlso _
                    Me.DesignMode AndAlso _
                    Not Me.isInitializing Then
                    Throw New Exception(SR.GetString("LE_UltraCalculator_Exception_GroupSymbol"))
                End If

                DefaultCalculatorEngine.GroupSymbol = Value
            End Set
        End Property


#Region "ShouldSerialize, Reset"

        ''' <summary>
        ''' Returns whether or not to serialize the control's GroupSymbol
        ''' property. It should only serialize if it is not set to a custom value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeGroupSymbol() As Boolean
            Return DefaultCalculatorEngine.ShouldSerializeGroupSymbol()
        End Function


        ''' <summary>
        ''' Resets the GroupSymbol property to its default value based on the Regional 
        ''' and Language settings of the Control Panel on the current computer.
        ''' If AutoDetectGroupSymbol is disabled, the GroupSymbol is reset based on the 
        ''' current thread.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetGroupSymbol()
            DefaultCalculatorEngine.ResetGroupSymbol()
        End Sub

#End Region 'ShouldSerialize, Reset

#End Region 'GroupSymbol

#Region "DigitGrouping"

        ''' <summary>
        ''' Determines whether or not the control will allow for comma separation between
        ''' elements of a number.
        ''' </summary>
        <LocalizedDescription("LDR_UltraCalculator_P_DigitGrouping"), _
         LocalizedCategory("LC_Appearance")> _
        Public Property DigitGrouping() As Boolean
            Get
                Return DefaultCalculatorEngine.DigitGrouping
            End Get
            Set(ByVal Value As Boolean)
                DefaultCalculatorEngine.DigitGrouping = Value
            End Set
        End Property


#Region "ShouldSerialize, Reset"

        ''' <summary>
        ''' Returns whether or not to serialize the control's DigitGrouping property.
        ''' It should only serialize if it is not set to a custom value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeDigitGrouping() As Boolean
            Return DefaultCalculatorEngine.ShouldSerializeDigitGrouping()
        End Function


        ''' <summary>
        ''' Resets the DigitGrouping property back to its default value based on the Regional 
        ''' and Language settings of the Control Panel on the current computer.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDigitGrouping()
            DefaultCalculatorEngine.ResetDigitGrouping()
        End Sub

#End Region 'ShouldSerialize, Reset

#End Region 'DigitGrouping

#Region "GroupSize"


        ''' <summary>
        ''' Determines how many characters are in each group separated by the GroupSymbol. A common 
        ''' group size is three (1,000,000).
        ''' </summary>
        <LocalizedDescription("LD_UltraCalculator_P_GroupSize"), _
         LocalizedCategory("LC_Behavior")> _
        Public Property GroupSize() As Integer
            Get
                Return DefaultCalculatorEngine.GroupSize
            End Get

            Set(ByVal Value As Integer)
                DefaultCalculatorEngine.GroupSize = Value
                ' The display is rebuilt so the current number reflects the new group size.
                Text = DefaultCalculatorEngine.DisplayString
            End Set
        End Property

#Region "ShouldSerialize, Reset"

        ''' <summary>
        ''' Returns whether or not to serialize the control's GroupSize property.
        ''' It should only serialize if it is not set to a custom value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeGroupSize() As Boolean
            Return DefaultCalculatorEngine.ShouldSerializeGroupSize()
        End Function


        ''' <summary>
        ''' Resets the GroupSize property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetGroupSize()
            DefaultCalculatorEngine.ResetGroupSize()
        End Sub

#End Region 'ShouldSerialize, Reset

#End Region 'GroupSize

#Region "GetDefaultSize"

        ''' <summary>
        ''' Overridden. Returns the default size of a calculator.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultSize() As Size
            Get
                ' In pixels, 256 wide by 216 high.
                Return New Size(256, 216)
            End Get
        End Property

#End Region

#Region "Buttons"

        ''' <summary>
        ''' Collection of buttons that can handle functions inside the calculator.
        ''' </summary>
        <LocalizedDescription("LDR_UltraCalculator_P_Buttons"), _
         LocalizedCategory("LC_Appearance"), _
         Editor(GetType(System.Drawing.Design.UITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Buttons() As CalculatorButtonCollection
            Get
                ' _buttons must be assigned before InitializeBasicButtonCollection, which reads
                ' Buttons again; otherwise the getter would recurse. The change handler is
                ' attached first, but OnSubObjectPropChanged ignores notifications until the
                ' handle exists.
                If Me._buttons Is Nothing Then
                    Me._buttons = New CalculatorButtonCollection(Me)

                    AddHandler Me._buttons.SubObjectPropChanged, SubObjectPropChangeHandler

                    InitializeBasicButtonCollection()
                End If

                Return Me._buttons
            End Get
        End Property

#End Region

#Region "CalculatorStyle"

        ''' <summary>
        ''' Determines the predefined layout strategy for the UI and functionality.
        ''' </summary>
        <Browsable(False), _
         DefaultValue(Global.Infragistics.Win.UltraWinEditors.UltraWinCalc.CalculatorStyle.Basic), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
         LocalizedDescription("LD_UltraCalculator_P_CalculatorStyle"), _
         LocalizedCategory("LC_Appearance"), _
         EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Property CalculatorStyle() As CalculatorStyle
            Get
                Return _calculatorStyle
            End Get
            Set(ByVal Value As CalculatorStyle)
                _calculatorStyle = Value
            End Set
        End Property
        Private _calculatorStyle As CalculatorStyle = Global.Infragistics.Win.UltraWinEditors.UltraWinCalc.CalculatorStyle.Basic

#End Region 'CalculatorStyle

#Region "Border Style"
        ''' <summary>
        ''' Gets or sets the style of the borders for this element. If Default (the 
        ''' default value) then the parent's style is in effect.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalculator_P_BorderStyle"), _
         LocalizedCategory("LC_Appearance"), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me._borderStyle
            End Get
            Set(ByVal Value As UIElementBorderStyle)
                Me._borderStyle = Value

                Me.UltraCalculatorUIElement.DirtyChildElements(True)

                Me.NotifyPropChange(PropertyID.BorderStyle)
            End Set
        End Property
        Private _borderStyle As UIElementBorderStyle = UIElementBorderStyle.Default

        ''' <summary>
        ''' Resets the BorderStyle property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetBorderStyle()
            Me._borderStyle = UIElementBorderStyle.Default
            Me.ControlUIElement.DirtyChildElements(True)
        End Sub

        ''' <summary>
        ''' Returns true if the BorderStyle property has been changed.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeBorderStyle() As Boolean
            Return Not (Me._borderStyle = UIElementBorderStyle.Default)
        End Function
#End Region 'Border Style

#Region "Show Buttons"

        ''' <summary>
        ''' Hides the memory buttons if the CalculatorStyle is set to Basic.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalculator_P_ShowMemoryButtons"), _
         LocalizedCategory("LC_Appearance"), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ShowMemoryButtons() As Boolean
            Get
                Return Me._showMemoryButtons
            End Get
            Set(ByVal Value As Boolean)
                Me._showMemoryButtons = Value

                Me.UltraCalculatorUIElement.DirtyChildElements(True)
            End Set
        End Property
        Private _showMemoryButtons As Boolean = True

        ''' <summary>
        ''' Hides the custom buttons if the CalculatorStyle is set to Basic.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalculator_P_ShowCustomButtons"), _
         LocalizedCategory("LC_Appearance"), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ShowCustomButtons() As Boolean
            Get
                Return Me._showCustomButtons
            End Get
            Set(ByVal Value As Boolean)
                Me._showCustomButtons = Value

                Me.UltraCalculatorUIElement.DirtyChildElements(True)
            End Set
        End Property
        Private _showCustomButtons As Boolean = False

#Region "ShouldSerialize, Reset"

        ''' <summary>
        ''' Returns whether or not to serialize the control's ShowMemoryButtons
        ''' property. It should only serialize if it is not set to a custom value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeShowMemoryButtons() As Boolean
            Dim defaultValue As Boolean = True

            Return Me._showMemoryButtons <> defaultValue
        End Function


        ''' <summary>
        ''' Resets the ShowMemoryButtons property. to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetShowMemoryButtons()
            ' Acts only when the value differs from the default, so resetting an unchanged
            ' property raises no notification. The default True must match the field initializer
            ' and ShouldSerializeShowMemoryButtons.
            If Not Me._showMemoryButtons Then
                Me._showMemoryButtons = True

                Me.NotifyPropChange(PropertyID.ShowMemoryButtons)

                Me.ControlUIElement.DirtyChildElements(True)
            End If
        End Sub


        ''' <summary>
        ''' Resets the ShowCustomButtons property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetShowCustomButtons()
            ' The default False must match the field initializer.
            If Me._showCustomButtons Then
                Me._showCustomButtons = False

                Me.NotifyPropChange(PropertyID.ShowCustomButtons)

                Me.ControlUIElement.DirtyChildElements(True)
            End If
        End Sub

#End Region 'ShouldSerialize, Reset

#End Region 'Show Buttons

#Region "Appearance Property and HasAppearance"

#Region "ShouldSerialize, Reset"

        ''' <summary>
        ''' Resets the Appearance property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppearance()
            If HasAppearance Then
                Me.appearanceHolder.Reset()

                Me.UltraCalculatorUIElement.DirtyChildElements(True)

                Me.NotifyPropChange(PropertyID.Appearance)
            End If
        End Sub


        ''' <summary>
        ''' Resets the ButtonHotTrackingAppearance property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetButtonHotTrackingAppearance()
            If HasButtonHotTrackingAppearance Then
                Me.ButtonHotTrackingAppearance.Reset()

                Me.UltraCalculatorUIElement.DirtyChildElements(True)

                Me.NotifyPropChange(PropertyID.Appearance)
            End If
        End Sub


        ''' <summary>
        ''' Resets the ButtonAppearance property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetButtonAppearance()
            If HasButtonAppearance Then
                Me.buttonAppearanceHolder.Reset()

                Me.UltraCalculatorUIElement.DirtyChildElements(True)

                Me.NotifyPropChange(PropertyID.Appearance)
            End If
        End Sub


        ''' <summary>
        ''' Resets the EditAppearance property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetEditAppearance()
            If HasEditAppearance Then
                Me.editAppearanceHolder.Reset()

                Me.UltraCalculatorUIElement.DirtyChildElements(True)

                Me.NotifyPropChange(PropertyID.Appearance)
            End If
        End Sub

        ''' <summary>
        ''' Returns true if the Appearance property has been changed.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeAppearance() As Boolean
            Return Me.HasAppearance AndAlso _
                   Me.appearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Returns true if the ButtonHotTrackingAppearance property has been changed.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeButtonHotTrackingAppearance() As Boolean
            Return Me.HasButtonHotTrackingAppearance AndAlso _
                   Me.buttonHotTrackingAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Returns true if the ButtonAppearance property has been changed.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeButtonAppearance() As Boolean
            Return Me.HasButtonAppearance AndAlso _
                   Me.buttonAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Returns true if the EditAppearance property has been changed.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Function ShouldSerializeEditAppearance() As Boolean
            Return Me.HasEditAppearance AndAlso _
                   Me.editAppearanceHolder.ShouldSerialize()
        End Function

#End Region 'ShouldSerialize, Reset

        ''' <summary>
        ''' Returns true if the Appearance property has been set, otherwise returns false.
        ''' </summary>
        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                Return Not Me.appearanceHolder Is Nothing AndAlso _
                    Me.appearanceHolder.HasAppearance
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the ButtonAppearance property has been set, otherwise returns false.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
         Browsable(False)> _
        Public ReadOnly Property HasButtonAppearance() As Boolean
            Get
                Return Not Me.buttonAppearanceHolder Is Nothing AndAlso _
                    Me.buttonAppearanceHolder.HasAppearance
            End Get
        End Property


        ''' <summary>
        ''' Returns true if the EditAppearance property has been set, otherwise returns false.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
         Browsable(False)> _
        Public ReadOnly Property HasEditAppearance() As Boolean
            Get
                Return Not Me.editAppearanceHolder Is Nothing AndAlso Me.editAppearanceHolder.HasAppearance
            End Get
        End Property


        ''' <summary>
        ''' Returns true if the ButtonHotTrackingAppearance property has been set, otherwise returns false.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
         Browsable(False)> _
        Public ReadOnly Property HasButtonHotTrackingAppearance() As Boolean
            Get
                Return Not Me.buttonHotTrackingAppearanceHolder Is Nothing AndAlso Me.buttonHotTrackingAppearanceHolder.HasAppearance
            End Get
        End Property


        ''' <summary>
        ''' Returns a reference to the Appearance object used by the UltraCalculator object to store
        ''' property values that can be inherited by its sub objects.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
         LocalizedDescription("LD_UltraCalculator_P_Appearance"), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property Appearance() As AppearanceBase
            Get
                ' The holder is created on first read and hooked to change notifications once.
                ' HasAppearance does not create it, so ShouldSerialize and Reset leave an
                ' untouched appearance uncreated.
                If Me.appearanceHolder Is Nothing Then
                    Me.appearanceHolder = New AppearanceHolder()

                    AddHandler appearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                End If

                Return Me.appearanceHolder.Appearance
            End Get

            Set(ByVal Value As Infragistics.Win.AppearanceBase)
                ' Assigning the object that is already held does nothing and raises no
                ' notification. A missing holder, or one without an appearance, always takes the
                ' value.
                If Me.appearanceHolder Is Nothing OrElse _
                    Not Me.appearanceHolder.HasAppearance OrElse _
                    (Not Value Is Me.appearanceHolder.Appearance) Then

                    If Me.appearanceHolder Is Nothing Then
                        Me.appearanceHolder = New AppearanceHolder()

                        AddHandler Me.appearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                    End If

                    Me.appearanceHolder.Appearance = Value

                    Me.NotifyPropChange(PropertyID.Appearance)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets an Appearance object that is used to resolve settings related
        ''' to buttons when they are hot tracked. Specific settings of the Appearance are used 
        ''' only if the corresponding property is not set directly on the buttons.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
         LocalizedDescription("LD_UltraCalculator_P_ButtonHotTrackingAppearance"), _
         LocalizedCategory("LC_Appearance")> _
        Public Property ButtonHotTrackingAppearance() As AppearanceBase
            Get
                If Me.buttonHotTrackingAppearanceHolder Is Nothing Then
                    Me.buttonHotTrackingAppearanceHolder = New AppearanceHolder()

                    AddHandler Me.buttonHotTrackingAppearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                End If

                Return Me.buttonHotTrackingAppearanceHolder.Appearance
            End Get

            Set(ByVal Value As Infragistics.Win.AppearanceBase)
                If Me.buttonHotTrackingAppearanceHolder Is Nothing OrElse _
                    Not Me.buttonHotTrackingAppearanceHolder.HasAppearance OrElse _
                    ( _
                        Not Value Is Me.buttonHotTrackingAppearanceHolder.Appearance _
                    ) Then

                    If Me.buttonHotTrackingAppearanceHolder Is Nothing Then
                        Me.buttonHotTrackingAppearanceHolder = New AppearanceHolder()

                        AddHandler Me.buttonHotTrackingAppearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                    End If

                    Me.buttonHotTrackingAppearanceHolder.Appearance = Value

                    Me.NotifyPropChange(PropertyID.Appearance)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets an Appearance object that is used to resolve settings related
        ''' to buttons. Specific settings of the Appearance are used only if the corresponding 
        ''' property is not set directly on the buttons.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
         LocalizedDescription("LD_UltraCalculator_P_ButtonAppearance"), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ButtonAppearance() As AppearanceBase
            Get
                If Me.buttonAppearanceHolder Is Nothing Then
                    Me.buttonAppearanceHolder = New AppearanceHolder()

                    AddHandler Me.buttonAppearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                End If

                Return Me.buttonAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                If Me.buttonAppearanceHolder Is Nothing OrElse _
                    Not Me.buttonAppearanceHolder.HasAppearance OrElse _
                    Not Value Is Me.buttonAppearanceHolder.Appearance Then

                    If Me.buttonAppearanceHolder Is Nothing Then
                        Me.buttonAppearanceHolder = New AppearanceHolder()

                        AddHandler Me.buttonAppearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                    End If

                    Me.buttonAppearanceHolder.Appearance = Value

                    Me.NotifyPropChange(PropertyID.Appearance)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Returns or sets an EditboxAppearance object that is used to resolve settings related
        ''' to editboxes. Specific settings of the EditboxAppearance are used only if the corresponding property is
        ''' not set directly on the buttons.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalculator_P_EditAppearance"), _
         LocalizedCategory("LC_Appearance"), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property EditAppearance() As AppearanceBase
            Get
                If Me.editAppearanceHolder Is Nothing Then
                    Me.editAppearanceHolder = New AppearanceHolder()

                    AddHandler Me.editAppearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                End If

                Return Me.editAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                If Me.editAppearanceHolder Is Nothing OrElse _
                    Not Me.editAppearanceHolder.HasAppearance OrElse _
                    Not Value Is Me.editAppearanceHolder.Appearance Then

                    If Me.editAppearanceHolder Is Nothing Then
                        Me.editAppearanceHolder = New AppearanceHolder()

                        AddHandler Me.editAppearanceHolder.SubObjectPropChanged, SubObjectPropChangeHandler
                    End If

                    Me.editAppearanceHolder.Appearance = Value

                    Me.NotifyPropChange(PropertyID.Appearance)
                End If
            End Set
        End Property

        Private appearanceHolder As AppearanceHolder = Nothing
        Private buttonAppearanceHolder As AppearanceHolder = Nothing
        Private editAppearanceHolder As AppearanceHolder = Nothing
        Private buttonHotTrackingAppearanceHolder As AppearanceHolder = Nothing

#End Region 'Appearance Property and HasAppearance

#Region "Memory Member Variables"

        Private _defaultCalculatorEngine As CalculatorEngine = Nothing
        Private _subObjectPropChangeHandler As SubObjectPropChangeEventHandler = Nothing
        Private _license As UltraLicense = Nothing

#End Region 'Memory Member Variables

#Region "UltraCalculatorDropDown"

        ''' <summary>
        ''' Reference to the control's dropdown (if in Calculator/Calendar user interface style for a UltraComboEditor or UltraDropDownEditor) to which
        ''' this calculator belongs.
        ''' </summary>
        Friend ReadOnly Property UltraCalculatorDropDown() As UltraCalculatorDropDown
            Get
                Return Me._ultraCalculatorDropDown
            End Get
        End Property
        Private _ultraCalculatorDropDown As UltraCalculatorDropDown = Nothing

#End Region 'UltraCalculatorDropDown

#Region "IsDesignMode"

        ''' <summary>
        ''' Returns true if the control is in design mode.
        ''' </summary>
        Friend ReadOnly Property IsDesignMode() As Boolean
            Get
                Return MyBase.DesignMode
            End Get
        End Property

#End Region 'IsDesignMode

#Region "Constructor"

        ''' <summary>
        ''' Initializes an instance of a calculator control.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            Try
                ' LicenseManager.Validate throws a LicenseException when no license is granted,
                ' and only FileNotFoundException is caught here. TryCast leaves _license as
                ' Nothing when the returned license is not an UltraLicense.
                Me._license = TryCast(System.ComponentModel.LicenseManager.Validate(GetType(UltraCalculator), Me), UltraLicense)
            Catch ex As System.IO.FileNotFoundException
                'Microsoft uses FileNotFoundException to indicate no OleTypeLibConverter was found. At this time do nothing.
            End Try

            ' This call is required by the Windows.Forms Form Designer.
            Me.InitializeComponent()

            ' Add any initialization after the InitializeComponent() call

        End Sub


        ''' <summary>
        ''' Initializes an instance of a calculator control.
        ''' </summary>
        Friend Sub New(ByVal ultraCalculatorDropDown As UltraCalculatorDropDown)
            MyBase.New()

            Me._ultraCalculatorDropDown = ultraCalculatorDropDown

            ' A calculator hosted in a dropdown cannot take focus. No license is validated on this
            ' path, so _license stays Nothing.
            Me.SetStyle(System.Windows.Forms.ControlStyles.Selectable, False)

            ' This call is required by the Windows.Forms Form Designer.
            Me.InitializeComponent()

            ' Add any initialization after the InitializeComponent() call

        End Sub

#End Region

#Region "Calculator Engine Event Handlers"

        ''' <summary>
        ''' Handles the firing of an AfterCalculationComplete event from the calculator engine.
        ''' </summary>
        Private Sub CalculatorEngine_AfterCalculationComplete(ByVal sender As Object, ByVal e As EventArgs)
            ' These handlers re-raise engine events with the calculator as sender, so subscribers
            ' never see the engine.
            Me.OnAfterCalculationComplete(Me, e)
        End Sub


        ''' <summary>
        ''' Handles the firing of a BeforeButtonClicked event from the calculator engine.
        ''' </summary>
        Private Sub CalculatorEngine_BeforeButtonClicked(ByVal sender As Object, ByVal e As OnBeforeButtonClickedEventArgs)
            Me.OnBeforeButtonClicked(Me, e)
        End Sub


        ''' <summary>
        ''' Handles the firing of AfterActionButtonPressed from the calculator engine.
        ''' </summary>
        Private Sub CalculatorEngine_AfterActionButtonPressed(ByVal sender As Object, ByVal e As EventArgs)
            Me.OnAfterActionButtonPressed(Me, e)
        End Sub


        ''' <summary>
        ''' Handles the firing of AfterCalculateImmediate from the calculator engine.
        ''' </summary>
        Private Sub CalculatorEngine_AfterCalculateImmediate(ByVal sender As Object, ByVal e As EventArgs)
            Me.OnAfterCalculateImmediate(Me, e)
        End Sub


        ''' <summary>
        ''' Handles the firing of AfterCalculatePending from the calculator engine.
        ''' </summary>
        Private Sub CalculatorEngine_AfterCalculatePending(ByVal sender As Object, ByVal e As EventArgs)
            Me.OnAfterCalculatePending(Me, e)
        End Sub


        ''' <summary>
        ''' Handles the firing of a DefaultCalculationFail event from the calculator engine.
        ''' </summary>
        Private Sub CalculatorEngine_DefaultCalculationFail(ByVal sender As Object, ByVal e As OnDefaultCalculationFailEventArgs)
            Me.OnDefaultCalculationFail(Me, e)
            ' The display is refreshed after subscribers have run, so it shows whatever the engine
            ' holds once the failure has been handled.
            Text = DefaultCalculatorEngine.DisplayString
        End Sub


        ''' <summary>
        ''' Handles the firing of a BeforeActionButtonPressed event from the calculator engine.
        ''' </summary>
        Private Sub CalculatorEngine_BeforeActionButtonPressed(ByVal sender As Object, ByVal e As OnCalculateImmediateEventArgs)
            Me.OnBeforeActionButtonPressed(Me, e)
        End Sub


        ''' <summary>
        ''' Handles the firing of a BeforeCalculateImmediate event from the calculator engine.
        ''' </summary>
        Private Sub CalculatorEngine_BeforeCalculateImmediate(ByVal sender As Object, ByVal e As OnCalculateImmediateEventArgs)
            Me.OnBeforeCalculateImmediate(Me, e)
        End Sub


        ''' <summary>
        ''' Handles the firing of a BeforeCalculatePending event from the calculator engine.
        ''' </summary>
        Private Sub CalculatorEngine_BeforeCalculatePending(ByVal sender As Object, ByVal e As OnCalculatePendingEventArgs)
            Me.OnBeforeCalculatePending(Me, e)
        End Sub


        ''' <summary>
        ''' Handles the firing of an AfterButtonClicked event from the calculator engine.
        ''' </summary>
        Private Sub CalculatorEngine_AfterButtonClicked(ByVal sender As Object, ByVal e As CalculatorButtonEventArgs)
            Me.OnAfterButtonClicked(e)
        End Sub

#End Region 'Calculator Engine Event Handlers

#Region "DefaultCalculatorEngine"

        ''' <summary>
        ''' Object that builds the default functionality for buttons.  A calculator 
        ''' displays the data and state that is passed to the default calculator engine.  
        ''' This increases the ability to customize the calculator's UI without having 
        ''' to worry about the functionality.
        ''' Button state, Memory state, and display state are all shown in the UI.  Inputs
        ''' into the UI fire events for a particular operation. The calculator processes
        ''' and determines the result.  That result is shown in the new calculator state, 
        ''' waiting for input or another operation.
        ''' </summary>
        Protected ReadOnly Property DefaultCalculatorEngine() As CalculatorEngine
            Get
                ' Created on first use. The ten handlers attached here must match the ten removed
                ' in Dispose.
                If Me._defaultCalculatorEngine Is Nothing Then
                    Me._defaultCalculatorEngine = New CalculatorEngine()

                    AddHandler _defaultCalculatorEngine.BeforeCalculateImmediate, AddressOf CalculatorEngine_BeforeCalculateImmediate
                    AddHandler _defaultCalculatorEngine.BeforeCalculatePending, AddressOf CalculatorEngine_BeforeCalculatePending
                    AddHandler _defaultCalculatorEngine.DefaultCalculationFail, AddressOf CalculatorEngine_DefaultCalculationFail
                    AddHandler _defaultCalculatorEngine.AfterCalculateImmediate, AddressOf CalculatorEngine_AfterCalculateImmediate
                    AddHandler _defaultCalculatorEngine.BeforeActionButtonPressed, AddressOf CalculatorEngine_BeforeActionButtonPressed
                    AddHandler _defaultCalculatorEngine.AfterCalculatePending, AddressOf CalculatorEngine_AfterCalculatePending
                    AddHandler _defaultCalculatorEngine.AfterActionButtonPressed, AddressOf CalculatorEngine_AfterActionButtonPressed
                    AddHandler _defaultCalculatorEngine.AfterCalculationComplete, AddressOf CalculatorEngine_AfterCalculationComplete
                    AddHandler _defaultCalculatorEngine.BeforeButtonClicked, AddressOf CalculatorEngine_BeforeButtonClicked
                    AddHandler _defaultCalculatorEngine.AfterButtonClicked, AddressOf CalculatorEngine_AfterButtonClicked
                End If

                Return Me._defaultCalculatorEngine
            End Get
        End Property

#End Region ' DefaultCalculatorEngine

#Region "ControlUIElement"

        ''' <summary>
        ''' Gets the main UIElement for the control. 
        ''' </summary>
        Protected Overrides ReadOnly Property ControlUIElement() As Infragistics.Win.ControlUIElementBase
            Get
                ' Created on first use, so Text and the redraw calls work even before the handle
                ' exists.
                If Me.mainElement Is Nothing Then
                    Me.mainElement = New UltraCalculatorUIElement(Me)
                End If

                Return Me.mainElement
            End Get
        End Property
        Private mainElement As UltraCalculatorUIElement = Nothing

#End Region 'ControlUIElement

#Region "UltraCalculatorUIElement"

        ''' <summary>
        ''' Gets the cast version of the UI Element.
        ''' </summary>
        Private ReadOnly Property UltraCalculatorUIElement() As UltraCalculatorUIElement
            Get
                ' Nothing only if a derived class overrides ControlUIElement with another element
                ' type; callers here use the result without checking.
                Return TryCast(Me.ControlUIElement, UltraCalculatorUIElement)
            End Get
        End Property

#End Region 'UltraCalculatorUIElement

#Region "UIElement"

        ''' <summary>
        ''' Returns the top most UIElement.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property UIElement() As UIElement
            Get
                Return Me.ControlUIElement
            End Get
        End Property

#End Region 'UIElement

#Region "OnLostFocus, OnGotFocus"

        ''' <summary>
        ''' Overridden. Makes sure that the control is dirited if showFocus is true.
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)

            ' Redraws so the focus cue appears or disappears; with ShowFocus off, focus changes
            ' cause no redraw.
            If Me.ShowFocus AndAlso Not Me.UIElement Is Nothing Then
                Me.UIElement.DirtyChildElements(True)
            End If
        End Sub

        ''' <summary>
        ''' Overridden. Makes sure that the control is dirited if showFocus is true.
        ''' </summary>
        ''' <param name="e"></param>
        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)

            If Me.ShowFocus AndAlso Not Me.UIElement Is Nothing Then
                Me.UIElement.DirtyChildElements(True)
            End If
        End Sub

#End Region ' OnLostFocus, OnGotFocus

#Region "OnSubObjectPropChanged"

        ''' <summary>
        ''' Called by object to notify us of a sub-object property change
        ''' </summary>
        Protected Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
            ' if we are not yet completely created, ignore the notification
            '
            If Not Me.Created Then
                ' Notifications before handle creation are dropped, including any raised while
                ' InitializeBasicButtonCollection fills the collection.
                Return
            End If

            ' if the propChange came from one of our appearance objects,
            ' dirty all the elements and fire our PropChange event
            '
            If Me.HasAppearance AndAlso _
                propChangeInfo.Source Is appearanceHolder.RootAppearance Then

                ' Sources are matched by reference against each holder's RootAppearance.
                Me.UltraCalculatorUIElement.DirtyChildElements(True)
                Me.NotifyPropChange(PropertyID.Appearance, propChangeInfo)
                Return
            End If

            ' if the propChange came from one of our appearance objects,
            ' dirty all the elements and fire our PropChange event
            '
            If Me.HasButtonAppearance AndAlso _
                Me.buttonAppearanceHolder.RootAppearance Is propChangeInfo.Source Then

                Me.UltraCalculatorUIElement.DirtyChildElements(True)
                Me.NotifyPropChange(PropertyID.Appearance, propChangeInfo)
                Return
            End If

            ' if the propChange came from one of our appearance objects,
            ' dirty all the elements and fire our PropChange event
            '
            If Me.HasButtonHotTrackingAppearance AndAlso _
                Me.buttonHotTrackingAppearanceHolder.RootAppearance Is propChangeInfo.Source Then

                Me.UltraCalculatorUIElement.DirtyChildElements(True)
                Me.NotifyPropChange(PropertyID.Appearance, propChangeInfo)
                Return
            End If

            ' if the propChange came from one of our appearance objects,
            ' dirty all the elements and fire our PropChange event
            '
            If Me.HasEditAppearance AndAlso _
                Me.editAppearanceHolder.RootAppearance Is propChangeInfo.Source Then

                Me.UltraCalculatorUIElement.DirtyChildElements(True)
                Me.NotifyPropChange(PropertyID.Appearance, propChangeInfo)
                Return
            End If

            ' The button collection itself is the source here; a notification matching none of
            ' these is ignored.
            If Me._buttons Is propChangeInfo.Source Then
                Me.UltraCalculatorUIElement.DirtyChildElements(True)
                Me.NotifyPropChange(PropertyID.Buttons, propChangeInfo)
                Return
            End If
        End Sub

#End Region 'OnSubObjectPropChanged

#Region "SubObjectPropChangeHandler"

        ''' <summary>
        ''' Used to handle property change notifications from sub-objects
        ''' </summary>
        Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
            Get
                ' One delegate is shared by every AddHandler, so the same instance can be passed
                ' to RemoveHandler to detach it.
                If Me._subObjectPropChangeHandler Is Nothing Then
                    Me._subObjectPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf OnSubObjectPropChanged)
                End If

                Return Me._subObjectPropChangeHandler
            End Get
        End Property

#End Region ' SubObjectPropChangeHandler

#Region "IsDisplayTextNumeric"

        ''' <summary>
        ''' Returns true if the current value of the Text property can be converted to a number.
        ''' Returns false if the convert function generates an exception.
        ''' </summary>
        ''' <returns></returns>
        Public Function IsDisplayTextNumeric() As Boolean
            Try
                ' Convert.ToDecimal parses with the current thread's culture. A display whose
                ' DecimalSymbol or GroupSymbol differs from that culture's can therefore read as
                ' non-numeric. A Nothing string converts to 0 and returns True, and every
                ' exception, whether format or overflow, gives False.
                Dim numberFromText As Decimal = Convert.ToDecimal(Text)
                Return True
            Catch
                Return False
            End Try
        End Function

#End Region

#Region "InitializeBasicButtonCollection"
        Private _buttons As CalculatorButtonCollection = Nothing

        Private _showFocus As Boolean = showFocusDefault

        ''' <summary>
        ''' Adds the 35 buttons in index order, and each Add must land at the index the Basic
        ''' constants give it. Memory buttons take 0 to 3 and the first standard buttons 4 to 14.
        ''' The decimal key takes 15, then come 16 to 19, square root 20, percent 21 and inverse 22.
        ''' After that come 23 to 31, then Backspace 32, Clear Entry 33 and Clear 34.
        ''' </summary>
        Private Sub InitializeBasicButtonCollection()
            Buttons.Add( _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicMemoryButtonFirst).Text, _
                SR.GetString("CalcMemClear"), _
                True, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicMemoryButtonFirst).Type, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicMemoryButtonFirst).KeyCode, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicMemoryButtonFirst).SecondaryKeyCode)

            Buttons.Add( _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicMemoryButtonFirst + 1).Text, _
                SR.GetString("CalcMemRestore"), _
                True, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicMemoryButtonFirst + 1).Type, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicMemoryButtonFirst + 1).KeyCode, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicMemoryButtonFirst + 1).SecondaryKeyCode)

            Buttons.Add( _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicMemoryButtonFirst + 2).Text, _
                SR.GetString("CalcMemStore"), _
                True, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicMemoryButtonFirst + 2).Type, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicMemoryButtonFirst + 2).KeyCode, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicMemoryButtonFirst + 2).SecondaryKeyCode)

            Buttons.Add( _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicMemoryButtonFirst + 3).Text, _
                SR.GetString("CalcMemAdd"), _
                True, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicMemoryButtonFirst + 3).Type, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicMemoryButtonFirst + 3).KeyCode, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicMemoryButtonFirst + 3).SecondaryKeyCode)

            ' Eleven buttons, indices 4 to 14, taken as they are from the init info.
            For i As Integer = BasicStandardButtonFirst To BasicStandardButtonFirst + 10
                Buttons.Add(CalculatorButton.GetBasicInitInfoFromIndex(i), True)
            Next

            ' special case for decimal:
            ' the DecimalSymbol is used as the text of the decimal key
            ' 
            Buttons.Add( _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicStandardButtonFirst + 11).Text, _
                Me.DefaultCalculatorEngine.DecimalSymbol, _
                True, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicStandardButtonFirst + 11).Type, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicStandardButtonFirst + 11).KeyCode, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicStandardButtonFirst + 11).SecondaryKeyCode)

            For i As Integer = BasicStandardButtonFirst + 12 To BasicStandardButtonFirst + 15
                Buttons.Add(CalculatorButton.GetBasicInitInfoFromIndex(i), True)
            Next


            Buttons.Add( _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicStandardButtonFirst + 16).Text, _
                SR.GetString("CalcFuncSqrt"), _
                True, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicStandardButtonFirst + 16).Type, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicStandardButtonFirst + 16).KeyCode, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicStandardButtonFirst + 16).SecondaryKeyCode)

            Buttons.Add( _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicStandardButtonFirst + 17).Text, _
                SR.GetString("CalcFuncPercent"), _
                True, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicStandardButtonFirst + 17).Type, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicStandardButtonFirst + 17).KeyCode, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicStandardButtonFirst + 17).SecondaryKeyCode)

            Buttons.Add( _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicStandardButtonFirst + 18).Text, _
                SR.GetString("CalcFuncInverse"), _
                True, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicStandardButtonFirst + 18).Type, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicStandardButtonFirst + 18).KeyCode, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicStandardButtonFirst + 18).SecondaryKeyCode)

            ' Starts at the last standard button, 23, and runs through all eight custom buttons:
            ' nine buttons in all.
            For i As Integer = BasicStandardButtonLast To BasicCustomButtonLast
                Buttons.Add(CalculatorButton.GetBasicInitInfoFromIndex(i), True)
            Next


            ' Added in this order so that Backspace, Clear Entry and Clear come out at 32, 33 and
            ' 34.
            Buttons.Add( _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicBackspaceButton).Text, _
                SR.GetString("CalcBackspace"), _
                True, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicBackspaceButton).Type, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicBackspaceButton).KeyCode, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicBackspaceButton).SecondaryKeyCode)

            Buttons.Add( _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicClearEntryButton).Text, _
                SR.GetString("CalcClearEntry"), _
                True, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicClearEntryButton).Type, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicClearEntryButton).KeyCode, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicClearEntryButton).SecondaryKeyCode)

            Buttons.Add( _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicClearButton).Text, _
                SR.GetString("CalcClear"), _
                True, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicClearButton).Type, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicClearButton).KeyCode, _
                CalculatorButton.GetBasicInitInfoFromIndex(BasicClearButton).SecondaryKeyCode)
        End Sub

#End Region

#Region "SplitParseString"

        ''' <summary>
        ''' ':' is not an operator itself; it starts a two-character memory or clear command.
        ''' </summary>
        Private parsingSymbolTable() As Char = {"*"c, "/"c, "-"c, "+"c, ":"c, "="c}

        ''' <summary>
        ''' Turns text into button keys, one per digit, operator or decimal symbol. "12+3=" gives
        ''' {"1", "2", "+", "3", "="}; with GroupSymbol "," the text "1,000" gives {"1", "0", "0",
        ''' "0"}. A ':' followed by a letter becomes a single command key. An empty string, or a ':'
        ''' followed by an operator or digit, gives an empty array. Any other character gives
        ''' Nothing, which ParseString treats as a parse error.
        ''' </summary>
        Private Function SplitParseString(ByVal text As String) As String()
            Dim parseArray As New ArrayList
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer

            ' The upper bound is evaluated once. i is moved forward inside the loop to consume the
            ' letter after ':', and Next then steps past it.
            For i = 0 To text.Length - 1
                For j = i To text.Length - 1
                    If text.Chars(j) <> " "c Then
                        Exit For
                    End If
                Next

                If IsToken(text.Chars(i)) Then
                    ' Two-character commands: ":c" gives "MC", ":m" gives "MS", ":p" gives "M+",
                    ' ":r" gives "MR", and any other letter gives "C". The comparison is
                    ' case-sensitive, so ":C" gives "C".
                    If text.Chars(i) = ":"c Then
                        For k = i To text.Length - 1
                            If text.Chars(k) <> " "c Then
                                i = k
                                Exit For
                            End If
                        Next

                        If i <> text.Length Then
                            i += 1
                        End If

                        If i >= text.Length Then
                            Return Nothing
                        End If

                        ' An empty array rather than Nothing, so ParseString skips
                        ' HandleParseError and simply has nothing to push after ClearAll.
                        If IsToken(text.Chars(i)) OrElse Char.IsDigit(text.Chars(i)) Then
                            Return New String() {}
                        End If

                        ' These strings must equal the Key of a button in Buttons.
                        ' GetButtonFromKey compares them exactly, and ParseString stops at the
                        ' first key it cannot find.
                        Select Case text.Chars(i)
                            Case "c"c
                                parseArray.Add("MC")

                            Case "m"c
                                parseArray.Add("MS")

                            Case "p"c
                                parseArray.Add("M+")


                            Case "r"c
                                parseArray.Add("MR")

                            Case Else
                                parseArray.Add("C")

                        End Select
                    Else
                        parseArray.Add(text.Chars(i).ToString())
                    End If

                ElseIf Char.IsDigit(text.Chars(i)) Then
                    ' Char.IsDigit also accepts decimal digits outside ASCII. Such a key only has
                    ' an effect if some button carries it as its Key.
                    parseArray.Add(text.Chars(i).ToString())

                ElseIf text.Chars(i).ToString() = Me.DecimalSymbol Then
                    ' Reached only for characters that are neither operators nor digits, and
                    ' tested before the group symbol. A character equal to both symbols therefore
                    ' counts as the decimal symbol.
                    parseArray.Add(text.Chars(i).ToString())

                ElseIf text.Chars(i).ToString() = Me.GroupSymbol Then
                    ' group symbols are skipped

                Else
                    ' This includes a space, unless the space is the decimal or group symbol.
                    Return Nothing
                End If
            Next

            Dim arrayToReturn() As String
            ' With no keys, Count - 1 is -1, which gives a zero-length array rather than Nothing.
            ReDim arrayToReturn(parseArray.Count - 1)

            parseArray.CopyTo(arrayToReturn)

            Return arrayToReturn
        End Function

        Private Function IsToken(ByVal token As Char) As Boolean
            For i As Integer = 0 To parsingSymbolTable.GetUpperBound(0)
                If token = parsingSymbolTable(i) Then
                    Return True
                End If
            Next

            Return False
        End Function

#End Region 'SplitParseString

#Region "PushButton"


#Region "GetMemoryText"
        ''' <summary>
        ''' Gets the text that is printed in the memory zone of the UI when a number is stored in memory.
        ''' </summary>
        ''' <remarks>If there is no number in memory, the method returns an empty string.</remarks>
        Friend Function GetMemoryText() As String
            ' Empty when nothing is stored, so callers can compare the result before and after an
            ' operation to see whether the indicator changed.
            If DefaultCalculatorEngine.HasMemoryValue = False Then
                Return String.Empty
            Else
                Return memoryText
            End If
        End Function

#End Region 'GetMemoryText

#Region "GetButtonFromKey()"
        ''' <summary>
        ''' Exact, case-sensitive comparison under the default binary compare. When keys repeat, the
        ''' first button in collection order wins.
        ''' </summary>
        Private Function GetButtonFromKey(ByVal key As String) As CalculatorButton
            For i As Integer = 0 To Buttons.Count - 1
                If Buttons(i).Key = key Then
                    Return Buttons(i)
                End If
            Next

            Return Nothing
        End Function

#End Region

#Region "OnCalcButtonClick()"
        ''' <summary>
        ''' Method for intercepting button click events.
        ''' </summary>
        ''' <param name="button"></param>
        Friend Sub OnCalcButtonClick(ByVal button As CalculatorButton)
            ' Same steps as PushButton(CalculatorButton); the two are kept in step.
            Dim original As String = GetMemoryText()

            DefaultCalculatorEngine.PushButton(button)
            Text = DefaultCalculatorEngine.DisplayString

            If original <> GetMemoryText() Then
                ControlUIElement.DirtyChildElements(True)
            End If
        End Sub
#End Region

#Region "IsMemoryButton"
        ''' <summary>
        ''' Determines if the given button is one of the lead memory buttons on the calculator.
        ''' </summary>
        ''' <param name="button"></param>
        Friend Function IsMemoryButton(ByVal button As CalculatorButton) As Boolean
            ' Decided by position, not identity: the first four entries, the same range as
            ' BasicMemoryButtonFirst to BasicMemoryButtonLast. Reordering the collection changes
            ' which buttons count. A button not in the collection gives -1 and counts as none.
            Dim index As Integer = Buttons.IndexOf(button)

            Return index >= 0 AndAlso _
             index <= 3
        End Function

#End Region 'IsMemoryButton

#Region "IsCustomButton"

        ''' <summary>
        ''' Positions 24 to 31; a missing button's -1 falls outside.
        ''' </summary>
        Friend Function IsCustomButton(ByVal button As CalculatorButton) As Boolean
            Dim index As Integer = Buttons.IndexOf(button)

            Return index >= BasicCustomButtonFirst AndAlso _
             index <= BasicCustomButtonLast
        End Function

#End Region 'IsCustomButton

#Region "IsButtonVisible"

        ''' <summary>
        ''' A button counts as visible only if it is visible itself, its group is shown, and the
        ''' control itself is visible. A hidden control reports every button as hidden.
        ''' </summary>
        Friend Function IsButtonVisible(ByVal button As CalculatorButton) As Boolean
            If button Is Nothing OrElse Not button.Visible Then
                Return False
            End If

            If Not Me.ShowCustomButtons AndAlso _
                Me.IsCustomButton(button) Then

                Return False
            End If

            If Not Me.ShowMemoryButtons AndAlso _
                Me.IsMemoryButton(button) Then

                Return False
            End If

            Return MyBase.Visible
        End Function

#End Region 'IsButtonVisible

#End Region ' PushButton

#Region "C - Calculating Methods"

#Region "C.2 - Miscellaneous Operations but not Buttons"

#Region "IsInputKey(Keys)"

        ''' <summary>
        ''' Indicates whether an key command should be processed.
        ''' </summary>
        ''' <param name="keyData"></param>
        ''' <returns></returns>
        Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
            ' Returning True makes Windows Forms deliver the key to OnKeyDown instead of treating
            ' it as a dialog key, so a button bound to Enter or an arrow key can be pressed.
            ' keyData includes modifier flags, so Shift+D8 and D8 are different values, and a
            ' button's code must include the modifier to match. Keys not bound to any button
            ' return False without consulting the base class.
            For i As Integer = 0 To Me.Buttons.Count - 1
                If (keyData = Me.Buttons(i).KeyCode) OrElse _
                    (keyData = Me.Buttons(i).KeyCodeAlternate) Then

                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Exposes the protected IsInputKey to other classes in this assembly.
        ''' </summary>
        Friend Function InternalIsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
            Return Me.IsInputKey(keyData)
        End Function

#End Region 'IsInputKey(Keys)

#End Region 'C.2 - Miscellaneous Operations but not Buttons

#Region "C.3 - Events"
        ' C.3.a Raising Events

        Protected Overridable Sub OnAfterCalculationComplete(ByVal sender As Object, ByVal e As EventArgs)
            ' Events are skipped until the handle exists, so engine events during construction or
            ' before handle creation are dropped. A Nothing argument is an error only when someone
            ' is listening. The other raising methods below follow the same pattern.
            If Not Me.AfterCalculationCompleteEvent Is Nothing Then
                If Not MyBase.Created Then
                    Return
                End If

                If e Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                End If

                Me.AfterCalculationCompleteEvent(Me, e)
            End If
        End Sub


        Protected Overridable Sub OnBeforeButtonClicked(ByVal sender As Object, ByVal e As OnBeforeButtonClickedEventArgs)
            If Not Me.BeforeButtonClickedEvent Is Nothing Then
                If Not MyBase.Created Then
                    Return
                End If

                If e Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                End If

                Me.BeforeButtonClickedEvent(Me, e)
            End If
        End Sub


        Protected Overridable Sub OnBeforeCalculatePending(ByVal sender As Object, ByVal e As OnCalculatePendingEventArgs)
            If Not Me.BeforeCalculatePendingEvent Is Nothing Then
                If Not MyBase.Created Then
                    Return
                End If

                If e Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                End If

                Me.BeforeCalculatePendingEvent(Me, e)
            End If
        End Sub


        Protected Overridable Sub OnAfterCalculatePending(ByVal sender As Object, ByVal e As EventArgs)
            If Not Me.AfterCalculatePendingEvent Is Nothing Then
                If Not MyBase.Created Then
                    Return
                End If

                If e Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                End If

                Me.AfterCalculatePendingEvent(sender, e)
            End If
        End Sub


        Protected Overridable Sub OnBeforeCalculateImmediate(ByVal sender As Object, ByVal e As OnCalculateImmediateEventArgs)
            If Not Me.BeforeCalculateImmediateEvent Is Nothing Then
                If Not MyBase.Created Then
                    Return
                End If

                If e Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                End If

                Me.BeforeCalculateImmediateEvent(Me, e)
            End If
        End Sub


        Protected Overridable Sub OnAfterCalculateImmediate(ByVal sender As Object, ByVal e As EventArgs)
            If Not Me.AfterCalculateImmediateEvent Is Nothing Then
                If Not MyBase.Created Then
                    Return
                End If

                If e Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                End If

                Me.AfterCalculateImmediateEvent(sender, e)
            End If
        End Sub


        Protected Overridable Sub OnBeforeActionButtonPressed(ByVal sender As Object, ByVal e As OnCalculateImmediateEventArgs)
            If Not Me.BeforeActionButtonPressedEvent Is Nothing Then
                If Not MyBase.Created Then
                    Return
                End If

                If e Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                End If

                Me.BeforeActionButtonPressedEvent(sender, e)
            End If
        End Sub


        Protected Overridable Sub OnAfterActionButtonPressed(ByVal sender As Object, ByVal e As EventArgs)
            If Not Me.AfterActionButtonPressedEvent Is Nothing Then
                If Not MyBase.Created Then
                    Return
                End If

                If e Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                End If

                Me.AfterActionButtonPressedEvent(sender, e)
            End If
        End Sub


        Protected Overridable Sub OnDefaultCalculationFail(ByVal sender As Object, ByVal e As OnDefaultCalculationFailEventArgs)
            If Not DefaultCalculationFailEvent Is Nothing Then
                If Not MyBase.Created Then
                    Return
                End If

                If e Is Nothing Then
                    Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_9"), SR.GetString("LE_V2_Exception_10"))
                End If

                DefaultCalculationFailEvent(sender, e)
            End If
        End Sub


        ''' <summary>
        ''' Unlike the other raising methods, this one raises even before the handle exists and does
        ''' not check for Nothing.
        ''' </summary>
        Protected Overridable Sub OnAfterButtonClicked(ByVal e As CalculatorButtonEventArgs)
            RaiseEvent AfterButtonClicked(Me, e)
        End Sub


        ' C.3.b ResolveAppearance Events


        Public Sub ResolveButtonAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Explicit settings are merged first so they win over the defaults below.
            ' requestedProps reaching zero means every requested property was supplied.
            If Me.HasButtonAppearance Then

                Me.buttonAppearanceHolder.Appearance.MergeData(appData, requestedProps)

                If 0 = requestedProps Then
                    Return
                End If
            End If

            ' Each default clears its own bit in requestedProps, so the caller sees that property
            ' as resolved.
            If (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                appData.BorderColor = SystemColors.ControlDark
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            If (requestedProps And AppearancePropFlags.BorderColor3DBase) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) Then

                Dim defaultColor As Color

                ' Reading ButtonAppearance creates its holder if none exists. The 3D border base
                ' follows the buttons' back color when one is set, and SystemColors.Control
                ' otherwise.
                If Me.ButtonAppearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                    defaultColor = Me.ButtonAppearance.BackColor
                Else
                    defaultColor = SystemColors.Control
                End If

                appData.BorderColor3DBase = defaultColor
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
            End If
        End Sub


        Public Sub ResolveEditAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.HasEditAppearance Then
                ' Call the Merge property on the appearance to
                ' resolve which property values are not set locally

                Me.editAppearanceHolder.Appearance.MergeData(appData, requestedProps)

                ' If we got everything, return
                '
                If 0 = requestedProps Then
                    Return
                End If
            End If

            ' If we still have some props that were requested 
            ' but not set, fall back to our default values
            '
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                ' Edit box defaults: window background, vertically centred and right-aligned text,
                ' and the same border colours the buttons fall back to.
                appData.BackColor = SystemColors.Window
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If

            If (requestedProps And AppearancePropFlags.TextVAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appData.TextVAlign = VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If

            If (requestedProps And AppearancePropFlags.BorderColor3DBase) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase) Then
                appData.BorderColor3DBase = SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
            End If

            If (requestedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                appData.BorderColor = SystemColors.ControlDark
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If

            If (requestedProps And AppearancePropFlags.TextHAlign) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                appData.TextHAlign = HAlign.Right
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If
        End Sub


        Public Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            If Me.HasAppearance Then

                Me.appearanceHolder.Appearance.MergeData(appData, requestedProps)

                If 0 = requestedProps Then
                    Return
                End If
            End If

            ' Disabled colours fall back to the system control colours.
            If (requestedProps And AppearancePropFlags.BackColorDisabled) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColorDisabled) Then
                appData.BackColorDisabled = SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BackColorDisabled
            End If

            If (requestedProps And AppearancePropFlags.ForeColorDisabled) <> 0 AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColorDisabled) Then
                appData.ForeColorDisabled = SystemColors.ControlDark
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColorDisabled
            End If
        End Sub


        Public Sub ResolveHotTrackingAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Hot tracking adds no defaults of its own; any bits still set are left for the caller
            ' to resolve.
            If Me.HasButtonHotTrackingAppearance Then
                Me.buttonHotTrackingAppearanceHolder.Appearance.MergeData(appData, requestedProps)

                If 0 = requestedProps Then
                    Return
                End If
            End If

            ' nothing more to resolve
        End Sub

#End Region 'C.3 - Events

#Region "C.4 - Memory Storage and Recall"

        Public Sub MemoryStore()
            ' Redrawn every time, whether or not the indicator changed.
            DefaultCalculatorEngine.MemoryStore()
            ControlUIElement.DirtyChildElements(True)
        End Sub

        Public Sub MemoryStore(ByVal number As Decimal)
            DefaultCalculatorEngine.MemoryStore(number)
            ControlUIElement.DirtyChildElements(True)
        End Sub


        Public Sub MemoryAdd()
            DefaultCalculatorEngine.MemoryAdd()
            ControlUIElement.DirtyChildElements(True)
        End Sub


        Public Sub MemoryAdd(ByVal number As Decimal)
            DefaultCalculatorEngine.MemoryAdd(number)
            ControlUIElement.DirtyChildElements(True)
        End Sub


        Public Sub MemoryRecall()
            ' Recall changes the displayed number, so Text is refreshed as well. Store, add and
            ' clear touch only the indicator.
            DefaultCalculatorEngine.MemoryRecall()
            Text = DefaultCalculatorEngine.DisplayString
            ControlUIElement.DirtyChildElements(True)
        End Sub

        Public Sub MemoryClear()
            DefaultCalculatorEngine.MemoryClear()
            ControlUIElement.DirtyChildElements(True)
        End Sub


        <Browsable(False)> _
        Public ReadOnly Property MemoryValue() As String
            Get
                Return DefaultCalculatorEngine.MemoryValue.Key
            End Get
        End Property

#End Region 'C.4 - Memory Storage and Recall

#End Region 'C- Calculating Methods

#Region "About Property"

        ''' <summary>
        ''' Link to object information about the company and product.
        ''' </summary>
        <LocalizedDescription("LD_UltraCalculator_P_About"), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
         ParenthesizePropertyName(True), _
         Editor(GetType(AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         DesignOnly(True), _
         LocalizedCategory("LC_Design"), _
         EditorBrowsable(EditorBrowsableState.Never)> _
        Public ReadOnly Property About() As Object
            Get
                Return Nothing
            End Get
        End Property


#End Region 'About Property

#Region "UltraLicense Instance"

        ''' <summary>
        ''' Returns the license instance associated with the component
        ''' </summary>
        Private ReadOnly Property License() As UltraLicense Implements IUltraLicensedComponent.License
            Get
                ' Nothing when validation threw FileNotFoundException, when it returned something
                ' other than an UltraLicense, or when the dropdown constructor was used.
                Return Me._license
            End Get
        End Property

#End Region 'UltraLicense Instance

#Region "KeyChar processing methods"

#Region "OnKeyDown() override"

        ''' <summary>
        ''' Overridden; Processes calculator specific input keys and routes all
        ''' other input to the base implementation.
        ''' </summary>
        ''' <param name="e"></param>
        ''' 
        ''' <seealso cref="OnKeyUp"/>
        ''' <seealso cref="OnKeyPress"/>
        ''' <seealso cref="System.Windows.Forms.Control.processDialogKey">Function: ProcessDialogKey</seealso>
        ''' <seealso cref="System.Windows.Forms.Control.IsInputKey">Function: IsInputKey</seealso>
        ''' <seealso cref="OnEnter">OnEnter</seealso>
        Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            ' KeyDown subscribers run first and can set Handled to keep the calculator from acting
            ' on the key.
            MyBase.OnKeyDown(e)

            ' Use the Handled property.
            '
            If e.Handled Then
                Return
            End If

            e.Handled = Me.ProcessKeyDown(e.KeyData)
        End Sub

        Friend Overloads Function ProcessKeyDown(ByVal keyData As System.Windows.Forms.Keys) As Boolean
            Dim i As Integer

            ' The first button in collection order whose primary or alternate code matches wins.
            ' Later buttons bound to the same key are never pressed from the keyboard.
            For i = 0 To Me.Buttons.Count - 1

                If keyData = Me.Buttons(i).KeyCode Then
                    Me.PushButton(Me.Buttons(i))
                    Return True
                End If

                If keyData = Me.Buttons(i).KeyCodeAlternate Then
                    Me.PushButton(Me.Buttons(i))
                    Return True
                End If
            Next

            Return False
        End Function

#End Region 'OnKeyDown() override

#End Region 'KeyChar processing methods

#Region "Calculator Accessible Object"

#Region "New Calculator Accessible Object"

        ''' <summary>
        ''' Over-rideable way of creating new AccessibleObject instance for Calculator.
        ''' </summary>
        ''' 
        Protected Overrides Function CreateAccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Return New UltraCalculatorAccessibleObject(Me)
        End Function

        ''' <summary>
        ''' Over-rideable way of creating new AccessibleObject instance for Calculator.
        ''' </summary>
        ''' 
        Protected Overridable Function CreateMemoryIndicatorAccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Return (New MemoryIndicatorAccessibleObject(Me)).AccessibleObject
        End Function

        ''' <summary>
        ''' Over-rideable way of creating new AccessibleObject instance for Calculator.
        ''' </summary>
        ''' 
        Protected Overridable Function CreateEditAreaAccessibilityInstance() _
            As System.Windows.Forms.AccessibleObject

            Return (New EditAreaAccessibleObject(Me)).AccessibleObject
        End Function

#End Region ' New Calculator Accessible Object

#Region "Calculator Accessible Object"


        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property MemoryIndicatorAccessibilityObject() _
            As System.Windows.Forms.AccessibleObject

            Get
                ' Created once and cached, because NavigateChildren identifies this object by
                ' reference.
                If Me.memIndicatorAccessibleObject Is Nothing Then
                    Me.memIndicatorAccessibleObject = CreateMemoryIndicatorAccessibilityInstance()
                End If
                Return Me.memIndicatorAccessibleObject
            End Get
        End Property
        Private memIndicatorAccessibleObject As System.Windows.Forms.AccessibleObject


        <Browsable(False), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property EditAreaAccessibilityObject() _
            As System.Windows.Forms.AccessibleObject

            Get
                If Me._editAreaAccessibleObject Is Nothing Then
                    Me._editAreaAccessibleObject = CreateEditAreaAccessibilityInstance()
                End If
                Return Me._editAreaAccessibleObject
            End Get
        End Property
        Private _editAreaAccessibleObject As System.Windows.Forms.AccessibleObject

#End Region ' Calculator Accessible Object

#Region "Calculator Accessible Object Implementation"

#Region "NavigateChildren"

        Friend Function NavigateChildren( _
            ByVal direction As AccessibleNavigation, _
            ByVal child As Object) As System.Windows.Forms.AccessibleObject

            Dim buttonId As Integer
            Dim button As CalculatorButton

            ' The edit area and memory indicator are recognised by reference against the cached
            ' objects, so those two properties must keep returning the same instance.
            If child Is MemoryIndicatorAccessibilityObject Then
                buttonId = MemoryIndicatorIndex

            ElseIf child Is EditAreaAccessibilityObject Then
                buttonId = EditAreaIndex

            Else
                button = TryCast(child, CalculatorButton)

                If button Is Nothing Then
                    ' In case of root children, GetChild and GetNext both return button
                    ' accessible objects directly because they're automatically wrapped
                    ' as LeafAccessibleObjects.
                    '
                    Dim leaf As CalculatorButton.CalculatorButtonAccessibleObject = _
                        TryCast(child, CalculatorButton.CalculatorButtonAccessibleObject)

                    If leaf Is Nothing Then
                        Return Nothing

                    Else
                        button = leaf.Button
                    End If

                    If button Is Nothing Then
                        Return Nothing
                    End If
                End If

                ' IndexOf gives -1 for a button that is not in the collection. -1 is also the
                ' empty-cell marker in the layout, so it must be rejected before the layout search
                ' or it would match row 1.
                buttonId = Buttons.IndexOf(button)

                If buttonId < 0 Then
                    Return Nothing
                End If
            End If

            ' We must find the cell coordinates of the editor child in our button
            ' layout matrix
            '
            Dim row As Integer = -1
            Dim column As Integer = -1
            ' With the layout as defined these are 6 rows and 8 columns.
            Dim rowCount As Integer = BasicButtonLayout.GetUpperBound(0) + 1
            Dim columnCount As Integer = BasicButtonLayout.GetUpperBound(1) + 1
            Dim rowIndex As Integer
            Dim columnIndex As Integer

            ' Rows are scanned top to bottom and columns left to right, and the first hit ends the
            ' search. A part spanning several cells therefore always starts from its top-left
            ' cell: the edit area from (0, 0), Backspace from (1, 3).
            For rowIndex = 0 To rowCount - 1
                For columnIndex = 0 To columnCount - 1
                    If BasicButtonLayout(rowIndex, columnIndex) = buttonId Then
                        row = rowIndex
                        column = columnIndex
                        Exit For
                    End If
                Next

                If row <> -1 Then
                    Exit For
                End If
            Next

            ' A button index that appears nowhere in the layout, such as 35 or above when buttons
            ' have been added, has no position and so no neighbour.
            If row = -1 Then
                Return Nothing
            End If
            ' Now let's navigate our delicious button map!
            ' (move in the navigational direction until
            ' we hit an button or an edge of the popup)
            '
            Dim originalRow As Integer = row
            Dim originalColumn As Integer = column
            Dim enteryId As Integer


            ' Stepping goes on while it stays on the starting part, which may span several cells,
            ' or lands on an empty cell. Right from Backspace at (1, 3) passes (1, 4), still
            ' Backspace, and stops on Clear Entry at (1, 5). Right from the edit area runs along
            ' row 0 until column 8 is out of bounds and returns Nothing.
            Do

                Select Case direction

                    Case AccessibleNavigation.Up
                        row -= 1

                    Case AccessibleNavigation.Left
                        column -= 1

                    Case AccessibleNavigation.Down
                        row += 1

                    Case AccessibleNavigation.Right
                        column += 1


                    Case AccessibleNavigation.Next, AccessibleNavigation.Previous
                        Dim move As Integer

                        If direction = AccessibleNavigation.Previous Then
                            move = -1
                        Else
                            move = 1
                        End If

                        ' Next and Previous walk the cells in reading order and wrap from the end
                        ' of one row to the start of the next. From (2, 7) the number is 7 + 2 * 8
                        ' = 23; Next makes it 24, which is row 24 \ 8 = 3, column 24 Mod 8 = 0.
                        ' Previous from (0, 0) gives -1. Integer division truncates toward zero,
                        ' so row becomes 0 and column -1, and the bounds check below rejects that.
                        Dim number As Integer = column + (row * columnCount)

                        number = number + move
                        row = number \ columnCount
                        column = number Mod columnCount


                        ' Other directions are not supported
                        '
                    Case Else
                        Return Nothing
                End Select

                ' Don't navigate out of bounds
                '
                If row < 0 OrElse column < 0 OrElse _
                    row >= rowCount OrElse column >= columnCount Then

                    Return Nothing
                End If

                ' Or past our original position
                '
                If originalRow = row AndAlso originalColumn = column Then
                    Return Nothing
                End If

                ' Find the next focusable editor
                '
                enteryId = BasicButtonLayout(row, column)

                ' If it's -1, it's an empty cell
                '
                If enteryId = -1 Then
                    ' Only Up and Down treat an empty cell as a jump target. Both empty cells sit
                    ' in row 1 under the edit area, so Down from the edit area, which starts at
                    ' (0, 0), reaches the memory indicator. Up from custom buttons 24 or 28
                    ' reaches the edit area. Left, Right, Next and Previous step over empty cells.
                    If direction = AccessibleNavigation.Down Then
                        Return MemoryIndicatorAccessibilityObject

                    ElseIf direction = AccessibleNavigation.Up Then
                        Return EditAreaAccessibilityObject
                    End If
                End If

                ' If it's the starting button or an empty cell, continue navigating
                '
            Loop While enteryId = buttonId OrElse enteryId = -1

            ' A landing cell outside 0 to Buttons.Count - 1 yields Nothing, so with fewer buttons
            ' than the layout expects those cells cannot be reached.
            If enteryId = MemoryIndicatorIndex Then
                Return MemoryIndicatorAccessibilityObject

            ElseIf enteryId = EditAreaIndex Then
                Return EditAreaAccessibilityObject

            ElseIf enteryId >= 0 AndAlso _
                enteryId < Buttons.Count Then

                Return Buttons(enteryId).AccessibilityObject
            End If

            Return Nothing
        End Function

#Region "BasicButtonLayout"

        ''' <summary>
        ''' Six rows by eight columns giving each part's place for accessible navigation.
        ''' Non-negative entries are indices into Buttons, so they must follow the order in which
        ''' InitializeBasicButtonCollection adds buttons. Row 0 is the edit area across the full
        ''' width. Row 1 holds two empty cells, the memory indicator, Backspace and Clear Entry
        ''' spanning two cells each, and Clear. Rows 2 to 5 hold custom buttons 24 to 27 and 28 to
        ''' 31, memory buttons 0 to 3, then standard buttons 4 to 23 filled down each column. For
        ''' example, column 3 holds 4 to 7 and column 7 holds 20 to 23.
        ''' </summary>
        Private Shared ReadOnly BasicButtonLayout(,) As Integer = _
          {{EditAreaIndex, EditAreaIndex, EditAreaIndex, EditAreaIndex, EditAreaIndex, EditAreaIndex, EditAreaIndex, EditAreaIndex}, _
           {-1, -1, MemoryIndicatorIndex, BasicBackspaceButton, BasicBackspaceButton, BasicClearEntryButton, BasicClearEntryButton, BasicClearButton}, _
           {BasicCustomButtonFirst, BasicCustomButtonFirst + 4, _
            BasicMemoryButtonFirst, _
            BasicStandardButtonFirst, _
            BasicStandardButtonFirst + 4, _
            BasicStandardButtonFirst + 8, _
            BasicStandardButtonFirst + 12, _
            BasicStandardButtonFirst + 16}, _
           {BasicCustomButtonFirst + 1, BasicCustomButtonFirst + 5, _
            BasicMemoryButtonFirst + 1, _
            BasicStandardButtonFirst + 1, _
            BasicStandardButtonFirst + 5, _
            BasicStandardButtonFirst + 9, _
            BasicStandardButtonFirst + 13, _
            BasicStandardButtonFirst + 17}, _
           {BasicCustomButtonFirst + 2, BasicCustomButtonFirst + 6, _
            BasicMemoryButtonFirst + 2, _
            BasicStandardButtonFirst + 2, _
            BasicStandardButtonFirst + 6, _
            BasicStandardButtonFirst + 10, _
            BasicStandardButtonFirst + 14, _
            BasicStandardButtonFirst + 18}, _
           {BasicCustomButtonFirst + 3, BasicCustomButtonFirst + 7, _
            BasicMemoryButtonFirst + 3, _
            BasicStandardButtonFirst + 3, _
            BasicStandardButtonFirst + 7, _
            BasicStandardButtonFirst + 11, _
            BasicStandardButtonFirst + 15, _
            BasicStandardButtonFirst + 19}}

#End Region ' 2D Matrix of Basic Button Layout

#End Region ' NavigateChildren

#Region "UltraCalculatorAccessibleObject"

        Protected Class UltraCalculatorAccessibleObject
            Inherits System.Windows.Forms.Control.ControlAccessibleObject


            Public Sub New(ByVal calculator As UltraCalculator)
                MyBase.New(calculator)
            End Sub

            Private ReadOnly Property Calculator() As UltraCalculator
                Get
                    Return TryCast(MyBase.Owner, UltraCalculator)
                End Get
            End Property


            Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
                Get
                    Return AccessibleRole.Grouping
                End Get
            End Property

            ''' <summary>
            ''' Child order: 0 is the edit area, 1 the memory indicator, and button n sits at index
            ''' n + 2. GetChildCount must agree with this.
            ''' </summary>
            Public Overrides Function GetChild(ByVal index As Integer) As System.Windows.Forms.AccessibleObject

                If index = 0 Then
                    Return Calculator.EditAreaAccessibilityObject

                ElseIf index = 1 Then
                    Return Calculator.MemoryIndicatorAccessibilityObject
                End If

                Dim buttonIndex As Integer = index - 2

                If buttonIndex >= 0 AndAlso _
                    buttonIndex < Calculator.Buttons.Count Then

                    Return Calculator.Buttons(buttonIndex).AccessibilityObject
                End If

                ' Indexes outside that range go to the base class.
                Return MyBase.GetChild(index)
            End Function

            Public Overrides Function GetChildCount() As Integer
                Return Calculator.Buttons.Count + 2
            End Function

        End Class ' UltraCalculatorAccessibleObject

#End Region ' UltraCalculatorAccessibleObject 

#Region "EditAreaAccessibleObject"

        Protected Class EditAreaAccessibleObject
            Inherits AccessibleObjectWrapper

            Private calculator As UltraCalculator

            Public Sub New(ByVal calculator As UltraCalculator)
                Me.calculator = calculator
            End Sub

            Protected Overrides Function GetMarshallingControl() As System.Windows.Forms.Control
                Return Me.calculator
            End Function


            Public Overrides Property Name() As String
                Get
                    ' An explicit accessible name wins; otherwise the current display text is read
                    ' as the name.
                    Dim accessibleName As String = MyBase.Name

                    If accessibleName Is Nothing Then
                        accessibleName = Me.calculator.Text
                    End If

                    Return accessibleName
                End Get

                Set(ByVal value As String)
                    MyBase.Name = value
                End Set
            End Property

            Public Overrides ReadOnly Property Parent() As System.Windows.Forms.AccessibleObject
                Get
                    Return Me.calculator.AccessibilityObject
                End Get
            End Property

            Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
                Get
                    Return AccessibleRole.StaticText
                End Get
            End Property


            Public Overrides ReadOnly Property State() As System.Windows.Forms.AccessibleStates
                Get
                    Return AccessibleStates.ReadOnly
                End Get
            End Property

            Public Overrides Property Value() As String
                Get
                    Return Me.calculator.Text
                End Get

                Set(ByVal value As String)
                    ' Writing the accessible value changes only the shown text. The engine's
                    ' value, and so DisplayValue, stays as it was.
                    Me.calculator.Text = value
                End Set
            End Property


            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject
                ' Movement follows the calculator's layout map rather than the child order.
                Return Me.calculator.NavigateChildren(navdir, AccessibleObject)
            End Function

            Public Overrides ReadOnly Property Bounds() As Rectangle
                Get
                    ' The display's bounds come from its CalculatorTextUIElement, converted to
                    ' screen coordinates. When the element or its control is missing, disposed or
                    ' disposing, Rectangle.Empty is returned.
                    Dim element As UIElement = Me.calculator.UIElement

                    If Not element Is Nothing Then
                        element = element.GetDescendant(GetType(CalculatorTextUIElement))
                    End If

                    Dim owner As Control

                    If element Is Nothing Then
                        owner = Nothing
                    Else
                        owner = element.Control
                    End If

                    ' Not sure if we need to check for IsDisposed here. 
                    '
                    If Not owner Is Nothing AndAlso _
                        Not owner.IsDisposed AndAlso _
                        Not owner.Disposing Then

                        Return owner.RectangleToScreen(element.Rect)
                    Else
                        Return Rectangle.Empty
                    End If
                End Get
            End Property

        End Class ' EditAreaAccessibleObject

#End Region ' EditAreaAccessibleObject

#Region "MemoryIndicatorAccessibleObject"

        Protected Class MemoryIndicatorAccessibleObject
            Inherits AccessibleObjectWrapper

            Private calculator As UltraCalculator

            Public Sub New(ByVal calculator As UltraCalculator)
                Me.calculator = calculator
            End Sub

            Protected Overrides Function GetMarshallingControl() As System.Windows.Forms.Control
                Return Me.calculator
            End Function


            Public Overrides Property Name() As String
                Get
                    Dim accessibleName As String = MyBase.Name

                    If accessibleName Is Nothing Then
                        ' Falls back to MemoryDisplayText whether or not a value is stored.
                        accessibleName = Me.calculator.MemoryDisplayText
                    End If

                    Return accessibleName
                End Get

                Set(ByVal value As String)
                    MyBase.Name = value
                End Set
            End Property

            Public Overrides ReadOnly Property Parent() As System.Windows.Forms.AccessibleObject
                Get
                    Return Me.calculator.AccessibilityObject
                End Get
            End Property


            Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
                Get
                    Return AccessibleRole.StaticText
                End Get
            End Property


            Public Overrides ReadOnly Property State() As System.Windows.Forms.AccessibleStates
                Get
                    Return AccessibleStates.ReadOnly
                End Get
            End Property


            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject
                Return Me.calculator.NavigateChildren(navdir, AccessibleObject)
            End Function


            Public Overrides ReadOnly Property Bounds() As Rectangle
                Get
                    Dim owningElement As UIElement = Me.calculator.UIElement
                    Dim memoryElement As UIElement = Nothing

                    If Not owningElement Is Nothing Then
                        ' Only direct children are searched. The indicator is any TextUIElement
                        ' that is not the display's CalculatorTextUIElement, and the last such
                        ' child wins.
                        For Each element As UIElement In owningElement.ChildElements

                            If TypeOf element Is TextUIElement AndAlso _
                                Not TypeOf element Is CalculatorTextUIElement Then

                                memoryElement = element
                            End If
                        Next
                    End If

                    Dim owner As Control

                    If owningElement Is Nothing Then
                        owner = Nothing
                    Else
                        owner = owningElement.Control
                    End If

                    ' Not sure if we need to check for IsDisposed here. 
                    '
                    If Not owner Is Nothing AndAlso _
                        Not owner.IsDisposed AndAlso _
                        Not owner.Disposing Then

                        Return owner.RectangleToScreen(memoryElement.Rect)
                    Else
                        Return Rectangle.Empty
                    End If
                End Get
            End Property

        End Class ' MemoryIndicatorAccessibleObject 

#End Region ' MemoryIndicatorAccessibleObject 

#End Region ' Calculator Accessible Object Implementation


#End Region ' Calculator Accessible Object


#Region "ISupportInitialize Interface Implementation"

        Private isInitializing As Boolean = False

        Private Sub ISupportInitialize_BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            ' isInitializing is raised before OnBeginInit and lowered after OnEndInit, so
            ' overrides of both run while the symbol setters still skip the designer check.
            Me.isInitializing = True

            Me.OnBeginInit()
        End Sub

        Private Sub ISupportInitialize_EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            Me.OnEndInit()

            Me.isInitializing = False
        End Sub

#Region "OnBeginInit"

        Protected Overridable Sub OnBeginInit()

        End Sub

#End Region ' OnBeginInit

#Region "OnEndInit"

        Protected Overridable Sub OnEndInit()

        End Sub

#End Region ' OnEndInit


#End Region ' ISupportInitialize Interface Implementation

    End Class
End Namespace
