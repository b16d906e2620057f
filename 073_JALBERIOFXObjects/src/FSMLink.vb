' Turns a transition's condition, stored as a flat token list of variables, NOT, binary operators
' and parentheses, into tab-separated instruction lines. BuildLinkCode first rewrites each "binary
' operator, NOT, open parenthesis" run with De Morgan's laws (pDeMorgan, helped by
' pCopyLinkElements), repeating until a pass finds none. It then folds each remaining
' operator-then-NOT pair into AND_NOT or OR_NOT and hands the result to the recursive emitter
' pCreateLinkCode. Every stage finds neighbours by the number in a token's "L<n>" key, so each
' working list must be numbered from L0 in order.
Imports System.Text

Namespace JALBERIO.FX.Objects

   <Serializable()> _
   Public Class FSMLink
      Private msName As String
      Private moOriginState As FSMState
      Private moDestinationState As FSMState
      Private miPriority As Integer
      ''' <summary>
      ''' Condition tokens in order; BuildLinkCode works only on renumbered copies and leaves this
      ''' list unchanged.
      ''' </summary>
      Private moLinkElements As FSMLinkElements

      Public Sub New(ByVal name As String, ByVal originState As FSMState, ByVal destinationState As FSMState, ByVal priority As Integer, ByVal linkElements As FSMLinkElements)
         Me.msName = name
         Me.moOriginState = originState
         Me.moDestinationState = destinationState
         Me.miPriority = priority
         Me.moLinkElements = linkElements
      End Sub

      Public ReadOnly Property Priority As Integer
         Get
            Return (Me.miPriority)
         End Get
      End Property

      Public ReadOnly Property OriginState As FSMState
         Get
            Return (Me.moOriginState)
         End Get
      End Property

      Public ReadOnly Property DestinationState As FSMState
         Get
            Return (Me.moDestinationState)
         End Get
      End Property

      ''' <summary>
      ''' Returns the instruction text for the stored condition. For a, AND, NOT, (, b, OR, c, ) the
      ''' rewrite gives a AND ( NOT b AND NOT c ). The fold gives a AND ( NOT b AND_NOT c ). The
      ''' emitter then writes LOAD a, LOAD_NOT b, AND_NOT c and ANDB, one per line.
      ''' </summary>
      Friend Function BuildLinkCode() As String
         Dim oStrBuilder As New StringBuilder
         Dim sResult As String
         Dim bOneStep As Boolean
         Dim iKey As Integer
         Dim iIndex As Integer
         Dim oTwoStepElements As New FSMLinkElements
         Dim oElement0 As FSMLinkElement
         Dim oElement1 As FSMLinkElement
         Dim oElement2 As FSMLinkElement
         Dim oZeroStepElements As New FSMLinkElements
         Dim oOneStepElements As FSMLinkElements
         Dim oKeyElement As FSMLinkElement

         ' The new list's counter starts at zero, so Clone numbers the copies from L0 and each
         ' token's key number equals its position.
         oZeroStepElements.Clone(Me.moLinkElements)

         Do
            bOneStep = True
            For Each oKeyElement In oZeroStepElements
               ' iKey skips the tokens a pDeMorgan call has already consumed in this pass; it is
               ' zero at the start of every pass.
               If (CInt(Right(oKeyElement.Key, Len(oKeyElement.Key) - 1)) >= iKey) Then
                  If (oKeyElement.Type = eLinkElementType.Binary_Operator) Then
                     iIndex = CInt(Right(oKeyElement.Key, Len(oKeyElement.Key) - 1))
                     ' Only a binary operator with at least two tokens after it can start a NOT (
                     ' run; otherwise it is copied unchanged.
                     If (oZeroStepElements.Count > iIndex + 2) Then

                        oTwoStepElements.Insert(oKeyElement)

                        oElement0 = oZeroStepElements(CInt(Right(oKeyElement.Key, Len(oKeyElement.Key) - 1)) + 1)
                        oElement1 = oZeroStepElements(CInt(Right(oKeyElement.Key, Len(oKeyElement.Key) - 1)) + 2)
                        If (oElement0.Type = eLinkElementType.Unary_Operator AndAlso _
                            oElement1.Type = eLinkElementType.Open_Parenthesis) Then
                           ' A rewrite happened, so another pass must look for NOT ( runs copied
                           ' unchanged inside the new group. pDeMorgan appends the group without
                           ' its NOT and returns the position just past its closing parenthesis.
                           bOneStep = False
                           iKey = pDeMorgan(oZeroStepElements, oTwoStepElements, oKeyElement)
                        End If
                     Else
                        oTwoStepElements.Insert(oKeyElement)
                     End If
                  Else
                     oTwoStepElements.Insert(oKeyElement)
                  End If
               End If
            Next

            ' This pass's output becomes the next pass's input; clear resets the counter so Clone
            ' numbers it from L0 again.
            oZeroStepElements.clear()
            oZeroStepElements.Clone(oTwoStepElements)
            oTwoStepElements.clear()
            iKey = 0
         Loop Until bOneStep

         ' Second stage: a binary operator followed by NOT becomes AND_NOT, or OR_NOT for any name
         ' other than AND. A binary operator in the last position has no successor and is dropped.
         oTwoStepElements.Clone(oZeroStepElements)
         oOneStepElements = New FSMLinkElements

         For Each oElement0 In oTwoStepElements
            If (oElement0.Type = eLinkElementType.Binary_Operator) Then
               iIndex = CInt(Right(oElement0.Key, Len(oElement0.Key) - 1))
               If (oTwoStepElements.Count > iIndex + 1) Then
                  oElement1 = oTwoStepElements(CInt(Right(oElement0.Key, Len(oElement0.Key) - 1)) + 1)
                  If (oElement1.Type = eLinkElementType.Unary_Operator) Then
                     If (oElement0.Name = "AND") Then
                        oElement2 = New FSMLinkElement("AND_NOT", eLinkElementType.Binary_Operator)
                     Else
                        oElement2 = New FSMLinkElement("OR_NOT", eLinkElementType.Binary_Operator)
                     End If
                     oOneStepElements.Insert(oElement2)
                  Else
                     oOneStepElements.Insert(oElement0)
                  End If
               End If
            ElseIf (oElement0.Key <> "L0") Then
               ' A NOT is kept only when no binary operator precedes it, as at the start or after
               ' an open parenthesis, where the emitter reads it as LOAD_NOT. L0 is handled apart
               ' because it has no predecessor.
               If ((oElement0.Type <> eLinkElementType.Unary_Operator) Or _
                   (oTwoStepElements(CInt(Right(oElement0.Key, Len(oElement0.Key) - 1)) - 1).Type <> eLinkElementType.Binary_Operator)) Then

                  oOneStepElements.Insert(oElement0)
               End If
            Else
               oOneStepElements.Insert(oElement0)
            End If
         Next

         pCreateLinkCode(oStrBuilder, oOneStepElements, 0, False)

         sResult = oStrBuilder.ToString
         Return (sResult)
      End Function

      ''' <summary>
      ''' Writes instructions from position iKey onward and returns where it stopped. When bExit is
      ''' set, it ends at the first close parenthesis and returns that position, so the caller's own
      ''' increment steps past it.
      ''' </summary>
      Private Function pCreateLinkCode(ByVal oStrBuilder As StringBuilder, ByVal twoStepElements As FSMLinkElements, ByVal iKey As Integer, ByVal bExit As Boolean) As Integer
         Dim oElement0 As FSMLinkElement
         Dim oElement1 As FSMLinkElement = Nothing

         If (twoStepElements.Count <> 0) Then
            Do
               oElement0 = twoStepElements(iKey)
               If (iKey < twoStepElements.Count - 1) Then
                  oElement1 = twoStepElements(iKey + 1)
               End If

               If (oElement0.Type = eLinkElementType.Variable) Then
                  ' The previous token decides the load: NOT gives LOAD_NOT, and anything but a
                  ' binary operator (such as an open parenthesis) gives LOAD. After a binary
                  ' operator nothing is written, because that operator already named this variable
                  ' as its operand.
                  If (iKey > 0) Then
                     oElement1 = twoStepElements(iKey - 1)
                     If (oElement1.Type = eLinkElementType.Unary_Operator) Then
                        oStrBuilder.Append(String.Format("{0}{1}{2}{3}{4}", ControlChars.Tab, "LOAD_NOT", ControlChars.Tab, oElement0.Name, vbCrLf))
                     ElseIf (oElement1.Type <> eLinkElementType.Binary_Operator) Then
                        oStrBuilder.Append(String.Format("{0}{1}{2}{3}{4}", ControlChars.Tab, "LOAD", ControlChars.Tab, oElement0.Name, vbCrLf))
                     End If
                  Else
                     oStrBuilder.Append(String.Format("{0}{1}{2}{3}{4}", ControlChars.Tab, "LOAD", ControlChars.Tab, oElement0.Name, vbCrLf))
                  End If
               ElseIf (oElement0.Type = eLinkElementType.Binary_Operator) Then
                  If (oElement1.Type = eLinkElementType.Open_Parenthesis) Then
                     ' An operator before a parenthesis first emits the whole group from the token
                     ' after the parenthesis, then combines it with ANDB, or ORB for any name
                     ' other than AND.
                     iKey = pCreateLinkCode(oStrBuilder, twoStepElements, iKey + 2, True)
                     If (oElement0.Name = "AND") Then
                        oStrBuilder.Append(String.Format("{0}{1}{2}{3}", ControlChars.Tab, "ANDB", ControlChars.Tab, vbCrLf))
                     Else
                        oStrBuilder.Append(String.Format("{0}{1}{2}{3}", ControlChars.Tab, "ORB", ControlChars.Tab, vbCrLf))
                     End If
                  Else
                     oStrBuilder.Append(String.Format("{0}{1}{2}{3}{4}", ControlChars.Tab, oElement0.Name, ControlChars.Tab, oElement1.Name, vbCrLf))
                  End If
               ElseIf (oElement0.Type = eLinkElementType.Close_Parenthesis) Then
                  If (bExit) Then
                     Exit Do
                  End If
               End If

               iKey += 1
            Loop Until iKey = twoStepElements.Count
         End If
         bExit = False
         Return iKey

      End Function

      ''' <summary>
      ''' Appends to oneStepElements the negation of the group that follows el's NOT and open
      ''' parenthesis, and returns the position just past the group's close parenthesis. Inside the
      ''' group AND and OR swap, and a bare variable gains NOT while a negated one loses it. NOT (
      ''' group ) is copied as ( group ), and ( group ) as NOT ( group ) for the next pass.
      ''' </summary>
      Private Function pDeMorgan(ByVal zeroStepElements As FSMLinkElements, ByVal oneStepElements As FSMLinkElements, ByVal el As FSMLinkElement) As Integer
         Dim oElement0 As FSMLinkElement
         Dim oElement1 As FSMLinkElement
         Dim oElement2 As FSMLinkElement
         Dim iKey As Integer
         Dim iLast As Integer

         oElement2 = New FSMLinkElement("(", eLinkElementType.Open_Parenthesis)
         oneStepElements.Insert(oElement2)

         ' Offsets are relative to el: +1 is NOT and +2 the open parenthesis, so the first
         ' increment reads +3, the first token inside.
         iKey = 2

         Do
            iKey += 1
            oElement0 = zeroStepElements(CInt(Right(el.Key, Len(el.Key) - 1)) + iKey)

            Select Case oElement0.Type
               Case eLinkElementType.Variable
                  oElement1 = zeroStepElements(CInt(Right(oElement0.Key, Len(oElement0.Key) - 1)) - 1)
                  If oElement1.Type <> eLinkElementType.Unary_Operator Then
                     oElement2 = New FSMLinkElement("NOT", eLinkElementType.Unary_Operator)
                     oneStepElements.Insert(oElement2)
                  End If

                  oElement2 = New FSMLinkElement(oElement0.Name, eLinkElementType.Variable)
                  oneStepElements.Insert(oElement2)

               Case eLinkElementType.Binary_Operator
                  If (oElement0.Name = "AND") Then
                     oElement2 = New FSMLinkElement("OR", eLinkElementType.Binary_Operator)
                  Else
                     oElement2 = New FSMLinkElement("AND", eLinkElementType.Binary_Operator)
                  End If
                  oneStepElements.Insert(oElement2)

               Case eLinkElementType.Unary_Operator
                  iLast = CInt(Right(oElement0.Key, Len(oElement0.Key) - 1))
                  If (zeroStepElements.Count > iLast + 1) Then
                     oElement1 = zeroStepElements(CInt(Right(oElement0.Key, Len(oElement0.Key) - 1)) + 1)
                     If (oElement1.Type = eLinkElementType.Open_Parenthesis) Then
                        oElement2 = New FSMLinkElement(oElement1.Name, eLinkElementType.Open_Parenthesis)
                        oneStepElements.Insert(oElement2)
                        ' pCopyLinkElements returns the close position minus one, so the next
                        ' increment lands after the copied group. For el at L1 and a group closing
                        ' at L6: 5 + 1 - 1 = 5, and the loop then reads L1 + 6 = L7.
                        iKey = pCopyLinkElements(zeroStepElements, oneStepElements, oElement1.Key) + 1 - CInt(Right(el.Key, Len(el.Key) - 1))
                     End If
                  End If

               Case eLinkElementType.Open_Parenthesis
                  oElement2 = New FSMLinkElement("NOT", eLinkElementType.Unary_Operator)
                  oneStepElements.Insert(oElement2)

                  oElement2 = New FSMLinkElement(oElement0.Name, eLinkElementType.Open_Parenthesis)
                  oneStepElements.Insert(oElement2)

                  iKey = pCopyLinkElements(zeroStepElements, oneStepElements, oElement0.Key) + 1 - CInt(Right(el.Key, Len(el.Key) - 1))

               Case eLinkElementType.Close_Parenthesis
                  oElement2 = New FSMLinkElement(oElement0.Name, eLinkElementType.Close_Parenthesis)
                  oneStepElements.Insert(oElement2)

            End Select

         Loop Until oElement0.Type = eLinkElementType.Close_Parenthesis

         Return (CInt(Right(oElement0.Key, Len(oElement0.Key) - 1)) + 1)

      End Function

      ''' <summary>
      ''' Appends every token after the open parenthesis at skey up to and including its matching
      ''' close parenthesis, counting nesting from one. Returns that close position minus one, or 0
      ''' when no match exists.
      ''' </summary>
      Private Function pCopyLinkElements(ByVal zeroStepElements As FSMLinkElements, _
                                         ByVal oneStepElements As FSMLinkElements, ByVal skey As String) As Integer
         Dim iLevel As Integer = 1
         Dim el As FSMLinkElement

         For Each el In zeroStepElements
            If CInt(Right(el.Key, Len(el.Key) - 1)) > CInt(Right(skey, Len(skey) - 1)) Then
               oneStepElements.Insert(el)

               If el.Type = eLinkElementType.Open_Parenthesis Then
                  iLevel += 1
               ElseIf el.Type = eLinkElementType.Close_Parenthesis Then
                  If iLevel > 0 Then
                     iLevel -= 1
                  End If
                  If iLevel = 0 Then
                     Return (CInt(Right(el.Key, Len(el.Key) - 1)) - 1)
                  End If
               End If
            End If
         Next

         Return (0)
      End Function


   End Class

End Namespace
