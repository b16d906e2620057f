' Tree node for a hardware port. On construction it picks an icon from the port's channel type,
' either 28 and 29 or the indices the caller supplies. Once HWProfileNode links a software port
' through SetSWPort, RefreshIcon replaces that icon based on the software port.
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Applications
Imports JALBERIO.Common.Types

Public Class HWPortNode
  Inherits BasePortNode

  Private moHWPort As HWPort
  Private moSWPort As SWPort

  Public Sub New(ByVal hwPort As HWPort)
    MyBase.new(hwPort)

    moHWPort = hwPort

    Me.Text = moHWPort.Name

    ' A type other than Analog or Digital leaves both image indices unset.
    Select Case moHWPort.Type
      Case JALBERIO.Common.Devices.eChannelType.Analog
        Me.ImageIndex = 28
        Me.SelectedImageIndex = 28
      Case JALBERIO.Common.Devices.eChannelType.Digital
        Me.ImageIndex = 29
        Me.SelectedImageIndex = 29
    End Select
  End Sub

  Public Sub New(ByVal hwPort As HWPort, ByVal anaImgIndex As Integer, ByVal diglImgIndex As Integer)
    MyBase.new(hwPort)

    moHWPort = hwPort

    Me.Text = moHWPort.Name

    Select Case moHWPort.Type
      Case JALBERIO.Common.Devices.eChannelType.Analog
        Me.ImageIndex = anaImgIndex
        Me.SelectedImageIndex = anaImgIndex
      Case JALBERIO.Common.Devices.eChannelType.Digital
        Me.ImageIndex = diglImgIndex
        Me.SelectedImageIndex = diglImgIndex
    End Select
  End Sub

  Friend Sub SetSWPort(swPort As SWPort)
    moSWPort = swPort
  End Sub

  ''' <summary>
  ''' With no linked software port, the constructor's icon stays. Analog inputs get 19 when the
  ''' AIPort's type is fixed or set externally, and 35 otherwise. Analog outputs get 19 and digital
  ''' ports get 20.
  ''' </summary>
  Public Sub RefreshIcon()
    Dim oAIPort As AIPort

    If moSWPort Is Nothing Then Exit Sub
    If moSWPort.Type = JALBERIO.Common.Devices.eChannelType.Analog Then
      If moSWPort.Direction = eDirection.INPUT Then
        ' The cast requires every analog input SWPort to be an AIPort; any other kind throws here.
        ' Or evaluates both flags.
        oAIPort = CType(moSWPort, AIPort)
        If oAIPort.HasFixedType Or oAIPort.IsTypeExternallySet Then
          Me.ImageIndex = 19
          Me.SelectedImageIndex = 19
        Else
          Me.ImageIndex = 35
          Me.SelectedImageIndex = 35
        End If
      Else
        Me.ImageIndex = 19
        Me.SelectedImageIndex = 19
      End If
    Else
      Me.ImageIndex = 20
      Me.SelectedImageIndex = 20
    End If

  End Sub

  Public ReadOnly Property HWPort() As HWPort
    Get
      Return moHWPort
    End Get
  End Property


End Class
