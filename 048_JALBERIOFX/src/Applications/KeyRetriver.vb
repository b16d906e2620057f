' Resolves a string key to an item of the application. The key's first character picks the branch:
' "P" leads to the network profile's NVs or CPs, and "D" leads to a device application's profile
' NVs and CPs. A "D" key that contains "/" goes to an object's inputs or outputs instead.
' _parseKey cuts the key into segments, and a key with a fourth "\"-separated segment names a
' field nested inside a struct item, which is found by a recursive search. The constructor sets
' the scope: an Application gives all its device applications plus its network profile, while a
' single DeviceApplication gives a one-item collection and no Application, so "P" keys then have
' no profile to reach.
Imports JALBERIO.Common.Items

Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Types


Namespace JALBERIO.FX.Applications
    Public Class KeyRetriver

        ''' <summary>
        ''' Called for both application and device, need to distinguish between the two cases.
        ''' </summary>
        Public Sub New(ByVal baseApplication As BaseApplication)

            ' When the argument is neither type, both fields stay Nothing, and every later lookup
            ' fails on them.
            If TypeOf baseApplication Is Application Then
                moApplication = DirectCast(baseApplication, Application)
                moDevApplications = moApplication.DeviceApplications
            ElseIf TypeOf baseApplication Is DeviceApplication Then
                ' A one-item collection lets GetItemFromKey look up the device application the
                ' same way in both cases.
                moDevApplications = New DeviceApplications
                moDevApplications.Add(DirectCast(baseApplication, DeviceApplication))
            End If

        End Sub

        Public Function GetItemFromPointKey(ByVal key As String) As JALBERIO.Common.Items.IApplicationItem

            ' The key must not be empty. An empty key is not "P"-prefixed, and GetItemFromKey then
            ' reads its first character.
            If Not key.StartsWith(NETWORK_PROFILE_PREFIX) Then
                Return Me.GetItemFromKey(key)
            Else
                With moApplication.NetworkProfile
                    Return .RetrieveItem(key)
                End With
            End If

        End Function
        Public Function GetItemFromKey(ByVal key As String) As BaseItem

            Dim oItem As BaseItem
            Dim oAppObject As AppObject
            Dim oDevApp As DeviceApplication
            Dim oDevProfile As DeviceProfile
            Dim oNetProfile As NetworkProfile
            Dim sItemKey As String
            Dim sDevAppKey As String
            Dim sFieldItemKey As String
            Dim sCategory As String
            Dim sObjectKey As String

            ' Any first character other than "P" or "D" falls through to Nothing.
            Select Case key.Chars(0)
                Case NETWORK_PROFILE_PREFIX
                    oNetProfile = moApplication.NetworkProfile
                    ' Example: for "P\NVS\A\B" the segment after the first "\" is "NVS" and the
                    ' field segment is "B". For "P\NVS\A" the field segment is Nothing, so the
                    ' whole key is looked up directly.
                    sDevAppKey = _parseKey(key, NVS_CPS_KEY_POSITION, PROFILE_KEY_DELIMITER)
                    sFieldItemKey = _parseKey(key, FIELD_ITEM_POSITION, PROFILE_KEY_DELIMITER)
                    Select Case sDevAppKey
                        Case NVS_KEY
                            If sFieldItemKey Is Nothing Then
                                Return oNetProfile.NVs(key)
                            Else
                                ' For "P\NVS\A\B" the root key is "P\NVS\A". The field is then
                                ' searched for under that item using the full key.
                                sItemKey = _getRootItemKey(key)
                                oItem = oNetProfile.NVs.Item(sItemKey)
                                Return _getFieldFromKey(key, oItem)
                            End If
                        Case CPS_KEY
                            If sFieldItemKey Is Nothing Then
                                Return oNetProfile.CPs(key)
                            Else
                                sItemKey = _getRootItemKey(key)
                                oItem = oNetProfile.CPs.Item(sItemKey)
                                Return _getFieldFromKey(key, oItem)

                            End If
                    End Select
                Case DEVICE_PROFILE_PREFIX
                    ' Without "/" the key addresses a profile NV or CP. With "/" it addresses an
                    ' object's input or output.
                    If Not key.Contains("/") Then
                        ' Position 0 returns the text before the first "\" (for example "D1" from
                        ' "D1\NVS\A"). If the key has no "\", the whole key is returned.
                        sDevAppKey = _parseKey(key, DEV_APP_KEY_POSITION, PROFILE_KEY_DELIMITER)
                        sFieldItemKey = _parseKey(key, FIELD_ITEM_POSITION, PROFILE_KEY_DELIMITER)

                        oDevApp = moDevApplications.Item(sDevAppKey)
                        oDevProfile = oDevApp.Profile

                        If sFieldItemKey Is Nothing Then
                            ' NVs are searched before CPs, so if both hold the same key the NV
                            ' wins.
                            oItem = oDevProfile.NVs.Item(key)
                            If oItem Is Nothing Then
                                oItem = oDevProfile.CPs.Item(key)
                            End If
                            Return oItem
                        Else
                            sItemKey = _getRootItemKey(key)
                            oItem = oDevProfile.NVs.Item(sItemKey)
                            If oItem Is Nothing Then
                                oItem = oDevProfile.CPs.Item(sItemKey)
                            End If
                            Return _getFieldFromKey(key, oItem)

                        End If
                    ElseIf key.Contains("/") Then
                        ' Example: for "D1/O2\RIN\x" the device application key is "D1", the
                        ' object key is "D1/O2" and the category is "RIN". The input is then found
                        ' with the full key.
                        sDevAppKey = _parseKey(key, DEV_APP_KEY_POSITION, OBJECT_KEY_DELIMITER)
                        oDevApp = moDevApplications.Item(sDevAppKey)
                        sObjectKey = _getObjectKey(key)
                        oAppObject = oDevApp.AppObjects.Item(sObjectKey)
                        sCategory = _parseKey(key, OBJS_INPS_OUTS_POSITION, PROFILE_KEY_DELIMITER)
                        Select Case sCategory
                            Case OBJS_INP_KEY
                                ' Any category other than RIN or ROU drops through the Select and
                                ' returns Nothing.
                                Return CType(oAppObject.Inputs, Inputs).ItemByKey(key)
                            Case OBJS_OUT_KEY
                                Return CType(oAppObject.Outputs, Outputs).ItemByKey(key)
                        End Select
                    End If
            End Select

            Return Nothing

        End Function

        ''' <summary>
        ''' Returns the segment after the keyPartPosition-th delimiter and up to the next one or the
        ''' end. Position 0 instead returns everything before the first delimiter. The result is
        ''' Nothing if the key is empty or has too few delimiters. The search starts at index 1, so
        ''' a delimiter in the first character is skipped.
        ''' </summary>
        Private Function _parseKey(ByVal completeKey As String, ByVal keyPartPosition As Integer, ByVal delimiter As Char) As String

            Dim position As Integer
            Dim keyEnd As Integer

            If completeKey.Length = 0 Then Return Nothing

            If keyPartPosition = DEV_APP_KEY_POSITION Then
                position = completeKey.IndexOf(delimiter)
                If position > -1 Then Return completeKey.Substring(0, position)
            Else
                For i As Integer = 1 To keyPartPosition
                    position = completeKey.IndexOf(delimiter, position + 1)
                    If position = -1 Then Return Nothing
                Next
            End If
            keyEnd = completeKey.IndexOf(delimiter, position + 1)
            If keyEnd = -1 Then keyEnd = completeKey.Length
            Return completeKey.Substring(position + 1, keyEnd - position - 1)

        End Function

        ''' <summary>
        ''' Returns the key up to its first "\". For an object key this keeps the "D…/…" part,
        ''' separator included.
        ''' </summary>
        Private Function _getObjectKey(ByVal key As String) As String

            Dim position As Integer

            position = key.IndexOf(PROFILE_KEY_DELIMITER, DEV_APP_KEY_POSITION)
            Dim sObjKey As String = key.Substring(DEV_APP_KEY_POSITION, position)
            Return sObjKey

        End Function

        ''' <summary>
        ''' Cuts the key just before its third "\". It is only called once _parseKey has found a
        ''' field segment, so that delimiter exists.
        ''' </summary>
        Private Function _getRootItemKey(ByVal key As String) As String

            Dim itemKey As String
            Dim position As Integer

            For i As Integer = 1 To FIELD_ITEM_POSITION
                position = key.IndexOf(PROFILE_KEY_DELIMITER, position + 1)
            Next

            itemKey = key.Substring(0, position)

            Return itemKey

        End Function

        ''' <summary>
        ''' Searches the fields depth-first, comparing each field's full key, and returns the first
        ''' match or Nothing. Both the starting item and every field are cast to StructItem to reach
        ''' nested fields.
        ''' </summary>
        Private Function _getFieldFromKey(ByVal key As String, ByVal baseItem As BaseItem) As BaseItem

            Dim fieldItem As IFieldItem

            For Each fieldItem In DirectCast(baseItem, StructItem).Fields
                If fieldItem.Key = key Then Return fieldItem
                If Not DirectCast(fieldItem, StructItem).Fields Is Nothing Then
                    Dim field As IFieldItem = _getFieldFromKey(key, fieldItem)
                    If Not field Is Nothing Then Return field
                End If
            Next

            Return Nothing

        End Function

