' Holds one output assignment of a state and writes it as two instruction lines. A numeric value
' is loaded as a constant with GETC in hex form, and any other value is fetched by name with GETD.
' PUTD then stores the result into the named output.
Imports System.Text

Namespace JALBERIO.FX.Objects

   <Serializable()> _
   Public Class FSMStateOutConfig
      Private msName As String
      Private msKey As String
      Private meType As eOutputValueType
      Private msValue As String

      Public Sub New(ByVal name As String, ByVal key As String, ByVal type As eOutputValueType, ByVal value As String)
         Me.msName = name
         Me.msKey = key
         Me.meType = type
         Me.msValue = value
      End Sub

      Public ReadOnly Property Name As String
         Get
            Return (Me.msName)
         End Get
      End Property

      Public ReadOnly Property Type As eOutputValueType
         Get
            Return (Me.meType)
         End Get
      End Property

      Public ReadOnly Property Key As String
         Get
            Return (Me.msKey)
         End Get
      End Property

      Public ReadOnly Property Value As String
         Get
            Return (Me.msValue)
         End Get
      End Property

      Friend Function BuildOutConfigCode() As String
         Dim oStrBuilder As New StringBuilder
         Dim sResult As String
         Dim sValue As String

         If (Me.meType = eOutputValueType.Numeric_Value) Then
            sValue = pGetHexValue(Me.msValue)
            oStrBuilder.Append(String.Format("{0}{1}{2}{3}{4}", ControlChars.Tab, "GETC", ControlChars.Tab, sValue, vbCrLf))
         Else
            oStrBuilder.Append(String.Format("{0}{1}{2}{3}{4}", ControlChars.Tab, "GETD", ControlChars.Tab, Me.msValue, vbCrLf))
         End If
         oStrBuilder.Append(String.Format("{0}{1}{2}{3}{4}", ControlChars.Tab, "PUTD", ControlChars.Tab, Me.msName, vbCrLf))
         sResult = oStrBuilder.ToString
         Return (sResult)
      End Function

      ''' <summary>
      ''' Reads at most eight characters, the first into bit 7 down to bit 0. A character counts as
      ''' set when Val gives non-zero, so "101" sets bits 7 and 5 and clears the rest. The hex text
      ''' of the byte gets a "00" prefix.
      ''' </summary>
      Private Function pGetHexValue(ByVal value As String) As String
         Dim oBitArray As New BitArray(8)
         Dim btArray(0) As Byte
         Dim iIndex As Integer = 7

         For Each [char] As Char In value
            oBitArray.Item(iIndex) = (Val([char]) <> 0)
            iIndex -= 1
            If (iIndex = -1) Then
               Exit For
            End If
         Next

         btArray(0) = ExportManager.BitsToByte(oBitArray)

         Return ("00" & ExportManager.ByteToHex(btArray))
      End Function

   End Class

End Namespace
