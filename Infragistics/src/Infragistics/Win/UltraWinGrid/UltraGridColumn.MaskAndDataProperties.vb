#Region "Imports directives"

Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Collections
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win.CalcEngine


#End Region


Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridColumn
        Inherits KeyedSubObjectBase
        Implements ISerializable
        Implements IValueListsCollectionProvider
        Implements ILayoutItem
        Implements IGridBagConstraint
        Implements IEditType
        Implements IFormulaProvider

        ''' <summary>
        ''' Obsolete
        ''' </summary>
        ''' <remarks>Replaced by <b>CharacterCasing</b> property. Specifies how the text is cased.</remarks>
        <LocalizedDescription("LD_AppearanceCache_P_Case")> _
        <Obsolete("This property has been replaced by the CharacterCasing property")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property [Case]() As [Case]
            Get
                ' The obsolete Case property has no field of its own; it maps to and from
                ' m_characterCasing through GridUtils.
                Return GridUtils.CharacterCasingToCase(Me._characterCasing)
            End Get

            Set(ByVal value As [Case])
                ' make sure our enum is allowed
                If Not System.Enum.IsDefined(GetType([Case]), value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_76"))
                End If

                Dim tempCharacterCasing As System.Windows.Forms.CharacterCasing = GridUtils.CaseToCharacterCasing(value)

                ' The value is set through CharacterCasing so that its validation, change check
                ' and notification all apply.
                Me.CharacterCasing = tempCharacterCasing
            End Set
        End Property

        <Obsolete("Replaced by ShouldSerializeCharacterCasing")> _
        Protected Function ShouldSerializeCase() As Boolean
            ' Always False, so the value is serialized only once, through CharacterCasing.
            Return False
        End Function

        <Obsolete("Replaced by ResetCharacterCasing")> _
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetCase()
            Me.ResetCharacterCasing()
        End Sub


        ''' <summary>
        ''' Used to determine how text is case.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' The <b>CharacterCasing</b> property determines whether the text entered into or 
        ''' displayed within the cell should be coerced to upper case or lower case.
        ''' </p>
        ''' <p class="note">
        ''' <b>Note:</b> This value is derived from the root <b>UltraGridLayout</b> object and the 
        ''' applicable <b>UltraGridOverride</b> objects unless explicitly set on the instance in question.
        ''' </p>
        ''' <seealso cref="UltraGridLayout.Override"></seealso>
        ''' <seealso cref="UltraGridBand.Override"></seealso>
        ''' <seealso cref="UltraGridOverride.CharacterCasing"></seealso>
        ''' </remarks>
        <LocalizedDescription("LD_AppearanceCache_P_CharacterCasing")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property CharacterCasing() As System.Windows.Forms.CharacterCasing
            Get
                Return Me._characterCasing
            End Get

            Set(ByVal value As System.Windows.Forms.CharacterCasing)
                If Not System.Enum.IsDefined(GetType( _
                    System.Windows.Forms.CharacterCasing), value) Then
                    ' IsDefined rejects integers cast to the enum that match no named value.
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_99"))
                End If

                If value <> Me._characterCasing Then
                    Me._characterCasing = value
                    Me.NotifyPropChange(PropertyIds.CharacterCasing, Nothing)
                End If
            End Set

        End Property

        ' UWG3702
        ' ShouldSerialize*() and Reset*() methods for all the properties shown 
        ' in the designer.
        '
        Protected Function ShouldSerializeCharacterCasing() As Boolean
            ' For an enum, Nothing is the zero value, CharacterCasing.Normal, so only Upper or
            ' Lower is serialized.
            Return Me._characterCasing <> Nothing
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetCharacterCasing()
            ' Nothing assigns the zero value, CharacterCasing.Normal.
            Me.CharacterCasing = Nothing
        End Sub


        ''' <summary>
        ''' Indicates the number of columns that the cell spans.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' The <b>ColSpan</b> property specifies the number of columns that the cell spans. The
        ''' cells spanned will display a merged area end-to-end. The <b>ColSpan</b> property is particularly
        ''' useful when showing a user owner-drawn data in a column.
        ''' </p>
        ''' <p class="note">
        ''' <b>Note:</b> This value is derived from the applicable <b>UltraGridOverride</b> object unless explicitly set on the instance in question.
        ''' </p>
        ''' <seealso cref="UltraGridOverride.ColSpan"></seealso>
        ''' <seealso cref="UltraGridBand.Override"></seealso>
        ''' <seealso cref="UltraGridOverride.RowSpan"></seealso>
        ''' </remarks>
        <LocalizedDescription("LD_AppearanceCache_P_ColSpan")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property ColSpan() As Short
            Get
                Return Me._colSpan
            End Get

            Set(ByVal value As Short)
                If Me._colSpan <> value Then
                    Me._colSpan = value

                    Me.NotifyPropChange(PropertyIds.ColSpan, Nothing)
                End If
            End Set

        End Property

        ' UWG3702
        ' ShouldSerialize*() and Reset*() methods for all the properties shown 
        ' in the designer.
        '
        Protected Function ShouldSerializeColSpan() As Boolean
            ' A span of 1 is the default; only other spans are serialized.
            Return Me._colSpan <> 1
        End Function

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetColSpan()
            Me.ColSpan = 1
        End Sub

        ' App Styling
        ' Added MaskClipMode, MaskDataMode, MaskDisplayMode and UseEditorMaskSettings
        ' properties.
        ' 
        ''' <summary>
        ''' Indicates (in the obsolete EditMasks assembly) how the value put in the edit buffer should be clipped.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' <b>Obsolete.</b>
        ''' <p class="note">
        ''' <b>Note:</b> If the <b>Style</b> property returns one of the value list options and the 
        ''' control is bound to a DataTable then <see cref="MaskDisplayMode"/> and <see cref="MaskDataMode"/> 
        ''' properties are set to <b>Raw.</b>
        ''' </p>
        ''' </p>
        ''' <seealso cref="MaskInput"/>
        ''' <seealso cref="MaskDataMode"/>
        ''' <seealso cref="MaskDisplayMode"/>
        ''' <seealso cref="UseEditorMaskSettings"/>
        ''' </remarks>		
        <LocalizedCategory("LC_Mask"), _
        LocalizedDescription("LD_AppearanceCache_P_MaskClipMode")> _
        Public Property MaskClipMode() As UltraWinMaskedEdit.MaskMode
            Get
                Return Me._maskClipMode
            End Get

            Set(ByVal Value As UltraWinMaskedEdit.MaskMode)
                If Not System.Enum.IsDefined(GetType(UltraWinMaskedEdit.MaskMode), Value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_77"))
                End If
                If Me._maskClipMode <> Value Then
                    Me._maskClipMode = Value
                    Me.NotifyPropChange(PropertyIds.MaskClipMode, Nothing)
                End If
            End Set
        End Property


        Protected Function ShouldSerializeMaskClipMode() As Boolean
            ' Raw is the default for all three mask modes; only other values are serialized.
            Return Me._maskClipMode <> UltraWinMaskedEdit.MaskMode.Raw
        End Function


        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetMaskClipMode()
            Me.MaskClipMode = UltraWinMaskedEdit.MaskMode.Raw
        End Sub

        ''' <summary>
        ''' Indicates (in the obsolete EditMasks assembly) how the value displayed to the user should be formatted when the control is not in edit mode or the <b>Style</b> property returns one of the value list options.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' <b>Obsolete.</b>
        ''' <p class="note">
        ''' <b>Note:</b> If the <b>Style</b> property returns one of the value list options and the 
        ''' control is bound to a DataTable then <see cref="MaskDisplayMode"/> and <see cref="MaskDataMode"/> 
        ''' properties are set to <b>Raw.</b>
        ''' </p>
        ''' </p>
        ''' <seealso cref="MaskInput"/>
        ''' <seealso cref="MaskClipMode"/>
        ''' <seealso cref="MaskDisplayMode"/>
        ''' <seealso cref="UseEditorMaskSettings"/>
        ''' </remarks>	 
        <LocalizedDescription("LD_AppearanceCache_P_MaskDataMode")> _
        <LocalizedCategory("LC_Mask")> _
        Public Property MaskDataMode() As UltraWinMaskedEdit.MaskMode
            Get
                Return Me._maskDataMode
            End Get

            Set(ByVal Value As UltraWinMaskedEdit.MaskMode)
                If Not System.Enum.IsDefined(GetType(UltraWinMaskedEdit.MaskMode), Value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_78"))
                End If
                If Me._maskDataMode <> Value Then
                    Me._maskDataMode = Value
                    Me.NotifyPropChange(PropertyIds.MaskDataMode, Nothing)
                End If
            End Set
        End Property


        Protected Function ShouldSerializeMaskDataMode() As Boolean
            Return Me._maskDataMode <> UltraWinMaskedEdit.MaskMode.Raw
        End Function


        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetMaskDataMode()
            Me.MaskDataMode = UltraWinMaskedEdit.MaskMode.Raw
        End Sub

        ''' <summary>
        ''' Indicates (in the obsolete EditMasks assembly) how the value put in the edit buffer should be converted when data is
        ''' not passed to the control through DataBinding.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' <b>Obsolete.</b>
        ''' <p class="note">
        ''' <b>Note:</b> If the <b>Style</b> property returns one of the value list options and the 
        ''' control is bound to a DataTable then <see cref="MaskDisplayMode"/> and <see cref="MaskDataMode"/> 
        ''' properties are set to <b>Raw.</b>
        ''' </p>
        ''' </p>
        ''' <seealso cref="MaskInput"/>
        ''' <seealso cref="MaskClipMode"/>
        ''' <seealso cref="MaskDataMode"/>
        ''' <seealso cref="UseEditorMaskSettings"/>
        ''' </remarks>	 
        <LocalizedCategory("LC_Mask")> _
        <LocalizedDescription("LD_AppearanceCache_P_MaskDisplayMode")> _
        Public Property MaskDisplayMode() As UltraWinMaskedEdit.MaskMode
            Get
                Return Me._maskDisplayMode
            End Get

            Set(ByVal Value As UltraWinMaskedEdit.MaskMode)
                If Not System.Enum.IsDefined(GetType(UltraWinMaskedEdit.MaskMode), Value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_79"))
                End If
                If Me._maskDisplayMode <> Value Then
                    Me._maskDisplayMode = Value
                    Me.NotifyPropChange(PropertyIds.MaskDisplayMode, Nothing)
                End If
            End Set
        End Property


        Protected Function ShouldSerializeMaskDisplayMode() As Boolean
            Return Me._maskDisplayMode <> UltraWinMaskedEdit.MaskMode.Raw
        End Function


        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetMaskDisplayMode()
            Me.MaskDisplayMode = UltraWinMaskedEdit.MaskMode.Raw
        End Sub

        ''' <summary>
        ''' Indicates whether to use the masks as specified in the editor object.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body"> 
        ''' When UseEditorMaskSettings is true then phrases such as MaskInput, MaskDataMode, MaskDisplayMode and
        ''' MaskInput will be used as specified in the editor that will be displaying the cell content. Note that 
        ''' the editor used for displaying the cell contents is determined by the <see cref="UltraGridColumn.Editor"/>
        ''' and <see cref="UltraGridOverride.CellEditor"/> if the editor is not specified and by 
        ''' <see cref="UltraGridColumn.DataType"/> and <see cref="UltraGridColumn.Style"/>.
        ''' </p>
        ''' </remarks>	
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LDR_Column_P_UseEditorMaskSettings")> _
        Public Property UseEditorMaskSettings() As Boolean
            Get
                Return Me._useEditorMaskSettings
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._useEditorMaskSettings Then
                    Me._useEditorMaskSettings = value
                    NotifyPropChange(PropertyIds.UseEditorMaskSettings)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns whether UseEditorMaskSettings property needs to be serialized.
        ''' </summary>		
        Protected Function ShouldSerializeUseEditorMaskSettings() As Boolean
            ' False is the default, so only True is serialized.
            Return Me._useEditorMaskSettings
        End Function

        ''' <summary>
        ''' Resets the UseEditorMaskSettings property.
        ''' </summary>
        Public Sub ResetUseEditorMaskSettings()
            Me.UseEditorMaskSettings = False
        End Sub

        '/// <summary>
        '/// <p class="body">The <b>FieldLen</b> property determines the number of characters allowed in the column. This property has been deprecated in favor of the <see cref="MaxLength"/> property.</p>
        '/// </summary>
        '/// <value>The max length in number of characters.</value>
        '/// <seealso cref="MaxLength"/>
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_AppearanceCache_P_FieldLen"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Obsolete("Use the MaxLength property instead.", False), _
        EditorBrowsable(EditorBrowsableState.Never), _
        BrowsableAttribute(False)> _
        Public Property FieldLen() As Integer
            Get
                ' Unbound columns report MaxLength directly. Bound columns report it only when the
                ' constraint holds an explicit max length. Otherwise they take the DataColumn's
                ' MaxLength, which is -1 when the table sets no limit, or 0 when no DataColumn is
                ' found.
                If Not Me._bound Then Return Me.MaxLength
                If Me.ShouldSerializeFieldLen() Then Return Me.MaxLength
                Dim column As DataColumn = GetDataColumn()
                If (Not column Is Nothing) Then Return column.MaxLength
                Return 0
            End Get
            Set(ByVal Value As Integer)
                ' Zero is accepted; a negative value throws before MaxLength is touched.
                If Value < 0 Then Throw New ArgumentOutOfRangeException("FieldLen", Value, SR.GetString("LER_ArgumentException_15"))
                Me.MaxLength = Value
            End Set
        End Property

        '/// <summary>
        '/// Serializes the FieldLen
        '/// </summary>  
        <EditorBrowsable(EditorBrowsableState.Never), Obsolete("Use the ShouldSerializeMaxLength method instead.", False)> _
        Protected Friend Function ShouldSerializeFieldLen() As Boolean
            ' FieldLen is serialized exactly when the constraint carries an explicit max length.
            Return Me.Constraint.HasMaxLength
        End Function

        '/// <summary>
        '/// Resets the FieldLen
        '/// </summary>  
        <EditorBrowsable(EditorBrowsableState.Never), Obsolete("Use the ResetMaxLength method instead.", False)> _
        Public Sub ResetFieldLen()
            ' Bound columns are left unchanged, because their length comes from the data source.
            If Not Me.IsBound Then Me.FieldLen = 0
        End Sub

        ''' <summary>
        ''' Returns the DataColumn behind this column only when the band's binding list is a
        ''' DataView. Any other list returns Nothing, and so does any exception raised during the
        ''' lookup.
        ''' </summary>
        Friend Function GetDataColumn() As DataColumn
            ' Performance
            ' Cache the ds col by prop desc because GetDataColumn starts becoming a 
            ' hotspot when binding to a DataTable directly since it performs string
            ' search.
            '
            If Me._cachedDataColumn_lastPropDesc Is Me._propertyDescriptor Then
                ' The cache is keyed by reference to the property descriptor. A new descriptor
                ' object forces a new search even when it has the same name. Only successful
                ' lookups are cached, so a miss repeats the name search on every call.
                Return Me._cachedDataColumn
            End If

            If Not Me.Band Is Nothing AndAlso Not Me._propertyDescriptor Is Nothing Then
                Try
                    Dim view As DataView = TryCast(Me.Band.BindingList, DataView)
                    If Not view Is Nothing Then
                        Dim dt As DataTable = view.Table

                        ' A DataView can exist without a Table; in that case there is no column to
                        ' find.
                        If Nothing Is dt OrElse Nothing Is dt.Columns Then Return Nothing

                        If dt.Columns.Contains(Me._propertyDescriptor.Name) Then
                            Dim col As DataColumn = dt.Columns(Me._propertyDescriptor.Name)

                            Me._cachedDataColumn_lastPropDesc = Me._propertyDescriptor
                            Me._cachedDataColumn = col

                            Return col
                        End If
                    End If
                Catch
                End Try
            End If

            Return Nothing
        End Function

#Region "Serialization"


        ''' <summary>
        ''' Resolution order: an explicit Nullable.Disallow always wins, then an UltraDataSource
        ''' column's AllowDBNull, then the bound DataColumn's AllowDBNull. When none of these
        ''' applies, the column allows nulls.
        ''' </summary>
        Friend ReadOnly Property IsNullable() As Boolean
            Get
                Dim allowsNull As Boolean = True

                If Infragistics.Win.UltraWinGrid.Nullable.Disallow = Me.Nullable Then Return False

                If TypeOf Me.PropertyDescriptor Is Infragistics.Win.UltraWinDataSource.IUltraDataColumn Then
                    Return DirectCast(Me.PropertyDescriptor, Infragistics.Win.UltraWinDataSource.IUltraDataColumn).AllowDBNull
                End If

                Dim column As DataColumn = GetDataColumn()

                If Not (column Is Nothing) Then
                    allowsNull = column.AllowDBNull
                End If

                Return allowsNull
            End Get
        End Property


        ''' <summary>
        ''' Converts a value to this column's type by trying several strategies in order, keeping
        ''' the first that gives a non-Nothing result. DBNull is returned unchanged. Every failure
        ''' is swallowed, so a Nothing result means either the input was Nothing or no strategy
        ''' worked, and callers cannot tell which. A strategy that legitimately returns Nothing
        ''' counts as a failure, and the next one is tried.
        ''' </summary>
        Friend Function ConvertValueToDataType(ByVal valueToConvert As Object) As Object
            Dim newValue As Object = Nothing

            If TypeOf valueToConvert Is DBNull Then
                newValue = valueToConvert
            ElseIf Me.PropertyDescriptor Is Nothing Then
                ' If we don't have a prop descriptor then just try converting the value using 
                ' Convert.ChangeType, first with the column's format info and then without it.
                '
                If Not valueToConvert Is Nothing AndAlso valueToConvert.GetType() Is Me.DataType Then
                    newValue = valueToConvert
                End If

                If Nothing Is newValue Then
                    Try
                        ' The column's FormatInfo is tried first so that culture-specific text,
                        ' such as a different decimal separator, parses as the column expects. The
                        ' plain call below uses the current culture.
                        newValue = Convert.ChangeType(valueToConvert, Me.DataType, Me.FormatInfo)
                    Catch

                    End Try
                End If

                If Nothing Is newValue Then
                    Try
                        newValue = Convert.ChangeType(valueToConvert, Me.DataType)
                    Catch

                    End Try
                End If
            Else
                ' When a descriptor exists, the type checks use PropertyDescriptor.PropertyType,
                ' while the ChangeType fallbacks below use DataType.
                If Not valueToConvert Is Nothing AndAlso valueToConvert.GetType() Is Me.PropertyDescriptor.PropertyType Then
                    newValue = valueToConvert
                ElseIf Not valueToConvert Is Nothing AndAlso Not Me.PropertyDescriptor.PropertyType Is Nothing AndAlso _
                    Me.PropertyDescriptor.PropertyType.IsInstanceOfType(valueToConvert) Then
                    ' The column type may be a base class and the values may be of derived classes.
                    '
                    newValue = valueToConvert
                ElseIf TypeOf valueToConvert Is String OrElse Me.DataType Is GetType(String) OrElse _
                            ((Not valueToConvert Is Nothing) AndAlso Me.PropertyDescriptor.Converter.CanConvertFrom(valueToConvert.GetType())) Then
                    ' The descriptor's converter gets the first try only for strings, for string
                    ' columns, and for source types it says it can convert from. Any other value
                    ' goes straight to the ChangeType attempts.
                    Try
                        ' Use the FormatInfo of the column as the culture if it is one.
                        '
                        Dim culture As System.Globalization.CultureInfo = TryCast(Me.FormatInfo, System.Globalization.CultureInfo)
                        ' A FormatInfo that is not a CultureInfo reaches only the ChangeType
                        ' attempts; the converter then receives no culture.
                        newValue = Me.PropertyDescriptor.Converter.ConvertFrom(Nothing, culture, valueToConvert)
                    Catch

                    End Try
                End If

                If Nothing Is newValue Then
                    Try
                        newValue = Convert.ChangeType(valueToConvert, Me.DataType, Me.FormatInfo)
                    Catch

                    End Try
                End If

                ' if we were not able to successfully convert by using our type
                ' then check to see if our prop descriptor can do the conversion
                If Nothing Is newValue Then
                    Try
                        ' This converter call passes no culture at all, unlike the one above.
                        newValue = Me.PropertyDescriptor.Converter.ConvertFrom(valueToConvert)
                    Catch

                    End Try
                End If

                If Nothing Is newValue Then
                    Try
                        ' As a last resort, convert without the format info.
                        '
                        newValue = Convert.ChangeType(valueToConvert, Me.DataType)
                    Catch

                    End Try
                End If
            End If
            Return newValue
        End Function



#End Region ' Serialization
#Region "Properties"

        ''' <summary>
        ''' Indicates the data type associated with the column or bound property when not bound to a data source
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">When the column or band is bound to a data source, 
        ''' the <b>DataType</b> property will return the source column's data type or 
        ''' the type of binding list property it is tied to.
        ''' </p>
        ''' <p class="body">
        ''' When not bound to a data source, this property should only be set once as
        '''	it indicates the column or band's final type.  Since values may already
        '''	exist in the columns, there is not way that they can be guaranteed to
        ''' convert.
        ''' </p>
        ''' </remarks>
        <MergableProperty(False)> _
        <LocalizedDescription("LD_AppearanceCache_P_DataType")> _
        <LocalizedCategory("LC_Data")> _
        <EditorAttribute(GetType(ColumnDataTypeUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property DataType() As Type
            Get
                Return Me._dataType
            End Get

            Set(ByVal Value As Type)
                ' A bound column takes its type from the data source, so setting DataType on it
                ' throws.
                If Me.IsBound Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_81"))
                End If

                If Nothing Is Value Then
                    Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_82"), SR.GetString("LE_ArgumentNullException_313"))
                End If

                If Me._dataType IsNot Value Then
                    Me._dataType = Value

                    ' reload the default editor so that it gets 
                    ' resolved againt this columns data type
                    '
                    Me.DirtyDefaultEditor()

                    Me.NotifyPropChange(PropertyIds.DataType, Nothing)
                End If
            End Set
        End Property

        ' Col Chooser
        ' Added ShouldSerialize* and Reset* methods for all the properties that are
        ' shown in the designer so the designer doesn't incorrectly serialize them.
        '
        Protected Function ShouldSerializeDataType() As Boolean
            ' Bound columns never serialize DataType. Unbound columns serialize any type other
            ' than String, which is the default that ResetDataType restores.
            If Me.IsBound Then Return False
            Return Not Me._dataType Is GetType(String)
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetDataType()
            ' The setter throws on a bound column, so reset does nothing there.
            If Not Me.IsBound Then
                Me.DataType = GetType(String)
            End If
        End Sub

        Friend ReadOnly Property ShouldCheckForImageCellValue() As Boolean
            Get
                Return _shouldCheckForImageCellValue
            End Get
        End Property

        Friend ReadOnly Property ProportionalResizeResolved() As Boolean
            Get
                ' A header-level override other than Default decides the result outright, ahead of
                ' the layout's AutoFitAllColumns.
                If Not Me._header Is Nothing AndAlso Me._header.proportionalResizeOverride <> Infragistics.Win.DefaultableBoolean.Default Then
                    Return Infragistics.Win.DefaultableBoolean.True = Me._header.proportionalResizeOverride
                ElseIf Not Me.Layout Is Nothing AndAlso Me.Layout.AutoFitAllColumns AndAlso Not Me.ProportionalResize Then
                    ' If AutoFitAllColumns is true then return true unless any visible column
                    ' has the ProportionalResize set to true.
                    ' 
                    For i As Integer = 0 To Me.Band.Columns.Count - 1
                        Dim col As UltraGridColumn = Me.Band.Columns(i)

                        ' A column counts as visible only if neither it nor its group (when it has
                        ' one) is hidden. When the band displays groups, a column without a group
                        ' is also skipped.
                        If col.Hidden Then Continue For
                        If Not col.Group Is Nothing AndAlso col.Group.Hidden Then Continue For
                        If Me.Band.GroupsDisplayed AndAlso col.Group Is Nothing Then Continue For

                        If col.ProportionalResize Then Return False
                    Next

                    ' Example: with AutoFitAllColumns on and three visible columns all False, each
                    ' reports True. Set one of them to True, and that one reports True through the
                    ' Else branch while the other two report False.
                    Return True
                Else
                    Return Me.ProportionalResize
                End If
            End Get
        End Property

        ' Added a ProportionalResize property to the column class.
        ' 
        ''' <summary>
        ''' Used to disable the resizing of columns proportionally when a <see cref="UltraGridBand"/> is resized.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' The <b>ProportionalResize</b> property can be used to disable the proportional
        ''' resizing of columns when the containing <b>UltraGridBand</b> is resized.
        ''' </p>
        ''' <p class="note">
        ''' <b>Note:</b> This value is derived from the applicable <b>UltraGridOverride</b> object unless explicitly set on the instance in question.
        ''' </p>
        ''' <seealso cref="UltraGridLayout.AutoFitExtra"/>
        ''' <seealso cref="UltraGridOverride.ProportionalResize"/>
        ''' </remarks>
        <LocalizedDescription("LD_AppearanceCache_P_ProportionalResize")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property ProportionalResize() As Boolean
            Get
                Return Me._proportionalResize
            End Get
            Set(ByVal value As Boolean)

                If Me._proportionalResize <> value Then
                    Me._proportionalResize = value
                    Me.NotifyPropChange(PropertyIds.ProportionalResize, Nothing)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetProportionalResize()
            Me.ProportionalResize = False
        End Sub

        ' BR03205
        '
        Protected Function ShouldSerializeLevel() As Boolean
            ' Level 0 is the default and is not serialized.
            Return 0 < Me._level
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetLevel()
            Me._level = 0
        End Sub

        ' Fixed Columns
        ' Added LockedWidth property which works similar to LockedHeight except that
        ' it affects the width.
        '
        ''' <summary>
        ''' Indicates whether the width of the column is locked and not change based on
        ''' data, resizing and other factors.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' When set to true, the column width can be changed explicitly (such as setting the
        ''' Width property) but it won't change in response to data, resizing or any interactions.
        ''' </p>
        ''' <p class="note">
        ''' <b>Note:</b> This value is derived from the applicable <b>UltraGridOverride</b> object unless 
        ''' explicitly set on the instance in question.
        ''' </p>		
        ''' <seealso cref="UltraGridOverride.LockedWidth"/>
        ''' <seealso cref="UltraGridOverride.LockedHeight"/>
        ''' <seealso cref="UltraGridColumn.LockedHeight"/>
        ''' </remarks>
        <LocalizedDescription("LD_AppearanceCache_P_LockedWidth")> _
            <LocalizedCategory("LC_Behavior")> _
            Public Property LockedWidth() As Boolean
            Get
                Return Me._lockedWidth
            End Get
            Set(ByVal value As Boolean)
                If Me._lockedWidth <> value Then
                    Me._lockedWidth = value
                    Me.NotifyPropChange(PropertyIds.LockedWidth, Nothing)
                End If
            End Set
        End Property

        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Sub ResetLockedWidth()
            Me.LockedWidth = False
        End Sub


        '/// <summary>
        '/// <p class="body">Specifies how the values entered in the cell are masked and contains both mask literals and mask characters.</p>
        '/// <p class="body">When specifying mask characters, use unescaped characters such as 'C' or 'c' for characters
        '/// that can accept any character and escaped characters such as [a] to force 
        '/// literal interpretation of an otherwise legal mask character. For more information on literals and escaped characters, refer to <see cref="UltraWinMaskedEdit.MaskInfo.MaskInput"/> property.</p>
        '/// <p class="body">For more information about working with masks, refer to the <see cref="UltraWinMaskedEdit"/> assembly.</p>
        '/// </summary>
        '/// <seealso cref="MaskLiteral"/>
        '/// <seealso cref="UseEditorMaskSettings"/>
        '/// <seealso cref="SpecialCharacters"/>
        <EditorAttribute(GetType(Infragistics.Win.UltraWinGrid.MaskUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        LocalizedDescription("LD_AppearanceCache_P_MaskInput"), _
        LocalizedCategory("LC_Mask"), _
        Localizable(True), _
        TypeConverter(GetType(Infragistics.Win.UltraWinGrid.MaskTypeConverter))> _
        Public Property MaskInput() As String Implements IEditType.MaskInput
            Get
                Return Me._maskInputString
            End Get

            Set(ByVal Value As String)

                ' Because VB treats Nothing and "" as equal here, switching between them changes
                ' nothing. The field, the cached parsed mask and the default editor stay as they
                ' were, and no notification fires.
                If Me._maskInputString <> Value Then
                    Me._maskInputString = Value

                    ' Clear the cached parsed mask
                    '
                    Me.ClearCachedParsedMask()

                    ' reset the DefaultEditor so that it gets resolved
                    ' against the new mask
                    '
                    Me.DirtyDefaultEditor()

                    Me.NotifyPropChange(PropertyIds.MaskInput, Nothing)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Merges the mask literals appearance from the column, then from the band override, then
        ''' from the layout override. Keep this order, since appData and propFlags are passed by
        ''' reference through all three calls. Band and Band.Layout must be set.
        ''' </summary>
        Friend Sub ResolveMaskLiteralsAppearance( _
                                            ByRef appData As AppearanceData, _
                                            ByRef propFlags As AppearancePropFlags)
            If Me.HasMaskLiteralsAppearance Then
                Me.MaskLiteralsAppearance.MergeData(appData, propFlags)
            End If

            If Me.Band.HasOverride AndAlso Me.Band.Override.HasMaskLiteralsAppearance Then
                Me.Band.Override.MaskLiteralsAppearance.MergeData(appData, propFlags)
            End If

            If Me.Band.Layout.HasOverride AndAlso Me.Band.Layout.Override.HasMaskLiteralsAppearance Then
                Me.Band.Layout.Override.MaskLiteralsAppearance.MergeData(appData, propFlags)
            End If
        End Sub

        '/// <summary>
        '/// <p class="body">Returns or sets the mask literals appearance which determines the appearance for the mask literals when a cell is in edit mode. The mask literals are the characters that are entered automatically as literals in the edit area and cannot be edited. For example, in the (###) ###-#### mask, "(", ")" and "-" are literals.</p>
        '/// <p class="body">When applied, this property will override any properties set by the <b>CellAppearance</b>.</p>
        '/// <p class="note"><b>Note:</b> This value is derived from the applicable <see cref="CellMaskLiteralsAppearance"/> object unless explicitly set on the instance in question.</p>
        '/// </summary>
        '/// <seealso cref="CellAppearance"/>
        '/// <seealso cref="CellMaskLiteralsAppearance"/>
        <LocalizedDescription("LD_AppearanceCache_P_MaskLiteralsAppearance"), _
        LocalizedCategory("LC_Appearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property MaskLiteralsAppearance() As AppearanceBase
            Get
                ' The holder is created on first use and its change handler is hooked only then;
                ' later calls reuse the same holder.
                If Me._maskLiteralsAppearanceHolder Is Nothing Then

                    ' create the appearance holder. this will simply hold the
                    ' appearance data until an appearance object gets allocated
                    '
                    Me._maskLiteralsAppearanceHolder = New AppearanceHolder
                    AddHandler Me._maskLiteralsAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                End If

                ' BR00208
                ' When serializing the grid to a string ((de)serialization), the layout can
                ' be null.
                '
                If Not Me.Layout Is Nothing Then _
                    Me._maskLiteralsAppearanceHolder.Collection = Me.Layout.Appearances

                ' The holder's collection is refreshed from the current layout on every get. A
                ' holder created while Layout was Nothing is attached once a layout exists.
                Return Me._maskLiteralsAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)

                ' Goes ahead when there is no holder, when the holder has no appearance yet, or
                ' when a different appearance is assigned. Assigning the appearance already held
                ' does nothing and raises no notification.
                If Me._maskLiteralsAppearanceHolder Is Nothing OrElse Not Me._maskLiteralsAppearanceHolder.HasAppearance OrElse value IsNot Me._maskLiteralsAppearanceHolder.Appearance Then

                    If Me._maskLiteralsAppearanceHolder Is Nothing Then

                        ' create the appearance holder. this will simply hold the
                        ' appearance data until an appearance object gets allocated
                        '
                        Me._maskLiteralsAppearanceHolder = New AppearanceHolder
                        AddHandler Me._maskLiteralsAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                    End If

                    ' BR00208
                    ' When serializing the grid to a string ((de)serialization), the layout can
                    ' be null.
                    '
                    If Not Me.Layout Is Nothing Then _
                        Me._maskLiteralsAppearanceHolder.Collection = Me.Layout.Appearances

                    ' set the new value
                    Me._maskLiteralsAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(PropertyIds.MaskLiteralsAppearance)
                End If
            End Set
        End Property

        '/// <summary>
        '/// <p class="body">Returns whether the mask literals appearance object has been allocated.</p>
        '/// </summary>
        '/// <seealso cref="MaskLiteralsAppearance"/>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasMaskLiteralsAppearance() As Boolean
            Get
                Return Not Me._maskLiteralsAppearanceHolder Is Nothing AndAlso Me._maskLiteralsAppearanceHolder.HasAppearance
            End Get
        End Property

        '/// <summary>
        '/// <p class="body">Implements the ShouldSerialize method to return a boolean value that identifies when the attached property or method needs to be serialized.</p>
        '/// <seealso cref="MaskLiteralsAppearance"/><seealso cref="HasMaskLiteralsAppearance"/>
        '/// </summary>
        Protected Function ShouldSerializeMaskLiteralsAppearance() As Boolean
            ' Serialized only when an appearance has been allocated and the holder reports that it
            ' has something to write.
            Return Me.HasMaskLiteralsAppearance AndAlso Me._maskLiteralsAppearanceHolder.ShouldSerialize()
        End Function

        '/// <summary>
        '/// <p class="body">Implements the Reset method.</p>
        '/// <seealso cref="MaskLiteralsAppearance"/><seealso cref="HasMaskLiteralsAppearance"/>		
        '/// </summary>
        <EditorBrowsable(EditorBrowsableState.Never), Obsolete("Use ResetMaskLiteralsAppearance property instead", False)> _
        Public Sub ResetMaskListeralsAppearance()
            ' Obsolete alias that forwards to ResetMaskLiteralsAppearance.
            If Me.HasMaskLiteralsAppearance Then Me.ResetMaskLiteralsAppearance()
        End Sub

        '/// <summary>
        '/// <p class="body">Implements the Reset method.</p>
        '/// <seealso cref="MaskLiteralsAppearance"/><seealso cref="HasMaskLiteralsAppearance"/>		
        '/// </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMaskLiteralsAppearance()
            ' Without an allocated appearance there is nothing to reset, and no notification
            ' fires.
            If Me.HasMaskLiteralsAppearance Then
                Me._maskLiteralsAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.MaskLiteralsAppearance)
            End If
        End Sub

        '/// <summary>
        '/// Returns whether the property should be serialized.
        '/// </summary>
        Protected Friend Function ShouldSerializeMaskInput() As Boolean
            ' Any mask other than Nothing is written, including an empty string, even though
            ' HasMask treats an empty mask as no mask.
            Return Nothing IsNot Me._maskInputString
        End Function

        ' UWG3702
        ' ShouldSerialize*() and Reset*() methods for all the properties shown 
        ' in the designer.
        '
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetMaskInput()
            Me.MaskInput = Nothing
        End Sub

        ''' <summary>
        ''' Indicates whether the value of the cell is allowed to be an empty value.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' The <b>Nullable</b> property specifies the conditions for when the cell value
        ''' is allowed to be Nothing. If a cell is empty and 
        ''' moves out of edit mode, then the rules applied by this property will be used to 
        ''' ensure the cell is in a valid state when exiting edit mode, and also when going
        ''' between rows.  If the value is not acceptable based on the cell rules, then the cell
        ''' values are put back into edit mode.
        ''' </p>
        ''' </remarks>
        <LocalizedCategory("LC_Data")> _
        <LocalizedDescription("LD_AppearanceCache_P_Nullable")> _
        Public Property Nullable() As Infragistics.Win.UltraWinGrid.Nullable
            Get
                Return Me._nullable
            End Get
            Set(ByVal Value As Infragistics.Win.UltraWinGrid.Nullable)

                If Not System.Enum.IsDefined(GetType(Infragistics.Win.UltraWinGrid.Nullable), Value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_84"))
                End If

                ' set the value if its different
                If Me._nullable <> Value Then
                    Me._nullable = Value

                    ' An explicit Nullable assignment clears only the Nullable bit in
                    ' XsdSuppliedConstraints, so the value is no longer marked as supplied by an
                    ' XSD schema. The other XSD flags stay as they were.
                    If (Me.XsdSuppliedConstraints And XsdConstraintFlags.Nullable) <> 0 Then
                        'Disable Nullable bit only in XsdSuppliedConstraints bit field
                        Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And Not XsdConstraintFlags.Nullable
                    End If

                    Me.NotifyPropChange(PropertyIds.Nullable, Nothing)
                End If
            End Set
        End Property

        ' UWG3702
        ' ShouldSerialize*() and Reset*() methods for all the properties shown 
        ' in the designer.
        '
        Protected Function ShouldSerializeNullable() As Boolean
            ' Automatic is the default; only other values are serialized.
            Return Me._nullable <> Infragistics.Win.UltraWinGrid.Nullable.Automatic
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetNullable()
            Me.Nullable = Infragistics.Win.UltraWinGrid.Nullable.Automatic
        End Sub


        ' Added a code to be able to set null values in date time and numeric columns
        ' and use the default null text of null text.
        '
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property NullTextResolved() As String
            Get

                ' Resolution order is the column's own NullText, then the band override's, then
                ' the layout override's. An empty string is returned when none is set or when the
                ' band or layout is missing.
                If Not Me._nullText Is Nothing Then
                    Return Me._nullText
                End If

                If Me._band Is Nothing Then
                    Return String.Empty
                End If

                ' Check the band's Override since that's nearer than the layout's.
                '
                If Me._band.HasOverride Then
                    If Not Me._band.Override.NullText Is Nothing Then
                        Return Me._band.Override.NullText
                    End If
                End If

                If Me.Layout Is Nothing Then
                    Return String.Empty
                End If

                If Me.Layout.HasOverride Then
                    If Not Me.Layout.Override.NullText Is Nothing Then
                        Return Me.Layout.Override.NullText
                    End If
                End If

                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the text to be displayed when the <see cref="UltraGridColumn"/>'s value is Nothing.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The <b>NullText</b> value is used to fill in a cell in cases where the value is Nothing.</p>
        ''' <seealso cref="UltraGridLayout.NullText"/>
        ''' <seealso cref="UltraGridOverride.NullText"/>
        ''' </remarks>
        <LocalizedDescription("LD_AppearanceCache_P_NullText")> _
        <LocalizedCategory("LC_Display")> _
        <Localizable(True)> _
            Public Property NullText() As String
            Get
                Return Me._nullText
            End Get

            Set(ByVal value As String)
                ' VB string comparison treats Nothing and an empty string as equal. So assigning
                ' "" while the field is Nothing leaves it Nothing, and the reverse is true as
                ' well. NullTextResolved then still falls back to the band and layout overrides.
                If Me._nullText <> value Then
                    Me._nullText = value
                    Me.NotifyPropChange(PropertyIds.NullText)
                End If
            End Set
        End Property

        '/// <summary>
        '/// Serializes the NullText
        '/// </summary>
        Protected Function ShouldSerializeNullText() As Boolean
            Return Not Me._nullText Is Nothing
        End Function

        '/// <summary>
        '/// Resets the NullText
        '/// </summary>
        Public Sub ResetNullText()
            Me.NullText = Nothing
        End Sub

        Friend ReadOnly Property HasMask() As Boolean
            Get
                ' Nothing and an empty string both mean no mask.
                Return Me.MaskInput IsNot Nothing AndAlso 0 < Me.MaskInput.Length
            End Get
        End Property

        Friend ReadOnly Property ParsedMask() As UltraWinMaskedEdit.ParsedMask
            Get
                ' The parsed mask stays cached until ClearCachedParsedMask runs. Every change to
                ' maskInputString must clear it, or ApplyMask keeps working with the old mask.
                If Me.HasMask Then
                    ' Use the cached version if it exists
                    If Me._parsedMask Is Nothing Then
                        ' No cached parsed mask exists, so create one and cache it
                        Me._parsedMask = New UltraWinMaskedEdit.ParsedMask(Me.MaskInput)
                    End If

                    ' return the cached version
                    Return Me._parsedMask
                End If

                ' Otherwise, just return null
                '
                Return Nothing
            End Get
        End Property

		Friend Sub ClearCachedParsedMask()
			Me._parsedMask = Nothing
		End Sub

        ''' <summary>
        ''' The column's mask is applied only when the cell is not multiline (Default counts as not
        ''' multiline) and a mask exists. The masked text is returned only if every input character
        ''' was accepted; otherwise the input comes back unchanged.
        ''' </summary>
        Friend Function FormatWithMaskMode(ByVal text As String, ByVal maskMode As UltraWinMaskedEdit.MaskMode) As String
            ' We don't want to apply the mask if the cell allows for multiline
            '
            If DefaultableBoolean.True <> Me.CellMultiLineResolved AndAlso HasMask AndAlso Not Me.ParsedMask Is Nothing AndAlso Not Me._parsedMask Is Nothing Then
                ' If we are able to successfully parse and apply the masks, then
                ' return the applied result.
                '
                Dim numCharsApplied As Integer = 0
                Dim ret As String = Me.ParsedMask.ApplyMask(text, maskMode, Me.PromptChar, Me.PadChar, numCharsApplied)

                ' if the value was valid then return the masked value
                '
                If numCharsApplied = text.Length Then
                    Return ret
                End If
            End If

            ' Otherwise, just return text
            '
            Return text
        End Function	' FormatWithMaskMode

        '/// <summary>
        '/// <p class="body">Specifies the mask character that will be used as a prompt character</p>
        '/// <p class="body">When specifying mask characters, use unescaped characters such as <b>C</b> or <b>c</b> for characters				
        '/// that can accept any character and escaped characters such as <b>[a]</b> to force
        '/// literal interpretation of an otherwise legal mask character. For more information on literals and escaped characters, refer to <see cref="UltraWinMaskedEdit.MaskInfo.MaskInput"/> property.
        '/// <p class="note"><b>Note:</b> This value is derived from the applicable <see cref="CellPromptChar"/> object unless explicitly set on the instance in question.</p>
        '/// <p class="body">For more information about working with masks, refer to the <b>UltraWinEditMask</b> assembly.</p>
        '/// </summary>
        '/// <seealso cref="CellPromptChar"/>
        <LocalizedCategory("LC_Mask"), _
        LocalizedDescription("LD_AppearanceCache_P_PromptChar")> _
        Public Property PromptChar() As Char Implements IEditType.PromptChar
            Get
                Return Me._promptChar
            End Get
            Set(ByVal value As Char)
                If Me._promptChar <> value Then
                    ' A null character (Nothing) is stored as a space. The comparison above runs
                    ' before this replacement, so assigning Nothing when the field already holds a
                    ' space still stores the space and raises a notification.
                    If value = Nothing Then
                        value = Microsoft.VisualBasic.ChrW(32)
                    End If

                    Me._promptChar = value
                    Me.NotifyPropChange(PropertyIds.PromptChar, Nothing)
                End If
            End Set
        End Property

	
        '/// <summary>
        '/// <p class="body">Specifies the mask character that will be inserted whenever the PromptChar is inserted into the mask.</p>
        '/// <p class="body">When specifying mask characters, use unescaped characters such as <b>C</b> or <b>c</b> for characters                
        '/// that can accept any character and escaped characters such as <b>[a]</b> to force
        '/// literal interpretation of an otherwise legal mask character. For more information on literals and escaped characters, refer to <see cref="UltraWinMaskedEdit.MaskInfo.MaskInput"/> property.</p>
        '/// <p class="note"><b>Note:</b> This value is derived from the applicable <see cref="CellPadChar"/> object unless explicitly set on the instance in question.</p>
        '/// <p class="body">For more information about working with masks, refer to the <b>UltraWinEditMask</b> assembly.</p>
        '/// </summary>
        '/// <seealso cref="CellPadChar"/>
        <LocalizedDescription("LD_AppearanceCache_P_PadChar"), _
        LocalizedCategory("LC_Mask")> _
        Public Property PadChar() As Char Implements IEditType.PadChar
            Get
                Return Me._padChar
            End Get
            Set(ByVal value As Char)
                If Me._padChar <> value Then
                    ' As with PromptChar, Nothing is stored as a space, and the comparison above
                    ' runs before the replacement.
                    If value = Nothing Then
                        value = Microsoft.VisualBasic.ChrW(32)
                    End If

                    Me._padChar = value
                    Me.NotifyPropChange(PropertyIds.PadChar, Nothing)
                End If
            End Set
        End Property

        ' UWG3702
        ' ShouldSerialize*() and Reset*() methods for all the properties shown 
        ' in the designer.
        '
        Protected Function ShouldSerializePromptChar() As Boolean
            ' The default prompt character is an underscore; only other values are serialized.
            Return "_"c <> Me._promptChar
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetPromptChar()
            Me.PromptChar = "_"c
        End Sub

        Protected Function ShouldSerializePadChar() As Boolean
            Return " "c <> Me._padChar
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetPadChar()
            Me.PadChar = " "c
        End Sub

        '/// <summary>
        '/// Used to group values into correct order when grouping a column which or is sorted by the this column or into another column in a limited band	
        '/// </summary>
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property GroupByEvaluator() As IGroupByEvaluator
            Get
                Return Me._groupByEvaluator
            End Get
            Set(ByVal Value As IGroupByEvaluator)
                ' The version bumps below run even when the same evaluator is assigned again.
                ' Reassigning it therefore still invalidates the group-by hierarchy and the sort
                ' for a group-by column.
                If Me._groupByEvaluator IsNot Value Then
                    Me._groupByEvaluator = Value
                End If

                If Me.IsGroupByColumn Then
                    Me._band.BumpGroupByHierarchyVersion()
                    Me._band.SortedColumns.BumpSortVersion()
                End If
            End Set
        End Property

        '/// <summary>
        '/// Used to group values into correct order when grouping a column which or is sorted by the this column or into another column in a limited band	
        '/// </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public Property GroupByComparer() As System.Collections.IComparer
            Get
                Return Me._groupByComparer
            End Get
            Set(ByVal Value As System.Collections.IComparer)
                If Me._groupByComparer IsNot Value Then
                    Me._groupByComparer = Value

                    ' Unlike GroupByEvaluator, only an actual change bumps the sort version, and
                    ' only for a group-by column in a band that has sorted columns.
                    If Not Me.Band Is Nothing Then
                        If Me.IsGroupByColumn AndAlso Me.Band.HasSortedColumns Then
                            Me.Band.SortedColumns.BumpSortVersion()
                        End If
                    End If
                End If
            End Set
        End Property

        '/// <summary>
        '/// Returns or sets the <see cref="System.Collections.IComparer"/> to be used when sorting this column
        '/// </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        Browsable(False)> _
        Public Property SortComparer() As System.Collections.IComparer
            Get
                Return Me._comparer
            End Get
            Set(ByVal Value As System.Collections.IComparer)
                If Me._comparer IsNot Value Then
                    Me._comparer = Value
                End If

                ' Runs even when the same comparer is assigned again; any column present in
                ' SortedColumns gets its sort version bumped. A column not yet in a band has none.
                If Me._band IsNot Nothing AndAlso Me._band.SortedColumns.Exists(Me.Key) Then
                    Me._band.SortedColumns.BumpSortVersion()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the sort direction and/or order in which the current column is sorted.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">
        ''' The <b>SortIndicator</b> property may be used to set the sort direction and/or order in which
        ''' the current column is sorted.  Setting the <b>SortIndicator</b> property provides a convenient
        ''' way to set the sorting information associated with a <b>UltraGridColumn</b> object.  For more
        ''' information on performing multiple column sorting in the Grid, please see the <b>SortedColumn</b> and
        ''' <b>SortedColumnsCollection</b> objects.
        ''' </p>
        ''' <para>
        ''' Setting this property to <b>SortIndicator.Disabled</b> will not mark the column
        ''' as sortable but will instead mark a column to disallow users from sorting the 
        ''' column.
        ''' </para>
        ''' </remarks>
        <LocalizedCategory("LC_Behavior")> _
        <LocalizedDescription("LD_AppearanceCache_P_SortIndicator")> _
        Public Property SortIndicator() As SortIndicator
            Get
                Return Me._sortIndicator
            End Get
            Set(ByVal Value As SortIndicator)
                ' This setter throws ArgumentOutOfRangeException, not the ArgumentException used
                ' by the other enum setters.
                If Not System.Enum.IsDefined(GetType(SortIndicator), Value) Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_85"))
                End If

                ' UWG1004
                ' Bump the grand verify version when the sort indicator changes.
                ' This is because we base whether to allow or disallow the 
                ' dragging over a header on it (don't allow when its sorted.)
                If Not Me.Layout Is Nothing Then
                    Me.Layout.BumpGrandVerifyVersion()
                End If


                If Not Me.Band Is Nothing Then
                    ' For a group-by column given Ascending or Descending, only the indicator
                    ' changes and a sort-changed notification is raised. SetSortedColumn is
                    ' bypassed.
                    If Me.IsGroupByColumn Then
                        If (Infragistics.Win.UltraWinGrid.SortIndicator.Ascending = Value) OrElse (Infragistics.Win.UltraWinGrid.SortIndicator.Descending = Value) Then
                            Me.InternalSetSortIndicator(Value)
                            Me.Band.SortedColumns.OnSortChanged()
                            Return
                        End If
                    End If
                    ' The last argument is True when the band's resolved header click action is
                    ' SortSingle. Group-by columns set to None or Disabled also end up here.
                    Me.Band.SetSortedColumn(Me, Value, False, HeaderClickAction.SortSingle = Me.Band.HeaderClickActionResolved)
                Else
                    ' With no band, only Disabled is stored; every other value is ignored.
                    If Me._sortIndicator <> Value AndAlso Infragistics.Win.UltraWinGrid.SortIndicator.Disabled = Value Then
                        Me._sortIndicator = Value
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Expects Band to be set. The field is written, and change notification raised, only when
        ''' the value differs.
        ''' </summary>
        Friend Sub InternalSetSortIndicator(ByVal sortIdicator As SortIndicator)

            If Not System.Enum.IsDefined(GetType(SortIndicator), sortIdicator) Then
                Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_85"))
            End If

            If Me._sortIndicator <> sortIdicator Then
                Me._sortIndicator = sortIdicator

                ' When the band has sorted columns, the sort version records the change; otherwise
                ' the layout's grand verify version is bumped instead.
                If Me.Band.HasSortedColumns Then
                    Me.Band.SortedColumns.BumpSortVersion()
                ElseIf Not Me.Layout Is Nothing Then
                    Me.Layout.BumpGrandVerifyVersion()
                End If

                ' Optimizations
                ' We need to bump the column header height version number because
                ' the sort indicator makes part of the column header.
                '
                If Not Me.Layout Is Nothing Then
                    Me.Layout.BumpColumnHeaderHeightVersionNumber()
                End If

                Me.NotifyPropChange(PropertyIds.SortIndicator)
            End If
        End Sub	' InternalSetSortIndicator

        ' UWG3702
        ' ShouldSerialize*() and Reset*() methods for all the properties shown 
        ' in the designer.
        '
        Protected Function ShouldSerializeSortIndicator() As Boolean
            ' BR04791 BR04906
            ' Only the SortIndicator.Disabled setting gets serialized.
            '
            If Me.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Disabled Then
                Return True
            End If
            Return False
        End Function

        ' BR04791 BR04906
        ' Added a private method which actually checks the private member rather than
        ' public property.
        '
        Private Function ShouldSerializeSortIndicatorInternal() As Boolean
            ' Reads the field rather than the SortIndicator property, and counts any value other
            ' than None.
            Return Me._sortIndicator <> Infragistics.Win.UltraWinGrid.SortIndicator.None
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetSortIndicator()
            ' Reset goes through InternalSetSortIndicator, so it changes the indicator, the
            ' version numbers and the notification without calling Band.SetSortedColumn.
            Me.InternalSetSortIndicator(Infragistics.Win.UltraWinGrid.SortIndicator.None)
        End Sub

        '/// <summary>
        '/// Returns or sets the style of the cell.
        '/// </summary>
        '/// <remarks>
        '/// <p class="body">
        '/// The <b>Style</b> property may be used to set the style associated with the current
        '/// cell.
        '/// </p>
        '/// <para>
        '/// Settings this property will cause the default editor to get updated.
        '/// </para>
        '/// </remarks>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_AppearanceCache_P_Style")> _
        Public Property Style() As ColumnStyle Implements IEditType.Style
            Get
                Return Me._style
            End Get
            Set(ByVal Value As ColumnStyle)
                If Not System.Enum.IsDefined(GetType(ColumnStyle), Value) Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_86"))
                End If

                ' If the value was already set to the specified value, then no need to make
                ' any changes.
                '
                If Me._style <> Value Then
                    ' Checkbox styles require the layout's CheckEditor to be able to render the
                    ' column's DataType. The check runs before the field is set, so a rejected
                    ' style leaves the old one in place. The check is skipped when the band or its
                    ' layout is not available.
                    If ColumnStyle.CheckBox = Value OrElse ColumnStyle.TriStateCheckBox = Value Then
                        If Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing _
                            AndAlso Not Me.Band.Layout.CheckEditor.CanRenderType(Me.DataType) Then
                            Throw New ArgumentException(SR.GetString("LER_ArgumentException_10"))
                        End If
                    End If

                    Me._style = Value

                    ' reload the default editor so that it gets 
                    ' resolved againt this columns style
                    '
                    Me.DirtyDefaultEditor()

                    Me.NotifyPropChange(PropertyIds.Style, Nothing)
                End If
            End Set
        End Property

        ' UWG3702
        ' ShouldSerialize*() and Reset*() methods for all the properties shown 
        ' in the designer.
        '
        Protected Function ShouldSerializeStyle() As Boolean
            ' ColumnStyle.Default is the default; only other styles are serialized.
            Return Me._style <> ColumnStyle.Default
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetStyle()
            Me.Style = ColumnStyle.Default
        End Sub

        '/// <summary>
        '/// Returns or sets a value that determines whether a cell can obtain input focus when tabbing through the cells.
        '/// </summary>
        '/// <remarks>
        '/// <p class="body">
        '/// The <b>TabStop</b> property is set by the containing object to set the whether the
        '/// user is able to tab to the cell.
        '/// </p>
        '/// <p class="note">
        '/// <b>Note:</b> This value is derived from the applicable <b>CellTabStop</b> object unless 
        '/// explicitly set on the instance in question.
        '/// </p>
        '/// <seealso cref="CellTabStop"></seealso>
        '/// </remarks>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_AppearanceCache_P_TabStop")> _
        Public Property TabStop() As Boolean
            Get
                Return Me._tabStop
            End Get
            Set(ByVal Value As Boolean)
                If Me._tabStop <> Value Then
                    Me._tabStop = Value

                    Me.NotifyPropChange(PropertyIds.TabStop, Nothing)
                End If
            End Set
        End Property

        ' UWG3702
        ' ShouldSerialize*() and Reset*() methods for all the properties shown 
        ' in the designer.
        '
        Protected Function ShouldSerializeTabStop() As Boolean
            ' True is the default; only False is serialized.
            Dim defaultValue As Boolean = True
            Return Me._tabStop <> defaultValue
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetTabStop()
            Me.TabStop = True
        End Sub

        '/// <summary>
        '/// Determines whether scroll bars are going to appear within multiline the cell	
        '/// </summary>		
        <LocalizedDescription("LD_AppearanceCache_P_VertScrollBar"), LocalizedCategory("LC_Appearance")> _
        Public Property VertScrollBar() As Boolean
            Get
                Return Me._vertScrollBar
            End Get

            Set(ByVal Value As Boolean)

                If Me._vertScrollBar <> Value Then
                    Me._vertScrollBar = Value

                    Me.NotifyPropChange(PropertyIds.VertScrollBar, Nothing)
                End If
            End Set
        End Property

#End Region '	Properties
    End Class

End Namespace
