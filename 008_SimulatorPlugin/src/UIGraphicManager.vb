' Keeps one graph viewer per basket key, all tied to the same logger session, and shows one at a
' time in a single tab. The constructor builds the window and an empty tab. AddGraphic and
' LoadGraphics fill the collection, SelectCurrentGraphic puts a stored viewer's control into the
' tab, and Clear resets and drops every viewer.
Imports JALBERIO.Loggers
Imports JALBERIO.FX.Objects
Imports GraphicViewer

<System.Runtime.InteropServices.ComVisible(False)> _
Public Class UIGraphicManager
    Private moGraphViewers As UIGraphicsViewers
    Dim moGraphViewer As UIGraphicViewer
    Dim moSession As TimeFrameLogger.Session
    Dim moLayoutManager As LayoutManager

    Dim moSize As Size

    Private Const GRAPH_WINDOW_NAME As String = "Graphics Window"

    Public Sub New(ByVal Session As TimeFrameLogger.Session, ByVal LayouMng As LayoutManager, ByVal size As Size)
        moLayoutManager = LayouMng
        moLayoutManager.BuildWindow(GRAPH_WINDOW_NAME, False)
        moGraphViewers = New UIGraphicsViewers
        moSession = Session
        moSize = size
        ' The tab is keyed by the window name and a single space, and SelectCurrentGraphic looks
        ' it up by the same pair.
        moLayoutManager.AddTab(GRAPH_WINDOW_NAME, " ", Nothing, Nothing, size)
    End Sub
    Public ReadOnly Property WindowName() As String
        Get
            Return GRAPH_WINDOW_NAME
        End Get
    End Property

    Public Sub SelectCurrentGraphic(ByVal basketKey As String)
        Dim graphView As UIGraphicViewer = moGraphViewers.GetItemByName(basketKey)
        moLayoutManager.GetTab(GRAPH_WINDOW_NAME, " ").Control = graphView.LogViewer
    End Sub

    Public Sub LoadGraphics(ByVal baskets As Baskets)
        For Each item As Basket In baskets

            AddGraphic(item.Key)
        Next
    End Sub

    Public Sub AddGraphic(ByVal basketKey As String)
        Dim graphView As UIGraphicViewer = New UIGraphicViewer(moSession, True, basketKey)
        graphView.XMax = 50
        moGraphViewers.Add(graphView)
    End Sub

    Public Sub RemoveGraphic(ByVal basketKey As String)

    End Sub

    ''' <summary>
    ''' The tab's control is left as it is, so the last selected viewer's control stays shown.
    ''' </summary>
    Public Sub Clear()
        For Each item As UIGraphicViewer In moGraphViewers
            item.ResetGraph()
        Next
        moGraphViewers.Clear()
    End Sub

    Public Sub SetStepAxisX(ByVal xStep As Short)
    End Sub
    Public Sub SetFormatAxisX(ByVal clockTickFormat As Boolean)

        If clockTickFormat = True Then

        End If
    End Sub
End Class
