' Stand-in for the control vendor's Insets (Infragistics.Win.Layout), which is not in the code base.
' Written from the callers in Infragistics: the margins around a layout item, a sub-object that notifies its owner when a side changes.
Namespace Infragistics.Win.Layout

    <Serializable()> _
    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))> _
    Public Class Insets
        Inherits Infragistics.Shared.SubObjectBase

        Private _left As Integer
        Private _top As Integer
        Private _right As Integer
        Private _bottom As Integer

        Public Sub New()
        End Sub

        Public Sub New(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer)
            Me._left = left
            Me._top = top
            Me._right = right
            Me._bottom = bottom
        End Sub

        Public Property Left() As Integer
            Get
                Return Me._left
            End Get
            Set(ByVal value As Integer)
                If value <> Me._left Then
                    Me._left = value
                    Me.NotifyPropChange("Left")
                End If
            End Set
        End Property

        Public Property Top() As Integer
            Get
                Return Me._top
            End Get
            Set(ByVal value As Integer)
                If value <> Me._top Then
                    Me._top = value
                    Me.NotifyPropChange("Top")
                End If
            End Set
        End Property

        Public Property Right() As Integer
            Get
                Return Me._right
            End Get
            Set(ByVal value As Integer)
                If value <> Me._right Then
                    Me._right = value
                    Me.NotifyPropChange("Right")
                End If
            End Set
        End Property

        Public Property Bottom() As Integer
            Get
                Return Me._bottom
            End Get
            Set(ByVal value As Integer)
                If value <> Me._bottom Then
                    Me._bottom = value
                    Me.NotifyPropChange("Bottom")
                End If
            End Set
        End Property

        Public Function ShouldSerialize() As Boolean
            Return Me._left <> 0 OrElse Me._top <> 0 OrElse Me._right <> 0 OrElse Me._bottom <> 0
        End Function

        Public Sub Reset()
            Me._left = 0
            Me._top = 0
            Me._right = 0
            Me._bottom = 0
            Me.NotifyPropChange("Reset")
        End Sub

        Public Sub CopyFrom(ByVal source As Insets)
            Me._left = source._left
            Me._top = source._top
            Me._right = source._right
            Me._bottom = source._bottom
            Me.NotifyPropChange("CopyFrom")
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0}, {1}, {2}, {3}", Me._left, Me._top, Me._right, Me._bottom)
        End Function
    End Class

End Namespace
