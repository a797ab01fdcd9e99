' Appends timestamped one-line entries to text files and holds process-wide settings. log builds
' its file name from LOG_FILE_PATH and the running assembly's name, while exact_log writes to a
' path the caller gives. Any failure inside either logger is caught and dropped, so callers get no
' error.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Net.Mail

Imports System.Data.SqlClient
Imports System.Security.Cryptography


Imports System.IO

Imports System.Drawing.Imaging
Imports ChilkatDotNet46

Imports System.Data.Odbc
Imports System.ServiceProcess
Imports System.Net.Http
Imports System.Web.Script.Serialization
Imports System.Web


Imports LanmeTor.shared_public_variables

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp


Public Class shared_logger
    Public Shared Sub log(log_type As String, msg As String)
        Try
            ' Only the text before the first CRLF is kept: for "ab\r\ncd", InStr returns 3 and
            ' Substring(0, 2) yields "ab".
            If InStr(msg, vbCrLf) > 0 Then
                msg = msg.Substring(0, InStr(msg, vbCrLf) - 1)
            End If

            ' In VB a Nothing string also equals "", so an unset path falls back to
            ' soltazo_public_variables and is kept for later calls.
            If LOG_FILE_PATH = "" Then
                LOG_FILE_PATH = soltazo_public_variables.LOG_FILE_PATH
            End If
            Dim LogFile As String = LOG_FILE_PATH & "\LOG_" & My.Application.Info.AssemblyName & ".TXT"
            Dim sr As StreamWriter
            ' Dir returns an empty string when the file is absent, so a missing log is created and
            ' an existing one is appended to.
            If Not Dir(LogFile) = "" Then
                sr = File.AppendText(LogFile)
            Else
                sr = File.CreateText(LogFile)
            End If
            ' Each entry is the local time, the log type and the message, separated by single
            ' spaces.
            sr.WriteLine(Now & " " & log_type & " " & msg)
            sr.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Works like log, but pth must already be a full file name, so there is no folder fallback.
    ''' </summary>
    Public Shared Sub exact_log(log_type As String, msg As String, pth As String)
        Try
            If InStr(msg, vbCrLf) > 0 Then
                msg = msg.Substring(0, InStr(msg, vbCrLf) - 1)
            End If

            Dim LogFile As String = pth
            Dim sr As StreamWriter
            If Not Dir(LogFile) = "" Then
                sr = File.AppendText(LogFile)
            Else
                sr = File.CreateText(LogFile)
            End If
            sr.WriteLine(Now & " " & log_type & " " & msg)
            sr.Close()
        Catch ex As Exception

        End Try
    End Sub
End Class

Public Class shared_public_variables

    Public Shared CERTIFICATE_PATH As String = "SOLTAZOInstall.pfx"

    Public Shared APPLICATION_XML_FILE_PATH As String

    Public Shared button_background_updated As Color = Color.Red
    Public Shared button_background_normal As Color = System.Drawing.ColorTranslator.FromHtml("#E9E9E9")

    Public Shared LOG_TYPE As String
    Public Shared LOG_FILE_PATH As String

    Public Shared SIGNTOOL As String = "\signtool.exe"

    ''' <summary>
    ''' A single shared generator serves all callers.
    ''' </summary>
    Public Shared RND As New Random()

    Public Shared UPDATE_PATH As String

    Public Sub New()

    End Sub
End Class
