Imports System.Collections.Specialized

''' <summary>
''' ISessionSerializer interface is intended to normalize the data storage in all 
''' Aramis Applications.
''' </summary>
Public Interface ISessionSerializer

    ''' <summary>
    ''' Load reads the whole file when the serializer is opened, while Save writes each item as
    ''' soon as it is added. For XmlSerializer the order in Save mode is: set ApplicationID and
    ''' Info, call Open, add every track with isLast True on the last one, add the time frames
    ''' the same way, then call Close.
    ''' </summary>
    Enum OpenModes
        Load = 0
        ''' <summary>
        ''' Open treats any value other than Save as Load.
        ''' </summary>
        Save = 1
    End Enum


    ''' <summary>
    ''' Get-Set session Infos on the serializer. When saved, Infos will be added to the
    ''' root node in the xml document
    ''' </summary>
    Property Info() As String

    ''' <summary>
    ''' Gets/Sets the session ID (numeric value)
    ''' </summary>
    Property ApplicationID() As Integer

    ''' <summary>
    ''' Start a batch transaction.
    ''' After calling this method, all data 
    ''' added to the serializer will be written
    ''' in one transaction.
    ''' When in Batch mode, any IO error will cause the 
    ''' serializer to rollback. Thus, all Data added to
    ''' the serializer since the begin transaction call
    ''' will be lost. 
    ''' A call to Begin() should be followed by an End() call
    ''' to either confirm the changes or rollback the changes.
    ''' </summary>
    Sub Begin()

    ''' <summary>
    ''' End the current batch transaction.
    ''' If the current batch transaction succedeed,
    ''' all data added since the last Begin() call
    ''' are confirmed and written into the serailzer.
    ''' If an erro occured, all data are lost.
    ''' </summary>
    Sub [End]()

    ''' <summary>
    ''' Release any file handles.
    ''' This MUST be called if Save mode was used.
    ''' </summary>
    Sub Close()

    ''' <summary>
    ''' Release any file handles
    ''' It is not necessary to call Close() in Load mode
    ''' </summary>
    Sub Cancel()

    ''' <summary>
    ''' Opens the file for the given mode
    ''' </summary>
    ''' <param name="mode">The open mode to open the file</param>
    Sub Open(ByVal mode As OpenModes)

    ''' <summary>
    ''' For every track, add a list of infos and a list of
    ''' enumerations used to qualify the values in the
    ''' Data list.
    ''' </summary>
    ''' <param name="trackInfos">Key-Value pair collection of information associated to the track. MUST contain as data member 
    ''' a key at least containing the name of the symbol.
    ''' </param>
    ''' <param name="trackEnums">The track enumerations of data</param>
    ''' <param name="isLast">Indicates if this is the last track information to add</param>
    Sub Add(ByVal trackInfos As Collections.Specialized.NameValueCollection, ByVal trackEnums As Collections.Specialized.NameValueCollection, ByVal isLast As Boolean)

    ''' <summary>
    ''' Add a set of arrays of data.
    ''' Arrays will share the same dimensions.
    ''' This structure is well suited to transfer
    ''' data from internal array based storage.
    ''' </summary>
    ''' <param name="timeStamp">Contains the timeframe time stamp</param>
    ''' <param name="frames">The frames data of the time frame</param>
    ''' <param name="isLast">Indicates if this is the last timeframes to add</param>
    Sub Add(ByVal timeStamp As Date, ByVal frames As System.Data.DataTable, ByVal isLast As Boolean)

    ''' <summary>
    ''' Gets the Tracks informations
    ''' </summary>
    ''' <seealso cref="ISessionTrack">For more details about the track.</seealso>
    ReadOnly Property Tracks() As ISessionTrack

    ''' <summary>
    ''' Gets the Timeframes
    ''' </summary>
    ''' <seealso cref="ISessionTimeFrame">For more details about the timeframes</seealso>
    ReadOnly Property TimeFrames() As ISessionTimeFrame

End Interface
