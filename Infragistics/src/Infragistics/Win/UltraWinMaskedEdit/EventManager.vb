#Region "Imports"
Imports System

Imports Infragistics.Shared
#End Region

Namespace Infragistics.Win.UltraWinMaskedEdit


	''' <summary>
	''' EventManager control maskedEdit events
	''' </summary>
	Public Class EventManager
		Inherits EventManagerBase

        Public Sub New(ByVal maskedEdit As UltraMaskedEdit)
            MyBase.New(7)

            ' store reference to maskedEdit
            Me._maskedEdit = maskedEdit
        End Sub

		''/// <summary>
		''/// The masked edit that owns this instance of the event manager.
		''/// </summary>
		Public ReadOnly Property MaskedEdit() As UltraMaskedEdit
			Get
				Return Me._maskedEdit
			End Get
		End Property
        ''' <summary>
        ''' Assigned only in the constructor; it is Nothing if a Nothing control was passed.
        ''' </summary>
        Private _maskedEdit As UltraMaskedEdit = Nothing

		''/// <summary>
		''// Returns whether the specified event is in progress.
		''/// </summary>
		''/// <param name="eventId">One of EventIds values.</param>
		''/// <returns>True if the event is in progress; false if not.</returns>
		''/// <remarks>
		''/// <p class="body">Events will not be fired if disabled.</p></remarks>
        Public Overloads Function InProgress(ByVal eventid As EventIds) As Boolean
            Return MyBase.InProgress(eventid)
        End Function

		''/// <summary>
		''/// Returns whether the specified event is enabled.
		''/// </summary>
		''/// <param name="eventId">One of EventIds values.</param>
		''/// <returns>True if the event is enabled; false if not.</returns>
		''/// <remarks>
		''/// <p class="body">Events will not be fired if disabled.</p></remarks>
		Public Overloads Function IsEnabled(ByVal eventid As EventIds) As Boolean
            Return MyBase.IsEnabled(eventid)
        End Function

		''/// <summary>
		''///Enables or disabled the specified event.
		''/// </summary>
		''/// <param name="eventId">One of EventIds values.</param>
		''/// <param name="enabled">When false, disables the event. If true, enables the event.</param>
		''/// <remarks>
		''/// <p class="body">Events will not be fired if disabled.</p>
		''/// </remarks>
		''/// <seealso cref="IsEnabled(EventIds)"></seealso>
		''/// <seealso cref="InProgress"></seealso>
        Public Overloads Sub SetEnabled(ByVal eventid As EventIds, ByVal enabled As Boolean)
            MyBase.SetEnabled(eventid, enabled)
        End Sub

		''/// <summary>
		''/// Increments in progress counter for specified event. If IsEnabled(...)==true, then InProgress will return true.
		''/// </summary>
		''/// <param name="eventId">One of EventIds values.</param>
		''/// <remarks>
		''/// <p class="body">For every Increment, we must have a Decrement.</p>
		''/// </remarks>
		''/// <seealso cref="DecrementInProgress"></seealso>
        Friend Overloads Sub IncrementInProgress(ByVal eventid As EventIds)
            ' Pair each call with DecrementInProgress in a Finally block. Otherwise an exception
            ' in between leaves the event reported as in progress.
            MyBase.IncrementInProgress(eventid)
        End Sub

		''/// <summary>
		''/// Decrements in progress counter for specified event. If InProgress==false after decrement, we are done
		''/// with the event.
		''/// </summary>
		''/// <param name="eventId">One of EventIds values.</param>
		''/// <remarks>
		''/// <p class="body">For every Increment, we must have a Decrement.</p>
		''/// </remarks>
		''/// <seealso cref="IncrementInProgress"></seealso>
        Friend Overloads Sub DecrementInProgress(ByVal eventid As EventIds)
            MyBase.DecrementInProgress(eventid)
        End Sub


		''/// <summary>
		''// Returns whether the specified event can be fired.
		''/// </summary>
		''/// <param name="eventid">One of EventIds values.</param>
		''/// <returns>True if the event is enabled; false if not.</returns>
		''/// <remarks>
		''/// <p class="body">Events will not be fired if disabled.</p></remarks>
        Public Overloads Function CanFireEvent(ByVal eventid As EventIds) As Boolean
            ' Only the enabled switch is consulted. An event that is already in progress still
            ' returns True here, so callers that must avoid re-entry have to check InProgress
            ' themselves.
            Return Me.IsEnabled(eventid)
        End Function

	End Class

	''/// <summary>
	''/// EventArgs class for MaskChanged event
	''/// </summary>
	Public Class MaskChangedEventArgs
		Inherits EventArgs

		Friend Sub New(ByVal inputMask As String)
   			' Stored as given; the mask can be Nothing.
   			Me._inputMask = inputMask
		End Sub

        Public ReadOnly Property InputMask() As String
            Get
                Return Me._inputMask
            End Get
        End Property
        Private _inputMask As String = Nothing
    End Class 'MaskChangedEventArgs

	Public Class DataTypeChangedEventArgs
		Inherits EventArgs

		''/// <summary>
		''/// internal constructor
		''/// </summary>
		''/// <param name="objectType"></param>
		''/// <param name="autoSensedType"></param>
		''/// <param name="inputMask"></param>
		Friend Sub New(ByVal objectType As System.Type, ByVal autoSensedType As EditAsType, ByVal inputMask As String)
			' Every field is set from the arguments, so the field defaults below never show
			' through this constructor.
			Me._autoSensedType = autoSensedType
            Me._objectType = objectType
			Me._inputMask = inputMask
		End Sub

		''/// <summary>
		''/// Autosensed EditAs type that the new value/mask relates to.
		''/// </summary>
        Public ReadOnly Property AutoSensedEditAsType() As EditAsType
            Get
                Return Me._autoSensedType
            End Get
        End Property
        Private _autoSensedType As EditAsType = EditAsType.AutoSense

        Public ReadOnly Property AutoSenseObjectType() As System.Type
            Get
                Return Me._objectType
            End Get
        End Property
        Private _objectType As System.Type = Nothing

        ''/// <summary>
        ''/// The default input mask for the new type
        ''/// </summary>
        Public Property InputMask() As String
            Get
                ' Unlike the other members this one is writable, so the mask read after the event
                ' may differ from the one passed in.
                Return Me._inputMask
            End Get
            Set(ByVal Value As String)
                Me._inputMask = Value
            End Set
        End Property
        Private _inputMask As String = Nothing
    End Class


	Public Class MaskValidationErrorEventArgs
		Inherits EventArgs

		''/// <summary>
		''/// Constructor for MaskValidationErrorEventArgs
		''/// </summary>
		''/// <param name="message">Error message string</param>
		Friend Sub New(ByVal message As String)
   			Me._message = message
		End Sub

		''/// <summary>
		''/// Gets or sets whether control content should revert 
		''/// </summary>
        Public Property Revert() As Boolean
            Get
                ' Defaults to False, so content is kept unless a handler asks for a revert.
                Return Me._revert
            End Get
            Set(ByVal Value As Boolean)
                Me._revert = Value
            End Set
        End Property
        Private _revert As Boolean = False

		''/// <summary>
		''/// Gets or sets whether warning should make sound 
		''/// </summary>
        Public Property Beep() As Boolean
            Get
                Return Me._beep
            End Get
            Set(ByVal Value As Boolean)
                Me._beep = Value
            End Set
        End Property
        ''' <summary>
        ''' Both Beep and RetainFocus default to True, so a handler has to opt out of each.
        ''' </summary>
        Private _beep As Boolean = True

		''/// <summary>
		''/// Gets or sets whether warning should make retain focus 
		''/// </summary>
        Public Property RetainFocus() As Boolean
            Get
                Return Me._retainFocus
            End Get
            Set(ByVal Value As Boolean)
                Me._retainFocus = Value
            End Set
        End Property
        Private _retainFocus As Boolean = True

        ''/// <summary>
        ''/// Error message string
        ''/// </summary>
        Public ReadOnly Property Message() As String
            Get
                ' Normalised on first read, so Message never returns Nothing even when constructed
                ' with Nothing.
                If Me._message Is Nothing Then
                    Me._message = String.Empty
                End If

                Return Me._message
            End Get
        End Property
        Private _message As String = Nothing
    End Class 'MaskValidationErrorEventArgs

End Namespace
