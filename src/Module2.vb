' Appends one timestamped line to a log file, opening and closing the file on each call and
' ignoring any write error.
Option Strict On
Option Explicit On

Imports System
Imports System.IO

Module Module2
    Public Sub WriteToLog(ByVal Filename As String, ByVal Comment As String)
        Dim fs As StreamWriter
        Try
            fs = New StreamWriter(Filename, True)
            fs.WriteLine(System.DateTime.Now & "     " & Comment)
        Catch ex As Exception
        Finally
            If Not (fs Is Nothing) Then
                fs.Close()
            End If
        End Try
    End Sub
End Module
