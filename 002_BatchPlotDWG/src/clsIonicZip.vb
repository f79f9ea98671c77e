' Wraps one Ionic.Zip ZipFile that lives as long as the object. The Add methods queue files into
' it, and SaveZip writes every queued entry to disk. Each method returns "" on success or an error
' text on failure, and never throws. DoZip adds a list of files at the archive root, raises
' DoneWithFile after each one, and saves only if every add succeeded.
Imports System
Imports Ionic.Zip

Public Class clsIonicZip
    ''' <summary>
    ''' Raised after each file is added, with a 1-based running count and the path just added.
    ''' </summary>
    Public Event DoneWithFile(ByVal iFileCount As Integer, ByVal strFileName As String)
    ''' <summary>
    ''' Entries build up across calls because nothing here clears this archive, so a second DoZip or
    ''' SaveZip also writes entries from earlier calls.
    ''' </summary>
    Private m_oZip As New Ionic.Zip.ZipFile
    Public Function DoZip(ByVal sFullPathFilesToZip() As String, ByVal sDestinationZipFile As String) As String
        Dim sReturn As String
        Dim sFilePath As String = ""
        Dim sTempReturn As String = ""

        Try
            Dim iFileCount As Integer = 0
            For Each sFilePath In sFullPathFilesToZip
                iFileCount += 1
                sTempReturn = AddFileNoPath(sFilePath)
                ' A non-empty text means the add failed. The jump skips both the event and the
                ' save, so no archive file is written.
                If Not sTempReturn = "" Then
                    sReturn = sTempReturn
                    GoTo DoneWithDoZip
                End If
                RaiseEvent DoneWithFile(iFileCount, sFilePath)
            Next

            sTempReturn = SaveZip(sDestinationZipFile)
            sReturn = sTempReturn
            ' Leaves the Try before the label, so a successful run returns the SaveZip result.
            Exit Try
DoneWithDoZip:
        Catch ex As Exception
            sReturn = ex.Message
        End Try
        Return sReturn
    End Function
    Public Function AddFileSpecificPath(ByVal sFullPathFileToZip As String, _
                                        ByVal sDirectoryPathInArchiveIfAny As String _
) As String
        Dim sReturn As String
        If System.IO.File.Exists(sFullPathFileToZip) Then
            Try
                m_oZip.AddFile(sFullPathFileToZip, sDirectoryPathInArchiveIfAny)
                sReturn = ""
            Catch ex As Exception
                sReturn = ex.Message
            End Try
        Else
            sReturn = "File Not Found"
        End If
        Return sReturn
    End Function
    Public Function AddFileNoPath(ByVal sFullPathFileToZip As String) As String
        Dim sReturn As String
        If System.IO.File.Exists(sFullPathFileToZip) Then
            Try
                ' The empty directory argument puts the entry at the archive root, so
                ' C:\plots\a.dwg is stored as a.dwg.
                m_oZip.AddFile(sFullPathFileToZip, "")
                sReturn = ""
            Catch ex As Exception
                sReturn = ex.Message
            End Try
        Else
            sReturn = "File Not Found"
        End If
        Return sReturn
    End Function
    Public Function AddFileOriginalPath(ByVal sFullPathFileToZip As String) As String
        Dim sReturn As String
        If System.IO.File.Exists(sFullPathFileToZip) Then
            Try
                ' Without a directory argument the library keeps the file's own folder path inside
                ' the archive.
                m_oZip.AddFile(sFullPathFileToZip)
                sReturn = ""
            Catch ex As Exception
                sReturn = ex.Message
            End Try
        Else
            sReturn = "File Not Found"
        End If
        Return sReturn
    End Function
    Public Function SaveZip(ByVal sDestinationZipFile As String) As String
        Dim sReturn As String
        Try
            m_oZip.Save(sDestinationZipFile)
            sReturn = ""
        Catch ex As Exception
            sReturn = ex.Message
        End Try
        Return sReturn
    End Function

End Class
