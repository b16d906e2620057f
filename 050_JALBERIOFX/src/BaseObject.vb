' Serializable base for named FX objects that carry a name, user name, description, key and icon.
' Clone makes a deep copy by binary-serializing the object into memory and reading it back. It
' then copies the icon reference across, because the icon field is excluded from serialization.
' Setting Key to a new value triggers ResetAllInnerKeys, which each derived class must supply.
Imports System.IO
Imports System.Runtime.Serialization
Imports JALBERIO.Common.Objects

Namespace JALBERIO.FX

    <Serializable()> _
    Public MustInherit Class BaseObject
        Implements ICloneable
        Implements IBaseObject

#Region " Constructor "

        Public Sub New()
            MyBase.New()

        End Sub
        Public Sub New(ByVal name As String)
            MyBase.New()
            msName = name
        End Sub

        Public Sub New(ByVal name As String, ByVal description As String)
            MyBase.New()
            msName = name
            msDescription = description
        End Sub

        Public Sub New(ByVal name As String, ByVal objIcon As System.Drawing.Icon)
            MyBase.New()
            msName = name
            moIcon = objIcon
        End Sub

        Public Sub New(ByVal name As String, ByVal description As String, ByVal objIcon As System.Drawing.Icon)

            MyBase.New()
            msName = name
            msDescription = description
            moIcon = objIcon

        End Sub
#End Region
        Public ReadOnly Property ObjIcon() As System.Drawing.Icon
            Get
                Return moIcon
            End Get
        End Property

        ''' <summary>
        ''' Every serializable field reachable from this object is duplicated, so derived classes
        ''' must keep their fields serializable or mark them NonSerialized. The Clone streaming
        ''' context tells serialization callbacks why the copy is being made.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim mstream As MemoryStream
            Dim formatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim context As New StreamingContext(StreamingContextStates.Clone)
            Dim nNewObj As BaseObject
            'create stream
            mstream = New MemoryStream

            'create formatter
            formatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, context)

            'let serialize object on stream
            formatter.Serialize(mstream, Me)

            'reset stream pointer in order to be ready for next function (deserialize)
            mstream.Seek(0, SeekOrigin.Begin)

            'return a new cloned object
            nNewObj = CType(formatter.Deserialize(mstream), BaseObject)
            ' The deserialized copy has Nothing here because moIcon is NonSerialized, so the
            ' original icon instance ends up shared with the clone.
            nNewObj.moIcon = moIcon
            Return nNewObj
        End Function

        Public MustOverride Sub ResetAllInnerKeys()

#Region " Properties "
        Property Description() As String Implements IBaseObject.Description
            Get
                Return msDescription
            End Get
            Set(ByVal Value As String)
                msDescription = Value
            End Set
        End Property

        Public Property Key() As String Implements IBaseObject.Key
            Get
                Return msKey
            End Get
            Set(ByVal Value As String)
                ' Compared before assigning, so ResetAllInnerKeys runs only on a real change and
                ' not on every repeated set of the same key.
                If msKey <> Value Then
                    msKey = Value
                    ResetAllInnerKeys()
                End If
            End Set
        End Property

        ReadOnly Property Name() As String Implements IBaseObject.Name
            Get
                Return msName
            End Get
        End Property

        Property UserName() As String Implements IBaseObject.UserName
            Get
                Return msUserName

            End Get
            Set(ByVal Value As String)
                msUserName = Value

            End Set
        End Property

#End Region

#Region " Fields "

        Private msName As String
        Private msUserName As String
        Private msTag As String
        Private msDescription As String
        ''' <summary>
        ''' Kept out of serialization, which also keeps it out of the Clone round trip; Clone
        ''' restores it by reference afterwards.
        ''' </summary>
        <NonSerialized()> _
        Private moIcon As System.Drawing.Icon 'switche only 
        Private msKey As String

#End Region
    End Class
End Namespace
