' Watch wraps a simulable item chosen for observation. At construction it fixes the item's display
' name, a read or write mode taken from the simulation direction, and a basket key string. Its key
' and current value are worked out again from the wrapped item on every access. Value follows
' connectors, so an input or output reports the value of the item that feeds it rather than its
' own. Watches keeps Watch objects in the inner list of a SyncronizedCollection and offers indexed
' access and removal by the wrapped item's identity.
Imports System.Runtime.InteropServices
Imports JALBERIO
Imports JALBERIO.FX
Imports JALBERIO.FX.Common

Imports JALBERIO.FX.Simulator.DispatcherEngine
Imports JALBERIO.FX.Compilers

Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.UI

Imports JALBERIO.Common.Items.Enumerations
Imports JALBERIO.Loggers
Imports JALBERIO.Common.Collections

<ComVisible(False)> _
Public Class Watch
       Implements ILoggedItem

#Region " Member declaration "

       Private moItem As ISimulableItem
       Private msName As String
       Private meDirection As eSimulDir
       Private meMode As SpecialMode
       Private mbVisible As Boolean
       Private mbTracked As Boolean

       Private mbLogged As Boolean
       Private msBasketKey As String

#End Region

#Region " Constructors "

       Public Sub New(ByVal item As ISimulableItem, ByVal direction As eSimulDir, ByVal BasketKey As String)
           moItem = item
           ' pGetMode maps an Output direction to Read and an Input direction to Write; any other
           ' direction gets the default SpecialMode value.
           meMode = pGetMode(direction)
           msName = pGetName(item)
           msBasketKey = BasketKey
       End Sub

       Public Sub New(ByVal item As ISimulableItem, ByVal direction As eSimulDir, ByVal basketKey As String, ByVal name As String)
           ' Chaining to the first constructor sets mode, basket key and the derived name, and the
           ' given name then replaces that derived name.
           Me.New(item, direction, basketKey)
           msName = name
       End Sub


#End Region

#Region " Properties "

       Friend ReadOnly Property BasketKey() As String
           Get
               Return msBasketKey
           End Get
       End Property

       Friend Property Logged() As Boolean
           Get
               Return mbLogged
           End Get
           Set(ByVal Value As Boolean)
               mbLogged = Value
           End Set
       End Property


       Public ReadOnly Property Item() As ISimulableItem
           Get
               Return moItem
           End Get
       End Property

       Public Property Name() As String
           Get
               Return msName
           End Get
           Set(ByVal Value As String)
               msName = Value
           End Set
       End Property

       Public ReadOnly Property Mode() As SpecialMode
           Get
               Return meMode
           End Get
       End Property

       Public ReadOnly Property Tracked() As Boolean
           Get
               Return mbTracked
           End Get
       End Property

       ''' <summary>
       ''' The key is recomputed from the wrapped item on each read, and the setter stores nothing,
       ''' so the key cannot be changed through ILoggedItem.
       ''' </summary>
       Public Property Key() As String Implements ILoggedItem.Key
           Get
               Return pGetKey(moItem)
           End Get
           Set(ByVal Value As String)
           End Set
       End Property

       Public ReadOnly Property Value() As JALBERIO.Common.Types.Value
           Get
               Dim item As JALBERIO.FX.BaseItem = Nothing

               ' item stays Nothing unless the wrapped object is a BaseItem, which guards the
               ' IsFieldItem test further down.
               If TypeOf moItem Is JALBERIO.FX.BaseItem Then item = moItem

               If TypeOf moItem Is JALBERIO.FX.Objects.Input Then
                   Dim out As JALBERIO.FX.BaseItem
                   ' An input shows the value of the root source reached through its connections,
                   ' not its own value.
                   out = FX.Objects.Connector.GetRootSource(moItem)
                   Return out.Value
               ElseIf TypeOf moItem Is JALBERIO.FX.Objects.Output Then
                   Dim out As JALBERIO.FX.BaseItem
                   ' An output shows the value of the item returned by GetOutputSource for it.
                   out = FX.Objects.Connector.GetOutputSource(moItem)
                   Return out.Value
               ElseIf (Not item Is Nothing AndAlso item.IsFieldItem) Then
                   Dim bi As JALBERIO.FX.BaseItem
                   Dim out As JALBERIO.FX.BaseItem
                   Dim fld As JALBERIO.Common.Items.IFieldItem
                   ' A field item is traced to the root of its structure so the code can tell
                   ' whether that root is an output of a macro object.
                   bi = CType(item, JALBERIO.Common.Items.StructItem).RetrieveRoot
                   If (TypeOf bi Is JALBERIO.FX.Objects.Output AndAlso TypeOf CType(bi, JALBERIO.FX.Objects.ObjectItem).ContainerObject Is JALBERIO.Common.Objects.IMacroObject) Then
                       'Hack since Macro internal call does not have strutitem inside
                       out = FX.Objects.Connector.GetOutputSource(bi)
                       ' The first field whose name equals the watched field's name supplies the
                       ' value.
                       For Each fld In CType(out, JALBERIO.Common.Items.StructItem).Fields
                           If fld.Name = CType(moItem, JALBERIO.Common.Items.IFieldItem).Name Then
                               Return fld.Value
                           End If
                       Next
                   Else
                       Return moItem.GetValue()
                   End If
               Else
                   Return moItem.GetValue()
               End If
               ' Reached only when the macro output's source struct has no field with the watched
               ' field's name.
               Return Nothing
           End Get
       End Property

