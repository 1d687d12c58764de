Imports System.ComponentModel
Imports System.Drawing.Design
Imports Infragistics.Shared
Imports Infragistics.Win.Layout
Imports Infragistics.Win.CalcEngine

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridColumn
        Inherits Infragistics.Shared.KeyedSubObjectBase
        Implements System.Runtime.Serialization.ISerializable
        Implements IValueListsCollectionProvider
        Implements ILayoutItem
        Implements IGridBagConstraint
        Implements IEditType
        Implements IFormulaProvider

#Region "Private Variables"


        ' Merged cell look and feel.
        ' 

#End Region ' Private Variables

#Region "DefaultCellValue"

        ''' <summary>
        ''' Returns or sets the value that new cells of this column get by default.
        ''' </summary>
        <TypeConverter(GetType(Infragistics.Shared.PrimitiveTypeConverter)), Editor(GetType(Infragistics.Shared.PrimitiveTypeUITypeEditor), GetType(UITypeEditor))> _
        Public Property DefaultCellValue() As Object
            Get
                Return Me._defaultAddRowCellValue
            End Get
            Set(ByVal value As Object)
                ' This is a reference comparison. Assigning an equal value that was boxed
                ' separately, such as a second boxed 5, still counts as a change: it clears the
                ' XSD flags and raises the notification again.
                If Me._defaultAddRowCellValue IsNot value Then
                    ' The runtime type of the value must equal DataType exactly, so a derived type
                    ' or a value that would only convert is rejected. For example, a boxed Int32
                    ' on an Int64 column throws. Nothing skips this check and clears the default.
                    If value IsNot Nothing AndAlso value.GetType() IsNot Me.DataType Then
                        Throw New ArgumentException(SR.GetString("LER_ArgumentException_16"), "DefaultCellValue")
                    End If

                    Me._defaultAddRowCellValue = value

                    ' An explicit assignment means the default no longer comes from the schema, so
                    ' the XSD-supplied DefaultValue flag is dropped. It is dropped even when the
                    ' new value is Nothing.
                    If (Me.XsdSuppliedConstraints And XsdConstraintFlags.DefaultValue) <> 0 Then
                        Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And Not XsdConstraintFlags.DefaultValue
                    End If

                    ' The FixedValue flag is dropped as well, so a schema fixed value stops being
                    ' reported as schema-supplied once the user sets a default.
                    If (Me.XsdSuppliedConstraints And XsdConstraintFlags.FixedValue) <> 0 Then
                        Me.XsdSuppliedConstraints = Me.XsdSuppliedConstraints And Not XsdConstraintFlags.FixedValue
                    End If

                    ' Only clearing the default resets the constraint's fixed value. A non-null
                    ' default leaves Constraint untouched.
                    If value Is Nothing Then
                        Me.Constraint.ResetFixedValue()
                    End If

                    Me.NotifyPropChange(PropertyIds.DefaultCellValue)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Nothing is the unset state, and any non-null default is persisted.
        ''' </summary>
        Protected Function ShouldSerializeDefaultCellValue() As Boolean
            Return Me._defaultAddRowCellValue IsNot Nothing
        End Function

        ''' <summary>
        ''' Resets the <see cref="DefaultCellValue"/> property to its default value
        ''' </summary>
        Public Sub ResetDefaultCellValue()
            ' Going through the setter also clears the XSD flags and the constraint's fixed value.
            Me.DefaultCellValue = Nothing
        End Sub

#End Region ' DefaultCellValue

#Region "ShowInkButton"

        ''' <summary>
        ''' Returns or sets a value used to specify whether the cell's InkButton is shown.
        ''' </summary>
        ''' <value>The value to set.</value>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LDR_UltraGridColumn_P_ShowInkButton")> _
        Public Property ShowInkButton() As ShowInkButton
            Get
                Return Me._showInkButton
            End Get
            Set(ByVal value As ShowInkButton)
                ' The enum check runs only when the value differs. An integer cast to
                ' ShowInkButton that is not a defined member throws InvalidEnumArgumentException
                ' and leaves the field unchanged.
                If Me._showInkButton <> value Then
                    If Not [Enum].IsDefined(GetType(ShowInkButton), value) Then
                        Throw New InvalidEnumArgumentException("ShowInkButton", CInt(value), GetType(ShowInkButton))
                    End If

                    Me._showInkButton = value

                    Me.NotifyPropChange(PropertyIds.ShowInkButton)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeShowInkButton() As Boolean
            ' Only a non-Default value is persisted. Default means the band or layout setting
            ' applies.
            Return Win.ShowInkButton.Default <> Me._showInkButton
        End Function

        ''' <summary>
        ''' Resets the <see cref="ShowInkButton"/> property to its default value
        ''' </summary>
        Public Sub ResetShowInkButton()
            Me.ShowInkButton = Win.ShowInkButton.Default
        End Sub

#End Region ' ShowInkButton

#Region "ShowCalculatingText"

        ''' <summary>
        ''' Returns or sets whether to show "Calculating" text in a cell when the cell's value is being calculated.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">If <see cref="Infragistics.Win.UltraWinGrid.UltraGridLayout.AsyncRowLoadMode"/> is not Disabled
        ''' and this property is set to True, "Calculating" text will be displayed in the cell of those rows which are being evaluated. 
        ''' When <see cref="Infragistics.Win.UltraWinGrid.UltraGridColumn.Formula"/> evaluation completes,  it will trigger an event which will cause the grid 
        ''' to redisplay the rows which were waiting for the formula evaluation to complete. Those rows will now
        ''' display the value of the formula for the cell of this column.</p>
        '''</remarks>
        <LocalizedDescription("LDR_UltraGridColumn_P_ShowCalculatingText"), LocalizedCategory("LC_Appearance")> _
        Public Property ShowCalculatingText() As DefaultableBoolean
            Get
                Return Me._showCalculatingText
            End Get
            Set(ByVal value As DefaultableBoolean)
                ' An undefined DefaultableBoolean throws before the field is changed. The same
                ' value never throws.
                If Me._showCalculatingText <> value Then
                    If Not [Enum].IsDefined(GetType(DefaultableBoolean), value) Then
                        Throw New InvalidEnumArgumentException("ShowCalculatingText", CInt(value), GetType(DefaultableBoolean))
                    End If

                    Me._showCalculatingText = value

                    Me.NotifyPropChange(PropertyIds.ShowCalculatingText)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeShowCalculatingText() As Boolean
            Return DefaultableBoolean.Default <> Me._showCalculatingText
        End Function

        ''' <summary>
        ''' Resets the <see cref="ShowCalculatingText"/> property to its default value
        ''' </summary>
        Public Sub ResetShowCalculatingText()
            Me.ShowCalculatingText = DefaultableBoolean.Default
        End Sub

