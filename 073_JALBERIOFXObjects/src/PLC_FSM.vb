' Generates PLC source text from a finite state machine graph and compiles it with the inherited
' variable file builder and the Compiler. States, links and general code arrive through the Friend
' setters and must be set before compiling. Between START and END START the program writes the
' idle state's user code, then the state the idle state links to, then every other state in
' collection order, then the general code. Each state block writes its outputs, places its user
' code by its position setting and emits its outgoing links in priority order, each followed by a
' jump to the destination's name.
Imports System.Text
Imports System.IO
Imports JALBERIO.FX.Objects.PLC
Imports JALBERIO.FX.Common

Namespace JALBERIO.FX.Objects
    <Serializable()> Public Class PLC_FSM
        Inherits PLCObject

#Region " Variables "

        ''' <summary>
        ''' Key of the entry state; if no state has it, the source build throws
        ''' NullReferenceException.
        ''' </summary>
        Const IDLE_STATE_KEY As String = "I0"
        Private moFSMStates As FSMStates
        Private moFSMLinks As FSMLinks
        Private moGeneralCode As FSMUserCode
        ''' <summary>
        ''' Separate from the base class's private compiler field and replaced on each compile.
        ''' </summary>
        Private moCompiler As JALBERIO.FX.Objects.PLC.Compiler

#End Region

#Region " New "


        Public Sub New(ByVal name As String, _
                       ByVal description As String, _
                       ByVal icon As System.Drawing.Icon, _
                       ByVal SwID As String, _
                       ByVal Category As String, _
                       ByVal FWDimension As JALBERIO.FX.Common.FwDimension, _
                       ByVal FwID As Short)

            MyBase.New(name, description, icon, SwID, Category, FWDimension, FwID)

        End Sub


#End Region

#Region " Methods "
        Friend Sub SetFSMStates(ByVal FSMStates As FSMStates)
            moFSMStates = FSMStates
        End Sub
        Friend Sub SetFSMLinks(ByVal FSMLinks As FSMLinks)
            moFSMLinks = FSMLinks
        End Sub
        Friend Sub SetGeneralCode(ByVal generalCode As FSMUserCode)
            moGeneralCode = generalCode
        End Sub

#End Region   

#Region " Private Methods "

        ''' <summary>
        ''' Same sequence as the base overload, but the .src file is built from the FSM graph
        ''' instead of SrcCode.
        ''' </summary>
        Public Overrides Function CompileCode(ByVal compType As eCompileType, ByVal path As String) As String
            Dim srcFile As String
            Dim varFile As String
            Dim errString As String = Nothing
            Dim resCode As Integer

            srcFile = pCreateSourceFile(path)
            varFile = CreateVarFile(path)
            moCompiler = New JALBERIO.FX.Objects.PLC.Compiler

            resCode = moCompiler.Compile1(srcFile, varFile, errString)

            Return errString

        End Function

        ''' <summary>
        ''' Works in the emptied Simulator PLC folder; unlike the base overload it shows no message
        ''' box and returns only the footer string from Compile1.
        ''' </summary>
        Public Overrides Function CompileCode(ByVal compType As eCompileType) As String
            Dim srcFile As String
            Dim varFile As String
            Dim resCode As Integer
            Dim path As String

            path = pGetPLCPath()
            srcFile = pCreateSourceFile(path)
            varFile = CreateVarFile(path)
            moCompiler = New JALBERIO.FX.Objects.PLC.Compiler

            Dim errFooterStr As String = Nothing

            resCode = moCompiler.Compile1(srcFile, varFile, errFooterStr)

            Return errFooterStr


        End Function

        Private Function pCreateSourceFile(ByVal filePath As String) As String
            Dim state As FSMState = Nothing
            Dim idleState As FSMState
            Dim srcCode As New StringBuilder
            Dim srcCodeStr As String
            Dim fileKey As String
            Dim srcPath As String
            Dim sw As StreamWriter

            With srcCode
                .Append(String.Format("{0}{1}", ";File automatically generated from the FSM Graph", vbCrLf))           '0- intestazione
                .Append("START")
                .Append(String.Format("{0}{1}{2}{3}", vbTab, vbTab, "NOP", vbCrLf))
                .Append(String.Format("{0}{1}{2}{3}", vbTab, vbTab, "NOP", vbCrLf))
                ' The idle state contributes only its user code, whatever its position setting;
                ' its output config is never written.
                idleState = moFSMStates(IDLE_STATE_KEY)

                .Append(idleState.BuildStateUserCode())                                                                             '2- Scrittura del codice  "before the state"
                ' The loop does not exit early, so if several links leave the idle state the last
                ' one in collection order wins; with none, state stays Nothing and the next call
                ' throws.
                For Each tmpLink As FSMLink In moFSMLinks
                    If tmpLink.OriginState Is idleState Then
                        state = tmpLink.DestinationState
                    End If
                Next
                .Append(state.BuildStateOutsConfigCode(Me.Outputs))

                If state.UserCodePosition = eUserCodePosition.During_Output_Update Then
                    .Append(state.BuildStateUserCode())

                End If


                .Append(String.Format("{0}{1}{2}{3}{4}{5}", vbTab, "END", vbTab, state.Name, "_TEST", vbCrLf))         '1)lato durante case riconosciuto
                .Append(String.Format("{0}{1}{2}{3}{4}", state.Name, "_TEST", vbTab, "NOP", vbCrLf))                 '2)lato durante case riconosciuto

                If state.UserCodePosition = eUserCodePosition.Before_Test Then
                    .Append(state.BuildStateUserCode())
                End If

                ' Links are emitted by ascending priority starting at 1, each pass looking for
                ' this state's link with the next number. The loop stops at the first missing
                ' number, so priorities 1, 2 and 4 emit only 1 and 2, and of two links sharing a
                ' priority only the first in collection order is written.
                Dim linksProcessed As Integer = 1
                Dim processingLink As Boolean
                Do
                    processingLink = True
                    For Each link As FSMLink In moFSMLinks
                        ' Is compares references, so links must point to the same FSMState
                        ' instances held in the states collection.
                        If (link.OriginState Is state) AndAlso (link.Priority = linksProcessed) Then
                            .Append(link.BuildLinkCode())                                                   '3.3) lato durante case riconosciuto
                            .Append(String.Format("{0}{1}{2}{3}{4}", vbTab, "JMPT", vbTab, link.DestinationState.Name, vbCrLf))  '3.4)lato durante case riconosciuto (jump to case successivo)
                            linksProcessed += 1
                            processingLink = False
                            Exit For
                        End If
                    Next
                Loop Until processingLink

                If state.UserCodePosition = eUserCodePosition.After_Test Then
                    .Append(state.BuildStateUserCode())
                End If

                .Append(String.Format("{0}{1}{2}{3}{4}{5}", vbTab, "END", vbTab, state.Name, "_TEST", vbCrLf))         '3-lato in caso di mancata transizione

                ' Every state except the idle state and the first state gets the same block
                ' layout, in collection order, with the priority counter restarted at 1.
                For Each statemp As FSMState In moFSMStates
                    If statemp IsNot idleState AndAlso statemp IsNot state Then
                        .Append(statemp.BuildStateOutsConfigCode(Me.Outputs))

                        If statemp.UserCodePosition = eUserCodePosition.During_Output_Update Then
                            .Append(statemp.BuildStateUserCode())
                        End If

                        .Append(String.Format("{0}{1}{2}{3}{4}{5}", vbTab, "END", vbTab, statemp.Name, "_TEST", vbCrLf))
                        .Append(String.Format("{0}{1}{2}{3}{4}", statemp.Name, "_TEST", vbTab, "NOP", vbCrLf))        'questa serve per JMPT che verranno fatti come ultimo step del lato in caso di comando ricevuto

                        If statemp.UserCodePosition = eUserCodePosition.Before_Test Then
                            .Append(statemp.BuildStateUserCode())
                        End If

                        linksProcessed = 1
                        Do
                            processingLink = True
                            For Each link As FSMLink In moFSMLinks
                                If (link.OriginState Is statemp) AndAlso (link.Priority = linksProcessed) Then
                                    .Append(link.BuildLinkCode())
                                    .Append(String.Format("{0}{1}{2}{3}{4}", vbTab, "JMPT", vbTab, link.DestinationState.Name, vbCrLf))
                                    linksProcessed += 1
                                    processingLink = False
                                    Exit For
                                End If
                            Next
                        Loop Until processingLink

                        If statemp.UserCodePosition = eUserCodePosition.After_Test Then
                            .Append(statemp.BuildStateUserCode())
                        End If

                        .Append(String.Format("{0}{1}{2}{3}{4}{5}", vbTab, "END", vbTab, statemp.Name, "_TEST", vbCrLf))
                    End If
                Next

                .Append(Me.pBuildGeneralCode())

                .Append(String.Format("{0}{1}{2}{3}", vbTab, vbTab, "END START", vbCrLf))


            End With
            srcCodeStr = srcCode.ToString()
            ' Same key mapping as the base class, so the inherited CreateVarFile writes a .var
            ' file with the same base name.
            fileKey = MyBase.Key.Replace("\", "-").Replace("/", "_")

            srcPath = Path.Combine(filePath, fileKey & ".src")

            sw = New StreamWriter(srcPath)

            sw.Write(srcCodeStr)
            sw.Close()

            Return srcPath

        End Function

        ''' <summary>
        ''' Copies each general code line tab-indented with its first character dropped, like the
        ''' per-state user code; returns an empty string when no general code was set.
        ''' </summary>
        Private Function pBuildGeneralCode() As String
            Dim codeSB As New StringBuilder
            Dim codeStr As String

            If Not moGeneralCode Is Nothing Then
                For i As Integer = 0 To moGeneralCode.CodeLines.GetLength(0) - 1
                    codeSB.Append(String.Format("{0}{1}{2}", vbTab, Microsoft.VisualBasic.Mid(moGeneralCode.CodeLines(i), 2), vbCrLf))
                Next
            End If
            codeStr = codeSB.ToString()
            Return codeStr
        End Function

#End Region

    End Class
End Namespace
