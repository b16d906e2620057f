''' <summary>
''' Holds the log-saving options: folder, file name, time-frame count and an on/off flag. The
''' constructor sets defaults from the given folder, and TimeFrames exposes the integer count as
''' text.
''' </summary>
Public Class SavingSettings
#Region "Inner variables"
    Dim maDirectory As String
    Dim maFileName As String
    Dim maTimeFrames As Integer
    Dim mbSavingEnabled As Boolean
#End Region

#Region "Properties"
    Public Property DirPath() As String
        Get
            Return maDirectory
        End Get
        Set(ByVal value As String)
            maDirectory = value
        End Set
    End Property
    Public Property FileName() As String
        Get
            Return maFileName
        End Get
        Set(ByVal value As String)
            maFileName = value
        End Set
    End Property
    ''' <summary>
    ''' Reading turns the integer into text, so 1000 gives "1000". Writing converts text by Visual
    ''' Basic rules, so non-numeric text throws and "7.6" rounds to 8.
    ''' </summary>
    Public Property TimeFrames() As String
        Get
            Return maTimeFrames
        End Get
        Set(ByVal value As String)
            maTimeFrames = value
        End Set
    End Property
    Public ReadOnly Property NumericTimeFrames() As Integer
        Get
            Return maTimeFrames
        End Get
    End Property
    Public Property SaveEnabled() As Boolean
        Get
            Return mbSavingEnabled
        End Get
        Set(ByVal value As Boolean)
            mbSavingEnabled = value
        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New(ByVal DirectoryPath As String)
        maDirectory = DirectoryPath
        ' An existing folder gives 1000 time frames with saving on, and a missing one gives -1
        ' with saving off. The file name is "Log.dat" either way.
        If IO.Directory.Exists(maDirectory) Then
            maTimeFrames = 1000
            mbSavingEnabled = True
        Else
            maTimeFrames = -1
            mbSavingEnabled = False
        End If
        maFileName = "Log.dat"
    End Sub
#End Region

End Class