#End Region ' ShowCalculatingText 

#Region "ShowInkButtonResolved"

        Friend ReadOnly Property ShowInkButtonResolved() As ShowInkButton
            Get
                Dim value As ShowInkButton = Me.ShowInkButton

                ' Resolution order is column, then band override, then layout override, and the
                ' first non-Default value wins. HasOverride is tested first so that a missing
                ' override is never consulted. If all three are Default, Default is returned, and
                ' callers must handle it.
                If value = Win.ShowInkButton.Default AndAlso Me._band.HasOverride Then
                    value = Me._band.Override.ShowInkButton
                End If

                If value = Win.ShowInkButton.Default AndAlso Me._band.Layout.HasOverride Then
                    value = Me._band.Layout.Override.ShowInkButton
                End If

                Return value
            End Get
        End Property

#End Region ' ShowInkButtonResolved

#Region "ShowCalculatingTextResolved"

        Friend ReadOnly Property ShowCalculatingTextResolved() As Boolean
            Get
                Dim value As DefaultableBoolean = Me.ShowCalculatingText

                If value = DefaultableBoolean.Default AndAlso Me._band.HasOverride Then
                    value = Me._band.Override.ShowCalculatingText
                End If

                If value = DefaultableBoolean.Default AndAlso Me._band.Layout.HasOverride Then
                    value = Me._band.Layout.Override.ShowCalculatingText
                End If

                ' Only an explicit True at some level yields True. Default at every level, or an
                ' explicit False, resolves to False.
                Return value = DefaultableBoolean.True
            End Get
        End Property

#End Region ' ShowCalculatingTextResolved

#Region "IEditType"

        Private ReadOnly Property IEditTypeType() As Type Implements IEditType.EditType
            Get
                ' The edit type is always the column's DataType.
                Return Me.DataType
            End Get
        End Property

#End Region ' IEditType

#Region "IFormulaProvider"

#Region "FormulaHolder"

        ''' <summary>
        ''' The holder is created lazily on first use. Reading Formula, FormulaValueConverter,
        ''' HasActiveFormula, CalcReference or HasCalcReference on a column that never had a formula
        ''' allocates a FormulaHolder.
        ''' </summary>
        Friend ReadOnly Property FormulaHolder() As FormulaHolder
            Get
                If Me._formulaHolder Is Nothing Then
                    Me._formulaHolder = New FormulaHolder(Me)
                End If
                Return Me._formulaHolder
            End Get
        End Property

#End Region

#Region "Formula"

        ''' <summary>
        ''' Returns or sets the formula of this column.
        ''' </summary>
        <Editor("Infragistics.Win.UltraWinCalcManager.FormulaBuilder.FormulaUITypeEditor, Infragistics.Win.UltraWinCalcManager.v5.2.FormulaBuilder, Version=5.2.20052.31, Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb", GetType(UITypeEditor)), MergableProperty(False)> _
        Public Property Formula() As String
            Get
                Return Me.FormulaHolder.Formula
            End Get
            Set(ByVal value As String)
                ' The formula is trimmed before it is compared and stored. Setting " x " after "x"
                ' is therefore no change and raises no notification. A formula of only whitespace
                ' becomes an empty string, which ShouldSerializeFormula treats the same as no
                ' formula.
                If value IsNot Nothing Then
                    value = value.Trim()
                End If

                ' String.Equals treats Nothing and an empty string as different. Going from
                ' Nothing to "" still notifies, even though both serialize as unset.
                If Not String.Equals(Me.FormulaHolder.Formula, value) Then
                    Me.FormulaHolder.Formula = value
                    Me.NotifyPropChange(PropertyIds.Formula)
                End If
            End Set
        End Property

#End Region

