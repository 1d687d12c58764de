' Stand-in for the control vendor's ValueConstraint (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: limits a value must keep: length, exclusive and inclusive bounds, a regular expression pattern, a fixed value and a list of allowed values; an unset limit is Nothing.
Namespace Infragistics.Win

    Public Class ValueConstraint
        Private _minLength As Integer = 0
        Private _maxLength As Integer = 0
        Private _minExclusive As Object
        Private _maxExclusive As Object
        Private _minInclusive As Object
        Private _maxInclusive As Object
        Private _regexPattern As String
        Private _fixedValue As Object
        Private _enumeration As IValueList

        Public Sub New()
        End Sub

        Public Property MinLength() As Integer
            Get
                Return Me._minLength
            End Get
            Set(ByVal value As Integer)
                Me._minLength = value
            End Set
        End Property

        Public ReadOnly Property HasMinLength() As Boolean
            Get
                Return Me._minLength > 0
            End Get
        End Property

        Public Property MaxLength() As Integer
            Get
                Return Me._maxLength
            End Get
            Set(ByVal value As Integer)
                Me._maxLength = value
            End Set
        End Property

        Public ReadOnly Property HasMaxLength() As Boolean
            Get
                Return Me._maxLength > 0
            End Get
        End Property

        Public Property MinExclusive() As Object
            Get
                Return Me._minExclusive
            End Get
            Set(ByVal value As Object)
                Me._minExclusive = value
            End Set
        End Property

        Public Property MaxExclusive() As Object
            Get
                Return Me._maxExclusive
            End Get
            Set(ByVal value As Object)
                Me._maxExclusive = value
            End Set
        End Property

        Public Property MinInclusive() As Object
            Get
                Return Me._minInclusive
            End Get
            Set(ByVal value As Object)
                Me._minInclusive = value
            End Set
        End Property

        Public Property MaxInclusive() As Object
            Get
                Return Me._maxInclusive
            End Get
            Set(ByVal value As Object)
                Me._maxInclusive = value
            End Set
        End Property

        Public Property RegexPattern() As String
            Get
                Return Me._regexPattern
            End Get
            Set(ByVal value As String)
                Me._regexPattern = value
            End Set
        End Property

        Public ReadOnly Property HasRegexPattern() As Boolean
            Get
                Return Not String.IsNullOrEmpty(Me._regexPattern)
            End Get
        End Property

        Public Property FixedValue() As Object
            Get
                Return Me._fixedValue
            End Get
            Set(ByVal value As Object)
                Me._fixedValue = value
            End Set
        End Property

        Public Sub ResetFixedValue()
            Me._fixedValue = Nothing
        End Sub

        ''' <summary>The values allowed, or Nothing when any value is.</summary>
        Public Property Enumeration() As IValueList
            Get
                Return Me._enumeration
            End Get
            Set(ByVal value As IValueList)
                Me._enumeration = value
            End Set
        End Property

        Public ReadOnly Property HasEnumeration() As Boolean
            Get
                If Me._enumeration Is Nothing Then Return False
                Dim list As ValueList = TryCast(Me._enumeration, ValueList)
                Return list Is Nothing OrElse list.ValueListItems.Count > 0
            End Get
        End Property

        ''' <summary>Takes the limits of source (all of them, or only those it sets when onlySet).</summary>
        Public Sub InitializeFrom(ByVal source As ValueConstraint, ByVal onlySet As Boolean)
            If source Is Nothing Then Return
            If Not onlySet OrElse source.HasMinLength Then Me._minLength = source._minLength
            If Not onlySet OrElse source.HasMaxLength Then Me._maxLength = source._maxLength
            If Not onlySet OrElse source._minExclusive IsNot Nothing Then Me._minExclusive = source._minExclusive
            If Not onlySet OrElse source._maxExclusive IsNot Nothing Then Me._maxExclusive = source._maxExclusive
            If Not onlySet OrElse source._minInclusive IsNot Nothing Then Me._minInclusive = source._minInclusive
            If Not onlySet OrElse source._maxInclusive IsNot Nothing Then Me._maxInclusive = source._maxInclusive
            If Not onlySet OrElse source.HasRegexPattern Then Me._regexPattern = source._regexPattern
            If Not onlySet OrElse source._fixedValue IsNot Nothing Then Me._fixedValue = source._fixedValue
            If Not onlySet OrElse source._enumeration IsNot Nothing Then Me._enumeration = source._enumeration
        End Sub
    End Class

End Namespace
