' Typed value holders produced and consumed by Converter: numeric, text, enumeration and struct
' values derive from ItemValue, which carries an invalid flag that each subclass sets in its own
' constructors and setters. ToSingle gives a numeric view (0 for text and struct values), and
' ToString gives the display text.
Namespace JALBERIO.FX.Values
    Public MustInherit Class ItemValue
        Public Const INVALID_STRING As String = "Invalid"
        ''' <summary>
        ''' Set only by subclasses; the base class never changes it, so each subclass decides when a
        ''' value becomes valid again.
        ''' </summary>
        Protected mbIsInvalid As Boolean
        Public MustOverride Function ToSingle() As Single

        Public ReadOnly Property IsInvalid() As Boolean
            Get
                Return mbIsInvalid
            End Get
        End Property

        ''' <summary>
        ''' Base version does nothing; NumericValue and EnumValue ignore values of the wrong boxed
        ''' type, while TextValue converts anything with CStr.
        ''' </summary>
        Public Overridable Overloads Sub SetValue(ByVal val As Object)

        End Sub
    End Class

    Public Class NumericValue
        Inherits ItemValue
        Private mfCurrValue As Single
        ''' <summary>
        ''' A numeric value built without arguments starts invalid until Value or SetValue assigns a
        ''' number.
        ''' </summary>
        Friend Sub New()
            mbIsInvalid = True
        End Sub

        Friend Sub New(ByVal val As Single, ByVal invalid As Boolean)
            mbIsInvalid = invalid
            mfCurrValue = val
        End Sub

        Public Property Value() As Single
            Get
                Return mfCurrValue
            End Get
            Set(ByVal Value As Single)
                ' Assigning a value always clears the invalid flag.
                mbIsInvalid = False
                mfCurrValue = Value
            End Set
        End Property

        Public Overrides Sub SetValue(ByVal val As Object)
            ' Only a boxed Single is accepted; a Double or Integer is ignored without error and
            ' leaves the flag unchanged.
            If TypeOf val Is Single Then
                mbIsInvalid = False
                mfCurrValue = CSng(val)
            End If
        End Sub

        Public Overrides Overloads Function ToString() As String
            ' Invalid values print INVALID_STRING instead of the stored number; otherwise CStr
            ' formats with the current culture.
            If mbIsInvalid Then
                Return ItemValue.INVALID_STRING
            Else
                Return CStr(mfCurrValue)
            End If
        End Function

        Public Overrides Function ToSingle() As Single
            Return mfCurrValue
        End Function
    End Class

    Public Class TextValue
        Inherits ItemValue
        Private msValue As String
        ''' <summary>
        ''' Length is stored apart from the text: the Value setter and SetValue change msValue but
        ''' not mlLength, and the two-argument constructor records whatever length it is given.
        ''' </summary>
        Private mlLength As Long
        Public Sub New()

        End Sub
        Friend Sub New(ByVal val As String)
            msValue = val
            mlLength = val.Length
        End Sub
        Friend Sub New(ByVal val As String, ByVal l As Long)
            msValue = val
            mlLength = l
        End Sub

        Public Property Value() As String
            Get
                Return msValue
            End Get
            Set(ByVal Value As String)
                msValue = Value
            End Set
        End Property

        Public ReadOnly Property Length() As Long
            Get
                Return mlLength
            End Get
        End Property

        Public Overrides Overloads Function ToString() As String
            Return msValue
        End Function

        ''' <summary>
        ''' Returns 0, the default Single.
        ''' </summary>
        Public Overrides Function ToSingle() As Single

        End Function


        Public Overrides Sub SetValue(ByVal val As Object)
            msValue = CStr(val)
        End Sub
    End Class

    Public Class EnumValue
        Inherits ItemValue
        Private mshValue As Short
        Private msStateName As String
        Public Sub New()

        End Sub

        Public Sub New(ByVal state As JALBERIO.FX.Types.State)
            ' Copies both the numeric value and the display name from the state.
            mshValue = state.Value
            msStateName = state.Name
        End Sub

        ''' <summary>
        ''' Leaves the state name unset, so ToString returns Nothing for values built this way.
        ''' </summary>
        Public Sub New(ByVal val As Short, ByVal isInvalid As Boolean)
            mbIsInvalid = isInvalid
            mshValue = val
        End Sub

        Public Property Value() As Short
            Get
                Return mshValue
            End Get
            Set(ByVal Value As Short)
                mshValue = Value
            End Set
        End Property

        Public Overrides Overloads Function ToString() As String
            Return msStateName
        End Function

        Public Overrides Sub SetValue(ByVal val As Object)
            ' Only a boxed Short is accepted; the stored state name is not updated, so ToString
            ' keeps showing the previous state, and the invalid flag is never cleared here.
            If TypeOf val Is Short Then
                mshValue = CShort(val)
            End If
        End Sub

        Public Overrides Function ToSingle() As Single
            Return mshValue
        End Function
    End Class
    Public Class StructValue
        Inherits ItemValue
        Private maValues() As Single
        Public Sub New(ByVal values() As Single)
            ' Keeps a reference to the caller's array, so later changes to that array show through
            ' Values.
            maValues = values
        End Sub

        ''' <summary>
        ''' Returns 0; field values are read through Values.
        ''' </summary>
        Public Overrides Function ToSingle() As Single

        End Function

        Public ReadOnly Property Values() As Single()
            Get
                Return maValues
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return StructManager.GetString(maValues)
        End Function

    End Class
End Namespace
