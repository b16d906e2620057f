Imports System.Xml

<Microsoft.VisualBasic.ComClass("58DD4A55-F550-42A2-BEB2-0C89E08B63A7", "3A649112-DC8F-4598-800C-D6BBA39F5583", "6CDC12B5-2EF2-482D-88EC-2DAA964C3804")> Public Class SimulatorWrapper

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "58DD4A55-F550-42A2-BEB2-0C89E08B63A7"
    Public Const InterfaceId As String = "3A649112-DC8F-4598-800C-D6BBA39F5583"
    Public Const EventsId As String = "6CDC12B5-2EF2-482D-88EC-2DAA964C3804"
#End Region

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        MyBase.New()
    End Sub

    Dim moFrmMain As SimulatorPlugin.frmMain
    Dim msPath As String

    ''' <summary>
    ''' sessionXmlStream is ByRef, carrying the earlier session in and the updated one out.
    ''' Malformed XML in either input throws from LoadXml before the window opens.
    ''' </summary>
    Public Sub LaunchSimulator(ByVal appXmlStream As String, ByRef sessionXmlStream As String, ByVal bMacro As Boolean, ByVal startupPath As String, MesSystem As String)
        Dim oXmlDoc As XmlDocument
        Dim oXmlSessionDoc As XmlDocument = Nothing
        oXmlDoc = New XmlDocument
        oXmlDoc.LoadXml(appXmlStream)
        ' A null or empty session string both mean no earlier session, because Visual Basic
        ' compares Nothing equal to "".
        If sessionXmlStream <> "" Then
            oXmlSessionDoc = New XmlDocument
            oXmlSessionDoc.LoadXml(sessionXmlStream)
        End If
        moFrmMain = New SimulatorPlugin.frmMain
        moFrmMain.init(startupPath)
        moFrmMain.LoadApplication(oXmlDoc, oXmlSessionDoc, bMacro)
        moFrmMain.UnitsSystemString = MesSystem
        ' ShowDialog blocks until the user closes the window, so the session is read back only
        ' afterwards.
        moFrmMain.ShowDialog()
        oXmlSessionDoc = moFrmMain.SessionDoc
        ' When the form holds no session, return "", which the input check above also treats as
        ' none.
        If Not oXmlSessionDoc Is Nothing Then
            sessionXmlStream = oXmlSessionDoc.OuterXml
        Else
            sessionXmlStream = ""
        End If
        moFrmMain.Dispose()
        moFrmMain = Nothing
    End Sub
End Class
