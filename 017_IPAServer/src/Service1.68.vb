' Uploads files to Tocco and Vitec through their clients and runs a background loop that picks up
' Tocco upload jobs from a folder. Each job is a small text file under AppPath whose content
' routes its output file: content starting with one of two decoded prefixes goes to
' SendFileToTocco, and empty content goes to SendFilesToToccoPool. Each upload method returns a
' string array whose element 0 is a "True" or "False" flag, and the watcher reads it back with
' CBool. Job and output files are deleted only after a successful upload, so failed jobs stay in
' the folder and are tried again on the next pass.
Imports System.IO
Imports System.IO.Compression
Imports System.Reflection


Imports System.ServiceProcess
Imports System.Threading

Imports System.Data.SqlClient
Imports System.Data.OleDb

Imports nsoftware.InteractiveFax
Imports nsoftware.IPWorks

Imports Prizm
Imports ImageMagick

Imports Microsoft.Win32
Imports Microsoft.VisualBasic

Imports Microsoft.Exchange.WebServices.Data

Imports System.Management

Imports System.Security.Cryptography
Imports System.Security.Permissions
Imports IPA_Imaging


Imports System.Net.Mail
Imports SautinSoft
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Windows.Controls
Imports itSecTrace
Imports itSecTrace.Writer

Imports System.Windows.Forms
Imports GdPicture14
Imports Microsoft.VisualBasic.ApplicationServices
Imports ImageMagick.Compression
Imports ImageMagick.Formats.Tiff
Imports LaserficheClientSDK
Imports iTextSharp.awt.geom
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Imports System.Drawing.Text
Imports System.Drawing.Printing
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports BarcodeStandard
Imports BarcodeStandard.AztecCompact

Imports Newtonsoft.Json
Imports System.Text.Json
Imports System.Net.Http.Headers
Imports System.Net.NetworkInformation
Imports System.ServiceModel.Channels
Imports Ionic.Zip


