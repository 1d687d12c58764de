#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing

Imports Infragistics.Win.Printing
Imports Infragistics.Shared.Serialization

Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinPrintPreview

Imports System.Drawing.Printing
Imports System.Runtime.Serialization
#End Region

#Region "UltraGridPrintDocument Class"

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>
    ''' A specialized type of <see cref="UltraPrintDocument"/> that provides easy access to printing the contents of an UltraGrid.
    ''' </summary>
    <ToolboxBitmap(GetType(UltraGridPrintDocument)), _
    System.ComponentModel.DesignerAttribute(GetType(Infragistics.Shared.UltraComponentDesigner), GetType(System.ComponentModel.Design.IDesigner)), _
    DefaultPropertyAttribute("Grid")> _
    Public Class UltraGridPrintDocument
        Inherits UltraPrintDocument
        Implements IUltraLicensedComponent

        Private Const RowPropertyCategoriesDefault As RowPropertyCategories = RowPropertyCategories.All
        ''' <summary>
        ''' Zero means no width fitting, so the grid spans as many pages as needed. Negative values
        ''' are rejected by the setter.
        ''' </summary>
        Private Const FitWidthToPagesDefault As Int32 = 0

#Region "Constructors"

        ''' <summary>
        ''' Creates a new instance of the UltraGridPrintDocument class.
        ''' </summary>
        Public Sub New()
            Me.New(Nothing)
        End Sub

        ''' <summary>
        ''' Creates a new instance of the UltraGridPrintDocument class and places the document in the specified IContainer.
        ''' </summary>
        ''' <param name="container">The System.ComponentModel.IContainer the 
        ''' UltraPrintDocument will belong to.</param>
        Public Sub New(ByVal container As IContainer)
            MyBase.New(container)
            Try
                ' A missing license file leaves _license as Nothing. Any other exception from
                ' Validate propagates out of the constructor.
                _license = TryCast( _
                    LicenseManager.Validate(GetType(UltraGridPrintDocument), Me), _
                    UltraLicense _
                )
            Catch exc As System.IO.FileNotFoundException
            End Try
        End Sub

#End Region 'Constructors

#Region "Private Members"

        Private _grid As UltraGrid
        Private _license As UltraLicense = Nothing

        Private retainRowPropertyCategories As RowPropertyCategories = RowPropertyCategories.All
        Private _fitWidthToPages As Integer = FitWidthToPagesDefault
        Private _columnClipMode As Infragistics.Win.UltraWinGrid.ColumnClipMode = Infragistics.Win.UltraWinGrid.ColumnClipMode.Default

#End Region 'Private Members

#Region "Public Properties"

#Region "Grid"

        ''' <summary>
        ''' Gets/sets the grid that is associated with the print document.
        ''' </summary>
        <DefaultValue(CType(Nothing, Object)), _
        LocalizedDescription("LD_UltraGridPrintDocument_P_Grid"), _
        LocalizedCategory("LC_Behavior")> _
        Public Property Grid() As UltraGrid
            Get
                Return Me._grid
            End Get
            Set(ByVal Value As UltraGrid)
                ' The old grid's Disposed handler is removed before the field is replaced, so at
                ' most one grid is subscribed. A notification is sent only on an actual change.
                If Object.ReferenceEquals(Me._grid, Value) = False Then

                    If (Me._grid IsNot Nothing) Then
                        RemoveHandler Me._grid.Disposed, AddressOf Me.OnGridDisposed
                    End If

                    Me._grid = Value

                    If (Me._grid IsNot Nothing) Then
                        AddHandler Me._grid.Disposed, AddressOf Me.OnGridDisposed
                    End If

                    Me.NotifyPropChange(PropertyIds.Grid)
                End If
            End Set
        End Property

#End Region 'Grid

#Region "RowProperties"

        ''' <summary>
        ''' Gets or sets whether to print content for a particular row 
        ''' property category.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Use this property to control what print properties are used for rows being printed.</p>
        ''' </remarks>
        <DefaultValue(RowPropertyCategories.All), _
        Editor(GetType(FlagsEnumUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        LocalizedDescription("LD_UltraGridPrintDocument_P_RowProperties"), _
        LocalizedCategory("LC_Behavior")> _
        Public Property RowProperties() As RowPropertyCategories
            Get
                Return Me.retainRowPropertyCategories
            End Get
            Set(ByVal value As RowPropertyCategories)
                If value = Me.retainRowPropertyCategories Then
                    Return
                End If

                Me.retainRowPropertyCategories = value
                Me.NotifyPropChange(PropertyIds.RowProperties)
            End Set
        End Property

#End Region ' RowProperties

#Region "ColumnClipMode"
        ''' <summary>
        ''' Gets/sets the ColumnClipMode which control the behavior of the grid when printing columns that are clipped .
        ''' </summary>
        <LocalizedDescription("LD_UltraGridPrintDocument_P_ColumnClipMode"), _
         DefaultValue(Infragistics.Win.UltraWinGrid.ColumnClipMode.[Default]), _
         LocalizedCategory("LC_Behavior")> _
        Public Property ColumnClipMode() As ColumnClipMode
            Get
                Return Me._columnClipMode
            End Get
            Set(ByVal value As ColumnClipMode)
                If value = Me._columnClipMode Then
                    Return
                End If

                ' The check runs only after the equality test, so assigning the current value
                ' never throws. IsDefined accepts only single named values.
                Me.VerifyEnumPropertyIsValid(GetType(ColumnClipMode), CInt(value))
                Me._columnClipMode = value

                Me.NotifyPropChange(PropertyIds.ColumnClipMode)
            End Set
        End Property

