' UltraCurrencyEditor is a numeric editor control that keeps a Decimal value inside a
' MinValue..MaxValue range and exposes it both as a plain Decimal (Value) and as a nullable object
' (ValueObject). The number lives in editorValue, and a separate valueIsNull flag records null, so
' null and zero stay distinct. While the editor is in edit mode, assignments go to the editor
' rather than raising ValueChanged here. A CurrencyEditorOwner, created lazily or on demand, feeds
' the stored value, bounds and nullability back to the embeddable editor. Licensing is checked
' once in the constructor.
#Region "Imports"

Imports System
Imports System.IO
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared

#End Region

Namespace Infragistics.Win.UltraWinEditors

    <System.ComponentModel.DefaultProperty("Value"), _
     DefaultEvent("ValueChanged"), _
     ToolboxBitmap(GetType(UltraCurrencyEditor)), _
     ToolboxItem(True), _
     Designer(GetType(UltraNumericEditorDesigner), GetType(System.ComponentModel.Design.IDesigner))> _
    Public Class UltraCurrencyEditor
        Inherits UltraNumericEditorBase
        Implements Infragistics.Shared.IUltraLicensedComponent, IEditType

#Region "Fields"
        ''' <summary>
        ''' -1 * Decimal.MaxValue is the most negative Decimal, so by default every Decimal value is
        ''' in range.
        ''' </summary>
        Private Const defaultMinValue As Decimal = -1 * Decimal.MaxValue
        Private Const defaultMaxValue As Decimal = Decimal.MaxValue
        Private Const defaultValue As Decimal = 0

        ''' <summary>
        ''' Stays Nothing if validation throws FileNotFoundException or returns something other than
        ''' an UltraLicense.
        ''' </summary>
        Private componentLicense As UltraLicense = Nothing

        Protected controlMinValue As Decimal = defaultMinValue
        Protected controlMaxValue As Decimal = defaultMaxValue
        ''' <summary>
        ''' While True, the Value getter reports zero and ValueObject reports Nothing. The number
        ''' kept in editorValue is left as it was.
        ''' </summary>
        Private valueIsNull As Boolean = False
#End Region

#Region "Constructor"

        Public Sub New()
            ' Only FileNotFoundException is swallowed. Any other validation exception escapes the
            ' constructor.
            Try
                ' Validate the user license        
                componentLicense = TryCast(LicenseManager.Validate(GetType(UltraCurrencyEditor), Me), UltraLicense)
            Catch ex As FileNotFoundException
            End Try
        End Sub

#End Region

#Region "Public Properties"

#Region "Value"

        <LocalizedDescription("LD_UltraCurrencyEditor_P_Value"), _
         LocalizedCategory("LC_Data"), _
         BindableAttribute(BindableSupport.Yes)> _
        Public Property Value() As Decimal
            Set(ByVal value As Decimal)
                ' The null flag is cleared before the equality test, so a no-op assignment still
                ' ends the null state. For example, after ValueObject = Nothing, setting Value = 0
                ' raises no event, but ValueObject then returns 0.
                valueIsNull = False

                ' In edit mode the editor owns the value. It is pushed to the editor unless the
                ' change came from the editor itself, which avoids a feedback loop. No range
                ' check, event or notification happens here.
                If Me.editor.IsInEditMode Then
                    If Not Me.isProcessingEditorValueChanged Then
                        Me.editor.Value = value
                    End If

                    Me.editorValue = value
                    Return
                End If

                ' Only raise event if value is different.
                Dim newVal As Decimal = Convert.ToDecimal(value, Me.FormatProvider)
                ' The null flag is already cleared, so this compares against the stored
                ' editorValue, not the zero reported for null.
                If newVal <> Me.Value Then

                    ' Check, if the new value is within range.
                    If Not IsValueWithinMinMaxRange(newVal) Then
                        ' The throw happens before editorValue changes, so a rejected value leaves
                        ' the stored number in place.
                        Throw New Exception(SR.GetString("LE_V2_Exception_4"))
                    End If

                    Me.editorValue = value

                    If Not Me.editor.IsInEditMode Then
                        Me.FireValueChanged(New EventArgs)
                    Else
                        If Not Me.isProcessingEditorValueChanged Then
                            Me.editor.Value = Me.editorValue
                        End If
                    End If

                    ' Since a call to RecreateChildren() doesn't cause the children elements to get
                    ' created the next time Layout() gets called, we are calling DirtyChildElements()
                    ' instead.
                    ' The verify call allows elements to recreate if dirtied.
                    '
                    If Not Me.UIElement Is Nothing Then
                        ' Dirtying alone would wait for a later layout, and verifying right after
                        ' rebuilds the text elements immediately.
                        Me.UIElement.DirtyChildElements(True)
                        Me.UIElement.VerifyChildElements(True)
                    End If

                    Me.NotifyPropChange(PropertyID.Value)
                End If
            End Set
            Get
                ' Null reads as zero here. Use ValueObject to tell the two apart.
                If Me.valueIsNull Then
                    Return Decimal.Zero
                End If

                Return Convert.ToDecimal(Me.editorValue, Me.FormatProvider)
            End Get
        End Property

