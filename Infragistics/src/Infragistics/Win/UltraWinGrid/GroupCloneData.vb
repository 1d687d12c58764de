Namespace Infragistics.Win.UltraWinGrid
	''' <summary>
	''' Plain field bag for a group clone. Nothing is initialized or validated, so numbers start at
	''' zero and references at Nothing.
	''' </summary>
	Friend Class GroupCloneData 
	
        ' position change state of this group
        Public posChanged As PosChanged

        ' reference to the original group being cloned
        Public clonedFromGroup As UltraGridGroup

        ' cached new width for this group
        Public width As Integer

        ' cached new minWidth for this group
        Public minWidth As Integer

        ' cached new maxWidth for this group
        Public maxWidth As Integer

        ' cached visible position of group
        Public visiblePosition As Integer
	End Class 'GroupCloneData
End Namespace 'Infragistics.Win.UltraWinGrid