#End Region ' ColumnClipMode

#Region "FitWidthToPages"
        ''' <summary>
        ''' Gets/sets how many pages are used to fit the width of the grid on the printout. Defaults to 0 which causes the grid to print across as many pages as needed to display the entire grid.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">When set to a positive value, the grid will fit itself width wise so it can fit into the specified number of pages being used. To print the entire contents of the grid, just set this value to 1 and the grid will be printed entirely on a single page horizontally..</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraGridPrintDocument_P_FitWidthToPages"), _
         DefaultValue(FitWidthToPagesDefault), _
         LocalizedCategory("LC_Behavior")> _
        Public Property FitWidthToPages() As Int32
            Get
                Return Me._fitWidthToPages
            End Get
            Set(ByVal value As Int32)
                ' The equality test comes first, so reassigning the current value never throws.
                ' Example: 1 fits the whole width on one page, and 3 spreads it across three
                ' pages.
                If value = Me._fitWidthToPages Then
                    Return
                End If

                If value < 0 Then
                    Throw New ArgumentOutOfRangeException("value", value, SR.GetString("LER_ValueTooLow", "FitWidthToPages", FitWidthToPagesDefault))
                End If

                Me._fitWidthToPages = value

                Me.NotifyPropChange(PropertyIds.FitWidthToPages)
            End Set
        End Property

#End Region ' FitWidthToPages

#End Region 'Public Properties

#Region "Public Methods"

#Region "CalculateAvailablePageSize"

        Friend Function CalculateAvailablePageSize(ByVal pageSize As Size) As Size
            Return CalculatePageBodyArea(pageSize)
        End Function

#End Region ' CalculateAvailablePageSize 

#End Region 'Public Methods

#Region "Private Methods"

        ' UltraGridPrintDocument should reset the Grid property to null when
        ' the grid is disposed.
        ' 
        Private Sub OnGridDisposed(ByVal sender As Object, ByVal e As EventArgs)
            ' Going through the property removes the Disposed handler and raises the change
            ' notification.
            Me.Grid = Nothing
        End Sub

        Private Sub VerifyEnumPropertyIsValid(ByVal enumType As Type, ByVal value As Integer)
            If Not System.Enum.IsDefined(enumType, value) Then
                Throw New InvalidEnumArgumentException("value", value, enumType)
            End If
        End Sub

#End Region 'Private Methods

#Region "Base Class Overrides"

#Region "DeserializeProperty"

        Protected Overrides Sub DeserializeProperty(ByVal entry As System.Runtime.Serialization.SerializationEntry)
            ' Each entry falls back to the current field value. Values are stored directly,
            ' bypassing the setters' range and enum checks and their notifications.
            Select Case entry.Name
                Case "FitWidthToPages"
                    Me._fitWidthToPages = CInt(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Int32), Me._fitWidthToPages))
                    Exit Select
                Case "ColumnClipMode"
                    Me._columnClipMode = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(ColumnClipMode), Me._columnClipMode), ColumnClipMode)
                    Exit Select
                Case "RowProperties"
                    Me.retainRowPropertyCategories = CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(RowPropertyCategories), Me.retainRowPropertyCategories), RowPropertyCategories)
                    Exit Select
                Case Else
                    MyBase.DeserializeProperty(entry)
                    Exit Select
            End Select
        End Sub

#End Region 'DeserializeProperty

#Region "Dispose"

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not Me._license Is Nothing Then
                    Me._license.Dispose()
                    Me._license = Nothing
                End If
            End If

            MyBase.Dispose(disposing)
        End Sub

#End Region 'Dispose