#Region "FormulaValueConverter"

        ''' <summary>
        ''' Returns or sets the converter used for the formula values of this column.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property FormulaValueConverter() As Infragistics.Win.CalcEngine.IFormulaValueConverter
            Get
                Return Me.FormulaHolder.FormulaValueConverter
            End Get
            Set(ByVal value As Infragistics.Win.CalcEngine.IFormulaValueConverter)
                ' The converter is passed straight to the holder with no change check and no
                ' notification. It is hidden from the designer, so it is never serialized.
                Me.FormulaHolder.FormulaValueConverter = value
            End Set
        End Property

        Protected Function ShouldSerializeFormula() As Boolean
            ' Nothing and an empty string both count as no formula and are not persisted.
            Return Me.Formula IsNot Nothing AndAlso Me.Formula.Length > 0
        End Function

        ''' <summary>
        ''' Resets the <see cref="Formula"/> property to its default value
        ''' </summary>
        Public Sub ResetFormula()
            Me.Formula = Nothing
        End Sub

#End Region

#Region "HasActiveFormula"

        Friend ReadOnly Property HasActiveFormula() As Boolean
            Get
                Return Me.FormulaHolder.HasActiveFormula
            End Get
        End Property

#End Region

#Region "FormulaErrorValue"

        ''' <summary>
        ''' Returns or sets the value shown when the formula of this column results in an error.
        ''' </summary>
        <TypeConverter(GetType(Infragistics.Shared.PrimitiveTypeConverter)), Editor(GetType(Infragistics.Shared.PrimitiveTypeUITypeEditor), GetType(UITypeEditor))> _
        Public Property FormulaErrorValue() As Object
            Get
                Return Me._formulaErrorValue
            End Get
            Set(ByVal value As Object)
                ' Reference comparison again: a separately boxed equal value counts as a change.
                If Me._formulaErrorValue IsNot value Then
                    Me._formulaErrorValue = value
                    Me.NotifyPropChange(PropertyIds.FormulaErrorValue)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeFormulaErrorValue() As Boolean
            Return Me._formulaErrorValue IsNot Nothing
        End Function

        ''' <summary>
        ''' Resets the <see cref="FormulaErrorValue"/> property to its default value
        ''' </summary>
        Public Sub ResetFormulaErrorValue()
            Me.FormulaErrorValue = Nothing
        End Sub

#End Region

#Region "FormulaErrorValueResolved"

        Friend ReadOnly Property FormulaErrorValueResolved() As Object
            Get
                ' An unset error value resolves to DBNull.Value, so a cell whose formula fails
                ' shows a database null rather than Nothing.
                If Me._formulaErrorValue Is Nothing Then
                    Return DBNull.Value
                End If
                Return Me._formulaErrorValue
            End Get
        End Property

#End Region

#Region "CalcReference"

        Friend ReadOnly Property CalcReference() As ColumnReference
            Get
                ' DirectCast returns Nothing when the holder has no reference. It throws
                ' InvalidCastException if the holder's reference is not a ColumnReference.
                Return DirectCast(Me.FormulaHolder.CalcReference, ColumnReference)
            End Get
        End Property

#End Region

#Region "HasCalcReference"

        Friend ReadOnly Property HasCalcReference() As Boolean
            Get
                Return Me.FormulaHolder.HasCalcReference
            End Get
        End Property

#End Region

#Region "IFormulaProvider Implementation"

#Region "Private Interface For IFormulaProvider Implementation"

        Private ReadOnly Property IFormulaProviderParticipant() As Infragistics.Win.CalcEngine.IUltraCalcParticipant Implements Infragistics.Win.CalcEngine.IFormulaProvider.Participant
            Get
                ' The grid of the owning layout acts as the calc participant for this column.
                Return Me.Layout.Grid
            End Get
        End Property

        Private ReadOnly Property IFormulaProviderReference() As Infragistics.Win.CalcEngine.IUltraCalcReference Implements Infragistics.Win.CalcEngine.IFormulaProvider.Reference
            Get
                Return Me.CalcReference
            End Get
        End Property

        Private ReadOnly Property IFormulaProviderCalcManager() As Infragistics.Win.CalcEngine.IUltraCalcManager Implements Infragistics.Win.CalcEngine.IFormulaProvider.CalcManager
            Get
                ' Returns Nothing while the column has no layout, so the calc engine sees no
                ' manager for a column that is not attached.
                If Nothing Is Me.Layout Then
                    Return Nothing
                End If
                Return Me.Layout.CalcManager
            End Get
        End Property

#End Region ' Private Interface For IFormulaProvider Implementation

#Region "FormulaAbsoluteName"

        ''' <summary>
        ''' Returns the absolute name of this column's calc reference.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property FormulaAbsoluteName() As String
            Get
                ' Nothing when no calc reference exists. A column without a formula or reference
                ' has no absolute name.
                If Me.CalcReference Is Nothing Then
                    Return Nothing
                End If
                Return Me.CalcReference.AbsoluteName
            End Get
        End Property

#End Region

#End Region ' IFormulaProvider Implementation

#End Region ' IFormulaProvider

#Region "FormulaErrorAppearance"

        ''' <summary>
        ''' Returns or sets the appearance of cells whose formula results in an error.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), LocalizedCategory("LC_Appearance"), LocalizedDescription("LDR_UltraGridOverride_P_FormulaErrorAppearance")> _
        Public Property FormulaErrorAppearance() As AppearanceBase
            Get
                ' The holder is created on first read and its change event is wired to
                ' SubObjectPropChangeHandler, so edits to the returned appearance surface as
                ' column property changes. Reading alone creates the holder, but
                ' HasFormulaErrorAppearance stays False until an appearance exists.
                If Me._formulaErrorAppearanceHolder Is Nothing Then
                    Me._formulaErrorAppearanceHolder = New AppearanceHolder()
                    AddHandler Me._formulaErrorAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' The collection is reassigned on every read, so the appearance resolves against
                ' the Appearances collection of the current layout. It is skipped while the column
                ' has no layout.
                If Not Me.Layout Is Nothing Then
                    Me._formulaErrorAppearanceHolder.Collection = Me.Layout.Appearances
                End If

                Return Me._formulaErrorAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' The setter does nothing only when a holder exists, already holds an appearance,
                ' and is given that same instance. In every other case the setter assigns the
                ' value and notifies.
                If Me._formulaErrorAppearanceHolder Is Nothing OrElse _
                      Not Me._formulaErrorAppearanceHolder.HasAppearance OrElse value IsNot Me._formulaErrorAppearanceHolder.Appearance Then

                    If Me._formulaErrorAppearanceHolder Is Nothing Then
                        Me._formulaErrorAppearanceHolder = New AppearanceHolder()
                        AddHandler Me._formulaErrorAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Not Me.Layout Is Nothing Then
                        Me._formulaErrorAppearanceHolder.Collection = Me.Layout.Appearances
                    End If

                    ' The collection is set before the appearance is assigned, so the assigned
                    ' value is handled against the current layout's Appearances collection.
                    Me._formulaErrorAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(PropertyIds.FormulaErrorAppearance)
                End If
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Friend ReadOnly Property HasFormulaErrorAppearance() As Boolean
            Get
                ' Does not create the holder, so this can be checked without allocating anything.
                Return Not Me._formulaErrorAppearanceHolder Is Nothing AndAlso Me._formulaErrorAppearanceHolder.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeFormulaErrorAppearance() As Boolean
            ' Persisted only when an appearance exists and the holder itself reports something to
            ' serialize.
            Return Me.HasFormulaErrorAppearance AndAlso Me._formulaErrorAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the <see cref="FormulaErrorAppearance"/> property to its default value.
        ''' </summary>
        Public Sub ResetFormulaErrorAppearance()
            ' Notifies only when an appearance was held. Resetting a column that never had one
            ' raises no change.
            If Me.HasFormulaErrorAppearance Then
                Me._formulaErrorAppearanceHolder.Reset()
                Me.NotifyPropChange(PropertyIds.FormulaErrorAppearance)
            End If
        End Sub

#End Region ' FormulaErrorAppearance

#Region "IsStillValid"
        Friend ReadOnly Property IsStillValid() As Boolean
            Get
                ' Valid only while the column is not disposed, still has a band, has a
                ' non-negative Index, and its band is itself still valid. A negative index fails
                ' the check even when a band is set.
                Return (Not Me.Disposed AndAlso Not (Me._band Is Nothing) AndAlso Me.Index >= 0 AndAlso Me._band.IsStillValid)
            End Get
        End Property
#End Region ' IsStillValid

#Region "Merged Cell Related"

