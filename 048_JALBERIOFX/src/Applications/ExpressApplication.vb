' Presents a design application through IExpressApplication. It exposes the GUID and
' new-application flag given at construction, and passes the CDB format and network profile
' through from the base class. The device-application and CDB-area lists are built on first read
' by copying the base collections into interface-typed lists, and then cached. Later reads return
' that same list object, so changes made to the base collections after the first read do not
' appear in it.
Imports System.Collections.Generic

Imports JALBERIO.Common
Imports JALBERIO.Common.Application
Imports JALBERIO.Common.Events
Imports JALBERIO.Common.Network
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Express

Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Profiles.BACnet
Imports JALBERIO.FX.Profiles.N2
Imports JALBERIO.FX.Profiles.LON

Namespace JALBERIO.FX.Applications
    Public Class ExpressApplication
        Inherits DesignApplication
        Implements IExpressApplication

#Region " Private properties "
        ''' <summary>
        ''' Nothing until DeviceApplications is first read; it holds the cached copy after that.
        ''' </summary>
        Private _DevAppList As List(Of JALBERIO.Common.Application.IDeviceApplication)
        Private _CDBAreaList As List(Of JALBERIO.Common.ICDBArea)
        Private _isNew As Boolean
        Private _guid As String
#End Region
        ''' <summary>
        ''' Both values are kept exactly as passed and are only handed back through the read-only
        ''' properties.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal isNew As Boolean, ByVal guid As String)
            MyBase.New(name)
            _isNew = isNew
            _guid = guid
        End Sub

#Region " Public Property "
        Public ReadOnly Property ApplicationGUID() As String Implements IExpressApplication.ApplicationGUID
            Get
                Return _guid
            End Get
        End Property

        Public ReadOnly Property IsNewApplication() As Boolean Implements IExpressApplication.IsNewApplication
            Get
                Return _isNew
            End Get
        End Property

        Public ReadOnly Property CDBAppFormat() As JALBERIO.Common.Types.eCDBApplicationFormat Implements IExpressApplication.CDBAppFormat
            Get
                Return Me.CDBFormat
            End Get
        End Property
        Public ReadOnly Property NetworkProfile() As JALBERIO.Common.Network.INetworkProfile Implements IExpressApplication.NetworkProfile
            Get
                Return MyBase.NetworkProfile
            End Get
        End Property


        Public ReadOnly Property DeviceApplications() As List(Of JALBERIO.Common.Application.IDeviceApplication) Implements IExpressApplication.DeviceApplications
            Get
                ' If the base collection is Nothing, an empty list is cached and returned rather
                ' than Nothing. Each element is cast to DeviceApplication inside the loop, so any
                ' other element type throws InvalidCastException.
                If _DevAppList Is Nothing Then
                    _DevAppList = New List(Of JALBERIO.Common.Application.IDeviceApplication)
                    If Not MyBase.DeviceApplications Is Nothing Then
                        For Each DevApp As DeviceApplication In MyBase.DeviceApplications
                            _DevAppList.Add(DevApp)
                        Next
                    End If
                End If
                Return _DevAppList
            End Get
        End Property
        ''' <summary>
        ''' Retrieve all the CDB from App
        ''' </summary>
        Public ReadOnly Property CDBAreas() As System.Collections.Generic.List(Of JALBERIO.Common.ICDBArea) Implements IExpressApplication.CDBAreas
            Get
                ' Same lazy copy as DeviceApplications. A missing base collection gives a cached
                ' empty list, and elements are cast to CDBArea.
                If _CDBAreaList Is Nothing Then
                    _CDBAreaList = New System.Collections.Generic.List(Of JALBERIO.Common.ICDBArea)
                    If Not MyBase.CDBAreas Is Nothing Then
                        For Each CDBArea As CDBArea In MyBase.CDBAreas
                            _CDBAreaList.Add(CDBArea)
                        Next
                    End If
                End If
                Return _CDBAreaList
            End Get
        End Property
#End Region

    End Class
End Namespace
