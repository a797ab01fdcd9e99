Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic.Strings
Imports System.IO

Partial Public Class frm_main
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public Sub log(Optional ByVal log_type As Object = "", Optional ByVal msg As Object = "")
        Try

            If (InStr(msg, GetLanguageText(4165)) > 0) Then
                Dim s_tmp_msg As String
                s_tmp_msg = msg
                ' InStr is 1-based, so subtracting 1 keeps everything before the suffix. For
                ' example, a suffix found at position 10 keeps the first 9 characters.
                msg = s_tmp_msg.Substring(0, InStr(s_tmp_msg, GetLanguageText(4165)) - 1)
            End If


            Dim file As String = APPLICATION_XML_FILE_PATH & GetLanguageText(41306) & CAMERA_ID.Replace(GetLanguageText(5339), GetLanguageText(5333)) & GetLanguageText(11010)

            Dim logFile As IO.StreamWriter
            ' Dir returns an empty string when no file matches, so the log is created on first use
            ' and appended to afterwards.
            If Dir(file, FileAttribute.Normal) = "" Then
                logFile = IO.File.CreateText(file)
            Else
                logFile = IO.File.AppendText(file)
            End If

            logFile.WriteLine(Now & GetLanguageText(11027) & log_type & GetLanguageText(11027) & msg)

            logFile.Close()

        Catch ex As Exception
            ' Logging again from here recursed without end when the log file could not be named
            ' (no camera id); the failure goes to standard error instead.
            Console.Error.WriteLine(GetLanguageText(41343) & ex.Message)
        End Try
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Finally makes the base form dispose even if releasing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