#Region "MergedCellAppearance"

        ''' <summary>
        ''' Returns a reference to active cell appearance or an AppearanceBase object that contains the appearance of the merged cells that this column belongs to.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Merged cells are 'merged' together meaning that they are rendered to be one cell. The MergedCellAppearance is used to specify the appearance of the merged cells. For example, to make it so that all merged cells have a pink back color, you can set the <b>MergedCellAppearance.BackColor</b> property to pink.</p>
        ''' </remarks>
        <LocalizedDescription("LDR_UltraGridOverride_P_MergedCellAppearance"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property MergedCellAppearance() As AppearanceBase
            Get
                ' The holder is created lazily and hooked to SubObjectPropChangeHandler, like the
                ' other appearance holders. The layout's Appearances collection is reattached on
                ' every read.
                If Nothing Is Me._mergedCellAppearanceHolder Then
                    Me._mergedCellAppearanceHolder = New AppearanceHolder()
                    AddHandler Me._mergedCellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                If Not (Me.Layout Is Nothing) Then
                    Me._mergedCellAppearanceHolder.Collection = Me.Layout.Appearances
                End If
                Return Me._mergedCellAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Assigning the instance already held is a no-op. Any other value, including
                ' Nothing, replaces the appearance and notifies.
                If Nothing Is Me._mergedCellAppearanceHolder _
                            OrElse Not Me._mergedCellAppearanceHolder.HasAppearance _
                            OrElse Not value Is Me._mergedCellAppearanceHolder.Appearance Then
                    If Nothing Is Me._mergedCellAppearanceHolder Then
                        Me._mergedCellAppearanceHolder = New AppearanceHolder()
                        AddHandler Me._mergedCellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If
                    If Not Me.Layout Is Nothing Then
                        Me._mergedCellAppearanceHolder.Collection = Me.Layout.Appearances
                    End If
                    Me._mergedCellAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(PropertyIds.MergedCellAppearance)
                End If
            End Set
        End Property

        Friend ReadOnly Property HasMergedCellAppearance() As Boolean
            Get
                ' Does not create the holder.
                Return (Not Me._mergedCellAppearanceHolder Is Nothing AndAlso Me._mergedCellAppearanceHolder.HasAppearance)
            End Get
        End Property

        Protected Function ShouldSerializeMergedCellAppearance() As Boolean
            Return Me.HasMergedCellAppearance AndAlso Me._mergedCellAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the <see cref="MergedCellAppearance"/> property to its default value.
        ''' </summary>
        Public Sub ResetMergedCellAppearance()
            ' Does nothing when the holder was never created.
            If Me._mergedCellAppearanceHolder Is Nothing Then
                Return
            End If
            Me._mergedCellAppearanceHolder.Reset()
        End Sub

#End Region ' MergedCellAppearance

#Region "MergedCellContentArea"

        ''' <summary>
        ''' Gets/sets the location of merged cell content.
        ''' </summary>
        <LocalizedDescription("LDR_UltraGridOverride_P_MergedCellContentArea"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property MergedCellContentArea() As MergedCellContentArea
            Get
                Return Me._mergedCellContentArea
            End Get
            Set(ByVal value As MergedCellContentArea)
                ' Undefined enum values throw only when they differ from the current value.
                If Me._mergedCellContentArea <> value Then
                    If Not [Enum].IsDefined(GetType(MergedCellContentArea), value) Then
                        Throw New InvalidEnumArgumentException("MergedCellContentArea", CInt(value), GetType(MergedCellContentArea))
                    End If

                    Me._mergedCellContentArea = value
                    Me.NotifyPropChange(PropertyIds.MergedCellContentArea)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeMergedCellContentArea() As Boolean
            Return UltraWinGrid.MergedCellContentArea.Default <> Me._mergedCellContentArea
        End Function

        ''' <summary>
        ''' Resets the <see cref="MergedCellContentArea"/> property to its default value
        ''' </summary>
        Public Sub ResetMergedCellContentArea()
            Me.MergedCellContentArea = UltraWinGrid.MergedCellContentArea.Default
        End Sub

#End Region ' MergedCellContentArea 

#Region "MergedCellStyle"

        ''' <summary>
        ''' Gets/sets whether this band will show cells merged together.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Merged cells are grouped cells that are 'merged' together meaning that, instead of being displayed as multiple cells spanning multiple rows, they are displayed as a single cell. The MergedCellStyle can be set to UltraGridBand to specify that ALL columns in this band should use merged cells. To set up a single column to use merged cells, use a column-specific setting for the column's MergedCellStyle property.</p>
        ''' </remarks>
        <LocalizedDescription("LDR_UltraGridOverride_P_MergedCellStyle"), LocalizedCategory("LC_Behavior"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property MergedCellStyle() As Infragistics.Win.UltraWinGrid.MergedCellStyle
            Get
                Return Me._mergedCellStyle
            End Get
            Set(ByVal value As Infragistics.Win.UltraWinGrid.MergedCellStyle)
                ' Undefined enum values throw. The column value overrides the band and layout
                ' overrides only when it is not Default.
                If Me._mergedCellStyle <> value Then
                    If Not [Enum].IsDefined(GetType(Infragistics.Win.UltraWinGrid.MergedCellStyle), value) Then
                        Throw New InvalidEnumArgumentException("MergedCellStyle", CInt(value), GetType(Infragistics.Win.UltraWinGrid.MergedCellStyle))
                    End If

                    Me._mergedCellStyle = value
                    Me.NotifyPropChange(PropertyIds.MergedCellStyle)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Determines whether <see cref="MergedCellStyle"/> property should be serialized by the designer.
        ''' </summary>
        ''' <returns><b>True</b> if the mergedCellSetting is not default.</returns>
        Protected Function ShouldSerializeMergedCellStyle() As Boolean
            Return Infragistics.Win.UltraWinGrid.MergedCellStyle.Default <> Me._mergedCellStyle
        End Function

        ''' <summary>
        ''' Resets the <see cref="MergedCellStyle"/> property to its default value.
        ''' </summary>
        Public Sub ResetMergedCellStyle()
            Me.MergedCellStyle = Infragistics.Win.UltraWinGrid.MergedCellStyle.Default
        End Sub

#End Region ' MergedCellStyle

#Region "MergedCellEvaluationType"

        ''' <summary>
        ''' Gets/sets the look and feel of merged cells.
        ''' </summary>
        <LocalizedDescription("LDR_UltraGridOverride_P_MergedCellEvaluationType"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content), LocalizedCategory("LC_Behavior")> _
        Public Property MergedCellEvaluationType() As MergedCellEvaluationType
            Get
                Return Me._mergedCellEvaluationType
            End Get
            Set(ByVal value As MergedCellEvaluationType)
                ' Undefined enum values throw. Default lets MergedCellEvaluationTypeResolved pick
                ' a mode from the data type.
                If Me._mergedCellEvaluationType <> value Then
                    If Not [Enum].IsDefined(GetType(MergedCellEvaluationType), value) Then
                        Throw New InvalidEnumArgumentException("MergedCellEvaluationType", CInt(value), GetType(MergedCellEvaluationType))
                    End If

                    Me._mergedCellEvaluationType = value
                    Me.NotifyPropChange(PropertyIds.MergedCellEvaluationType)

                End If
            End Set
        End Property

        ''' <summary>
        ''' Determines whether <see cref="MergedCellEvaluationType"/> property should be serialized by the designer.
        ''' </summary>
        ''' <returns><b>True</b> if the MergedCellEvaluationType is not default.</returns>
        Protected Function ShouldSerializeMergedCellEvaluationType() As Boolean
            Return Infragistics.Win.UltraWinGrid.MergedCellEvaluationType.Default <> Me._mergedCellEvaluationType
        End Function

        ''' <summary>
        ''' Resets the <see cref="MergedCellEvaluationType"/> property to its default value.
        ''' </summary>
        Public Sub ResetMergedCellEvaluationType()
            Me.MergedCellEvaluationType = Infragistics.Win.UltraWinGrid.MergedCellEvaluationType.Default
        End Sub

