Namespace Infragistics.Win.UltraWinGrid
'		// PositionInfo 
'	/// <summary>
'	/// helper class for setting/getting position info 
'	/// </summary>
	Friend Class PositionInfo 

		''' <summary>
		''' Plain holder for a group, visible position and level. Fields start at Nothing and zero,
		''' and the setters accept any value unchecked.
		''' </summary>
		Public Sub New()
		End Sub 'New

		Property Group As UltraGridGroup
			Get
				Return _group
			End Get 
			Set 
				_group = Value
			End Set 
		End Property
		' property positioninfo.VisiblePos 
		Property VisiblePos As Short
			Get
				Return _visiblePos
			End Get 
			Set 
				_visiblePos = Value
			End Set 
		End Property

		' property positioninfo.Level 
		Property Level As Short

			Get
				Return _level
			End Get 
			Set 
				_level = Value
			End Set 
		End Property
	
		Private _visiblePos As Short = 0
		Private _level As Short = 0
		Private _group As UltraGridGroup = Nothing
        End Class 'PositionInfo
End Namespace 'Infragistics.Win.UltraWinGrid
