' Holds a snapshot of one grid column's identity and sort state (key, relative index, bound flag,
' sort indicator and group-by flag) that can be saved and restored through .NET runtime
' serialization. The values are set once by a constructor or the deserialization constructor and
' then only read through Friend properties. GetObjectData and the protected constructor must agree
' on the five entry names.
Namespace Infragistics.Win.UltraWinGrid

	<Serializable(), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
	Public Class SerializedColumnID
		Implements System.Runtime.Serialization.ISerializable

		Private m_relativeIndex As Integer
		Private m_bound As Boolean
		Private m_sortIndicator As SortIndicator
		Private m_isGroupByColumn As Boolean
		Private m_key As String

		''' <summary>
		''' Shorthand for a column that is neither sorted nor grouped: passes SortIndicator.None and
		''' False for the group-by flag.
		''' </summary>
		Friend Sub New( ByVal relativeIndex As Integer, ByVal bound As Boolean, ByVal key As String )
			Me.New( relativeIndex, bound, Global.Infragistics.Win.UltraWinGrid.SortIndicator.None, False, key )
		End Sub

		Friend Sub New( ByVal relativeIndex As Integer, ByVal bound As Boolean, ByVal sortIndicator As SortIndicator, ByVal isGroupByColumn As Boolean, ByVal key As String )
			Me.m_relativeIndex = relativeIndex
			Me.m_bound = bound
			Me.m_sortIndicator = sortIndicator
			Me.m_isGroupByColumn = isGroupByColumn
			Me.m_key = key
		End Sub

#Region "serialization/deserialization"

#Region " ISerializable "

		''' <summary>
		''' Each entry name written here must match a Case label in the deserialization constructor
		''' exactly; renaming one leaves that field at its default when a stream written with the
		''' old name is read.
		''' </summary>
		Private Sub System_Runtime_Serialization_ISerializable_GetObjectData( _
			ByVal info As System.Runtime.Serialization.SerializationInfo, _
			ByVal context As System.Runtime.Serialization.StreamingContext _
			 ) Implements System.Runtime.Serialization.ISerializable.GetObjectData

			Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Key", Me.m_key)
			Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "RelativeIndex", Me.m_relativeIndex)
			Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Bound", Me.m_bound)
			Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "SortIndicator", Me.m_sortIndicator)
			Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "IsGroupByColumn", Me.m_isGroupByColumn)

		End Sub

		''' <summary>
		''' Entries are matched by name, so their order in the stream doesn't matter. A field with
		''' no entry keeps its default: 0, False, Nothing, or the SortIndicator value that is
		''' numerically zero.
		''' </summary>
		Protected Sub New( _
			ByVal info As System.Runtime.Serialization.SerializationInfo, _
			ByVal context As System.Runtime.Serialization.StreamingContext _
			)

			Dim en As System.Runtime.Serialization.SerializationInfoEnumerator = info.GetEnumerator()

			While en.MoveNext()

				Dim entry As System.Runtime.Serialization.SerializationEntry = en.Current

				Select Case entry.Name
					Case "Key"
						Me.m_key = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(System.String), Me.m_key)
					Case "RelativeIndex"
						Me.m_relativeIndex = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Integer), Me.m_relativeIndex)
					Case "Bound"
						Me.m_bound = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me.m_bound)
					Case "SortIndicator"
						Me.m_sortIndicator = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(SortIndicator), Me.m_sortIndicator)
					Case "IsGroupByColumn"
						Me.m_isGroupByColumn = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Boolean), Me.m_isGroupByColumn)

					' Debug.Fail runs only in DEBUG builds; elsewhere an unrecognized entry is
					' simply skipped and loading continues.
					Case Else
						Debug.Fail("Missing case in deserialization.")

				End Select

			End While

		End Sub

#End Region

#End Region ' serialization/deserialization

		''' <summary>
		''' These properties expose the constructor-set fields without setters, so an instance never
		''' changes after it is built.
		''' </summary>
		Friend ReadOnly Property RelativeIndex() As Integer
			Get
				Return Me.m_relativeIndex
			End Get
		End Property

		Friend ReadOnly Property Bound() As Boolean
			Get
				Return Me.m_bound
			End Get
		End Property

		Friend ReadOnly Property SortIndicator() As SortIndicator
			Get
				Return Me.m_sortIndicator
			End Get
		End Property

		Friend ReadOnly Property IsGroupByColumn() As Boolean
			Get
				Return Me.m_isGroupByColumn
			End Get
		End Property

		Friend ReadOnly Property Key() As String
			Get
				Return Me.m_key
			End Get
		End Property

	End Class

End Namespace