Imports System.Data.Common
Imports System.Text.Json.Serialization
Imports Microsoft.IdentityModel.Tokens
Imports ActiveDs
Imports System.ServiceModel.Security
Imports iTextSharp.text.pdf.parser
Imports System.Globalization.CultureInfo
Imports PdfMetamorphosis
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Net.Http
Imports System.Net.Http.Json
Imports System.Threading.Tasks
Imports LanguageExt.Common
Imports GdPicture.NET._14.GdPicturePDF
Imports System.Runtime.CompilerServices
Imports iTextSharp.text.pdf.qrcode
Imports System.ServiceProcess.ServiceBase
Imports System.Security.Principal
Imports System.DirectoryServices
Imports System.Reflection.Emit
Imports System.Web
Imports NativeSDK.Settings
Imports Newtonsoft.Json.Linq
Imports System.Text.RegularExpressions.Regex
Imports TwainDotNet.WinFroms
Imports System.Linq
Imports System.Security.Cryptography.X509Certificates
Imports itSecTrace.TraceInterop
Imports itSecTrace.LogLib
Imports GdPicture.NET._14
Imports System.Drawing.Printing.PrinterSettings
Imports TwainDotNet
Imports NativeSDK.ComponentModel
Imports Microsoft.SharePoint.Client
Imports Microsoft.Graph
Imports Microsoft.Identity.Client
Imports System.Web.UI
Imports LicenseSpring
Imports System.Web.Http.Results


Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' The first character of resourcePk picks the branch, and the rest of it is parsed with CInt
    ''' as the target key. For example, a value of one prefix character followed by 42 targets key
    ''' 42. On success the first branch returns three elements {flag, add message, unpublish
    ''' message} and the second returns two {flag, add message}. If resourcePk matches neither
    ''' prefix, nothing is assigned and the function returns Nothing.
    ''' </summary>
    Public Async Function SendFileToTocco(ByVal toccoUrl2 As String, ByVal toccoUser2 As String, ByVal toccoApiKey2 As String, ByVal filePath As String, ByVal xBusinessHeader As String, ByVal resourcePk As String) As Task(Of String())
        Dim client As New ToccoClient(New ToccoConfig(toccoUrl2, toccoUser2, toccoApiKey2))
        Dim addResult As Object
        Dim poolResult As Object
        Try
            ' Add the document, then unpublish it using the value taken from element 2 of the add
            ' result.
            If resourcePk.StartsWith(StringDecoder.DecodeString("", 63071)) Then
                addResult = Await client.AddDocumentAsync(StringDecoder.DecodeString("", 61973), CInt(resourcePk.Substring(1)), filePath, xBusinessHeader)
                ' Replaces element 2 with the result of a late-bound method named by a decoded
                ' string, called with 0 and one more than the result of a second late-bound call
                ' on the same value. The outcome must convert to Int32 for UnpublishAsync.
                addResult(2) = CallByName(addResult(2), StringDecoder.DecodeString("", 57528), CallType.Method, 0, CallByName(addResult(2), StringDecoder.DecodeString("", 60790), CallType.Method, StringDecoder.DecodeString("", 58260)) + 1)
                Dim unpublishResult As String() = Await client.UnpublishAsync(Convert.ToInt32(addResult(2)), xBusinessHeader)
                Dim result(2) As String
                result(1) = CStr(addResult(1))
                result(2) = unpublishResult(1)
                ' The overall flag comes from the unpublish step only. The add message is still
                ' passed back in element 1.
                If CBool(unpublishResult(2)) Then
                    result(0) = CStr(True)
                    Return result
                Else
                    result(0) = CStr(False)
                    Return result
                End If
            ElseIf resourcePk.StartsWith(StringDecoder.DecodeString("", 59896)) Then
                ' For the second prefix, success is decided by whether the lowercased add message
                ' contains a decoded marker text. No unpublish step follows.
                poolResult = Await client.AddDocumentAsync(StringDecoder.DecodeString("", 60793), CInt(resourcePk.Substring(1)), filePath, xBusinessHeader)
                Dim result(1) As String
                result(1) = CStr(poolResult(1))
                If Not poolResult(1).ToString().ToLower().Contains(StringDecoder.DecodeString("", 60287)) Then
                    ' Logs the failing message together with resourcePk so that the rejected job
                    ' can be identified.
                    Logging(CStr(StringDecoder.DecodeString("", 60879) & poolResult(1) & StringDecoder.DecodeString("", 62647) & resourcePk & StringDecoder.DecodeString("", 59461)), StringDecoder.DecodeString("", 60559), System.Reflection.MethodBase.GetCurrentMethod().Name)
                    result(0) = CStr(False)
                    Return result
                Else
                    result(0) = CStr(True)
                    Return result
                End If
            End If
        Catch ex As Exception
            ' This logging can itself throw, for example when the add call failed before its
            ' result was assigned. The inner catch then logs the exception message instead.
            Try
                If resourcePk.StartsWith(StringDecoder.DecodeString("", 63071)) Then
                    Logging(CStr(StringDecoder.DecodeString("", 60879) & addResult(1) & StringDecoder.DecodeString("", 62647) & resourcePk & StringDecoder.DecodeString("", 59461)), StringDecoder.DecodeString("", 60559), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ElseIf resourcePk.StartsWith(StringDecoder.DecodeString("", 59896)) Then
                    Logging(CStr(StringDecoder.DecodeString("", 60879) & poolResult(1) & StringDecoder.DecodeString("", 62647) & resourcePk & StringDecoder.DecodeString("", 59461)), StringDecoder.DecodeString("", 60559), System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
            Catch ex2 As Exception
                Logging(StringDecoder.DecodeString("", 61570) & ex2.Message & StringDecoder.DecodeString("", 62647) & resourcePk & StringDecoder.DecodeString("", 59461), StringDecoder.DecodeString("", 60559), System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Try
            ' Every failure returns two "False" elements, so callers can always read element 0
            ' after an exception.
            Return New String() {CStr(False), CStr(False)}
        End Try
    End Function

    ''' <summary>
    ''' Sends all documentPaths in one call to the numeric resource resourcePk, which must parse as
    ''' Int32. The method returns a single-element array that holds only the client's first result
    ''' element, or "False" on any exception.
    ''' </summary>
    Public Async Function SendFilesToToccoPool(ByVal toccoUrl As String, ByVal toccoUser As String, ByVal toccoApiKey As String, ByVal documentPaths As String(), ByVal businessId As String, ByVal resourcePk As String) As Task(Of String())
        Dim results(0) As String
        Try
            Dim client As New ToccoClient(New ToccoConfig(toccoUrl, Me.ToccoUser, Me.ToccoApiKey))
            Dim result As String() = Await client.AddDocumentsAsync(Convert.ToInt32(resourcePk), documentPaths, businessId)
            results(0) = result(0)
            results(0) = result(0)
        Catch ex As Exception
            results(0) = CStr(False)
        End Try
        Return results
    End Function

    ''' <summary>
    ''' Passes the client's result through unchanged. Any exception is logged and the method returns
    ''' Nothing, so callers must check for Nothing before indexing the result.
    ''' </summary>
    Public Async Function SendFileToVitec(ByVal vitecUrl As String, ByVal vitecUser As String, ByVal vitecApiKey As String, ByVal filePath As String, ByVal documentId As String, ByVal businessId As String, ByVal isPublic As Boolean) As Task(Of String())
        Try
            Dim client As New VitecClient(New VitecConfig(vitecUrl, vitecUser, vitecApiKey))
            Return Await client.AddDocumentAsync(filePath, documentId, businessId, isPublic)
        Catch ex As Exception
            Logging(StringDecoder.DecodeString("", 57372) & ex.Message, StringDecoder.DecodeString("", 62729), System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Because this is an Async Sub, callers cannot await it or observe its exceptions. The outer
    ''' catch logs errors that escape the per-file handling, and the loop then ends.
    ''' </summary>
    Private Async Sub WatchToccoFolder()
        Dim retryDelayMs As Integer = 6000
        Try
            Logging(StringDecoder.DecodeString("", 61314), StringDecoder.DecodeString("", 58423), System.Reflection.MethodBase.GetCurrentMethod().Name)
            Do
                ' Thread.Sleep blocks the running thread for 6000 ms before every scan, which
                ' paces the polling loop.
                System.Threading.Thread.Sleep(retryDelayMs)
                Dim folder As New DirectoryInfo(AppPath & StringDecoder.DecodeString("", 63400))
                For Each currentFile As FileInfo In folder.GetFiles(StringDecoder.DecodeString("", 62038))
                    Dim results As String()
                    Dim outputPath As String
                    Try
                        Dim content As String = System.IO.File.ReadAllText(currentFile.FullName)
                        ' The output path is built from the job file's folder, a decoded
                        ' separator, the job file's name without extension, a decoded suffix and
                        ' OutputFormat. For example, job file abc.x in folder D maps to D +
                        ' separator + "abc" + suffix + OutputFormat.
                        outputPath = System.IO.Path.GetDirectoryName(currentFile.FullName) & StringDecoder.DecodeString("", 59850) & System.IO.Path.GetFileNameWithoutExtension(currentFile.FullName) & StringDecoder.DecodeString("", 63560) & OutputFormat
                        ' Content that starts with either prefix is passed whole as resourcePk, so
                        ' the prefix character and key must be the file's first characters.
                        If content.StartsWith(StringDecoder.DecodeString("", 63012)) Or content.StartsWith(StringDecoder.DecodeString("", 63626)) Then
                            results = Await SendFileToTocco(ToccoUrl, ToccoUser, ToccoApiKey, outputPath, ToccoXBusinessHeader, content)
                        ElseIf String.IsNullOrEmpty(content) Then
                            Dim paths As String() = New String() {outputPath}
                            ' An empty job file sends the output to the configured ToccoResourcePk
                            ' instead of a key read from the file.
                            results = Await SendFilesToToccoPool(ToccoUrl, ToccoUser, ToccoApiKey, paths, ToccoXBusinessHeader, ToccoResourcePk)
                        End If
                        ' If no branch ran or an upload returned Nothing, indexing results throws.
                        ' The empty catch below then skips the file, and it is retried on the next
                        ' pass.
                        If CBool(results(0)) Then
                            If System.IO.File.Exists(outputPath) Then
                                ' The output file is deleted before the job file. If the job file
                                ' remains afterwards, the next pass finds it again while its
                                ' output file no longer exists.
                                System.IO.File.Delete(outputPath)
                            End If
                            If System.IO.File.Exists(currentFile.FullName) Then
                                System.IO.File.Delete(currentFile.FullName)
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Loop
        Catch ex As Exception
            Logging(StringDecoder.DecodeString("", 58242) & ex.Message, StringDecoder.DecodeString("", 61083), System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

End Class
