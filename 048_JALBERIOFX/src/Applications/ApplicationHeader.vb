Namespace JALBERIO.FX.Applications

    ''' <summary>
    ''' The header leaves of an application file, as ApplicationHeaderBuilder reads and saves them.
    ''' </summary>
    <Serializable()> _
    Public Class ApplicationHeader

#Region " Private Fields "
        Private msName As String
        Private msGroup As String
        Private msModel As String
        Private msDescription As String
        Private msUser As String
        Private msCode As String
        Private msTool As String
        Private meUnitSystem As JALBERIO.Common.UoM.MeasureSystem
        Private msDevice As String
        Private msFWVersion As String
#End Region

        Public Sub New(ByVal name As String, ByVal group As String, ByVal model As String, ByVal description As String, _
                       ByVal user As String, ByVal code As String, ByVal tool As String, ByVal unitSystem As String, _
                       ByVal device As String, ByVal fwVersion As String)
            msName = name
            msGroup = group
            msModel = model
            msDescription = description
            msUser = user
            msCode = code
            msTool = tool
            meUnitSystem = CType([Enum].Parse(GetType(JALBERIO.Common.UoM.MeasureSystem), unitSystem), JALBERIO.Common.UoM.MeasureSystem)
            msDevice = device
            msFWVersion = fwVersion
        End Sub

#Region " Properties "

        Public ReadOnly Property Name() As String
            Get
                Return msName
            End Get
        End Property

        Public ReadOnly Property Group() As String
            Get
                Return msGroup
            End Get
        End Property

        Public ReadOnly Property Model() As String
            Get
                Return msModel
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return msDescription
            End Get
        End Property

        Public ReadOnly Property User() As String
            Get
                Return msUser
            End Get
        End Property

        Public ReadOnly Property Code() As String
            Get
                Return msCode
            End Get
        End Property

        Public ReadOnly Property Tool() As String
            Get
                Return msTool
            End Get
        End Property

        ''' <summary>
        ''' Read from the UnitSystem leaf by member name ("SI", "US").
        ''' </summary>
        Public ReadOnly Property UnitSystem() As JALBERIO.Common.UoM.MeasureSystem
            Get
                Return meUnitSystem
            End Get
        End Property

        Public ReadOnly Property Device() As String
            Get
                Return msDevice
            End Get
        End Property

        Public ReadOnly Property FWVersion() As String
            Get
                Return msFWVersion
            End Get
        End Property

        ''' <summary>
        ''' The version of the tool that wrote the file: the text after the last space of Tool, for
        ''' example "FX Builder 5.0.0.0" gives 5.0.0.0. A Tool without a version text throws. Setting
        ''' it rewrites that text, so a converted file saves as the new version.
        ''' </summary>
        Public Property Version() As Version
            Get
                Return New Version(msTool.Substring(msTool.LastIndexOf(" "c) + 1))
            End Get
            Set(ByVal value As Version)
                msTool = msTool.Substring(0, msTool.LastIndexOf(" "c) + 1) & value.ToString()
            End Set
        End Property

#End Region

    End Class

End Namespace
