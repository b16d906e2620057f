' Shows logged simulation values as rows in a ListView placed in a tab of a layout window, on top
' of the base LoggerManager's time-frame logging. StartLogging adds a start row. Each registered
' time frame adds a row stamped with its time and sets miContFrame to its frame count. Each later
' track update decrements that counter and appends a "written to" or "value is" sub-item to the
' current row, opening a new empty row until the counter reaches zero. UI work arriving from other
' threads goes through synchronous Invoke calls, and a right-click menu clears both the base log
' and the rows.
Imports System.Collections
Imports System.Drawing
Imports DevComponents.DotNetBar
Imports JALBERIO.FX.Common
Imports JALBERIO.Loggers
Imports JALBERIO.Loggers.TimeFrameLogger
Imports System.Windows.Forms
Imports JALBERIO.Common.Threading
Imports JALBERIO.Common.Types

Imports GraphicViewer
Imports JALBERIO.Common.Types.Structures
Imports System.ComponentModel
Imports JALBERIO.Common.UoM
Imports JALBERIO.Common.Items

Public Class UILoggerManager
   Inherits LoggerManager

#Region "     Member segment     "

   Private Const LOGGER_WINDOW_NAME As String = "Logger Window"
   Private Const LOGGER_TAB_NAME As String = "Logger"

   Private Const WRITE_VALUE As String = " is written to "
   Private Const READ_VALUE As String = " value is "

   Private moLoggerBar As Bar
   ''' <summary>
   ''' The row currently receiving sub-items; it is replaced whenever a start, time-frame or
   ''' continuation row is added.
   ''' </summary>
   Private moLstvItem As System.Windows.Forms.ListViewItem
   ''' <summary>
   ''' The number of values still expected for the last registered time frame; set by
   ''' pWriteTimeFrame and decremented in UpdateValueOverTrack.
   ''' </summary>
   Private miContFrame As Integer

   Private moContMenu As ButtonItem
   Private WithEvents moBtnClear As ButtonItem

   Private WithEvents moLstView As System.Windows.Forms.ListView

#End Region

#Region "      Special declaration zone        "

   Private Delegate Sub UpdateValueOverTrackCallback(ByVal oWatch As Watch, ByVal value As Object)
   Private Delegate Sub TimeFrameWriter(ByVal tf As TimeFrame)
   Private Delegate Sub UI_Updater()

#End Region