#End Region ' MergedCellEvaluationType

#Region "MergedCellEvaluator"

        ''' <summary>
        ''' Gets/sets the evaluator that decides which cells of this column are merged.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
        Public Property MergedCellEvaluator() As IMergedCellEvaluator
            Get
                Return Me._mergedCellEvaluator
            End Get
            Set(ByVal value As IMergedCellEvaluator)
                ' Reference comparison. The evaluator is hidden from the designer and is not
                ' serialized.
                If Me._mergedCellEvaluator IsNot value Then
                    Me._mergedCellEvaluator = value
                    Me.NotifyPropChange(PropertyIds.MergedCellEvaluator)
                End If
            End Set
        End Property

#End Region ' MergedCellEvaluator 

#Region "IsSorted"

        Friend ReadOnly Property IsSorted() As Boolean
            Get
                ' Only Ascending and Descending count as sorted. Every other indicator value means
                ' unsorted, which blocks OnlyWhenSorted merging.
                Return Infragistics.Win.UltraWinGrid.SortIndicator.Ascending = Me._sortIndicator OrElse _
                    Infragistics.Win.UltraWinGrid.SortIndicator.Descending = Me._sortIndicator
            End Get
        End Property

#End Region ' IsSorted 

#Region "MergedCellEnabledResolved"

        Friend ReadOnly Property MergedCellEnabledResolved() As Boolean
            Get
                Dim setting As Infragistics.Win.UltraWinGrid.MergedCellStyle = Me.MergedCellStyleResolved

                ' Merging needs every one of these conditions. The resolved style must not be
                ' Never. An OnlyWhenSorted style also needs the column to be sorted ascending or
                ' descending. Groups must be hidden or the band must have at most one level. The
                ' column must be visible and the band must not be in card view. In row-layout mode
                ' the column must also span the entire layout height. If any one condition fails,
                ' GetMergedCell returns Nothing for every row.
                If setting <> Infragistics.Win.UltraWinGrid.MergedCellStyle.Never AndAlso _
                    (setting <> Infragistics.Win.UltraWinGrid.MergedCellStyle.OnlyWhenSorted OrElse Me.IsSorted) AndAlso _
                    (Not Me.Band.GroupsDisplayed OrElse Band.LevelCount <= 1) AndAlso _
                    Not Me.Hidden AndAlso _
                    Not Me.Band.CardView AndAlso _
                    (Not Me.Band.UseRowLayoutResolved OrElse Me.RowLayoutColumnInfo.SpansEntireLayoutHeight) Then
                    Return True
                End If

                Return False
            End Get
        End Property

#End Region ' MergedCellEnabledResolved

#Region "MergedCellEvaluationTypeResolved"

        Friend ReadOnly Property MergedCellEvaluationTypeResolved() As MergedCellEvaluationType
            Get
                ' All else being equal, merge by value, except for dates.
                If Me._mergedCellEvaluationType <> Infragistics.Win.UltraWinGrid.MergedCellEvaluationType.Default Then
                    Return Me._mergedCellEvaluationType
                End If
                ' With no explicit setting, DateTime columns resolve to MergeSameText and every
                ' other data type resolves to MergeSameValue.
                If Not (GetType(DateTime) Is Me.DataType) Then
                    Return Infragistics.Win.UltraWinGrid.MergedCellEvaluationType.MergeSameValue
                Else
                    Return Infragistics.Win.UltraWinGrid.MergedCellEvaluationType.MergeSameText
                End If
            End Get
        End Property

#End Region ' MergedCellEvaluationTypeResolved

#Region "MergedCellStyleResolved"

        Friend ReadOnly Property MergedCellStyleResolved() As Infragistics.Win.UltraWinGrid.MergedCellStyle
            Get
                Dim setting As Infragistics.Win.UltraWinGrid.MergedCellStyle = Me.MergedCellStyle

                ' Resolution order is column, then band override, then layout override. If all
                ' three are Default the result is Never, so merging stays off unless it is set
                ' somewhere.
                If setting = Infragistics.Win.UltraWinGrid.MergedCellStyle.Default Then
                    If Me.Band.HasOverride Then
                        setting = Me.Band.Override.MergedCellStyle
                    End If

                    If setting = Infragistics.Win.UltraWinGrid.MergedCellStyle.Default Then
                        If Me.Layout.HasOverride Then
                            setting = Me.Layout.Override.MergedCellStyle
                        End If

                        ' No merge if mergedCellSetting not set.
                        If setting = Infragistics.Win.UltraWinGrid.MergedCellStyle.Default Then
                            ' Never is what turns merging off in MergedCellEnabledResolved when
                            ' nothing is configured.
                            setting = Infragistics.Win.UltraWinGrid.MergedCellStyle.Never
                        End If
                    End If
                End If

                Return setting
            End Get
        End Property

#End Region ' MergedCellStyleResolved

#Region "MergedCellContentAreaResolved"

        Friend ReadOnly Property MergedCellContentAreaResolved() As Infragistics.Win.UltraWinGrid.MergedCellContentArea
            Get
                Dim setting As Infragistics.Win.UltraWinGrid.MergedCellContentArea = Me._mergedCellContentArea

                If setting = Infragistics.Win.UltraWinGrid.MergedCellContentArea.Default Then
                    If Me.Band.HasOverride Then
                        setting = Me.Band.Override.MergedCellContentArea
                    End If

                    If setting = Infragistics.Win.UltraWinGrid.MergedCellContentArea.Default Then
                        If Me.Layout.HasOverride Then
                            setting = Me.Layout.Override.MergedCellContentArea
                        End If

                        ' The final fallback depends on the layout. A print layout uses
                        ' VisibleRect and any other layout uses VirtualRect.
                        If setting = Infragistics.Win.UltraWinGrid.MergedCellContentArea.Default Then
                            setting = If(Me.Layout.IsPrintLayout, _
                                Infragistics.Win.UltraWinGrid.MergedCellContentArea.VisibleRect, _
                                Infragistics.Win.UltraWinGrid.MergedCellContentArea.VirtualRect)
                        End If
                    End If
                End If

                Return setting
            End Get
        End Property

#End Region ' MergedCellContentAreaResolved

#Region "GetMergedCell"
        Friend Function GetMergedCell(ByVal row As UltraGridRow) As Infragistics.Win.UltraWinGrid.MergedCell
            ' Every row gets Nothing when merging is not enabled for this column. Otherwise the
            ' lookup goes through the merged-cell cache of the row's parent collection.
            If Not Me.MergedCellEnabledResolved Then
                Return Nothing
            End If

            Return row.ParentCollection.MergedCellCache.GetMergedCell(row, Me, True)
        End Function
