' Holds helper types nested in the grid layout: an index enum for layout appearances, a row
' comparer, a designer type converter's property filter, and a combo editor for filter operands.
' The comparer orders rows so that a child falls under its ancestor's position among rows and
' after that ancestor, with index breaking ties among rows at the same level. The converter's
' filter answers by name lookup in a table it builds on first call and keeps afterwards. The
' editor sends mouse wheel input to a filter operator list that is open, and otherwise uses the
' base editor's handling.
#Region "Imports"

Imports System.Runtime
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization

Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports System.Windows.Forms

Imports Infragistics.Shared

#End Region ' Imports

Namespace Infragistics.Win.UltraWinGrid

#Region "UltraGridLayout"

    Partial Public Class UltraGridLayout
        Inherits KeyedSubObjectBase

#Region "LayoutAppearanceIndex Enum"

        ''' <summary>
        ''' Members take implicit values 0 through 3 in declaration order, so inserting a member
        ''' shifts the value of every member after it.
        ''' </summary>
        Friend Enum LayoutAppearanceIndex
            [Default]
            Caption
            SplitterBarHorizontalAppearance
            SplitterBarVerticalAppearance
        End Enum

#End Region ' LayoutAppearanceIndex Enum

#Region "RowComparerByRelation Class"

        ''' <summary>
        ''' Orders rows by their place in the hierarchy, not only by their own index.
        ''' </summary>
        Private Class RowComparerByRelation
            Implements System.Collections.IComparer

            Friend Sub New()
            End Sub

            ''' <summary>
            ''' Climbs parent chains before comparing levels. With x the child of P, y a root row,
            ''' P.Index 2 and y.Index 5, the call with P and y returns -1, so x sorts before y. If y
            ''' is P itself, that call ties at 0, the levels then differ (1 vs 0) and the result is
            ''' 1, so the child follows its parent.
            ''' </summary>
            Private Function CompareHelper(ByVal x As UltraGridRow, ByVal y As UltraGridRow, ByVal sameLevelRowsComparisonOnly As Boolean) As Integer
                Dim compareResult As Integer

                ' If X is a child row, then compare its parent with Y.
                ' 
                If Not x.ParentRow Is Nothing Then
                    ' Passes True so that the recursive call only decides between rows at the same
                    ' level and ties otherwise, leaving the level check below to settle the order.
                    compareResult = Me.CompareHelper(x.ParentRow, y, True)
                    If 0 <> compareResult Then
                        Return compareResult
                    End If
                End If

                ' If Y is a child row, then compare X with its parent.
                ' 
                If Not y.ParentRow Is Nothing Then
                    compareResult = Me.CompareHelper(x, y.ParentRow, True)
                    If 0 <> compareResult Then
                        Return compareResult
                    End If
                End If

                ' Reached only when neither parent comparison settled the order, so a deeper row
                ' sorts after a shallower row only at the top call.
                compareResult = x.OverallHierarchyLevel.CompareTo(y.OverallHierarchyLevel)
                If 0 <> compareResult Then
                    If Not sameLevelRowsComparisonOnly Then
                        Return compareResult
                    Else
                        ' If we are only comparing rows at the same level and we know that the rows are at different
                        ' levels then just return equal since we don't want the shallower row to come before the
                        ' deeper row even if the shallower row's index is less than the deeper row's index.
                        '
                        Return 0

                    End If
                End If

                ' The Overall Index is not maintained when we are in the
                ' Universal Data Binding mode, so the index is used instead of
                ' the overall index.
                Return x.Index.CompareTo(y.Index)
            End Function

            ''' <summary>
            ''' Objects that are not rows are treated as Nothing, so both a non-row and a null sort
            ''' before any row.
            ''' </summary>
            Public Function Compare(ByVal xVal As [Object], ByVal yVal As [Object]) As Integer Implements System.Collections.IComparer.Compare
                Dim xRow As UltraGridRow = TryCast(xVal, UltraGridRow)
                Dim yRow As UltraGridRow = TryCast(yVal, UltraGridRow)

                ' Returns equal for the same row, and also for two Nothing or non-row arguments,
                ' since TryCast maps both to Nothing.
                If xRow Is yRow Then Return 0
                If xRow Is Nothing Then Return -1
                If yRow Is Nothing Then Return 1

                Return Me.CompareHelper(xRow, yRow, False)
            End Function
        End Class

#End Region ' RowComparerByRelation Class

#Region "DisplayLayoutTypeConverter Class"
        Partial Public NotInheritable Class DisplayLayoutTypeConverter
            Inherits ExpandableObjectConverter

            ''' <summary>
            ''' Returns True when the descriptor's display name is one of the twelve names in the
            ''' table, and False for any other name or a Nothing name.
            ''' </summary>
            Private Function FilterOutProperty(ByVal pd As PropertyDescriptor) As Boolean
                ' The static local is built once, on the first call, and every later call for any
                ' instance of the converter looks names up in that same table.
                Static list As Hashtable = Nothing

                If list Is Nothing Then
                    ' Create the static list that specifies what properties to filter out.
                    '
                    list = New Hashtable(24, 0.5F)

                    list.Add("AddNewBox", 0)
                    list.Add("GroupByBox", 1)

                    list.Add("InterBandSpacing", 2)

                    list.Add("Key", 3)
                    list.Add("MaxColScrollRegions", 4)
                    list.Add("MaxRowScrollRegions", 5)

                    list.Add("RowConnectorColor", 6)
                    list.Add("RowConnectorStyle", 7)
                    list.Add("TabNavigation", 8)
                    list.Add("ValueLists", 9)
                    list.Add("ViewStyle", 10)
                    list.Add("ViewStyleBand", 11)
                End If

                ' Matching uses the display name, not the property name, and Hashtable keys
                ' compare with case sensitivity.
                Dim memberName As String = pd.DisplayName

                Dim val As Object = memberName

                If Not memberName Is Nothing Then
                    ' The indexer gives Nothing for a name that is not in the table, and that case
                    ' falls through to False.
                    val = list(val)

                    If Not val Is Nothing Then
                        ' Every value stored in the table leads to True, so only whether the name
                        ' is present decides the result.
                        Select Case CInt(val)
                            Case 0
                                Return True

                            Case 1
                                Return True

                            Case 2
                                Return True

                            Case 3
                                Return True

                            Case 4
                                Return True

                            Case 5
                                Return True

                            Case 6
                                Return True

                            Case 7
                                Return True

                            Case 8
                                Return True

                            Case 9
                                Return True

                            Case 10
                                Return True

                            Case 11
                                Return True

                        End Select
                    End If
                End If

                Return False
            End Function

            Public Sub New()
                MyBase.New()

            End Sub

        End Class

#End Region ' DisplayLayoutTypeConverter Class

#Region " FilterOperandEditorWithCombo Class "

        Private Class FilterOperandEditorWithCombo
            Inherits EditorWithCombo
            Friend Sub New()
            End Sub

            ''' <summary>
            ''' Scrolls the filter cell's dropped-down operator list when there is one, instead of
            ''' letting the text box handle the wheel.
            ''' </summary>
            Protected Overrides Sub OnTextBoxMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
                ' Outside edit mode there is no element to start from, so base handling is used.
                Dim ee As EmbeddableUIElementBase = If(Me.IsInEditMode, Me.ElementBeingEdited, Nothing)
                If ee IsNot Nothing Then
                    Dim c As FilterCellUIElement = DirectCast(ee.GetAncestor(GetType(FilterCellUIElement)), FilterCellUIElement)
                    Dim cell As UltraGridFilterCell = If(c IsNot Nothing, TryCast(c.Cell, UltraGridFilterCell), Nothing)
                    If cell IsNot Nothing Then
                        Dim valueList As ValueList = TryCast(cell.Column.FilterOperatorEditorOwnerInfo.GetValueList(cell), ValueList)
                        ' The wheel goes to the list only while it is dropped down, and the early
                        ' Return keeps the base handler from also acting on the same event.
                        If valueList IsNot Nothing AndAlso DirectCast(valueList, IValueList).IsDroppedDown Then
                            valueList.ProcessOnMouseWheel(e)
                            Return
                        End If
                    End If
                End If

                MyBase.OnTextBoxMouseWheel(e)
            End Sub
        End Class

#End Region ' FilterOperandEditorWithCombo Class

    End Class

#End Region ' UltraGridLayout

End Namespace