#Region "traduzione di loggerManager"

   Public Sub New(ByVal layoutMngr As LayoutManager, ByVal size As Size)
      ' Costruttore stardard
      MyBase.New()
      pBuildWindow(layoutMngr, size)
   End Sub

   Public Sub New(ByVal layoutMngr As LayoutManager, ByVal size As Size, ByVal maxFrames As Integer)
      ' Costruttore che permette di settare il numero massimo di frames che il logger gestisce
      MyBase.New(maxFrames)
      pBuildWindow(layoutMngr, size)
   End Sub

   Public Sub New(ByVal layoutMngr As LayoutManager, ByVal size As Size, ByVal memoryPercent As Integer, ByVal maxframes As Integer)
      'se creato con questo costruttore, il logger ha l'obligo di loggare dinamicamente, ovvero
      ' di creare e cancellare i timeframes
      MyBase.New(memoryPercent, maxframes)
      pBuildWindow(layoutMngr, size)

   End Sub


   Public ReadOnly Property WindowName() As String
      Get
         Return LOGGER_WINDOW_NAME
      End Get
   End Property


   ''' <summary>
   ''' Get/Set visibility state of logger's bar (on graphic layout)
   ''' </summary>
   ''' <remarks></remarks>
   '''
   Public Property Visible() As Boolean
      Get
         Return moLoggerBar.Visible
      End Get
      Set(ByVal bVal As Boolean)
         moLoggerBar.Visible = bVal
      End Set
   End Property


   Public Overrides Sub Log(ByVal opType As JALBERIO.FX.eCommand)

   End Sub
   Public Overrides Sub Clear()
      MyBase.Clear()
      '--------------------------------------------------
      moLstView.Items.Clear()
      '--------------------------------------------------

   End Sub

   '-----------------------------------------------------------------------------
   Public Overrides Function UpdateTimeFrame(ByVal dt As Date) As TimeFrame

      UpdateTimeFrame = MyBase.UpdateTimeFrame(dt)

   End Function
   '---------------------------------------------------------------------------------------------------------------

   '--------------------------------------------------------------------
   '    New Timeframe
   '---------------------------------------------------------------------
   Public Overrides Function StartLogging(ByVal watches As Watches) As DateTime
        ' The start row becomes the current row, so a value arriving before the first time frame
        ' is appended to it.
        moLstvItem = moLstView.Items.Add("Started simulation")
        StartLogging = MyBase.StartLogging(watches)
   End Function
   '-----------------------------------------------------------------------------
   Public Overrides Sub Update(ByVal watch As Watch)
        MyBase.Update(watch)
    End Sub
   '-----------------------------------------------------------------------------

   '------------------------------------------------------------------
   '------------------------------------------------------------------
   Protected Overrides Sub AddedTrack(ByVal track As Track)
      Dim oWatch As Watch = CType(track.Item, Watch)
      Dim eT As IEnumType
      Dim eS As State
      track.Name = oWatch.Name
      track.Info = oWatch.BasketKey

      ' Only enumerated types get their states copied; each state's name and value are added to
      ' the track's Enumerates.
      If TypeOf oWatch.Item.GetTypeInfo Is IEnumType Then
         eT = CType(oWatch.Item.GetTypeInfo, IEnumType)
         If Not eT Is Nothing Then

            For Each eS In CType(eT.States, IEnumerable)
               'aggiorno items
               track.Enumerates.Add(eS.Name, eS.Value)
            Next

         End If
      End If

   End Sub
   Protected Overrides Sub UpdateValueOverTrack(ByVal trackIndex As Integer, ByVal value As Object)
      ' Fully qualified to select the logger library's Session rather than this project's Session
      ' class.
      Dim ts As Track = CType(moLogSession, JALBERIO.Loggers.TimeFrameLogger.Session).Tracks(trackIndex)
      Dim oWatch As Watch = CType(ts.Item, Watch)

      ' Decremented on the calling thread before the UI update; because Invoke is synchronous,
      ' pUpdateValueOverTrack sees the decremented value.
      miContFrame -= 1

      If moLstView.InvokeRequired Then
         moLstView.Invoke(New UpdateValueOverTrackCallback(AddressOf pUpdateValueOverTrack), New Object() {oWatch, value})
      Else
         pUpdateValueOverTrack(oWatch, value)
      End If

   End Sub

   Protected Overrides Sub RegisterTimeFrame(ByVal timeFrame As TimeFrame)

      MyBase.RegisterTimeFrame(timeFrame)

      ' The base registration runs first, and the row is then written on the ListView's thread.
      If moLstView.InvokeRequired Then
         moLstView.Invoke(New TimeFrameWriter(AddressOf pWriteTimeFrame), New Object() {timeFrame})
      Else
         pWriteTimeFrame(timeFrame)
      End If
   End Sub

   Protected Overrides Sub NewTimeFrame(ByVal source As TimeFrame)
      '---------------------------------------------------------------------nothing to do
   End Sub
   '---------------------------------------------------------------------------------------------------------------

   Private Sub pUpdateValueOverTrack(ByVal oWatch As Watch, ByVal value As Object)

        '--------------------------------------------------------------------------
        Select Case oWatch.Mode
            Case eWatchMode.eWatchWrite
                ' Modes other than write and read add no sub-item, but they still count toward the
                ' frame's total.
                moLstvItem.SubItems.Add(String.Format("{0}{1}{2}", oWatch.Name, WRITE_VALUE, pGetValue(oWatch, value)))
            Case eWatchMode.eWatchRead
                moLstvItem.SubItems.Add(String.Format("{0}{1}{2}", oWatch.Name, READ_VALUE, pGetValue(oWatch, value)))
        End Select
        '---------------------------------------------------------------------------------------------------------------

        If miContFrame = 0 Then Exit Sub
        '----------------------------------------------------------------------------------------------------------------------------
        moLstvItem = moLstView.Items.Add("")
        ' A new row is opened only while more values are expected. Example: a frame with 3 values
        ' sets the counter to 3, and the updates leave 2, 1 and 0. The values therefore land on
        ' the stamped row and two blank rows, with no trailing empty row.
        moLstvItem.EnsureVisible()
        '----------------------------------------------------------------------------------------------------------------------------

    End Sub

    '-------------------------------------------------------------------------------------------
    Private Sub pBuildWindow(ByVal layoutMngr As LayoutManager, ByVal size As Size)
        ' The bar returned here backs the Visible property, so every constructor must reach this
        ' call before Visible is used.
        moLoggerBar = layoutMngr.BuildWindow(LOGGER_WINDOW_NAME, True)

        ' A listView for each logger
        moLstView = New System.Windows.Forms.ListView()
        With moLstView
            .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            ' Each row uses the first column for the time stamp or start text and one sub-item for
            ' the action.
            .Columns.Add("Date", 250, HorizontalAlignment.Left)
            .Columns.Add("Action", 250, HorizontalAlignment.Left)
            .FullRowSelect = True
            .View = View.Details
        End With
        ' The context menu is built here and popped up from moLstView_MouseDown.
        moContMenu = New ButtonItem("btnContMenu")
        moBtnClear = New ButtonItem("btnClear", "Clear logger")
        moContMenu.SubItems.Add(moBtnClear)

        layoutMngr.AddTab(LOGGER_WINDOW_NAME, LOGGER_TAB_NAME, Nothing, moLstView, size)
    End Sub

    Private Sub pWriteTimeFrame(ByVal timeFrame As TimeFrame)

        ' An empty time frame adds no row and leaves the counter from the previous frame
        ' untouched.
        If timeFrame.Frames.Count = 0 Then Exit Sub
        miContFrame = timeFrame.Frames.Count
        ' The row text is the time stamp's default string, a space, then its seconds; a stamp at
        ' 10:15:07 ends with " 7".
        moLstvItem = moLstView.Items.Add(String.Format("{0}{1}{2}", timeFrame.TimeStamp, Space(1), timeFrame.TimeStamp.Second))

    End Sub
    Private Function pGetValue(ByVal watch As Watch, ByVal value As Object) As String
        Dim fSmallestDisplayableValue As Double, fInvalidValue As Double
        Dim sUnit As String
        Dim oType As AbstractType = watch.Item.GetTypeInfo()

        If TypeOf oType Is NumericType Then
            ' The unit label and invalid value are looked up for the current UnitsSystem, so the
            ' displayed unit follows that setting.
            sUnit = CType(oType, NumericType).UnitsOfMeasures.Item(UnitsSystem).Unit.Label
            fInvalidValue = CType(oType, NumericType).UnitsOfMeasures.Item(UnitsSystem).Invalid

            fSmallestDisplayableValue = (10 ^ (-CType(oType, NumericType).Decimals)) / 2
            ' Numeric values show their ToString text plus the unit; for example, 21.5 with label
            ' K gives "21.5 K".
            Return value.ToString + " " + sUnit

        ElseIf TypeOf watch.Item.GetTypeInfo() Is EnumType Then
            Return value.ToString

        Else
            ' Other types return Nothing, which String.Format renders as empty, so the row shows
            ' only the name and the verb text.
            Return Nothing

        End If
    End Function

    Private Sub moBtnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles moBtnClear.Click

        Clear()

    End Sub

    Private Sub moLstView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles moLstView.MouseDown

        ' An empty list shows no menu; otherwise a right-click opens it at the cursor and any
        ' other button closes it.
        If moLstView.Items.Count = 0 Then Exit Sub
        If e.Button = MouseButtons.Right Then
            moContMenu.Popup(Cursor.Position)
        Else
            Call moContMenu.ClosePopup()
        End If

    End Sub
#End Region

End Class