#Region " Private properties "

        Private Const NETWORK_PROFILE_PREFIX As Char = "P"c
        Private Const DEVICE_PROFILE_PREFIX As Char = "D"c
        Private Const DEV_APP_KEY_POSITION As Integer = 0
        Private Const NVS_KEY As String = "NVS"
        Private Const CPS_KEY As String = "CPS"
        Private Const OBJS_INP_KEY As String = "RIN"
        Private Const OBJS_OUT_KEY As String = "ROU"

        ''' <summary>
        ''' Segments of profile and category keys are separated by "\". Only the device-application
        ''' part of an object key ends at "/".
        ''' </summary>
        Private Const PROFILE_KEY_DELIMITER As Char = "\"c
        Private Const OBJECT_KEY_DELIMITER As Char = "/"c
        Private Const OBJS_INPS_OUTS_POSITION As Integer = 1
        Private Const NVS_CPS_KEY_POSITION As Integer = 1
        ''' <summary>
        ''' The field segment comes after the third "\", so a key needs at least three delimiters to
        ''' name a field.
        ''' </summary>
        Private Const FIELD_ITEM_POSITION As Integer = 3

        ''' <summary>
        ''' Stays Nothing when the retriever was built from a single DeviceApplication.
        ''' </summary>
        Private moApplication As Application
        Private moDevApplications As DeviceApplications

#End Region

    End Class 'KeyRetriver

End Namespace