#End Region ' GetMergedCell 

#Region "AreCellsMerged"
        Friend Function AreCellsMerged(ByVal row1 As UltraGridRow, ByVal row2 As UltraGridRow) As Boolean
            ' Returns False when row1 belongs to no merged cell. Otherwise it is True only if
            ' row1's merged cell contains row2.
            Dim mergedCell As MergedCell = Me.GetMergedCell(row1)

            If (Not mergedCell Is Nothing AndAlso mergedCell.ContainsCell(row2)) Then
                Return True
            End If

            Return False
        End Function
#End Region ' AreCellsMerged

#End Region ' Merged Cell Related

#Region "SupportDataErrorInfo"

        ''' <summary>
        ''' Determines whether the cell looks for row level errors and cell level errors when displaying and editing and also when
        ''' <see cref="Infragistics.Win.UltraWinGrid.UltraGridOverride.UpdateMode"/> is set to
        ''' <b>UpdateMode.OnCellChangedOrLostFocus</b>, it performs error checking using the <b>'row.DataErrorInfo[columnName]'</b>.
        ''' Setting this property to True results in that 
        ''' error check. Setting it to False causes the grid to skip the error check and the error UI and 
        ''' all other error related functionality.
        ''' </summary>
        ''' <remarks>
        '''  <p class="body">This property determines whether the cell looks for row level errors and cell level
        '''  errors when displaying and editing the cell. It also specifies whether, when <see cref="Infragistics.Win.UltraWinGrid.UltraGridOverride.UpdateMode"/> is
        '''  set to <b>UpdateMode.OnCellChangedOrLostFocus</b>, the grid should do error 
        '''  checking using <b>'row.DataErrorInfo[columnName]'</b>. Setting this property to 'True' 
        '''  results in that error check. Setting it to 'False' causes the grid to skip the error 
        '''  check and the error UI and all other error related functionality.</p>
        ''' 
        '''  <p class="body">For data items that implement <b>'IDataErrorInfo'</b> interface the grid
        '''  checks for row and cell level errors. The row level error checking happens in the 
        '''  context of 'IDataErrorInfo' interface by doing check on row's <b>'Error'</b> property and 
        '''  the cell level checking happens by doing checks on <b>'row.DataErrorInfo[columnName]'</b>
        '''  property. If any row level or cell level error is present then appropriate error UI 
        '''  ('error row selectors', 'error cell borders theme', 'error tool tip') is displayed. 
        '''  The error checking  and the error UI and the tool tip happens asynchronously
        '''  independent of the other events.</p>
        ''' 
        '''  <p class="body">When <b>UpdateMode</b> is set to <b>UpdateMode.OnCellChangedOrLostFocus</b> the
        '''  grid also does error checking using <b>'row.DataErrorInfo[columnName]'</b> 
        '''  and if an error is detected then LostFocus and CellChange events that are currently in 
        '''  process are canceled and the focus or cursor stays in the erroneous cell.</p>
        ''' 
        '''  <b>Note: </b>
        '''  <p class="body">When the 'row.GetColumnError(column)' returns a non empty string then the 
        ''' appropriate 'column' in the 'row' is considered to have a cell level error.</p>
        ''' 
        '''  <p class="body">Error handling functionality can be avoided by setting the 
        '''  'SupportDataErrorInfo' property to 'False'.</p>
        ''' <seealso cref="Infragistics.Win.UltraWinGrid.UltraGridBand.SupportDataErrorInfo"/>
        '''      <seealso cref="Infragistics.Win.UltraWinGrid.UltraGridOverride.SupportDataErrorInfo"/>
        ''' </remarks>
        <LocalizedDescription("LDR_UltraGridOverride_P_SupportDataErrorInfo"), LocalizedCategory("LC_Behavior"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property SupportDataErrorInfo() As DefaultableBoolean
            Get
                Return Me._supportDataErrorInfo
            End Get
            Set(ByVal value As DefaultableBoolean)
                If Me._supportDataErrorInfo <> value Then
                    ' Undefined enum values throw before the field changes.
                    If Not [Enum].IsDefined(GetType(DefaultableBoolean), value) Then
                        Throw New InvalidEnumArgumentException("SupportDataErrorInfo", CInt(value), GetType(DefaultableBoolean))
                    End If

                    Me._supportDataErrorInfo = value

                    Me.NotifyPropChange(PropertyIds.SupportDataErrorInfo)

                End If
            End Set
        End Property

        ''' <summary>
        ''' Determines if 'SupportDataErrorInfo' property needs to be serialized.
        ''' </summary>
        ''' <returns>Returns 'True' if 'SupportDataErrorInfo' property is has been assigned by the user.
        ''' Returns 'False' if the property is default.</returns>
        Protected Function ShouldSerializeSupportDataErrorInfo() As Boolean
            ' True for any explicit True or False. SupportsDataErrorInfoResolved also uses this to
            ' decide whether the column's own value applies.
            Return DefaultableBoolean.Default <> Me._supportDataErrorInfo
        End Function

        ''' <summary>
        ''' Resets the <see cref="SupportDataErrorInfo"/> property to its default value.
        ''' </summary>
        Public Sub ResetSupportDataErrorInfo()
            Me.SupportDataErrorInfo = DefaultableBoolean.Default
        End Sub

        ''' <summary>
        ''' Identifies whether the cell looks for row level errors and cell level errors when displaying
        ''' and editing and also when 'UpdateMode' is set to 'UpdateMode.OnCellChangedOrLostFocus' the grid 
        ''' does error checking using 'row.DataErrorInfo[columnName]'. 
        ''' <para>If 'SupportDataErrorInfo' is set to 'Yes' then the grid also 
        ''' does error checking in this context for cells that contain items that implement the 
        ''' 'IDataErrorInfo' interface. 
        ''' </para>
        ''' </summary>
        Friend ReadOnly Property SupportsDataErrorInfoResolved() As Boolean
            Get
                ' First look at the value that was set on the column.
                If Me.ShouldSerializeSupportDataErrorInfo() Then
                    ' Only an explicit True or False on the column is used here. Default defers
                    ' entirely to the band's resolved value.
                    Return DefaultableBoolean.True = Me._supportDataErrorInfo
                End If

                ' If value was not set on the column then return the resolved value found on the
                ' band.
                Return Me.Band.SupportsDataErrorInfoOnCellsResolved

            End Get
        End Property

#End Region ' SupportDataErrorInfo

#Region "Row Filter Related"

