' Turns a root folder into a catalog of application categories, templates and skins. Build keeps
' subfolders whose names start with "cat_" (any case) as ApplCategory entries. For each,
' pCreateTemplates and pCreateSkins add template folders holding a matching .apt file and skin
' folders holding a matching .skc file. A leading "ord#…_" sorting tag on a template folder is
' dropped from its name. The Get…Filename methods go the other way, rebuilding file paths from a
' category name and a template name.
Option Explicit On
Option Strict On
Public Class ApplCategory
    Private msName As String
    Private msPath As String
    Private moApplTemplates As ApplTemplates

#Region "     Constructor "

    Sub New(ByVal fullName As String)
        ' The name comes from the last path segment. The path is everything before the last
        ' separator, so a folder "root\cat_Games" gives Name "Games" and Path "root".
        msName = pGetName(fullName)
        msPath = Strings.Left(fullName, fullName.LastIndexOf(IO.Path.DirectorySeparatorChar))
    End Sub

#End Region

#Region "     Properties "

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    Public ReadOnly Property Path() As String
        Get
            Return msPath
        End Get
    End Property
    Public Property ApplTemplates() As ApplTemplates
        Get
            Return moApplTemplates
        End Get
        Set(ByVal value As ApplTemplates)
            moApplTemplates = value
        End Set
    End Property

#End Region

#Region "     Methods "

    Private Function pGetName(ByVal fullName As String) As String
        Dim idx As Integer = fullName.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1
        Dim temp As String = Strings.Right(fullName, fullName.Length - idx)
        ' Removes up to and including the first underscore, turning "cat_Games" into "Games". With
        ' no underscore, IndexOf gives -1, so Remove(0, 0) keeps the whole segment.
        Return temp.Remove(0, temp.IndexOf("_") + 1)
    End Function

#End Region

End Class