#Region "GetObjectData"

        ''' <summary>
        ''' Serializes this object into the provided stream.
        ''' </summary>
        ''' <param name="streamer">stream to serialize this UltraPrintDocument into.</param>
        ''' <remarks>
        ''' <p class="note"><b>Note: </b>This method is used by the shared serialization code, call the Save method in code to serialize an UltraPrintDocument.</p>
        ''' </remarks>
        Protected Overrides Sub GetObjectData(ByVal streamer As Infragistics.Shared.Serialization.ObjectStreamer)

            MyBase.GetObjectData(streamer)

            Dim dictionary As System.Collections.IDictionary = streamer.Dictionary

            ' Only non-default values are written. Absent entries keep the defaults set by Reset.
            ' Keys must match the names handled in DeserializeProperty.
            If Me._fitWidthToPages <> FitWidthToPagesDefault Then
                dictionary.Add("FitWidthToPages", Me._fitWidthToPages)
            End If

            If Me._columnClipMode <> Win.UltraWinGrid.ColumnClipMode.[Default] Then
                dictionary.Add("ColumnClipMode", Me._columnClipMode)
            End If

            If Me.retainRowPropertyCategories <> RowPropertyCategories.All Then
                dictionary.Add("RowProperties", Me.retainRowPropertyCategories)
            End If

        End Sub

#End Region ' GetObjectData

#Region "OnBeginPrint"

        Protected Overrides Sub OnBeginPrint(ByVal e As System.Drawing.Printing.PrintEventArgs)
            ' The base runs first. A cancel already requested there returns at once, without
            ' OnPrintEnded.
            MyBase.OnBeginPrint(e)

            If e.Cancel Then Return

            ' Printing is cancelled when there is no grid, the grid has zero rows,
            ' PrintDocumentHelper fails, or no PrintManager is available.
            If (Me.Grid Is Nothing OrElse Me.Grid.Rows.Count = 0) Then
                e.Cancel = True
                Return
            Else
                If Me.Grid.PrintDocumentHelper(Me) = False Then
                    e.Cancel = True
                Else
                    Dim printManager As PrintManager = Me.Grid.PrintManager

                    If printManager Is Nothing Then
                        e.Cancel = True
                    Else
                        printManager.BeginPrint(Me, e)
                    End If
                End If
            End If

            ' Any cancel decided here still calls OnPrintEnded, so the grid's print helper is
            ' disposed even though no page was printed.
            If e.Cancel Then
                Me.OnPrintEnded()
            End If
        End Sub

#End Region 'OnBeginPrint

#Region "OnPagePrinted"

        Protected Overrides Sub OnPagePrinted(ByVal e As PagePrintedEventArgs)
            MyBase.OnPagePrinted(e)

            ' The grid is consulted only when the base reports no more pages, so the grid's print
            ' manager can extend the run but never end it early.
            If e.HasMorePages = False Then
                If Not Me.Grid Is Nothing Then
                    e.HasMorePages = Me.Grid.PrintManager.HasMorePages
                End If
            End If
        End Sub

#End Region 'OnPagePrinted

#Region "OnPrintEnded"

        Protected Overrides Sub OnPrintEnded()
            MyBase.OnPrintEnded()

            If Me._grid IsNot Nothing Then
                ' Releases the print helper that PrintDocumentHelper set up for this document.
                Me._grid.DisposePrintHelper()
            End If

        End Sub

#End Region 'OnPrintEnded

#Region "Reset"

        Public Overrides Sub Reset(ByVal deserializing As Boolean)
            MyBase.Reset(deserializing)

            ' The grid is kept while deserializing, so one assigned before loading survives. The
            ' print options are always restored to their defaults.
            If Not deserializing AndAlso Me._grid IsNot Nothing Then
                Me.Grid = Nothing
            End If

            Me._columnClipMode = Win.UltraWinGrid.ColumnClipMode.[Default]
            Me._fitWidthToPages = FitWidthToPagesDefault
            Me.retainRowPropertyCategories = RowPropertyCategories.All
        End Sub

#End Region 'Reset

#Region "SupportsVariableSectionSize"

        Protected Overrides ReadOnly Property SupportsVariableSectionSize() As Boolean
            Get
                ' False: this document does not support variable section sizes.
                Return False
            End Get
        End Property

#End Region 'SupportsVariableSectionSize

#End Region 'Base Class Overrides

#Region "IUltraLicensedComponent Implementation"
        Private ReadOnly Property License() As UltraLicense Implements IUltraLicensedComponent.License
            Get
                Return Me._license
            End Get
        End Property
#End Region 'IUltraLicensedComponent Implementation
    End Class

#End Region 'UltraGridPrintDocument Class

End Namespace