#Region "FilterEvaluationTrigger Property"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraGridOverride_P_FilterEvaluationTrigger")> _
        Public Property FilterEvaluationTrigger() As Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger
            Get
                Return Me._filterEvaluationTrigger
            End Get
            Set(ByVal value As Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger)
                ' The setter returns early when the value is unchanged, so ValidateEnum runs only
                ' for new values. An undefined value throws before the field changes.
                If value = Me._filterEvaluationTrigger Then
                    Return
                End If

                GridUtils.ValidateEnum("FilterEvaluationTrigger", GetType(Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger), value)

                Me._filterEvaluationTrigger = value

                Me.NotifyPropChange(PropertyIds.FilterEvaluationTrigger, Nothing)
            End Set
        End Property

        Protected Friend Function ShouldSerializeFilterEvaluationTrigger() As Boolean
            Return Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.Default <> Me._filterEvaluationTrigger
        End Function

        ''' <summary>
        ''' Resets the <see cref="FilterEvaluationTrigger"/> property to its default value.
        ''' </summary>
        Public Sub ResetFilterEvaluationTrigger()
            Me.FilterEvaluationTrigger = UltraWinGrid.FilterEvaluationTrigger.Default
        End Sub

        Friend ReadOnly Property FilterEvaluationTriggerResolved() As Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger
            Get
                ' Each level counts only when it holds a non-Default value. If column, band and
                ' layout are all Default, the result is OnCellValueChange.
                If Me.ShouldSerializeFilterEvaluationTrigger() Then
                    Return Me.FilterEvaluationTrigger
                End If

                If Me.Band.HasOverride AndAlso Me.Band.Override.ShouldSerializeFilterEvaluationTrigger() Then
                    Return Me.Band.Override.FilterEvaluationTrigger
                End If

                If Me.Layout.HasOverride AndAlso Me.Layout.Override.ShouldSerializeFilterEvaluationTrigger() Then
                    Return Me.Layout.Override.FilterEvaluationTrigger
                End If

                Return UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
            End Get
        End Property

#End Region ' FilterEvaluationTrigger Property

#Region "FilterOperandStyle Property"

        <LocalizedDescription("LD_UltraGridOverride_P_FilterOperandStyle"), LocalizedCategory("LC_Appearance")> _
        Public Property FilterOperandStyle() As Infragistics.Win.UltraWinGrid.FilterOperandStyle
            Get
                Return Me._filterOperandStyle
            End Get
            Set(ByVal value As Infragistics.Win.UltraWinGrid.FilterOperandStyle)
                ' Unchanged values return at once, so neither validation nor the editor reset
                ' runs.
                If value = Me._filterOperandStyle Then
                    Return
                End If

                GridUtils.ValidateEnum("FilterOperandStyle", GetType(Infragistics.Win.UltraWinGrid.FilterOperandStyle), value)

                Me._filterOperandStyle = value

                ' The operand style feeds into the column's default editor. The editor is dirtied
                ' before listeners are notified, so handlers of the change do not see an editor
                ' built for the old style.
                Me.DirtyDefaultEditor()
                Me.NotifyPropChange(PropertyIds.FilterOperandStyle, Nothing)
            End Set
        End Property

        Protected Friend Function ShouldSerializeFilterOperandStyle() As Boolean
            Return Infragistics.Win.UltraWinGrid.FilterOperandStyle.Default <> Me._filterOperandStyle
        End Function

        ''' <summary>
        ''' Resets the <see cref="FilterOperandStyle"/> property to its default value.
        ''' </summary>
        Public Sub ResetFilterOperandStyle()
            Me.FilterOperandStyle = UltraWinGrid.FilterOperandStyle.Default
        End Sub

        Friend ReadOnly Property FilterOperandStyleResolved() As Infragistics.Win.UltraWinGrid.FilterOperandStyle
            Get
                ' An explicit False for row filtering forces Disabled and overrides any
                ' FilterOperandStyle set on the column, band or layout. A Default filtering
                ' setting does not trigger this.
                If Infragistics.Win.DefaultableBoolean.False = Me.AllowRowFilteringResolved Then
                    Return UltraWinGrid.FilterOperandStyle.Disabled
                End If

                ' Below the filtering check, the order is column, then band override, then layout
                ' override, and each level is used only when it is not Default.
                If Me.ShouldSerializeFilterOperandStyle() Then
                    Return Me.FilterOperandStyle
                End If

                If Me.Band.HasOverride AndAlso Me.Band.Override.ShouldSerializeFilterOperandStyle() Then
                    Return Me.Band.Override.FilterOperandStyle
                End If

                If Me.Layout.HasOverride AndAlso Me.Layout.Override.ShouldSerializeFilterOperandStyle() Then
                    Return Me.Layout.Override.FilterOperandStyle
                End If

                ' When no level sets the style, the value comes from a cache.
                ' VerifyFilterRowRelatedCache must run before cachedDefaultFilterOperandStyle is
                ' read, or the field may hold a value left over from an earlier state.
                Me.VerifyFilterRowRelatedCache()

                Return Me._cachedDefaultFilterOperandStyle
            End Get
        End Property

#End Region ' FilterOperandStyle Property

#Region "FilterOperatorDropDownItems Property"

        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraGridOverride_P_FilterOperatorDropDownItems"), Editor(GetType(DefaultableFlagsEnumUITypeEditor), GetType(UITypeEditor))> _
        Public Property FilterOperatorDropDownItems() As Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems
            Get
                Return Me._filterOperatorDropDownItems
            End Get
            Set(ByVal value As Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems)
                If value = Me._filterOperatorDropDownItems Then
                    Return
                End If

                ' This is a flags enum edited through a flags editor, so combined values also pass
                ' through ValidateEnum. As with the other filter setters, nothing changes when
                ' validation throws.
                GridUtils.ValidateEnum("FilterOperatorDropDownItems", GetType(Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems), value)

                Me._filterOperatorDropDownItems = value

                Me.NotifyPropChange(PropertyIds.FilterOperatorDropDownItems, Nothing)
            End Set
        End Property

        Protected Friend Function ShouldSerializeFilterOperatorDropDownItems() As Boolean
            Return Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Default <> Me._filterOperatorDropDownItems
        End Function

        ''' <summary>
        ''' Resets the <see cref="FilterOperatorDropDownItems"/> property to its default value.
        ''' </summary>
        Public Sub ResetFilterOperatorDropDownItems()
            Me.FilterOperatorDropDownItems = UltraWinGrid.FilterOperatorDropDownItems.Default
        End Sub

#End Region ' FilterOperatorDropDownItems Property

#Region "FilterOperatorLocation Property"

        <LocalizedDescription("LD_UltraGridOverride_P_FilterOperatorLocation"), LocalizedCategory("LC_Appearance")> _
        Public Property FilterOperatorLocation() As Infragistics.Win.UltraWinGrid.FilterOperatorLocation
            Get
                Return Me._filterOperatorLocation
            End Get
            Set(ByVal value As Infragistics.Win.UltraWinGrid.FilterOperatorLocation)
                ' Unchanged values return before validation.
                If value = Me._filterOperatorLocation Then
                    Return
                End If

                GridUtils.ValidateEnum("FilterOperatorLocation", GetType(Infragistics.Win.UltraWinGrid.FilterOperatorLocation), value)

                Me._filterOperatorLocation = value

                Me.NotifyPropChange(PropertyIds.FilterOperatorLocation, Nothing)
            End Set
        End Property

        Protected Friend Function ShouldSerializeFilterOperatorLocation() As Boolean
            Return Infragistics.Win.UltraWinGrid.FilterOperatorLocation.Default <> Me._filterOperatorLocation
        End Function

        ''' <summary>
        ''' Resets the <see cref="FilterOperatorLocation"/> property to its default value.
        ''' </summary>
        Public Sub ResetFilterOperatorLocation()
            Me.FilterOperatorLocation = UltraWinGrid.FilterOperatorLocation.Default
        End Sub

