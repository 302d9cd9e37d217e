' Finds files shipped beside the executable, such as the Visio templates and the user guide, and
' builds the release and build text. The search starts at the folder of the running assembly.
' While that folder is named Release, Debug, obj or bin, it climbs to the parent, so the same
' lookup works when run from build output folders. An empty string marks a file that could not be
' found.
Imports System.Windows.Forms 
Imports System.IO
Imports System.Reflection

Namespace Velvonix.Globals
Module Installation
    Private Const visio2002TemplateRelPathName As String = _
        "PNML2VDX\2002.vdx"
    Private Const visio2003TemplateRelPathName As String = _
        "PNML2VDX\2003.vdx"
    Private Const userGuideRelPathName As String = _
        "UserGuide\Velvonix_User_Guide.pdf"

    ''' <summary>
    ''' Example: from ...\Velvonix\bin\Release a missing file is looked up in Release, then bin,
    ''' then Velvonix; Velvonix is not a build folder name, so the search stops there and returns
    ''' "".
    ''' </summary>
    Private ReadOnly Property existingFileRelativeTo( _
    ByVal fileName As String, _
    ByVal fullPath As String) As String
        Get
            Dim filePath As String = fullPath & "\" & fileName
            If File.Exists(filePath) Then
                Return filePath
            ElseIf Path.GetFileName(fullPath) = "Release" OrElse _
                   Path.GetFileName(fullPath) = "Debug" OrElse _
                   Path.GetFileName(fullPath) = "obj" OrElse _
                   Path.GetFileName(fullPath) = "bin" Then
                ' Inside a Release, Debug, obj or bin folder the file may
                ' be found in one of the folders above it.
                If fullPath <> Path.GetDirectoryName(fullPath) Then
                    ' Not yet at the root: check the parent folder on the next pass
                    Return existingFileRelativeTo(fileName, _
                                                  Path.GetDirectoryName(fullPath))
                End If
            End If
            ' The requested file was not found: return an empty string
            ' to indicate the failure
            Return ""
        End Get
    End Property

    Friend ReadOnly Property FullPathToInstalledFile( _
    ByVal fileName As String) As String
        Get
            Dim assemblyPath As String = _
                Path.GetDirectoryName( _
                    Assembly.GetExecutingAssembly.Location)
            Return existingFileRelativeTo(fileName, assemblyPath)
        End Get
    End Property

    ''' <summary>
    ''' Tries the relative name first, then the same name prefixed with "..\", which looks one
    ''' folder above each searched folder; it returns "" if both attempts fail.
    ''' </summary>
    Friend ReadOnly Property VisioTemplateFullPathName( _
    ByVal use2003 As Boolean) As String
        Get
            Dim targetFileName As String
            If use2003 Then
                targetFileName = visio2003TemplateRelPathName
            Else
                targetFileName = visio2002TemplateRelPathName
            End If
            ' This local named path hides System.IO.Path for the rest of the getter, since VB
            ' names ignore case.
            Dim path As String = FullPathToInstalledFile(targetFileName)
            If path <> "" Then
                Return path
            Else
                Return FullPathToInstalledFile("..\" & targetFileName)
            End If
        End Get
    End Property

    Friend ReadOnly Property UserGuideFullPathName As String
        Get
            Return FullPathToInstalledFile(userGuideRelPathName)
        End Get
    End Property

    ''' <summary>
    ''' A fixed value, independent of when the assembly was built.
    ''' </summary>
    Private ReadOnly Property releaseTime As DateTime
        Get
            Return New DateTime(2005, 5, 13)
        End Get
    End Property

    Private ReadOnly Property rebuildTime As DateTime
        Get
            ' The last write time of the assembly file stands for the build date.
            Return File.GetLastWriteTime(Assembly.GetExecutingAssembly.Location)
        End Get
    End Property

    Friend ReadOnly Property Version As String
        Get
            Return "1.0"
        End Get
    End Property


    Friend ReadOnly Property BuildIdText As String
        Get
            ' Produces two lines, each ending with a newline; dates use the current culture's
            ' short date pattern.
            Return "Release: " & Version & " (" & _
                releaseTime.ToString("d") & ")" & _
                ControlChars.NewLine & _
                "Build for .NET 2.0: " & _
                Application.ProductVersion & " (" & _
                rebuildTime.ToString("d") & ")" & ControlChars.NewLine
        End Get
    End Property

End Module
End Namespace
