' Members of Form1 that its code calls but no file held: the constants whose values were stripped
' from the sources (they stand empty, as the hidden strings do), the log levels that Logging knows,
' and the helpers named by their callers.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ' stripped string constants (Form1.21, Form1.38-41, Form1.16, Form1.53)
    Private Const On2 As String = ""
    Private Const OF2 As String = ""
    Private Const OZ5 As String = ""
    Private Const OZ56 As String = ""
    Private Const OO2 As String = ""
    Private Const My0 As String = ""
    Private Const ON7 As String = ""
    Private Const OX7 As String = ""
    Private Const oJ3 As String = ""
    Private Const ng7 As String = ""
    Private Const OV0 As String = ""
    Private Const Og2 As String = ""
    Private Const OQ5 As String = ""
    Private Const oY1 As String = ""
    Private Const vr As String = ""
    Private Const vt As String = ""
    Private Const vt1 As String = ""
    Private Const vt2 As String = ""
    Private Const vt3 As String = ""
    Private Const vt4 As String = ""
    Private Const vt5 As String = ""
    Private Const vt6 As String = ""
    Private Const vt7 As String = ""
    Private Const vt8 As String = ""
    Private Const vt9 As String = ""
    Private Const vt10 As String = ""
    Private Const vt11 As String = ""
    Private Const vt12 As String = ""
    Private Const vt13 As String = ""
    Private Const vt14 As String = ""
    Private Const sbpe As String = ""
    Private Const Anmeldungfehlgeschlagen As String = ""
    Private Const ChatGPTAblage As String = ""
    Private Const ChatGPTAkte As String = ""
    Private Const ChatGPTDataset As String = ""
    Private Const ChatGPTObject As String = ""
    Private Const _TriggerFilePath As String = ""

    ' the levels Logging writes under
    Private Const ERROR_LOGFILE As String = "Error"
    Private Const ErrorLogging As String = "Error"
    Private Const LOGTYPE_ERROR As String = "Error"
    Private Const LOGTYPE_WARNING As String = "Warning"
    Private Const ClassName As String = "Form1"
    Private Const DATEFORMAT_MYSQL As String = "yyyy-MM-dd HH:mm:ss"

    ''' <summary>"Send test e-mail" (menu): sends the test mail through the SMTP settings of the database.</summary>
    Private Sub RunAsyncSetup()
        cmdSMTPSendTestmail_Click()
    End Sub

    ''' <summary>
    ''' Fallback when a folder has no configuration in the database: an old per-folder ini file whose keys
    ''' are the names of Form1's controls (as ConfigWriteRootFolderToIni_v6 writes them).
    ''' </summary>
    Public Sub ConfigLoadFromIni(ByVal Filename As String)
        Try
            For Each line As String In File.ReadAllLines(Filename)
                Dim t = line.Trim()
                If t = "" OrElse t.StartsWith("[") OrElse t.StartsWith(";") OrElse Not t.Contains("=") Then Continue For
                Dim key = t.Substring(0, t.IndexOf("=")).Trim()
                Dim value = t.Substring(t.IndexOf("=") + 1)
                Dim found = Me.Controls.Find(key, True)
                If found.Length = 0 Then Continue For
                Select Case True
                    Case TypeOf found(0) Is CheckBox
                        CType(found(0), CheckBox).Checked = (value.Trim().ToLower() = "true" OrElse value.Trim() = "1")
                    Case TypeOf found(0) Is RadioButton
                        CType(found(0), RadioButton).Checked = (value.Trim().ToLower() = "true" OrElse value.Trim() = "1")
                    Case TypeOf found(0) Is ComboBox
                        Dim cb = CType(found(0), ComboBox)
                        If cb.Items.Contains(value) Then cb.SelectedItem = value Else cb.Text = value
                    Case TypeOf found(0) Is TextBox
                        found(0).Text = value
                End Select
            Next
        Catch ex As Exception
            Logging("ConfigLoadFromIni: " & ex.Message, "Error", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>Example metafile (XML): one element per variable offered for the metafile text.</summary>
    Private Function xmlExamplemetafile() As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("<?xml version=""1.0"" encoding=""utf-8""?>")
        sb.AppendLine("<metadata>")
        For Each v As Object In ddlMetaFileTextVariables.Items
            Dim s = Convert.ToString(v)
            If s.Trim() = "" Then Continue For
            sb.AppendLine("  <field name=""" & System.Security.SecurityElement.Escape(s) & """>" & System.Security.SecurityElement.Escape(s) & "</field>")
        Next
        sb.Append("</metadata>")
        Return sb.ToString()
    End Function

    ''' <summary>Example metafile (text): one line per variable offered for the metafile text.</summary>
    Private Function txtExampleMetafile() As String
        Dim sb As New System.Text.StringBuilder
        For Each v As Object In ddlMetaFileTextVariables.Items
            Dim s = Convert.ToString(v)
            If s.Trim() = "" Then Continue For
            sb.AppendLine(s)
        Next
        Return sb.ToString()
    End Function

End Class
