' Stand-in for the control vendor's grid classes RefParser, RefTuple, RefUtils, UltraGridRefBase, FormulaRefBase,
' GridReference, BandReference, ColumnReference, NestedColumnReference, SummarySettingsReference,
' NestedSummarySettingsReference, SummaryValueReference, ReferenceNode, FormulaHolder (Infragistics.Win.UltraWinGrid),
' which are not in the code base. Written from the callers in Infragistics' UltraWinGrid folder; only the members they use.
' No calculation manager is in the code base, so no formula is ever active: FormulaHolder keeps the formula text
' and reports HasActiveFormula = False, and the references are never built.
Imports System.ComponentModel
Imports System.Globalization
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.CalcEngine

Namespace Infragistics.Win.UltraWinGrid

    Public Class RefParser

        ''' <summary>The tuples (band/column/summary parts) of the parsed reference, in order.</summary>
        Friend ReadOnly Tuples As New ArrayList()

        Public Class NameValuePair
            Public ReadOnly Name As String
            Public ReadOnly Value As String

            Public Sub New(ByVal name As String, ByVal value As String)
                Me.Name = name
                Me.Value = value
            End Sub
        End Class

        ''' <summary>Escapes the characters of a reference name that have a meaning in references (\ / ( ) [ ] , = and space) with a backslash.</summary>
        Friend Shared Function EscapeString(ByVal name As String, ByVal escapeSpaces As Boolean) As String
            If String.IsNullOrEmpty(name) Then Return name
            Dim sb As New System.Text.StringBuilder()
            For Each c As Char In name
                If "\/()[],=".IndexOf(c) >= 0 OrElse (escapeSpaces AndAlso c = " "c) Then sb.Append("\"c)
                sb.Append(c)
            Next
            Return sb.ToString()
        End Function

        ''' <summary>Parses "name1=value1,name2=value2"; errorMsg is set when a pair lacks its '='.</summary>
        Friend Shared Function ParseNameValuePairs(ByVal text As String, ByRef errorMsg As String) As NameValuePair()
            errorMsg = Nothing
            Dim pairs As New List(Of NameValuePair)()
            If String.IsNullOrEmpty(text) Then Return pairs.ToArray()
            For Each part As String In text.Split(","c)
                Dim eq As Integer = part.IndexOf("="c)
                If eq <= 0 Then
                    errorMsg = "Invalid name/value pair: " & part
                    Return Nothing
                End If
                pairs.Add(New NameValuePair(part.Substring(0, eq).Trim().ToLower(RefUtils.UltraCalcCulture), part.Substring(eq + 1).Trim()))
            Next
            Return pairs.ToArray()
        End Function

    End Class

    Public Class RefTuple

        Public Enum RefScope
            Any
            All
            Index
            Identifier
            RelativeIndex
            SummaryValue
        End Enum

        Public Name As String
        Public Scope As RefScope = RefScope.Any
        Public ScopeIndex As Integer
        Public ScopeID As String

        Public Overrides Function ToString() As String
            Select Case Me.Scope
                Case RefScope.All : Return Me.Name & "(*)"
                Case RefScope.Index : Return Me.Name & "(" & Me.ScopeIndex.ToString(CultureInfo.InvariantCulture) & ")"
                Case RefScope.Identifier : Return Me.Name & "(" & Me.ScopeID & ")"
                Case Else : Return Me.Name
            End Select
        End Function

    End Class

    Friend NotInheritable Class RefUtils

        Private Sub New()
        End Sub

        Friend Shared ReadOnly Property UltraCalcCulture() As CultureInfo
            Get
                Return CultureInfo.InvariantCulture
            End Get
        End Property

        Friend Shared Function InsertGroupByColumnTuples(ByVal layout As UltraGridLayout, ByVal rp As RefParser, ByVal extentBand As UltraGridBand) As ArrayList
            If rp Is Nothing Then Return Nothing
            Return New ArrayList(rp.Tuples)
        End Function

        Friend Shared Function GetColumn(ByVal band As UltraGridBand, ByVal name As String, ByVal throwIfNotFound As Boolean) As UltraGridColumn
            If band IsNot Nothing AndAlso name IsNot Nothing Then
                For Each column As UltraGridColumn In band.Columns
                    If String.Equals(column.Key, name, StringComparison.OrdinalIgnoreCase) Then Return column
                Next
            End If
            If throwIfNotFound Then Throw New UltraCalcException("Column not found: " & name)
            Return Nothing
        End Function

        Friend Shared Function GetBand(ByVal layout As UltraGridLayout, ByVal parentBand As UltraGridBand, ByVal name As String) As UltraGridBand
            For Each band As UltraGridBand In layout.Bands
                If band.ParentBand Is parentBand AndAlso (parentBand Is Nothing OrElse String.Equals(band.Key, name, StringComparison.OrdinalIgnoreCase)) Then Return band
            Next
            Throw New UltraCalcException("Band not found: " & name)
        End Function

        Friend Shared Function GetRowCalcIndex(ByVal row As UltraGridRow) As Integer
            Return GetRowCalcIndex(row, FormulaRowIndexSource.RowIndex)
        End Function

        Friend Shared Function GetRowCalcIndex(ByVal row As UltraGridRow, ByVal rowIndexType As FormulaRowIndexSource) As Integer
            If row Is Nothing Then Return -1
            If rowIndexType = FormulaRowIndexSource.ListIndex Then Return row.ListIndex
            Return row.Index
        End Function

        Friend Shared Function GetRow(ByVal rows As RowsCollection, ByVal index As Integer) As UltraGridRow
            Return GetRow(rows, index, FormulaRowIndexSource.RowIndex)
        End Function

        Friend Shared Function GetRow(ByVal rows As RowsCollection, ByVal index As Integer, ByVal rowIndexType As FormulaRowIndexSource) As UltraGridRow
            If rows Is Nothing OrElse index < 0 Then Return Nothing
            If rowIndexType = FormulaRowIndexSource.ListIndex Then Return rows.GetRowWithListIndex(index)
            If index >= rows.Count Then Return Nothing
            Return rows(index)
        End Function

        Friend Shared Function DoesRowMatchCriteria(ByVal row As UltraGridRow, ByVal pairs As RefParser.NameValuePair()) As Boolean
            If pairs Is Nothing Then Return True
            For Each pair As RefParser.NameValuePair In pairs
                Dim column As UltraGridColumn = GetColumn(row.Band, pair.Name, False)
                If column Is Nothing Then Return False
                Dim value As Object = row.GetCellValue(column)
                Dim text As String = If(value Is Nothing OrElse TypeOf value Is DBNull, String.Empty, Convert.ToString(value, UltraCalcCulture))
                If Not String.Equals(text, pair.Value, StringComparison.OrdinalIgnoreCase) Then Return False
            Next
            Return True
        End Function

        ''' <summary>No calc references are built: the cell itself stands for its reference.</summary>
        Friend Shared Function GetCellReference(ByVal cell As UltraGridCell) As Object
            Return cell
        End Function

        ''' <summary>No calc references are built: the summary value itself stands for its reference.</summary>
        Friend Shared Function GetSummaryValueReference(ByVal rows As RowsCollection, ByVal settings As SummarySettings) As Object
            Return settings
        End Function

        Friend Shared Function GetFormulaCalcValue(ByVal reference As Object, ByRef isError As Boolean, ByVal formatProvider As IFormatProvider) As Object
            Dim errorText As String = Nothing
            Return GetFormulaCalcValue(reference, isError, errorText, formatProvider)
        End Function

        ''' <summary>Without a calculation manager no formula value exists; Nothing is returned and no error.</summary>
        Friend Shared Function GetFormulaCalcValue(ByVal reference As Object, ByRef isError As Boolean, ByRef errorText As String, ByVal formatProvider As IFormatProvider) As Object
            isError = False
            errorText = Nothing
            Return Nothing
        End Function

    End Class

    Public MustInherit Class UltraGridRefBase

        Friend Overridable ReadOnly Property RecalcDeferred() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overridable ReadOnly Property ColumnContext() As UltraGridColumn
            Get
                Return Nothing
            End Get
        End Property

        Public Overridable ReadOnly Property AbsoluteName() As String
            Get
                Return String.Empty
            End Get
        End Property

    End Class

    Public MustInherit Class FormulaRefBase
        Inherits UltraGridRefBase

        Friend Overridable ReadOnly Property RecalcDeferredBase() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overridable ReadOnly Property FormulaHolder() As FormulaHolder
            Get
                Return Nothing
            End Get
        End Property

        Public Overridable ReadOnly Property HasFormula() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property Formula() As FormulaInfo
            Get
                Return Nothing
            End Get
        End Property

        Public Overridable Sub NotifyCalcEngineValueChanged()
        End Sub

    End Class

    ''' <summary>Formula of a reference; only whether it has a syntax error is asked.</summary>
    Public Class FormulaInfo
        Public ReadOnly Property HasSyntaxError() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    Public Class GridReference
        Inherits FormulaRefBase

        Private ReadOnly _layout As UltraGridLayout

        Friend Sub New(ByVal layout As UltraGridLayout)
            Me._layout = layout
        End Sub

        Friend recalcDeferredSuspended As Boolean

    End Class

    Public Class BandReference
        Inherits FormulaRefBase

        Private ReadOnly _band As UltraGridBand

        Friend Sub New(ByVal band As UltraGridBand)
            Me._band = band
        End Sub

    End Class

    Public Class ColumnReference
        Inherits FormulaRefBase

    End Class

    Public Class NestedColumnReference
        Inherits FormulaRefBase

        Friend Overridable ReadOnly Property Rows() As RowsCollection
            Get
                Return Nothing
            End Get
        End Property

    End Class

    Public Class SummarySettingsReference
        Inherits FormulaRefBase

        Friend Overridable ReadOnly Property Summary() As SummarySettings
            Get
                Return Nothing
            End Get
        End Property

    End Class

    Public Class NestedSummarySettingsReference
        Inherits SummarySettingsReference

    End Class

    Public Class SummaryValueReference
        Inherits FormulaRefBase

        Private ReadOnly _summaryValue As SummaryValue

        Friend Sub New(ByVal summaryValue As SummaryValue)
            Me._summaryValue = summaryValue
        End Sub

    End Class

    ''' <summary>A reference with the nodes of the references under it (a tree of a layout's calc references).</summary>
    Public Class ReferenceNode

        Friend ReadOnly Reference As Object
        Friend ReadOnly Children As ReferenceNode()
        Friend ReadOnly IsLeaf As Boolean

        Friend Sub New(ByVal reference As Object, ByVal children As ReferenceNode(), ByVal isLeaf As Boolean)
            Me.Reference = reference
            Me.Children = children
            Me.IsLeaf = isLeaf
        End Sub

    End Class

    ''' <summary>Holds a column's or summary's formula text. No calculation manager exists, so it is never active.</summary>
    Public Class FormulaHolder

        Private ReadOnly _owner As Object
        Private _formula As String
        Private _formulaValueConverter As IFormulaValueConverter

        Public Sub New(ByVal owner As Object)
            Me._owner = owner
        End Sub

        Public Property Formula() As String
            Get
                Return Me._formula
            End Get
            Set(ByVal value As String)
                Me._formula = value
            End Set
        End Property

        Public Property FormulaValueConverter() As IFormulaValueConverter
            Get
                Return Me._formulaValueConverter
            End Get
            Set(ByVal value As IFormulaValueConverter)
                Me._formulaValueConverter = value
            End Set
        End Property

        Friend ReadOnly Property HasActiveFormula() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend ReadOnly Property CalcReference() As FormulaRefBase
            Get
                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property HasCalcReference() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend ReadOnly Property NormalizedCalcReferenceName() As String
            Get
                Dim column As UltraGridColumn = TryCast(Me._owner, UltraGridColumn)
                If column IsNot Nothing AndAlso column.Key IsNot Nothing Then Return column.Key.ToLower(RefUtils.UltraCalcCulture)
                Return String.Empty
            End Get
        End Property

        Friend Sub AddReferenceToCalcNetwork()
        End Sub

        Friend Sub RemoveReferenceFromCalcNetwork()
        End Sub

        Friend Sub ReaddReferenceToCalcNetwork(ByVal oldCalcManager As IUltraCalcManager)
        End Sub

    End Class

End Namespace
