' Appends one line of workstation name, log type and timestamp to a per-user log file under the
' folder given as the first argument, creating that user's subfolder first, and shows each step's
' error only while ShowErrors is 1.
Imports System.Environment
Imports System.IO
Module Module1
    Public LogPath As String = ""
    Public LogType As Integer = 0
    Public ShowErrors As Integer = 1

    Sub Main(ByVal cmdArgs() As String)
        Try
            If cmdArgs.Length <= 0 Then
                Return
            Else
                ' With fewer than three arguments, indexing throws, yet values already set stay
                ' set and logging still runs, with ShowErrors still 1.
                LogPath = cmdArgs(0)
                LogPath = LogPath & "\"
                ' A non-numeric argument fails the Integer conversion and lands in the catch.
                LogType = cmdArgs(1)
                ShowErrors = cmdArgs(2)
            End If

        Catch ex As Exception
            If ShowErrors = 1 Then
                MsgBox("Failed to get command arguments. Please contact your system administrator!" & vbNewLine & ex.Message, MsgBoxStyle.Critical)
            End If
        End Try
        Dim UserName As String = Environment.UserName
        Dim WorkstationName As String = Environment.MachineName
        Try
            If Not Directory.Exists(LogPath & UserName) Then Directory.CreateDirectory(LogPath & UserName)
        Catch ex As Exception
            If ShowErrors = 1 Then
                MsgBox(ex.Message)
            End If
        End Try
        Try
            Dim TimeLogFormat = "yyyy-MM-dd HH:mm:ss"
            Dim tLogDate As Date = Date.Now
            File.AppendAllText(LogPath & UserName & "\" & UserName & ".log", WorkstationName & "," & LogType & "," & tLogDate.ToString(TimeLogFormat) & vbNewLine)
        Catch ex As Exception
            If ShowErrors = 1 Then
                MsgBox(ex.Message)
            End If
        End Try
    End Sub
End Module
