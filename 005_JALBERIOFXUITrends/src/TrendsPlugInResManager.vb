' Serves icons and images for the trends plug-in from an embedded resource set through one shared
' ResourceManager. Every getter first calls _GetInstance, which creates the manager on first use.
' Dispose releases the cached resources and clears the field, so a later getter builds a new
' manager. GetBaseItemIcon picks an icon from an item's direction, permanence and field flag.
Option Explicit On

Imports System.Resources
Imports System.Reflection
Imports JALBERIO.Common.Types

''' <summary>
''' Loads resoruces from the resource file.
''' </summary>
''' <remarks></remarks>
Public Class TrendsPlugInResManager
    '---------------------------
    'Icons
    '---------------------------
    Public Const FRM_MAIN_ICO As String = "FrmMainIcon"
    Public Const TAB_CONFIG_ICO As String = "TabConfig"
    Public Const TAB_NOTIFICATION_ICO As String = "TabNotification"
    Public Const ADD_BOOK_CONTACT_ICO As String = "Contact"
    Public Const ADD_BOOK_GROUP_ICO As String = "Group"
    Public Const IN_VOLATILE_ICO As String = "VolatileIn"
    Public Const IN_VOLAT_FIELD_ICO As String = "VolatileFieldIn"
    Public Const OUT_VOLATILE_ICO As String = "VolatileOut"
    Public Const OUT_VOLAT_FIELD_ICO As String = "VolatileFieldOut"
    Public Const IN_PERMANENT_ICO As String = "Permanent"
    Public Const IN_PERM_FIELD_ICO As String = "PermanentField"
    Public Const STATE_ICO As String = "State"
    '---------------------------
    ' Private members
    '---------------------------
    Private Const BASE_NAME As String = "JALBERIO.FX.UI.Trends.PlugInRes"
    Private Shared _resManager As ResourceManager

    ''' <summary>
    ''' Output items ignore IsPermanent, so a permanent output field item still gets
    ''' VolatileFieldOut. An input permanent field item gets PermanentField. Any direction other
    ''' than Input or Output returns Nothing.
    ''' </summary>
    Public Shared Function GetBaseItemIcon(ByVal baseItem As JALBERIO.Common.Items.IApplicationItem) As System.Drawing.Icon
        _GetInstance()
        Dim isField As Boolean = baseItem.IsFieldItem
        If baseItem.Direction = JALBERIO.Common.Items.eDirection.Input Then
            If baseItem.IsPermanent Then
                If isField Then
                    Return _resManager.GetObject(IN_PERM_FIELD_ICO)
                Else
                    Return _resManager.GetObject(IN_PERMANENT_ICO)
                End If
            Else
                If isField Then
                    Return _resManager.GetObject(IN_VOLAT_FIELD_ICO)
                Else
                    Return _resManager.GetObject(IN_VOLATILE_ICO)
                End If
            End If
        ElseIf baseItem.Direction = JALBERIO.Common.Items.eDirection.Output Then
            If isField Then
                Return _resManager.GetObject(OUT_VOLAT_FIELD_ICO)
            Else
                Return _resManager.GetObject(OUT_VOLATILE_ICO)
            End If
        Else
            Return Nothing
        End If
    End Function
	
	Public Shared Function GetIcon(ByVal iconName As String) As System.Drawing.Icon
		_GetInstance()
		' GetObject returns Object, which is converted to the return type on return. A name
		' missing from the resources yields Nothing.
		Return _resManager.GetObject(iconName)
	End Function
	
	Public Shared Function GetImage(ByVal imageName As String) As System.Drawing.Image
		_GetInstance()
		Return _resManager.GetObject(imageName)
	End Function
	
	''' <summary>
	''' Slot i of the result holds the icon for name i. With no names, UBound is -1, so the array is
	''' empty and the loop does not run.
	''' </summary>
	Public Shared Function GetIconRange(ByVal ParamArray iconName As String()) As System.Drawing.Icon()
		Dim icons(UBound(iconName)) As System.Drawing.Icon
		_GetInstance()
		For i As Integer = 0 To UBound(iconName)
			icons(i) = _resManager.GetObject(iconName(i))
		Next
		Return icons
	End Function
	
	Public Shared Function GetImageRange(ByVal ParamArray imageName As String()) As System.Drawing.Image()
		Dim images(UBound(imageName)) As System.Drawing.Image
		_GetInstance()
		For i As Integer = 0 To UBound(imageName)
			images(i) = _resManager.GetObject(imageName(i))
		Next
		Return images
	End Function
	
	''' <summary>
	''' Clearing the field makes the next getter call go through _GetInstance again.
	''' </summary>
	Public Shared Sub Dispose()
		_resManager.ReleaseAllResources()
        _resManager = Nothing
	End Sub
	
	''' <summary>
	''' Lazy creation shares one manager across all shared getters. It loads
	''' "JALBERIO.FX.UI.Trends.PlugInRes" from the executing assembly.
	''' </summary>
	Private Shared Sub _GetInstance()
        If _resManager Is Nothing Then
            _resManager = New ResourceManager(BASE_NAME, Assembly.GetExecutingAssembly())
        End If
    End Sub
End Class
