' Splits an ordered list of column headers into one list per column level, using each header's
' Column.Level. The constructor stores the level count and builds the lists at once through
' CreateColLevels, which clears the old lists and lets CreateLevel recurse forward through the
' headers. GetHeaderList joins the levels back into one list in level order.
#Region "Namespaces"

Imports System
Imports System.Collections

#End Region ' Namespaces

Namespace Infragistics.Win.UltraWinGrid

	Friend Class OrderedGroupColLevels

		Friend Sub New(ByVal colHeaderList As ArrayList, _
			ByVal levelCount As Integer)

			Me._levelCount = levelCount
			Me.CreateColLevels(colHeaderList)
		End Sub

		Friend Sub Dispose()
			' The field is tested directly so that disposing does not allocate a list through the
			' lazy Levels getter.
			If Not Me._levels Is Nothing Then
				Me.Levels.Clear()
			End If
		End Sub

		Friend Function GetLevelColHeaderList(ByVal level As Integer) As ArrayList
			' An out-of-range level returns Nothing, so GetHeaderList skips any level that was
			' never created.
			If level < 0 OrElse level >= Me.Levels.Count Then
				Return Nothing
			End If

			Return CType(Me.Levels(level), ArrayList)
		End Function

		Friend ReadOnly Property Levels() As ArrayList
			Get
				If Me._levels Is Nothing Then
					Me._levels = New ArrayList()
				End If

				Return Me._levels
			End Get
		End Property

		Friend ReadOnly Property LevelCount() As Integer
			Get
				Return Me._levelCount
			End Get
		End Property

		Friend Function GetHeaderList() As ArrayList
			Dim headerList As New ArrayList()

			For i As Integer = 0 To Me.LevelCount - 1
				Dim tempList As ArrayList = Me.GetLevelColHeaderList(i)

				If Not tempList Is Nothing Then
					Dim count As Integer = tempList.Count
					For j As Integer = 0 To count - 1
						Try
							headerList.Add(tempList(j))
						Catch
							' If any Add fails, the caller gets Nothing rather than a partial
							' list.
							headerList.Clear()
							headerList = Nothing
							Return headerList
						End Try
					Next j
				End If

			Next i

			Return headerList
		End Function

		Friend Function ClearLevels() As Boolean
			Dim count As Integer = Me.Levels.Count
			For i As Integer = 0 To count - 1
				Dim tempList As ArrayList = TryCast(Me.Levels(i), ArrayList)
				If Not tempList Is Nothing Then
					Me.ClearLevel(tempList)
					tempList.Clear()
					tempList = Nothing
				End If
			Next i

			Me.Levels.Clear()

			Return True
		End Function

		Friend Function ClearLevel(ByVal columnHeaderList As ArrayList) As Boolean
			If columnHeaderList Is Nothing Then
				Return False
			End If

			columnHeaderList.Clear()

			Return True
		End Function

#Region "Create Column Levels Functions"

		Friend Function CreateColLevels(ByVal colHeaderList As ArrayList) As Boolean
			Me.ClearLevels()

			Me.CreateLevel(colHeaderList, 0, 0)

			Return True
		End Function

		''' <summary>
		''' Expects headers ordered by level: when a header's level differs from the current one,
		''' the rest are handed to the next level. For example, levels [0, 2] with LevelCount 3 give
		''' level 0 one header, an empty level 1, and level 2 one header.
		''' </summary>
		Friend Function CreateLevel(ByVal colHeaderList As ArrayList, ByVal startCol As Integer, ByVal lastLevel As Integer) As Boolean
			Dim level As Integer = lastLevel
			Dim index As Integer
			Dim retVal As Boolean = True
			Dim levelHeaders As New ArrayList()

			' An empty list still adds one empty list per level up to LevelCount - 1. A Nothing
			' list takes the Else branch, where reading Count throws inside the Try, so the call
			' returns False.
			If Not (colHeaderList Is Nothing) AndAlso colHeaderList.Count = 0 Then
				Try
					Me.Levels.Add(levelHeaders)
				Catch
					retVal = False
				End Try
				If level < Me.LevelCount - 1 Then
					Me.CreateLevel(colHeaderList, 0, level + 1)
					Return True
				End If
			Else
				Try
					Me.Levels.Add(levelHeaders)

					index = startCol
					Do While index < colHeaderList.Count
						Dim header As ColumnHeader = TryCast(colHeaderList(index), ColumnHeader)

						' Items that are not ColumnHeader instances are skipped.
						If Not header Is Nothing Then
							If level <> header.Column.Level Then
								Me.CreateLevel(colHeaderList, index, level + 1)
								Return True
							End If
							levelHeaders.Add(header)
						End If

						index += 1
					Loop

					' When headers run out early, the remaining levels still get empty lists, so
					' Levels ends up holding LevelCount entries.
					If index >= colHeaderList.Count AndAlso level < Me.LevelCount - 1 Then
						Me.CreateLevel(colHeaderList, index, level + 1)
						Return True
					End If

				Catch
					retVal = False
				End Try
			End If

			Return retVal
		End Function
#End Region ' Create Column Levels Functions

#Region "Data"

		Private _levels As ArrayList = Nothing

		Private _levelCount As Integer = -1

#End Region ' Data

	End Class

End Namespace