#End Region ' FilterOperatorLocation Property

#Region "FilterOperatorDefaultValue Property"

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraGridOverride_P_FilterOperatorDefaultValue")> _
        Public Property FilterOperatorDefaultValue() As Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue
            Get
                Return Me._filterOperatorDefaultValue
            End Get
            Set(ByVal value As Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue)
                ' Unchanged values return before validation.
                If value = Me._filterOperatorDefaultValue Then
                    Return
                End If

                GridUtils.ValidateEnum("FilterOperatorDefaultValue", GetType(Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue), value)

                Me._filterOperatorDefaultValue = value

                Me.NotifyPropChange(PropertyIds.FilterOperatorDefaultValue, Nothing)
            End Set
        End Property

        Protected Friend Function ShouldSerializeFilterOperatorDefaultValue() As Boolean
            Return Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Default <> Me._filterOperatorDefaultValue
        End Function

        ''' <summary>
        ''' Resets the <see cref="FilterOperatorDefaultValue"/> property to its default value.
        ''' </summary>
        Public Sub ResetFilterOperatorDefaultValue()
            Me.FilterOperatorDefaultValue = UltraWinGrid.FilterOperatorDefaultValue.Default
        End Sub

#End Region ' FilterOperatorDefaultValue Property

#Region "FilterCellAppearance Property"

        <LocalizedDescription("LDR_UltraGridOverride_P_FilterCellAppearance"), LocalizedCategory("LC_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property FilterCellAppearance() As AppearanceBase
            Get
                ' The holder is created on first read and hooked to SubObjectPropChangeHandler.
                ' The layout's Appearances collection is reattached on each read while a layout
                ' exists.
                If Me._filterCellAppearanceHolder Is Nothing Then
                    Me._filterCellAppearanceHolder = New AppearanceHolder()
                    AddHandler Me._filterCellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.Layout Is Nothing Then
                    Me._filterCellAppearanceHolder.Collection = Me.Layout.Appearances
                End If

                Return Me._filterCellAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Skipped only when the same instance is already held.
                If Me._filterCellAppearanceHolder Is Nothing OrElse _
                      Not Me._filterCellAppearanceHolder.HasAppearance OrElse value IsNot Me._filterCellAppearanceHolder.Appearance Then

                    If Me._filterCellAppearanceHolder Is Nothing Then
                        Me._filterCellAppearanceHolder = New AppearanceHolder()
                        AddHandler Me._filterCellAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Not Me.Layout Is Nothing Then
                        Me._filterCellAppearanceHolder.Collection = Me.Layout.Appearances
                    End If

                    Me._filterCellAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(PropertyIds.FilterCellAppearance)
                End If
            End Set
        End Property

        Friend ReadOnly Property HasFilterCellAppearance() As Boolean
            Get
                ' Does not create the holder.
                Return Not Me._filterCellAppearanceHolder Is Nothing AndAlso Me._filterCellAppearanceHolder.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeFilterCellAppearance() As Boolean
            Return Me.HasFilterCellAppearance AndAlso Me._filterCellAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the <see cref="FilterCellAppearance"/> property to its default value.
        ''' </summary>
        Public Sub ResetFilterCellAppearance()
            ' Does nothing when the holder was never created.
            If Not Me._filterCellAppearanceHolder Is Nothing Then
                Me._filterCellAppearanceHolder.Reset()
            End If
        End Sub

#End Region ' FilterCellAppearance Property

#Region "FilterOperatorAppearance Property"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), LocalizedDescription("LDR_UltraGridOverride_P_FilterOperatorAppearance"), LocalizedCategory("LC_Appearance")> _
        Public Property FilterOperatorAppearance() As AppearanceBase
            Get
                ' The holder is created on first read and hooked to SubObjectPropChangeHandler.
                ' The layout's Appearances collection is reattached on each read while a layout
                ' exists.
                If Me._filterOperatorAppearanceHolder Is Nothing Then
                    Me._filterOperatorAppearanceHolder = New AppearanceHolder()
                    AddHandler Me._filterOperatorAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                If Not Me.Layout Is Nothing Then
                    Me._filterOperatorAppearanceHolder.Collection = Me.Layout.Appearances
                End If

                Return Me._filterOperatorAppearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Skipped only when the same instance is already held.
                If Me._filterOperatorAppearanceHolder Is Nothing OrElse _
                      Not Me._filterOperatorAppearanceHolder.HasAppearance OrElse value IsNot Me._filterOperatorAppearanceHolder.Appearance Then

                    If Me._filterOperatorAppearanceHolder Is Nothing Then
                        Me._filterOperatorAppearanceHolder = New AppearanceHolder()
                        AddHandler Me._filterOperatorAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    If Not Me.Layout Is Nothing Then
                        Me._filterOperatorAppearanceHolder.Collection = Me.Layout.Appearances
                    End If

                    Me._filterOperatorAppearanceHolder.Appearance = value
                    Me.NotifyPropChange(PropertyIds.FilterOperatorAppearance)
                End If
            End Set
        End Property

        Friend ReadOnly Property HasFilterOperatorAppearance() As Boolean
            Get
                ' Does not create the holder.
                Return Not Me._filterOperatorAppearanceHolder Is Nothing AndAlso Me._filterOperatorAppearanceHolder.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeFilterOperatorAppearance() As Boolean
            Return Me.HasFilterOperatorAppearance AndAlso Me._filterOperatorAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the <see cref="FilterOperatorAppearance"/> property to its default value.
        ''' </summary>
        Public Sub ResetFilterOperatorAppearance()
            ' Does nothing when the holder was never created.
            If Not Me._filterOperatorAppearanceHolder Is Nothing Then
                Me._filterOperatorAppearanceHolder.Reset()
            End If
        End Sub

#End Region ' FilterOperatorAppearance Property

#End Region ' Row Filter Related

    End Class

End Namespace