''' <summary>
''' Typed wrapper over CollectionBase. The indexer casts each stored item back to ApplCategory.
''' </summary>
Public Class ApplCategories
    Inherits CollectionBase

    Public Sub New()

    End Sub

    Public Sub Add(ByVal applCategory As ApplCategory)
        MyBase.InnerList.Add(applCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As ApplCategory
        Get
            Return DirectCast(MyBase.InnerList.Item(index), ApplCategory)
        End Get
    End Property

End Class

Public Class ApplSelector

#Region "     Consts "

    Private Const DIRECTORY_SKINS As String = "Skins"
    Private Const CATEGORY_PREFIX As String = "cat_"
    Private Const TEMPLATE_SORTING As String = "ord#"
    Private Const TEMPLATE_EXTENSION As String = ".apt"
    Private Const SKIN_EXTENSION As String = ".skc"

#End Region

    Private msPath As String
    
    Public Sub New(ByVal path As String)
        msPath = path
    End Sub

    ''' <summary>
    ''' For category "Games" and template "Chess", this gives root\cat_Games\&lt;Chess
    ''' folder&gt;\Chess.apt. The folder may be "Chess" itself or a sorted name such as
    ''' "ord#01_Chess".
    ''' </summary>
    Public Function GetStdAppFilename(ByVal catName As String, ByVal stdAppName As String) As String
        Dim stdAppPath As String = pRetriveStandardAppPath(catName, stdAppName)
        Dim stdAppFilename As String = IO.Path.Combine(stdAppPath, String.Format("{0}{1}", stdAppName, TEMPLATE_EXTENSION))
        Return stdAppFilename
    End Function

    ''' <summary>
    ''' Gives &lt;template folder&gt;\Skins\&lt;skinName&gt;\&lt;skinName&gt;.skc, which is the
    ''' layout pCreateSkins accepts.
    ''' </summary>
    Public Function GetSkinFilename(ByVal catName As String, ByVal stdAppName As String, ByVal skinName As String) As String
        Dim stdAppPath As String = pRetriveStandardAppPath(catName, stdAppName)
        Dim skinDir As String = IO.Path.Combine(stdAppPath, DIRECTORY_SKINS)
        Dim skinPath As String = IO.Path.Combine(skinDir, skinName)
        Dim skinFilename As String = IO.Path.Combine(skinPath, String.Format("{0}{1}", skinName, SKIN_EXTENSION))
        Return IO.Path.Combine(msPath, skinFilename)
    End Function

    Protected Function Build() As ApplCategories
        Dim myApplCategories As New ApplCategories
        Dim myApplCategory As ApplCategory
        Dim myInfo As New IO.DirectoryInfo(msPath)
        Dim myDirs() As IO.DirectoryInfo = myInfo.GetDirectories()
        Dim myDir As IO.DirectoryInfo
        For Each myDir In myDirs
            ' Strings.Left returns the whole name when it is shorter than the prefix, so short
            ' folder names just fail the comparison.
            If Strings.Left(myDir.Name, CATEGORY_PREFIX.Length).ToUpper = CATEGORY_PREFIX.ToUpper Then
                myApplCategory = New ApplCategory(myDir.FullName)
                myApplCategory.ApplTemplates = pCreateTemplates(myDir)
                myApplCategories.Add(myApplCategory)
            End If
        Next
        Return myApplCategories
    End Function

    Private Function pCreateTemplates(ByVal dirInfo As IO.DirectoryInfo) As ApplTemplates
        Dim myApplTemplates As New ApplTemplates
        Dim myTemplates() As IO.DirectoryInfo = dirInfo.GetDirectories()
        Dim myTemplateName As String
        Dim myInfo As IO.FileInfo
        Dim myTemplate As ApplTemplate
        For Each myDir As IO.DirectoryInfo In myTemplates
            ' The expected .apt file is named after the folder with any sorting tag removed. A
            ' folder with no such file is skipped.
            myTemplateName = pRetriveTemplateName(myDir)
            myInfo = New IO.FileInfo(IO.Path.Combine(myDir.FullName, myTemplateName + TEMPLATE_EXTENSION))
            If myInfo.Exists Then
                myTemplate = New ApplTemplate(myInfo.FullName)
                myTemplate.ApplSkins = pCreateSkins(myInfo.Directory)
                myApplTemplates.Add(myTemplate)
            End If
        Next
        Return myApplTemplates
    End Function

    Private Function pCreateSkins(ByVal dirInfo As IO.DirectoryInfo) As ApplSkins
        ' Stays Nothing when the template folder has no "Skins" subfolder, so callers of ApplSkins
        ' must allow for null.
        Dim myApplSkins As ApplSkins = Nothing
        Dim myDirs() As IO.DirectoryInfo = dirInfo.GetDirectories()
        Dim myApplSkin As ApplSkin
        Dim myInfo As IO.FileInfo
        For Each myDir As IO.DirectoryInfo In myDirs
            If myDir.Name.ToUpper = DIRECTORY_SKINS.ToUpper Then
                myApplSkins = New ApplSkins
                For Each mySkinDir As IO.DirectoryInfo In myDir.GetDirectories()
                    ' A skin counts only if its folder holds a .skc file with the folder's own
                    ' name.
                    myInfo = New IO.FileInfo(IO.Path.Combine(mySkinDir.FullName, mySkinDir.Name + SKIN_EXTENSION))
                    If myInfo.Exists Then
                        myApplSkin = New ApplSkin(myInfo.FullName)
                        myApplSkins.Add(myApplSkin)
                    End If
                Next
            End If
        Next
        Return myApplSkins
    End Function

    Private Function pRetriveStandardAppPath(ByVal catName As String, ByVal stdAppName As String) As String
        Dim suffix As String = Nothing
        Dim prefix As String
        Dim myInfo As New IO.DirectoryInfo(IO.Path.Combine(msPath, String.Format("{0}{1}", CATEGORY_PREFIX, catName)))
        Dim myDirs() As IO.DirectoryInfo = myInfo.GetDirectories()
        For Each myDir As IO.DirectoryInfo In myDirs
            ' Here "ord#" may appear anywhere in the folder name, whereas pRetriveTemplateName
            ' needs it at the start. Either way, the part after the first underscore must equal
            ' stdAppName, case-sensitively.
            If InStr(myDir.Name.ToUpper, TEMPLATE_SORTING.ToUpper) > 0 Then
                prefix = Strings.Left(myDir.Name, myDir.Name.IndexOf("_") + 1)
                If Strings.Right(myDir.Name, myDir.Name.Length - prefix.Length) <> stdAppName Then
                    Continue For
                End If
                suffix = String.Format("{0}{1}", prefix, stdAppName)
                Exit For
            ElseIf myDir.Name = stdAppName Then
                suffix = stdAppName
                Exit For
            End If
        Next
        ' If no folder matched, suffix is still Nothing and Path.Combine throws
        ' ArgumentNullException. A missing category folder has already made GetDirectories throw.
        Return IO.Path.Combine(myInfo.FullName, suffix)
    End Function

    Private Function pRetriveTemplateName(ByVal dirInfo As IO.DirectoryInfo) As String
        If Strings.Left(dirInfo.Name, TEMPLATE_SORTING.Length).ToUpper = TEMPLATE_SORTING.ToUpper Then
            ' "ord#02_Chess" becomes "Chess". With no underscore, IndexOf gives -1 and the full
            ' name is returned.
            Return Strings.Right(dirInfo.Name, dirInfo.Name.Length - dirInfo.Name.IndexOf("_") - 1)
        Else
            Return dirInfo.Name
        End If
    End Function

End Class
