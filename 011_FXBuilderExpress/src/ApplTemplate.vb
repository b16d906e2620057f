' Extends the application file with lookups for sibling files that share its base name: a preview
' image and a specification document. It also holds the skins attached to the template. LaunchSpec
' uses GetSpecs to open the document with the shell, and turns a missing document or a launch
' failure into a message box.
Imports System.IO
Imports System.ComponentModel

Public Class ApplTemplate
    Inherits ApplFile


#Region "Variables"

    Private Const JPEG_EXTENSION As String = ".jpeg"
    Private Const JPG_EXTENSION As String = ".jpg"
    Private Const PNG_EXTENSION As String = ".png"
    Private Const GIF_EXTENSION As String = ".gif"
    Private Const BMP_EXTENSION As String = ".bmp"

    Private Const DOC_EXTENSION As String = ".doc"
    Private Const PDF_EXTENSION As String = ".pdf"

    Private moApplSkins As ApplSkins


#End Region

    Public Sub New(ByVal fullName As String)
        MyBase.New(fullName)


    End Sub

#Region "Working methods"

    Public Function GetImage() As Image

        Dim oFileInfo As FileInfo
        Dim sFileName As String

        ' Extensions are tried in this order and the first existing file wins, so Shop.jpeg is
        ' used over Shop.png when both exist. If none exists, the method returns Nothing.
        Dim imgExtensions As String() = New String() {JPEG_EXTENSION, JPG_EXTENSION, PNG_EXTENSION, GIF_EXTENSION, BMP_EXTENSION}

        For index As Integer = 0 To imgExtensions.Length - 1
            sFileName = IO.Path.Combine(Me.Path, String.Format("{0}{1}", Me.Name, imgExtensions(index)))

            oFileInfo = New FileInfo(sFileName)
            If oFileInfo.Exists Then
                Return Image.FromFile(sFileName)
            Else
                Continue For
            End If

        Next

        Return Nothing


    End Function

    Public Function GetSpecs() As String

        Dim oFileInfo As FileInfo
        Dim sFileName As String

        ' A PDF is preferred over a DOC. The full path is returned rather than the contents, so
        ' the caller can hand it straight to the shell.
        Dim imgExtensions As String() = New String() {PDF_EXTENSION, DOC_EXTENSION}

        For index As Integer = 0 To imgExtensions.Length - 1
            sFileName = IO.Path.Combine(Me.Path, String.Format("{0}{1}", Me.Name, imgExtensions(index)))

            oFileInfo = New FileInfo(sFileName)
            If oFileInfo.Exists Then
                Return sFileName
            Else
                Continue For
            End If

        Next

        Return Nothing
    End Function

    Public Sub LaunchSpec()

        Dim sCaption As String = "Builder eXpress"
        Dim messageBoxButtons As MessageBoxButtons = MessageBoxButtons.OK
        Dim messageBoxIcon As MessageBoxIcon = MessageBoxIcon.Information
        Dim sFileName As String
        Dim sMessage As String

        Try

            sFileName = GetSpecs()
            If Not sFileName Is Nothing Then

                ' Process.Start opens the document with whatever program the system associates
                ' with its extension, so a missing association surfaces as a Win32Exception.
                Process.Start(sFileName)
            Else
                sMessage = String.Format("{0}{1}", "There isn't available documentation associated to ", Me.Name)
                MessageBox.Show(sMessage, sCaption, messageBoxButtons, messageBoxIcon)
            End If
        Catch ex As Win32Exception

            ' Native code 1155 is reported as the viewer not being installed. Every other native
            ' code gets a generic message, and exceptions of other types are not caught here.
            Select Case ex.NativeErrorCode
                Case 1155
                    sMessage = "Documentation can't be loaded, the viewer to see it isn't installed."
                    MessageBox.Show(sMessage, sCaption, messageBoxButtons, messageBoxIcon)
                Case Else
                    sMessage = "Unknown error, documentation can't be loaded "
                    MessageBox.Show(sMessage, sCaption, messageBoxButtons, messageBoxIcon)
            End Select
        End Try


    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Assigned from outside this class. The selection form reads it to list skins, and treats
    ''' Nothing or an empty collection as having no skins.
    ''' </summary>
    Public Property ApplSkins() As ApplSkins
        Get
            Return moApplSkins
        End Get
        Set(ByVal value As ApplSkins)
            moApplSkins = value
        End Set
    End Property

#End Region


End Class
