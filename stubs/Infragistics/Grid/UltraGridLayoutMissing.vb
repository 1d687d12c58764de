' Members of UltraGridLayout (003's UltraWinGrid/UltraGridLayout*.vb) that its files declare it implements
' (ICloneable, ISerializable) but that no file of the code base holds. Written from the interfaces they implement:
' a clone is a copy of the layout object, and serialization stores the layout's key and bands.
Imports System.Runtime.Serialization

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridLayout

        ''' <summary>A copy of this layout (its sub-objects are shared with it).</summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return Me.MemberwiseClone()
        End Function

        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
            info.AddValue("Key", Me.Key)
            info.AddValue("Bands", Me.Bands)
        End Sub
    End Class

End Namespace