#End Region 'Value

#Region "MinValue"
        <LocalizedDescription("LD_UltraCurrencyEditor_P_MinValue"), _
         LocalizedCategory("LC_Behavior")> _
         Public Property MinValue() As Decimal
            Get
                Return Me.controlMinValue
            End Get
            Set(ByVal Value As Decimal)
                ' The new bound is only stored and announced. The current Value is not rechecked
                ' against it, and assigning the same bound raises no notification.
                If Value <> Me.controlMinValue Then
                    Me.controlMinValue = Value
                    Me.NotifyPropChange(PropertyID.MinValue)
                End If
            End Set
        End Property
#End Region 'MinValue

#Region "MaxValue"
        <LocalizedDescription("LD_UltraCurrencyEditor_P_MaxValue"), _
         LocalizedCategory("LC_Behavior")> _
        Public Property MaxValue() As Decimal
            Get
                Return Me.controlMaxValue
            End Get
            Set(ByVal Value As Decimal)
                If Value <> Me.controlMaxValue Then
                    Me.controlMaxValue = Value
                    Me.NotifyPropChange(PropertyID.MaxValue)
                End If
            End Set
        End Property
#End Region 'MaxValue

        <LocalizedDescription("LD_UltraCurrencyEditor_P_ValueObject"), _
         LocalizedCategory("LC_Data"), _
         Browsable(False), _
        BindableAttribute(BindableSupport.Yes), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property ValueObject() As Object
            Set(ByVal Value As Object)
                ' Acts only on the change into the null state. A repeated Nothing does nothing. In
                ' edit mode the editor's value is cleared in place of raising ValueChanged.
                If Value Is Nothing Then
                    If Not Me.valueIsNull Then
                        Me.valueIsNull = True

                        ' Since Text was affected, recreate Text element.
                        ' 
                        If Not Me.UIElement Is Nothing Then
                            Me.UIElement.DirtyChildElements(True)
                        End If

                        ' Notify property listeners of changed properties.
                        '
                        Me.NotifyPropChange(PropertyID.ValueObject)

                        If Me.Editor.IsInEditMode Then
                            Me.Editor.Value = Nothing
                        Else
                            Me.FireValueChanged(New EventArgs)
                        End If
                    End If

                Else

                    Try
                        ' We have to convert the incoming object to Decimal.
                        '
                        If Value Is Nothing OrElse Value Is DBNull.Value Then
                            ' DBNull sets the flag and notifies but, unlike the Nothing branch,
                            ' neither dirties elements nor raises ValueChanged.
                            Me.valueIsNull = True

                        Else
                            ' Calling the default value setter.
                            Dim currVal As Decimal = Convert.ToDecimal(Value, Me.FormatProvider)

                            ' Goes through the Value setter, so range checking, ValueChanged and
                            ' element refresh all apply.
                            Me.Value = currVal
                        End If

                        ' Notify property listeners of changed properties.
                        '
                        Me.NotifyPropChange(PropertyID.ValueObject)

                    Catch
                        ' Any failure, including a conversion error or the range exception from
                        ' Value, is replaced by this single exception.
                        Throw New Exception(SR.GetString("LER_UltraCurrencyEditor_Exception_ValueObject"))
                    End Try
                End If
            End Set
            Get
                ' To differentiate between nothing and 0 assigned to Value
                '
                If (Me.valueIsNull) Then
                    Return Nothing
                Else
                    Return Me.Value
                End If

            End Get
        End Property

#End Region 'Public Properties

#Region "Protected Properties"
        ''' <summary>
        ''' Creates the owner on first access, so the owner is not built before the control is used.
        ''' </summary>
        Protected Friend Overrides ReadOnly Property Owner() As NumericEditorOwnerBase
            Get
                ' Initialize embeddable owner if not previously instantiated
                '
                If Me.embeddableOwner Is Nothing Then
                    Me.embeddableOwner = New CurrencyEditorOwner(Me)
                End If

                Return Me.embeddableOwner
            End Get
        End Property
#End Region

#Region "Internal Properties"

        Protected Friend Overrides Property InternalValue() As Object
            Set(ByVal Value As Object)
                ' Check for null.
                '
                If Value Is Nothing OrElse Value Is DBNull.Value Then
                    ' Null only sets the flag. No event, notification or element refresh follows.
                    If Not Me.valueIsNull Then
                        Me.valueIsNull = True
                    End If
                Else

                    Dim newVal As Decimal = Convert.ToDecimal(Value, Me.FormatProvider)
                    ' When the new value lies outside a bound and the current value is past that
                    ' same bound, the current value is first moved onto the bound. The final
                    ' assignment still goes through Value and its range check.
                    If newVal < Me.controlMinValue Then
                        If Me.Value < Me.controlMinValue Then
                            Me.Value = Me.controlMinValue
                        End If
                    ElseIf newVal > Me.controlMaxValue Then
                        If Me.Value > Me.controlMaxValue Then
                            Me.Value = Me.controlMaxValue
                        End If
                    End If

                    Me.Value = newVal
                End If
            End Set
            Get
                ' Returns ValueObject, so a null state comes back as Nothing rather than zero.
                Return Me.ValueObject
            End Get
        End Property

#End Region

#Region "Protected Internal Properties"

        ''' <summary>
        ''' Boxed bounds are read by the owner's GetMinValue and GetMaxValue.
        ''' </summary>
        Protected Friend Overrides ReadOnly Property InternalMinValue() As Object
            Get
                Return Me.MinValue
            End Get
        End Property

        Protected Friend Overrides ReadOnly Property InternalMaxValue() As Object
            Get
                Return Me.MaxValue
            End Get
        End Property

        ''' <summary>
        ''' Reads editorValue directly and ignores the null flag, so a null control can still report
        ''' a nonzero number here.
        ''' </summary>
        Friend ReadOnly Property DecimalValue() As Decimal
            Get
                Return Convert.ToDecimal(Me.editorValue, Me.FormatProvider)
            End Get
        End Property

