' Base for object compilers. It declares CompileObject and ExportObject, and provides
' GetXmlStream, which returns the text of a named XML table. The lookup first tries
' Objects\O_gateway_id under the folder named by the user-level XMLDB variable. It then tries
' three assembly-relative candidates in order: beside the assembly, under the parent's
' Objects\O_gateway_id, and under the parent's Server\Objects\O_gateway_id. The first file found
' wins; if none exists, FileNotFoundException is thrown.
Imports JALBERIO.FX.Objects.Iom
Imports JALBERIO.FX.Events
Imports System.Security.Cryptography
Imports System.IO
Imports JALBERIO.FX.Common

Namespace JALBERIO.FX.Compilers
    Public MustInherit Class ObjectCompiler

        Protected Const DIM_CHECKSUM As Integer = 2
        Protected Const MAX_DIM_CHK = 65536
        Protected Const DIM_CDB_OBJ_SIZE As Integer = 1
        Protected Const DIM_CDB_OBJ_ID As Integer = 2
        Protected Const DIM_CDB_OBJ_HEADER As Integer = 3
        Protected Const OBJECT_TABLE As String = "Object Table"
        Protected Const CP_VALUE_TABLE As String = "CP Values Table"
        Protected Const SW_ID_OBJ_MACRO As String = "O_Macro"
        Protected Const SW_ID_OBJ_PLC As String = "O_plc_id"
        Protected Const SW_ID_OBJ_XT_XP As String = "O_XT9100_id"

        Public MustOverride Function CompileObject(ByVal appObj As JALBERIO.FX.Objects.AppObject) As Byte()
        Public MustOverride Function ExportObject(ByVal appObj As JALBERIO.FX.Objects.AppObject) As String

        Protected Function GetXmlStream(ByVal strXmlFileName As String) As String

            Dim strPaths(2) As String
            Dim bLoad As Boolean = False
            Dim nI As Integer
            Dim fi As System.IO.FileInfo
            Dim executingDir As System.IO.DirectoryInfo
            Dim objPath As String
            Dim reader As StreamReader
            Dim strStream As String
            ' Only the current user's environment is read. A machine-level or process-only XMLDB
            ' value is not seen here.
            Dim myFilePath As String = System.Environment.GetEnvironmentVariable("XMLDB", EnvironmentVariableTarget.User)
            Dim strXmlRoot As String
            Dim strXmlDevicePath As String

            Const devicePath As String = "Objects\O_gateway_id"

            ' An unset or empty variable skips straight to the assembly-relative candidates.
            If Not String.IsNullOrEmpty(myFilePath) Then
                'This path is the new standard path for object devices
                strXmlDevicePath = Path.Combine(myFilePath, devicePath)

                objPath = Path.Combine(strXmlDevicePath, strXmlFileName)

                ' If the file is absent under XMLDB, the search falls through to the
                ' assembly-relative paths instead of failing.
                If File.Exists(objPath) Then
                    fi = New System.IO.FileInfo(objPath)

                    reader = fi.OpenText
                    strStream = reader.ReadToEnd()
                    reader.Close()
                    Return strStream
                End If

            End If

            Dim oAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
            strStream = Nothing

            fi = New System.IO.FileInfo(oAssembly.Location)

            strPaths(0) = IO.Path.Combine(fi.Directory.FullName, strXmlFileName)

            ' Both remaining candidates are resolved from the parent of the assembly's directory.
            executingDir = fi.Directory.Parent
            strXmlRoot = IO.Path.Combine(executingDir.FullName, devicePath)
            strPaths(1) = IO.Path.Combine(strXmlRoot, strXmlFileName)

            executingDir = fi.Directory.Parent
            strXmlRoot = IO.Path.Combine(executingDir.FullName, "Server\Objects\O_gateway_id")
            strPaths(2) = IO.Path.Combine(strXmlRoot, strXmlFileName)

            ' Candidates are tried in array order and the loop stops at the first existing file.
            For nI = 0 To 2

                If System.IO.File.Exists(strPaths(nI)) Then
                    fi = New System.IO.FileInfo(strPaths(nI))

                    reader = fi.OpenText
                    strStream = reader.ReadToEnd()
                    reader.Close()
                    bLoad = True
                    Exit For
                End If
            Next

            If bLoad = False Then
                ' The exception is raised with no message or file name, so the caller cannot tell
                ' from it which table was missing.
                Throw New IO.FileNotFoundException()
            End If

            Return strStream
        End Function

    End Class
End Namespace