#End Region


#Region " Methods "

       ''' <summary>
       ''' Application items are read through an Object variable, so Key is resolved at run time.
       ''' Ports use their own Key. Any other item shows a message box on every key read and yields
       ''' Nothing.
       ''' </summary>
       Private Function pGetKey(ByVal item As ISimulableItem) As String
           Dim biItem As Object
           Dim currentPort As FX.Applications.Ports.SWPort

           If TypeOf (item) Is JALBERIO.Common.Items.IApplicationItem Then
               biItem = item
               Return biItem.Key
           ElseIf TypeOf (item) Is FX.Applications.Ports.SWPort Then
               currentPort = CType(item, FX.Applications.Ports.SWPort)
               Return currentPort.Key
           Else
               MsgBox("Watch:pGetKey: element without key")
               Return Nothing
           End If

       End Function

       Private Function pGetMode(ByVal simulDir As JALBERIO.FX.eSimulDir) As SpecialMode
           Dim eRet As SpecialMode
           If simulDir = FX.eSimulDir.Output Then
               eRet = SpecialMode.Read
           ElseIf simulDir = FX.eSimulDir.Input Then
               eRet = SpecialMode.Write
           End If
           Return eRet
       End Function

       ''' <summary>
       ''' Application items are named by CompleteName and ports by Name. Other items get Nothing,
       ''' with no message, unlike pGetKey.
       ''' </summary>
       Private Function pGetName(ByVal item As ISimulableItem) As String
           Dim biItem As JALBERIO.Common.Items.IApplicationItem
           Dim currentPort As FX.Applications.Ports.SWPort

           If TypeOf (item) Is JALBERIO.Common.Items.IApplicationItem Then
               biItem = CType(item, JALBERIO.Common.Items.IApplicationItem)
               Return biItem.CompleteName
           ElseIf TypeOf (item) Is FX.Applications.Ports.SWPort Then
               currentPort = CType(item, FX.Applications.Ports.SWPort)
               Return currentPort.Name
           Else
               Return Nothing
           End If

       End Function

#End Region

   End Class

<ComVisible(False)> _
Public Class Watches
	Inherits SyncronizedCollection

#Region " Methods "

	''' <summary>
	''' No duplicate check is made, so the same item can be watched more than once.
	''' </summary>
	Public Sub Add(ByVal oWatch As Watch)
		MyBase.InnerList.Add(oWatch)
	End Sub

	''' <summary>
	''' The index is zero-based, matching the loop in Remove.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal iIndex As Integer) As Watch
		Get
			Return CType(MyBase.InnerList(iIndex), Watch)
		End Get
	End Property


       ''' <summary>
       ''' Only the first watch whose item is the same object reference is removed. With three
       ''' watches and no match, the loop ends with i equal to 3, so the guard below skips RemoveAt.
       ''' </summary>
       Public Overloads Sub Remove(ByVal item As ISimulableItem)
           Dim i As Integer
           For i = 0 To MyBase.InnerList.Count - 1
               If CType(MyBase.InnerList(i), Watch).Item Is item Then Exit For
           Next i
           If i < MyBase.InnerList.Count Then MyBase.InnerList.RemoveAt(i)
       End Sub

#End Region

End Class
