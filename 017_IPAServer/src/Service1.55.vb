' Part of a Windows service class that post-processes files in place. It looks up replacement
' values in a comma-separated exchange file, keyed by a slice of the input string. It renders PDF
' pages to JPEG or other image files beside the source and then deletes the source, and it signs a
' PDF through an external routine that writes a "-copy" file which is then moved over the
' original. It also removes PDF pages whose text matches up to three start/end marker pairs and
' sets the NTFS owner of a file and, optionally, its folder. Every routine catches its own
' exceptions and logs them instead of rethrowing, relying on class fields such as
' dataExchangerEnabled, DPIConvert2TIF, oGdPictureImaging, the ds* signature settings and
' ChangeFolderOwner.
Imports System.IO
Imports System.Net.Mail
Imports System.Reflection
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Policy
Imports System.Text.RegularExpressions
Imports System.Threading
Imports GdPicture14
Imports HiQPdf
Imports Newtonsoft.Json
Imports SautinSoft
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports System.Security.Permissions
Imports pelvozo.logging
Imports System.DirectoryServices
Imports System.Reflection.Emit

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    '***************************************
    'DEFINE the the Class GLOBAL VARIABLES
    '***************************************

    Public Function ExchangeASCI(ByVal db As String, ByVal strvar As String, ByVal Splity0 As Single, ByVal Splity1 As Single)
        ' Returns the second field of the exchange-file row whose first field equals a slice of
        ' strvar, or the input unchanged when the exchanger is off, the file is missing or nothing
        ' matches.
        Dim strValueToReturn As String = ""
        Try
            ' Seeding the result with the whole input means every early exit, including the
            ' disabled check and the outer Catch, hands back the original string rather than an
            ' empty one.
            strValueToReturn = strvar
            ' The loop body runs exactly once; it exists only so that Exit Do can skip to the
            ' closing log when the file is missing.
            Do While 1 = 1
                ' Exit Try jumps past the closing log straight to the final Return, which yields
                ' the original input.
                If Not dataExchangerEnabled Then Exit Try
                Logging("Starting with [" + strvar + "] to be checked against [" + CStr(Splity0) + "] and [" + CStr(Splity1) + "]", "CTRmRKQEQ4QQn", System.Reflection.MethodBase.GetCurrentMethod().Name)
                If Not System.IO.File.Exists(db) Then Exit Do
                Dim DBSweeperReader As System.IO.StreamReader = New System.IO.StreamReader(db)
                ' Both bounds are clamped to the input length so that the Substring calls below
                ' cannot run past the end of the string.
                If strvar.Length < Splity0 Then Splity0 = strvar.Length
                If strvar.Length < Splity1 Then Splity1 = strvar.Length
                ' Slice rules: Splity1 = 0 keeps the first Splity0 characters, Splity0 = 0 keeps
                ' the last Splity1 characters, otherwise a 1-based inclusive range is taken. For
                ' "ABCDEFG": (3,0) gives "ABC", (0,2) gives "FG", and (2,4) gives Substring(1,3) =
                ' "BCD".
                If Splity1 = 0 Then
                    strvar = strvar.Substring(0, Splity0)
                Else
                    If Splity0 = 0 Then
                        strvar = strvar.Substring(strvar.Length - Splity1)
                    Else
                        strvar = strvar.Substring(Splity0 - 1, Splity1 - Splity0 + 1)
                    End If
                End If
                Logging("Checking against: " + strvar, "CTRmRKQEQ4QQn", System.Reflection.MethodBase.GetCurrentMethod().Name)
                While (Not DBSweeperReader.EndOfStream)
                    ' Rows are split on every comma, so only the first two fields count. A row
                    ' with fewer than two fields throws on index 1, and the inner Catch silently
                    ' skips it.
                    Dim dbrowelements() As String = DBSweeperReader.ReadLine().Split(",")
                    Try
                        Logging("Splitting [" + dbrowelements(0) + "] and [" + dbrowelements(1), "CTRmRKQEQ4QQn", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        ' Comparison is exact and case-sensitive. Scanning continues after a hit,
                        ' so when several rows share the key, the last one wins.
                        If String.Equals(dbrowelements(0), strvar) Then
                            strValueToReturn = dbrowelements(1)
                            Logging("Match Found as: " + strValueToReturn, "CTRmRKQEQ4QQn", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        End If
                    Catch ex As Exception
                    End Try
                End While
                DBSweeperReader.Close()
                Exit Do
            Loop
            Logging("Ending with exchanged value as: " + strValueToReturn, "CTRmRKQEQ4QQn", System.Reflection.MethodBase.GetCurrentMethod().Name)
        Catch ex As Exception
            ' The outer Catch returns whatever was stored so far: the original input, or a value
            ' already matched before the failure.
            Logging("ERROR WHILE RETRIEVING DATA FROM EXCHANGER DB --> " + ex.Message, "nQFNIIqMR0QPJE1R15CQVCSMPL1KKMCREU1Q4Q1EQ0UIUX1", System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return strValueToReturn
        End Try
        ' The result is empty only when the input was empty or the matching row had an empty
        ' second field; in that case the extracted slice is returned instead.
        If strValueToReturn <> "" Then
            Return strValueToReturn
        Else
            Return strvar
        End If
    End Function

#Region "Conversion Functionality in IPA_Server"
    'Creare immagine JPG
    Public Sub CreateJPGfromPDF(ByVal FileToProcess As String)
        Try
            ' Output images go into the source's folder, and the source PDF is deleted only after
            ' every page has been written.
            Logging("Starting conversion of file to JPEG: " + FileToProcess, "JKLJEHBLNUOOC1", System.Reflection.MethodBase.GetCurrentMethod().Name)

            ' The Using block disposes the PDF object even when rendering throws.
            Using oGdPictureDocument As New GdPicture14.GdPicturePDF
                Dim JPGPage As Integer

                oGdPictureDocument.LoadFromFile(FileToProcess, False)
                Dim pageCount As Integer = oGdPictureDocument.GetPageCount()
                ' A one-page PDF becomes <name>.jpg. Longer PDFs get one file per page with a
                ' 1-based suffix, so C:\in\doc.pdf with 3 pages yields doc-page-1.jpg through
                ' doc-page-3.jpg.
                If pageCount = 1 Then
                    'Trasformazione SINGOLA pagina
                    oGdPictureDocument.SelectPage(1)
                    ' Pages are rendered at the DPIConvert2TIF resolution, and the returned image
                    ' ID is saved through the shared oGdPictureImaging instance.
                    JPGPage = oGdPictureDocument.RenderPageToGdPictureImage(Me.DPIConvert2TIF, True)
                    oGdPictureImaging.SaveAsJPEG(JPGPage, System.IO.Path.GetDirectoryName(FileToProcess) + "\" + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + ".jpg")
                Else
                    Logging("Multipage Start - Saving to single pages.", "JKLJEHBLNUOOC1", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    'Trasformazione MULTI-PAGINA
                    For idx As Integer = 1 To pageCount
                        oGdPictureDocument.SelectPage(idx)
                        JPGPage = oGdPictureDocument.RenderPageToGdPictureImage(Me.DPIConvert2TIF, True)
                        oGdPictureImaging.SaveAsJPEG(JPGPage, System.IO.Path.GetDirectoryName(FileToProcess) + "\" + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + "-page-" + CStr(idx) + ".jpg")
                    Next
                End If
                oGdPictureDocument.CloseDocument()
            End Using
            ' Deletion is reached only when loading and every save succeeded; any exception before
            ' this line leaves the source PDF in place. A zero-page PDF falls into the multipage
            ' branch, writes nothing and is still deleted.
            System.IO.File.Delete(FileToProcess)
        Catch ex As Exception
            Logging("ERROR: " + ex.Message, "JKLJEHBLNUOOC1", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Sub CreateImagefromPDF(ByVal FileToProcess As String, ByVal _OutputFormat As String)
        Try
            ' Same flow as CreateJPGfromPDF, but the image type is chosen by _OutputFormat.
            Logging("Starting conversion of file to image: " + FileToProcess, "QPCNUKERKQRY1", System.Reflection.MethodBase.GetCurrentMethod().Name)
            'conversion from PDF to single pages image file ( NO TIFF Multipage Conversion )
            Using oGdPictureDocument As New GdPicture14.GdPicturePDF
                Dim imageID As Integer

                oGdPictureDocument.LoadFromFile(FileToProcess, False)
                Dim pageCount As Integer = oGdPictureDocument.GetPageCount()

                If pageCount = 1 Then
                    'trasfomra in immagine una sola pagina
                    oGdPictureDocument.SelectPage(1)
                    imageID = oGdPictureDocument.RenderPageToGdPictureImage(Me.DPIConvert2TIF, True)
                    ' Matching is exact and case-sensitive against "GIF", "BMP", "PNG" and "WMF".
                    ' Any other value writes no image, yet the source is still deleted at the end.
                    Select Case _OutputFormat
                        Case "GIF"
                            oGdPictureImaging.SaveAsGIF(imageID, System.IO.Path.GetDirectoryName(FileToProcess) + "\" + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + ".gif")
                        Case "BMP"
                            oGdPictureImaging.SaveAsBMP(imageID, System.IO.Path.GetDirectoryName(FileToProcess) + "\" + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + ".bmp")
                        Case "PNG"
                            oGdPictureImaging.SaveAsPNG(imageID, System.IO.Path.GetDirectoryName(FileToProcess) + "\" + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + ".png")
                        Case "WMF"
                            oGdPictureImaging.SaveAsWMF(imageID, System.IO.Path.GetDirectoryName(FileToProcess) + "\" + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + ".wmf")
                        Case Else
                    End Select
                Else
                    Logging("Multipage Start - Saving to single pages.", "QPCNUKERKQRY1", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    'Trasformazione MULTI-PAGINA
                    For idx As Integer = 1 To pageCount
                        oGdPictureDocument.SelectPage(idx)
                        imageID = oGdPictureDocument.RenderPageToGdPictureImage(Me.DPIConvert2TIF, True)
                        Select Case _OutputFormat
                            Case "GIF"
                                oGdPictureImaging.SaveAsGIF(imageID, System.IO.Path.GetDirectoryName(FileToProcess) + "\" + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + "-page-" + CStr(idx) + ".gif")
                            Case "BMP"
                                oGdPictureImaging.SaveAsBMP(imageID, System.IO.Path.GetDirectoryName(FileToProcess) + "\" + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + "-page-" + CStr(idx) + ".bmp")
                            Case "PNG"
                                oGdPictureImaging.SaveAsPNG(imageID, System.IO.Path.GetDirectoryName(FileToProcess) + "\" + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + "-page-" + CStr(idx) + ".png")
                            Case "WMF"
                                oGdPictureImaging.SaveAsWMF(imageID, System.IO.Path.GetDirectoryName(FileToProcess) + "\" + System.IO.Path.GetFileNameWithoutExtension(FileToProcess) + "-page-" + CStr(idx) + ".wmf")
                            Case Else
                        End Select
                    Next
                End If
                oGdPictureDocument.CloseDocument()
            End Using
            ' The source is removed whether or not a recognised format produced any output.
            System.IO.File.Delete(FileToProcess)
        Catch ex As Exception
            Logging("ERROR: " & ex.Message, "CAQQEotK1PPQxULJIO1CQPDQQEJEUQ1M5N'*ASkRJEpMKMQXULJIO'", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

#End Region

#Region "DIGITAL SIGNATURE"

    Private Sub SignPdfFile(ByVal FileToProcess As String)
        Try
            ' Signing never writes straight into the source; the signed result goes to a sibling
            ' "-copy" file that replaces the original only on success.
            Logging("Starting processing file: " + FileToProcess, "xQkNIPUSQPD1", System.Reflection.MethodBase.GetCurrentMethod().Name)

            Dim oResult As pelvozo.logging.OperationalResult(Of String)

            ' All signature settings come from the class's ds* fields, and the second-to-last
            ' argument is the output path FileToProcess & "-copy".
            oResult = zalratec.gd_routines.DigiSignPDF(FileToProcess, dsPfxFile, dsSignaturePassword, dsSignerName, dsReason, dsLocation, dsContactInfo, dsSignatureWithStamp, dsValidationMark, dsImageSignature, dsCertificationLevel, dsDestYBottomLeft, dsDestXBottomLeft, dsHeight, dsWidth, FileToProcess & "-copy", "SIGNATURE_OPTION", "", "", "", 0)
            ' Both the error flag and the exception flag must be clear before the original is
            ' replaced.
            If Not oResult.HasError And Not oResult.HasException Then
                If System.IO.File.Exists(FileToProcess & "-copy") Then
                    ' The move overwrites the original. When no copy was produced, the original
                    ' stays as it was, although the ending message is still logged.
                    My.Computer.FileSystem.MoveFile(FileToProcess & "-copy", FileToProcess, True)
                End If
                Logging("Ending processing file", "xQkNIPUSQPD1", System.Reflection.MethodBase.GetCurrentMethod().Name)
            Else
                ' On failure the original file is untouched, and both result messages are logged
                ' together.
                Logging("ERROR on  Signature pdf: " & oResult.ResultMessage & oResult.ExceptionMessage, "D05252525525')", System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        Catch ex As Exception
            Logging("ERROR on addingSignature pdf: " + ex.Message, "D05252525525')", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
#End Region

#Region "Delete blank Page(s)"
    ''' <summary>
    ''' Deletes pages whose text yields non-empty results from TextExtraction for every configured
    ''' marker pair. The file itself is deleted when its only page, or every page, is removed.
    ''' </summary>
    Private Sub RemovePagesMatchingText(ByVal pdfFileName As String,
                             ByVal firstCharString_word1 As String,
                             ByVal lastCharString_word1 As String,
                             ByVal firstCharString_word2 As String,
                             ByVal lastCharString_word2 As String,
                             ByVal firstCharString_word3 As String,
                             ByVal lastCharString_word3 As String)

        Try
            Logging("Starting removing blank pages from: " + pdfFileName + " - first word = " + firstCharString_word1 + " - " + firstCharString_word2 + " - " + firstCharString_word3, "GIanuVmD3MYjAYjAL5QlQ3')", System.Reflection.MethodBase.GetCurrentMethod().Name)

            Using oGdPictureDocument As New GdPicture14.GdPicturePDF
                Dim OpAllowed As Boolean
                Dim pageText As String

                Dim textFirstCharWord1 As String
                Dim textLastCharWord1 As String
                Dim textFirstCharWord3 As String

                ' Page indexes used with SelectPage and DeletePage are 1-based.
                oGdPictureDocument.LoadFromFile(pdfFileName, True)

                Dim pageCount As Integer = oGdPictureDocument.GetPageCount()

                Dim deletedPages As Boolean = False
                For idx As Integer = 1 To pageCount
                    oGdPictureDocument.SelectPage(idx)
                    pageText = oGdPictureDocument.GetPageText()

                    ' Each pair is probed on every page; only whether the result is empty matters
                    ' below.
                    textFirstCharWord1 = TextExtraction(pageText, firstCharString_word1, lastCharString_word1, True)
                    textLastCharWord1 = TextExtraction(pageText, firstCharString_word2, lastCharString_word2, True)
                    textFirstCharWord3 = TextExtraction(pageText, firstCharString_word3, lastCharString_word3, True)

                    ' Each configured later pair overrides the earlier decision and demands all
                    ' hits so far. With pairs 1 and 2 set, a page that hits pair 1 but not pair 2
                    ' is kept.
                    OpAllowed = False
                    If Not String.IsNullOrEmpty(firstCharString_word1) And Not String.IsNullOrEmpty(textFirstCharWord1) Then
                        OpAllowed = True
                    End If

                    If Not String.IsNullOrEmpty(firstCharString_word2) Then
                        If Not String.IsNullOrEmpty(textFirstCharWord1) And Not String.IsNullOrEmpty(textLastCharWord1) Then
                            OpAllowed = True
                        Else
                            OpAllowed = False
                        End If
                    End If

                    If Not String.IsNullOrEmpty(firstCharString_word3) Then
                        If Not String.IsNullOrEmpty(textFirstCharWord1) And Not String.IsNullOrEmpty(textLastCharWord1) And Not String.IsNullOrEmpty(textFirstCharWord3) Then
                            OpAllowed = True
                        Else
                            OpAllowed = False
                        End If
                    End If

                    ' Pages are deleted one by one only in multi-page documents; a single-page
                    ' document is handled after the loop.
                    If pageCount > 1 Then
                        If OpAllowed = True Then
                            oGdPictureDocument.DeletePage(idx)
                            ' Stepping idx back makes the next iteration re-examine the page that
                            ' shifted into the deleted page's position.
                            idx = idx - 1
                            deletedPages = True
                        End If
                    End If
                Next
                ' For a one-page file, OpAllowed still holds that page's verdict, so a matching
                ' single page deletes the whole file.
                If pageCount = 1 And OpAllowed = True Then System.IO.File.Delete(pdfFileName)
                ' Recounting after the loop tells whether any pages remain.
                pageCount = oGdPictureDocument.GetPageCount

                ' Every page matched and was removed, so the file is deleted instead of being
                ' saved empty.
                If pageCount = 0 Then System.IO.File.Delete(pdfFileName)
                If deletedPages = True And pageCount > 0 Then
                    ' The result is saved to a sibling ".pdf" path, and the document is closed
                    ' before that file is moved over the source. When no page was deleted, the
                    ' source file is never rewritten.
                    oGdPictureDocument.SaveToFile(pdfFileName + ".pdf")
                    oGdPictureDocument.CloseDocument()
                    If System.IO.File.Exists(pdfFileName + ".pdf") Then My.Computer.FileSystem.MoveFile(pdfFileName + ".pdf", pdfFileName, True)
                End If
            End Using

            Logging("Ending removing blank pages", "GIanuVmD3MYjAYjAL5QlQ3')", System.Reflection.MethodBase.GetCurrentMethod().Name)
        Catch ex As Exception
            Logging("ERROR: " + ex.Message, "QlQ3XltPXUQlQ3XUQlQ3XQ/'ICkL31", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
#End Region

#Region "SET FILE OWNER"
    Public Sub SetFileOwner(ByVal FileToProcess As String, ByVal TheUsername As String)
        'This procedure is required since we have to changge the owner of the file from the SYSTEM IdentityReference to the UserName
        'This is required since the access procedure is able to access to the resource only if under my control
        Try
            ' The account name is resolved only when the security descriptor is applied, so an
            ' unknown user surfaces as an exception in the Catch below.
            Dim user As System.Security.Principal.IdentityReference = New System.Security.Principal.NTAccount(TheUsername)
            Logging("Changing the file owner to [" + TheUsername + "] - FILE = " + FileToProcess, "JYPjB^", System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' Get the current ACL of the files objects -- each specifying their owner.
            ' Set their owner to the user appropriately.
            ' Commit their ACL (with the new owner) changes.

            Dim fs As New FileSecurity
            ' The new FileSecurity carries only an owner, so applying it changes the owner and
            ' leaves the file's existing access rules untouched.
            fs.SetOwner(user)

            Dim fInfo = New FileInfo(FileToProcess)
            ' Assigning ownership to another account needs suitable rights for the service's
            ' account; without them this call throws and the folder step is skipped.
            fInfo.SetAccessControl(fs)
            Logging("Changing the folder owner", "JYPjB^", System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' The folder changed is the directory containing the file, and it is changed only when
            ' ChangeFolderOwner is set.
            If ChangeFolderOwner Then
                Dim ds As New DirectorySecurity
                ds.SetOwner(user)

                Dim dsInfo = New DirectoryInfo(System.IO.Path.GetDirectoryName(FileToProcess))
                dsInfo.SetAccessControl(ds)

                Logging("The file and the folder ownership are modified correctly", "JYPjB^", System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If

        Catch ex As Exception
            ' Any failure stops the remaining steps, so a failed file change also leaves the
            ' folder owner as it was.
            Logging("ERROR DURING CHANGING OWNER: " + ex.Message, "38276547269197558167359646576643829298", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

#End Region


End Class
