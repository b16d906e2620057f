' Exposes a plug-in manager to COM clients through three calls. Initialize only stores a database
' path and an XML string, so it must run before the other two. LaunchPlugIn parses the stored XML,
' prepares the shared manager with the stored path, loads it, runs the plug-in and returns the
' manager's event stream. Compile parses three XML strings, loads the event document and returns
' the manager's compile result.
Imports JALBERIO.FX.UI.Events
Imports System.Xml
Public Class EventsInterop
#Region "Membri"
    Private Const DIR_PROFILES As String = "Profiles"
    Private Const DIR_DEVICES As String = "Devices"
    Private Const DIR_OBJECTS As String = "Objects"
    Private Const DIR_MC_NVO_TABLE As String = "Bin\mc"
    Private Const DIR_OEM_NVO_TABLE As String = "Bin\oem"

    Private _DBPath As String
    Private _xmlStream As String
    Private _pIMng As UIPlugInManager

#End Region

#Region "ProprietÓ"

#End Region

#Region "Metodi"
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Sub Initialize(ByVal dbPath As String, ByVal xmlStream As String)
        _DBPath = dbPath
        _xmlStream = xmlStream
    End Sub
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Function LaunchPlugIn() As String

        ' The manager is fetched again on each call instead of reusing _pIMng. The cast below
        ' throws InvalidCastException if it is not a PlugInManager.
        _pIMng = UIPlugInManager.GetIstance()
        Dim ss As New XmlDocument()
        ' LoadXml throws XmlException on malformed XML, before the manager is touched.
        ss.LoadXml(_xmlStream)

        DirectCast(_pIMng, PlugInManager).Init(_DBPath)
      
        _pIMng.Load(ss)
        _pIMng.LaunchPlugIn()
        Return DirectCast(_pIMng, PlugInManager).EventStream

    End Function
    <System.Runtime.InteropServices.ComVisible(True)> _
     Public Function Compile(ByVal xmlEventStream As String, ByVal xmlAppPointStream As String, ByVal xmlDevPointStream As String, ByVal deviceName As String, ByVal FwVersion As String) As String
        Dim ss As New XmlDocument()
        Dim sp As New XmlDocument()
        Dim sd As New XmlDocument()
        _pIMng = UIPlugInManager.GetIstance()
        ' All three documents are parsed before Init, so malformed input fails before the manager
        ' is prepared.
        ss.LoadXml(xmlEventStream)
        sp.LoadXml(xmlAppPointStream)
        sd.LoadXml(xmlDevPointStream)

        DirectCast(_pIMng, PlugInManager).Init(_DBPath)

        _pIMng.LoadEvents(ss)
        ' Only the root elements of the point documents are passed; the events arrive through
        ' LoadEvents above.
        Dim result As String = _pIMng.Compile(sp.DocumentElement, sd.DocumentElement, deviceName, FwVersion)

        Return result
    End Function
#End Region
End Class