#End Region

#Region "OnValueChanged"
        Protected Overrides Sub OnValueChanged(ByVal sender As System.Object, ByVal args As System.EventArgs)
            ' A valid, non-null value from the editor ends the null state before the base class
            ' handles the change.
            If Me.Editor.IsValid AndAlso Not Me.Editor.Value Is Nothing Then
                Me.valueIsNull = False
            End If
            MyBase.OnValueChanged(sender, args)
        End Sub 'OnValueChanged
#End Region

#Region "Public Methods"

#Region "ResetValue"
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetValue()
            ' Writes editorValue directly: no range check, ValueChanged or notification, and
            ' valueIsNull is left unchanged.
            Me.editorValue = New Decimal(0)

            Me.mainElement.DirtyChildElements()
        End Sub
#End Region

#Region "ResetMinValue"
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMinValue()
            ' All 96 mantissa bits set, negative, scale 0: the same value as defaultMinValue.
            controlMinValue = New Decimal(-1, -1, -1, True, 0)

            Me.mainElement.DirtyChildElements()
        End Sub
#End Region

#Region "ResetMaxValue"
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMaxValue()
            ' The positive counterpart, equal to defaultMaxValue.
            controlMaxValue = New Decimal(-1, -1, -1, False, 0)
            Me.mainElement.DirtyChildElements()
        End Sub
#End Region

#Region "ShouldSerialize"
        Protected Function ShouldSerializeValue() As Boolean
            ' Based on DecimalValue, so the serialization decision ignores the null flag.
            Return (Me.DecimalValue <> New Decimal(0))
        End Function

        Protected Function ShouldSerializeMinValue() As Boolean
            ' Compares against the default bound so only a changed MinValue is written by the
            ' designer.
            Return (Me.controlMinValue <> New Decimal(-1, -1, -1, True, 0))
        End Function

        Protected Function ShouldSerializeMaxValue() As Boolean
            Return (Me.controlMaxValue <> New Decimal(-1, -1, -1, False, 0))
        End Function
#End Region

#Region "Overrides CreateEmbeddableEditorOwner"

        ''' <summary>
        ''' Always replaces the owner, unlike the Owner getter, which creates one only when none
        ''' exists.
        ''' </summary>
        Protected Friend Overrides Sub CreateEmbeddableEditorOwner()
            Me.embeddableOwner = New CurrencyEditorOwner(Me)
        End Sub

#End Region

#End Region

#Region "Hide Properties From Designer"
        <LocalizedDescription("LD_UltraCurrencyEditor_P_About"), _
      EditorBrowsable(EditorBrowsableState.Never), _
      DesignOnly(True), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
      LocalizedCategory("LC_Design"), _
      EditorAttribute(GetType(Infragistics.Shared.AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor)), _
     ParenthesizePropertyName(True)> _
        Public Shadows ReadOnly Property About() As Object
            Get
                ' No value of its own. The designer shows the about dialog through the attached
                ' UITypeEditor.
                Return Nothing
            End Get
        End Property

#End Region

#Region "IUltraLicensedComponent Interface Implemenation"

#Region "License"

        ''' <summary>
        ''' Private, so the license is reachable only through the IUltraLicensedComponent interface.
        ''' </summary>
        Private ReadOnly Property License() As Infragistics.Shared.UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
            Get
                Return Me.componentLicense
            End Get
        End Property

#End Region

#End Region

#Region "OnEditorCreated"

        Protected Overrides Sub OnEditorCreated(ByVal editor As EmbeddableEditorBase, ByVal controlEditor As Boolean)
            MyBase.OnEditorCreated(editor, controlEditor)

        End Sub

#End Region

#Region "IEditType Interface Implemenation"

#Region "EditType"

        ''' <summary>
        ''' Reports Decimal, matching the data type the owner returns from GetDataType.
        ''' </summary>
        Private ReadOnly Property EditType() As System.Type Implements IEditType.EditType
            Get
                Return GetType(System.Decimal)
            End Get
        End Property

#End Region

#End Region

    End Class
End Namespace
