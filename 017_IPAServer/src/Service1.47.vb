' Service-side helpers that pull data from an import file and its companion files into shared
' fields, and that read or rewrite PDFs through GdPicture. InterpretSTRING loads a text file into
' xmlContent and fills _Meta1 to _Meta15 from the capture groups of a configured pattern.
' InterpretXXY fills the MailOriginal fields from a same-named .csv in TempPath. GetTextOfFile
' joins per-page PDF text, and SetPDFSettings stamps PDF metadata from the PDFTitle, PDFAuthor,
' PDFSubject and PDFKeywords fields. Each method catches and only logs its own exceptions, so a
' failure shows up only as unchanged fields or empty text.
Imports System.Text.RegularExpressions
Imports GdPicture14
Imports SautinSoft
Imports System.IO
Imports Newtonsoft.Json
Imports System.Text
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports System.Reflection
Imports System.Security.Cryptography.SHA1

Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text.Encoding


Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase



    ''' <summary>
    ''' Reads ImportfileName as UTF-8 text and copies the capture groups of the first match of
    ''' SearchRegEx into the shared _Meta1 to _Meta15 fields.
    ''' </summary>
    Sub InterpretSTRING(ImportfileName As String, SearchRegEx As String)
        Try
            ' When ReadSTRING is False nothing runs, so xmlContent and the _Meta fields keep
            ' whatever an earlier call left in them.
            If ReadSTRING = True Then
                Logging("Start File: " + ImportfileName, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                Dim _fileContent As String = System.IO.File.ReadAllText(ImportfileName, Encoding.UTF8)
                ' The whole content goes into xmlContent before matching, so it is set even when
                ' the pattern finds nothing.
                xmlContent = _fileContent
                Logging("Content: " + Left(_fileContent, 10), "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                Logging("Content: " + _fileContent, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                Logging("Get SearchRegEx: " + SearchRegEx, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                Dim rToken As Regex
                Dim rToken2 As Regex
                Dim strRegEx As String
                ' The search pattern arrives wrapped in marker text, which is stripped before
                ' compiling, e.g. "§§BEGIN Search§§Nr: (\d+)§§END Search§§" becomes "Nr: (\d+)".
                strRegEx = SearchRegEx.Replace("§§BEGIN Search§§", "").Replace("§§END Search§§", "")

                rToken = New Regex(strRegEx)
                ' Without a match the _Meta fields are left untouched rather than cleared; only
                ' the first match is ever used.
                If rToken.Match(_fileContent).Success = True Then

                    Logging("Search for Tokens: " + SearchRegEx.Replace("§§BEGIN Search§§", "").Replace("§§END Search§§", ""), "", System.Reflection.MethodBase.GetCurrentMethod.Name)

                    rToken2 = rToken
                    Dim myMatch2 As System.Text.RegularExpressions.Match = rToken2.Match(_fileContent)

                    Logging("Found Token: " + myMatch2.Groups(1).Value + " " + myMatch2.Groups(2).Value + " " + myMatch2.Groups(3).Value + " " + myMatch2.Groups(4).Value + " " + myMatch2.Groups(5).Value + " " + myMatch2.Groups(6).Value + " " + myMatch2.Groups(7).Value + " " + myMatch2.Groups(8).Value + " " + myMatch2.Groups(9).Value + " " + myMatch2.Groups(10).Value + " " + myMatch2.Groups(11).Value + " " + myMatch2.Groups(12).Value + " " + myMatch2.Groups(13).Value + " " + myMatch2.Groups(14).Value + " " + myMatch2.Groups(15).Value, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    ' Asking for a group number the pattern does not define yields an empty Value
                    ' in .NET, so a pattern with three groups sets _Meta4 to _Meta15 to "".
                    _Meta1 = myMatch2.Groups(1).Value
                    _Meta2 = myMatch2.Groups(2).Value
                    _Meta3 = myMatch2.Groups(3).Value
                    _Meta4 = myMatch2.Groups(4).Value
                    _Meta5 = myMatch2.Groups(5).Value
                    _Meta6 = myMatch2.Groups(6).Value
                    _Meta7 = myMatch2.Groups(7).Value
                    _Meta8 = myMatch2.Groups(8).Value
                    _Meta9 = myMatch2.Groups(9).Value
                    _Meta10 = myMatch2.Groups(10).Value
                    _Meta11 = myMatch2.Groups(11).Value
                    _Meta12 = myMatch2.Groups(12).Value
                    _Meta13 = myMatch2.Groups(13).Value
                    _Meta14 = myMatch2.Groups(14).Value
                    _Meta15 = myMatch2.Groups(15).Value

                    Logging("Meta1: " + _Meta1, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Logging("Meta2: " + _Meta2, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Logging("Meta3: " + _Meta3, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Logging("Meta4: " + _Meta4, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Logging("Meta5: " + _Meta5, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Logging("Meta6: " + _Meta6, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Logging("Meta7: " + _Meta7, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Logging("Meta8: " + _Meta8, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Logging("Meta9: " + _Meta9, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Logging("Meta10: " + _Meta10, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Logging("Meta11: " + _Meta11, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Logging("Meta12: " + _Meta12, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Logging("Meta13: " + _Meta13, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Logging("Meta14: " + _Meta14, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    Logging("Meta15: " + _Meta15, "", System.Reflection.MethodBase.GetCurrentMethod.Name)

                End If
                Logging("Done File: " + ImportfileName, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
            End If
        Catch ex As Exception
            ' An invalid pattern throws from the Regex constructor and lands here, where it is
            ' only logged.
            Logging("" + ex.Message.ToString, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub


    ''' <summary>
    ''' Loads the original mail sender, receiver and two subject lines saved beside an import file
    ''' into the shared MailOriginal fields.
    ''' </summary>
    Sub InterpretXXY(ImportfileName As String)
        Try
            Logging("Start File: " + ImportfileName, "", System.Reflection.MethodBase.GetCurrentMethod.Name)

            ' The companion file shares the import's base name in TempPath, e.g.
            ' "C:\in\scan01.pdf" with TempPath "C:\tmp" gives "C:\tmp\scan01.csv".
            Dim pathToSaveErrorFile As String = TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName).ToString & ".csv"

            ' With no companion file the MailOriginal fields keep their previous values.
            If System.IO.File.Exists(pathToSaveErrorFile) Then
                Dim objReader As New StreamReader(pathToSaveErrorFile)

                ' Lines are read in fixed order (sender, receiver, subject, second subject);
                ' ReadLine returns Nothing past the end, so a two-line file leaves both subjects
                ' Nothing.
                MailOriginalSender = objReader.ReadLine
                MailOriginalReceiver = objReader.ReadLine
                Try
                    MailOriginalSubject = objReader.ReadLine
                Catch ex As Exception

                End Try

                Try
                    MailOriginalSubject2 = objReader.ReadLine
                Catch ex As Exception

                End Try

                objReader.Close()
                objReader.Dispose()

            End If


            Logging("Done File: " + ImportfileName, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex As Exception
            Logging("" + ex.Message.ToString, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the text of every page of a PDF joined into one string, or "" when the file cannot
    ''' be loaded or an error occurs.
    ''' </summary>
    Public Function GetTextOfFile(FileToProcess As String)

        Dim fileText As String = ""
        Try
            Logging("Start Checking File for Text: " + FileToProcess, "", System.Reflection.MethodBase.GetCurrentMethod.Name)

            Using gdPictureDocument As New GdPicturePDF()

                Dim status As GdPictureStatus = gdPictureDocument.LoadFromFile(FileToProcess, False)
                ' On any status other than OK the page loop is skipped and fileText stays "".
                If status = GdPictureStatus.OK Then
                    Dim pageCount As Integer = gdPictureDocument.GetPageCount()

                    ' GdPicture page numbers start at 1, so the loop runs from 1 to pageCount
                    ' inclusive.
                    For i = 1 To pageCount
                        gdPictureDocument.SelectPage(i)
                        Dim pageText As String = gdPictureDocument.GetPageText()

                        fileText += pageText & vbNewLine

                        ' The configured separator is added only outside AI batch mode, e.g. two
                        ' pages with separator "---" give "p1", newline, "---", newline, "p2",
                        ' newline, "---", newline.
                        If ExtractTextAsMetafilePageSeperator <> "" AndAlso AiBatchEnabled = False Then
                            fileText += ExtractTextAsMetafilePageSeperator & vbNewLine
                        End If


                        ' In AI batch mode each page instead ends with "~~" after its newline,
                        ' e.g. "p1", newline, "~~p2", newline, "~~", which gives the caller a
                        ' fixed page boundary to split on.
                        If AiBatchEnabled = True Then
                            fileText += "~~"
                        End If

                    Next

                    gdPictureDocument.CloseDocument()

                End If

            End Using

            Logging("Text Found:", "", System.Reflection.MethodBase.GetCurrentMethod.Name)
            Logging(fileText, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch ex As Exception
            Logging("" + ex.Message.ToString, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
        Return fileText
    End Function

    ''' <summary>
    ''' Overwrites the title, author, subject, keywords and creator metadata of a PDF in place.
    ''' </summary>
    Public Sub SetPDFSettings(Filetoprocess As String)
        Try
            Logging("Working on File " + Filetoprocess, "", System.Reflection.MethodBase.GetCurrentMethod.Name)

            Using gdPictureDocument As New GdPicturePDF()
                Dim status As GdPictureStatus = gdPictureDocument.LoadFromFile(Filetoprocess, False)
                If status = GdPictureStatus.OK Then
                    gdPictureDocument.SetTitle(PDFTitle)
                    gdPictureDocument.SetAuthor(PDFAuthor)
                    gdPictureDocument.SetSubject(PDFSubject)
                    gdPictureDocument.SetKeywords(PDFKeywords)
                    gdPictureDocument.SetCreator("IPA")
                    ' The document was loaded from Filetoprocess, so it is saved to a separate
                    ' .tmp file and only moved over the original after CloseDocument has released
                    ' it.
                    gdPictureDocument.SaveToFile(Filetoprocess & ".tmp")
                    gdPictureDocument.CloseDocument()
                    If IO.File.Exists(Filetoprocess & ".tmp") Then
                        ' Moving with overwrite set to True replaces the original; if saving
                        ' produced no .tmp file, the original stays as it was.
                        My.Computer.FileSystem.MoveFile(Filetoprocess & ".tmp", Filetoprocess, True)
                    End If
                    Logging("Done - work on File " + Filetoprocess, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
            End Using
        Catch ex As Exception
            Logging("" + ex.Message.ToString, "", System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub
End Class
