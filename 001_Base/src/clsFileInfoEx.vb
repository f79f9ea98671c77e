' Wraps a FileInfo for a path and gives only its file name as text; a path FileInfo rejects leaves
' the field Nothing.
Option Strict On
Option Explicit On

Imports System
Imports System.IO

Public Class clsFileInfoEx

    Public FileInfo As FileInfo = Nothing

    Public Sub New(ByVal Path As String)

        Try
            FileInfo = New FileInfo(Path)
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Function ToString() As String
        Return FileInfo.Name
    End Function

End Class
