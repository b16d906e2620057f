' Holds one state of a finite state machine and turns it into lines of PLC source text, alongside
' two typed collections built on CollectionBase. A state gets its name, lookup key, user code
' position, output settings and user code in the constructor, and the class has no setters.
' BuildStateOutsConfigCode and BuildStateUserCode only return text, so the caller decides where
' each piece lands in the program. FSMStates can be indexed by position or by key, while
' FSMStateOutsConfig is indexed by position only.
Namespace JALBERIO.FX.Objects
    <Serializable()> Public Class FSMState

#Region " Variables "
        Private msName As String
        Private msDescription As String
        Private msKey As String
        ''' <summary>
        ''' Read by the FSM source generator to decide whether the user code goes with the output
        ''' update, before the transition tests or after them.
        ''' </summary>
        Private meUserCodePos As eUserCodePosition
        Private moOutsConfig As FSMStateOutsConfig
        Private moUserCode As FSMUserCode
#End Region


#Region " Constructor "

        Public Sub New(ByVal name As String, _
                        ByVal description As String, _
                        ByVal key As String, _
                        ByVal userCodePos As eUserCodePosition, _
                        ByVal OutsConfig As FSMStateOutsConfig, _
                        ByVal userCode As FSMUserCode)

            msName = name
            msDescription = description
            msKey = key
            meUserCodePos = userCodePos
            moOutsConfig = OutsConfig
            moUserCode = userCode

        End Sub


#End Region


#Region " Properties "

        Public ReadOnly Property Name() As String
            Get
                Return msName
            End Get
        End Property

        Public ReadOnly Property Key() As String
            Get
                Return msKey
            End Get
        End Property
        Public ReadOnly Property UserCodePosition() As eUserCodePosition
            Get
                Return meUserCodePos
            End Get
        End Property
#End Region

#Region " Methods "
        Public ReadOnly Property Outputs() As FSMStateOutsConfig
            Get
                Return moOutsConfig
            End Get
        End Property
        ''' <summary>
        ''' Emits a line labelled with the state's name that loads the first bit of the first
        ''' configured output, then an OR_NOT on that same bit, then each configured output's own
        ''' code in collection order; returns an empty string when no output config was supplied.
        ''' </summary>
        Friend Function BuildStateOutsConfigCode(ByVal outs As Outputs) As String
            Dim codeSB As New Text.StringBuilder
            Dim chkVar As String
            Dim codeStr As String

            If Not moOutsConfig Is Nothing Then
                ' Requires at least one config entry whose key resolves in outs to a PLCOutput
                ' with a bit at index 0; an empty config throws ArgumentOutOfRangeException from
                ' the inner list.
                chkVar = CType(outs(moOutsConfig(0).Key), PLCOutput).Bits(0).Name
                codeSB.Append(String.Format("{0}{1}{2}{3}{4}{5}", Name, vbTab, "LOAD", vbTab, chkVar, vbCrLf))
                codeSB.Append(String.Format("{0}{1}{2}{3}{4}", vbTab, "OR_NOT", vbTab, chkVar, vbCrLf))
                For Each tmpOutConfig As FSMStateOutConfig In moOutsConfig
                    codeSB.Append(tmpOutConfig.BuildOutConfigCode())
                Next
            End If
            codeStr = codeSB.ToString()
            Return codeStr
        End Function
        ''' <summary>
        ''' Returns an empty string for a state without user code; otherwise writes the user code's
        ''' label with a marker comment naming the state, each stored line tab-indented, and a
        ''' closing marker comment.
        ''' </summary>
        Friend Function BuildStateUserCode() As String
            Dim codeSB As New Text.StringBuilder
            Dim codeStr As String

            If Not moUserCode Is Nothing Then
                codeSB.Append(String.Format("{0}{1}{2}{3}{4}{5}", moUserCode.Label, vbTab, ";add here the code for state", Microsoft.VisualBasic.Space(1), Name, vbCrLf))
                For i As Integer = 0 To moUserCode.CodeLines.GetLength(0) - 1
                    ' Mid from position 2 drops the first character of each stored line, so "#abc"
                    ' is written as a tab followed by "abc".
                    codeSB.Append(String.Format("{0}{1}{2}", vbTab, Microsoft.VisualBasic.Mid(moUserCode.CodeLines(i), 2), vbCrLf))
                Next
                codeSB.Append(String.Format("{0}{1}{2}", vbTab, ";end of User Code", vbCrLf))
            End If
            codeStr = codeSB.ToString()
            Return codeStr
        End Function

#End Region

    End Class

    <Serializable()> Public Class FSMStates
        Inherits System.Collections.CollectionBase

        Public Sub Add(ByVal FSMState As FSMState)
            MyBase.InnerList.Add(FSMState)
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As FSMState
            Get
                Return CType(MyBase.InnerList(index), FSMState)
            End Get
        End Property

        ''' <summary>
        ''' Linear search in insertion order: the first state whose Key matches is returned, so
        ''' later duplicates are never reached, and Nothing comes back when none matches.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal key As String) As FSMState
            Get
                For i As Integer = 0 To MyBase.InnerList.Count - 1
                    If CType(MyBase.InnerList(i), FSMState).Key = key Then
                        Return CType(MyBase.InnerList(i), FSMState)

                    End If
                Next
                Return Nothing
            End Get
        End Property

    End Class

    <Serializable()> Public Class FSMStateOutsConfig
        Inherits System.Collections.CollectionBase

        Public Sub Add(ByVal FSMOutput As FSMStateOutConfig)
            MyBase.InnerList.Add(FSMOutput)
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As FSMStateOutConfig
            Get
                Return CType(MyBase.InnerList(index), FSMStateOutConfig)
            End Get
        End Property

    End Class
End Namespace
