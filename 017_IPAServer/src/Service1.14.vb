' Chooses a document template for an input file and embeds a side file into an output PDF, using
' settings and helpers kept elsewhere in the Service1 partial class. FindMatchingTemplate scans a
' text list of template lines and keeps the first line whose header and subject patterns both
' match the given search text. RankTemplateMatches instead runs OCR on the file, scores its header
' text against every stored template, and keeps the best one only if its derived confidence
' reaches the configured minimum. EmbedFileIntoPdf stands apart from these: it rewrites a PDF with
' another file embedded in it and then deletes that file.
Imports System.ServiceProcess
Imports System.Threading
Imports System.IO
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports LicenseSpring
Imports System.Net.Mail
Imports System.Timers
Imports Newtonsoft.Json
Imports ImageMagick
Imports System.Drawing.Imaging
Imports System.Drawing.Bitmap
Imports System.Drawing
Imports System.Management
Imports zalratecrive
Imports System.Drawing.Printing
Imports Microsoft.Office.Interop
Imports Microsoft.SharePoint.Client
Imports System.Security
Imports Azure.Storage.Blobs
Imports Azure
Imports pelvozo
Imports pelvozo.TemplateMananger
Imports pelvozo.MachineLearning


Partial Public Class Service1
    Inherits ServiceBase

#Region "Declarations"

#End Region
#Region "Timer processing"

    ''' <summary>
    ''' The first matching line wins. The result is that line with "TemplateHeader" removed, or an
    ''' empty string when nothing matches or the list can't be read. Each line is tab-separated:
    ''' field 0 is the template ID, field 1 the header pattern and field 2 the subject pattern.
    ''' </summary>
    Private Function FindMatchingTemplate(InputFilePath As String, FilePath As String, SearchText As String) As Object

        Dim TemplatesList() As String
        Dim TemplateClassification As String = ""

        Try

            Logging("Classify File: " & InputFilePath, LogLevel_DocumentProcessingsDeepTracing, Reflection.MethodBase.GetCurrentMethod().Name)

            Dim TemplateHeaderString As String = ""
            Dim TemplateSubjectString As String = ""

            ' Lines are split on carriage return only.
            TemplatesList = TemplateManagerAltStringDB.Split(Chr(13))

            For y = 0 To TemplatesList.Length - 1

                Dim TemplateHeader = TemplatesList(y)

                ' Errors on a single line are swallowed, so a malformed line is skipped instead of
                ' ending the scan, for example one with fewer than three tab fields.
                Try

                    If (TemplateHeader <> "") AndAlso IsNothing(TemplateHeader) = False Then

                        ' Replace removes every occurrence of the marker, not only the leading
                        ' one.
                        If TemplateHeader.StartsWith("TemplateHeader") Then TemplateHeader = TemplateHeader.Replace("TemplateHeader", "")


                        Dim TemplateHeaderSplit() = TemplateHeader.Split(Chr(9))

                        TemplateHeaderString = TemplateHeaderSplit(1)

                        ' The subject pattern is tested only after the header pattern matches, and
                        ' both are tested against the same search text.
                        If RegexMatch(SearchText, TemplateHeaderString, False) = True Then

                            Logging("Template Match: ", LogLevel_DocumentProcessingsDeepTracing, Reflection.MethodBase.GetCurrentMethod().Name)

                            TemplateSubjectString = TemplateHeaderSplit(2)

                            If RegexMatch(SearchText, TemplateSubjectString, False) = True Then
                                Logging("Subject Match: ", LogLevel_DocumentProcessingsDeepTracing, Reflection.MethodBase.GetCurrentMethod().Name)

                                Logging("Classify File: " & InputFilePath & " by TemplateID: " & TemplateHeaderSplit(0), LogLevel_DocumentProcessingsDeepTracing, Reflection.MethodBase.GetCurrentMethod().Name)

                                ' The whole stripped line is returned, so a caller can split it on
                                ' tabs again to read the ID and the patterns.
                                TemplateClassification = TemplateHeader

                                Exit For

                            End If

                        End If

                    End If


                Catch ex As Exception

                End Try

            Next

        Catch ex As Exception
            Logging("Template Search: " & ex.Message, LogLevel_Production, Reflection.MethodBase.GetCurrentMethod().Name)

        End Try

        Logging("Classify File: " & InputFilePath & " - Finished ...", LogLevel_DocumentProcessingsDeepTracing, Reflection.MethodBase.GetCurrentMethod().Name)

        Return TemplateClassification


    End Function


    ''' <summary>
    ''' Returns either an empty list or three entries: the template ID, the template name and a
    ''' confidence score capped at 100.
    ''' </summary>
    Private Function RankTemplateMatches(InputFilePath As String) As List(Of String)

        Dim Template As New List(Of String)

        Dim TemplateType As New List(Of String)

        Dim Similarity As Single

        Dim HeaderText As String

        Try

            HeaderText = ""

            Dim AutoOCR_Result = zalratec.OCR_routines.GetFileText(InputFilePath, AppPath & "OCR\", "", "", 300, True, 1, 3, 1.0, 1.0, 1.0)

            ' The header text is used only when OCR succeeds with exactly two result messages.
            ' Otherwise it stays empty and is still compared against every template.
            If AutoOCR_Result.Success = True AndAlso AutoOCR_Result.ResultMessages.Count = 2 Then

                HeaderText = AutoOCR_Result.ResultMessages(1)

            End If


            Dim AllTemplates = TemplateManagerRoutines.GetListOfTemplates(TemplateManagerTemplateDB)

            For Each OneTemplate In AllTemplates.ResultMessages

                Dim TemplateDetails = TemplateManagerRoutines.GetTemplateDetails(TemplateManagerTemplateDB, "id", OneTemplate)

                ' Templates with a similarity of 0.01 or lower are dropped. Each kept entry is
                ' encoded as "similarity|id|name".
                If DokumentenAehnlichkeitBerechnen.GetSimilarity(TemplateDetails.HeaderText, HeaderText) > 0.01 Then

                    TemplateType.Add(DokumentenAehnlichkeitBerechnen.GetSimilarity(TemplateDetails.HeaderText, HeaderText).ToString & "|" & TemplateDetails.TemplateID & "|" & TemplateDetails.TemplateName)

                End If

            Next

            ' The sort works on the text of the entries, so the last entry is the one whose
            ' similarity text sorts highest, and it is taken as the best match.
            TemplateType.Sort()

            Dim count As Integer = TemplateType.Count - 1

            If count > -1 Then

                Dim TemplateDetails() As String = TemplateType(count).ToString.Split("|")

                ' The similarity text is converted back to a Single. Both this conversion and the
                ' ToString above use the current culture.
                Similarity = TemplateDetails(0)

                ' Confidence maps similarity linearly onto 85 and up. A similarity of 0.5 gives
                ' 0.5*10+85 = 90, which passes a minimum of 90 but not one of 91.
                If (Similarity * 10) + 85 >= TemplateManagerMinimumConfidence Then

                    Template.Add(TemplateDetails(1))

                    Template.Add(TemplateDetails(2))

                    ' Scores above 100 are capped: a similarity of 1.6 would give 101 and is
                    ' stored as 100. The score goes into a string list, so it is stored as text.
                    If (Similarity * 10) + 85 <= 100 Then
                        Template.Add((Similarity * 10) + 85)
                    Else
                        Template.Add(100)
                    End If

                End If

            End If


        Catch ex As Exception

        End Try

        ' A failure during OCR or scoring is swallowed, so the list returned is normally empty.
        Return Template


    End Function

    ''' <summary>
    ''' Embeds the file at FieldValue into the PDF at FilePath, replaces FilePath in place and then
    ''' deletes FieldValue. Nothing happens unless OutputFormat is "PDF" and FilePath exists.
    ''' </summary>
    Private Sub EmbedFileIntoPdf(FilePath As String, FieldValue As String)

        Dim CustomField As String


        Try

            Logging("Add Metadata to File: " & FilePath, LogLevel_DocumentProcessingsTracing, Reflection.MethodBase.GetCurrentMethod().Name)


            If OutputFormat = "PDF" Then


                If IO.File.Exists(FilePath) Then


                    CustomField = "Comment"


                    Using myDocument As New GdPicture14.GdPicturePDF()

                        If myDocument.LoadFromFile(FilePath, False) = GdPicture14.GdPictureStatus.OK Then

                            If (myDocument.EmbedFile(FieldValue, CustomField) = GdPicture14.GdPictureStatus.OK) Then

                                ' The result is saved under FilePath with ".pdf" appended and then
                                ' moved over the original with overwrite, so the original is
                                ' replaced only after a successful save.
                                If myDocument.SaveToFile(FilePath & ".pdf") = GdPicture14.GdPictureStatus.OK Then

                                    My.Computer.FileSystem.MoveFile(FilePath & ".pdf", FilePath, True)

                                    ' The source file is deleted only after the move succeeds.
                                    ' After any earlier failure it stays on disk.
                                    System.IO.File.Delete(FieldValue)

                                    Logging("MetaDataInformation File deleted: " & FieldValue, LogLevel_DocumentProcessingsTracing, Reflection.MethodBase.GetCurrentMethod().Name)
                                Else
                                    Logging("MetaDataInformation File deleted: " & FieldValue, LogLevel_DocumentProcessingsTracing, Reflection.MethodBase.GetCurrentMethod().Name)

                                End If

                            Else
                                Logging("MetaDataInformation move ... " & FieldValue, LogLevel_DocumentProcessingsTracing, Reflection.MethodBase.GetCurrentMethod().Name)

                            End If

                        Else
                            Logging("MetaDataInformation move ... " & FieldValue, LogLevel_DocumentProcessingsTracing, Reflection.MethodBase.GetCurrentMethod().Name)


                        End If

                    End Using

                End If

            End If

            Logging("Add Metadata to File ... completed: " & FilePath, LogLevel_DocumentProcessingsTracing, Reflection.MethodBase.GetCurrentMethod().Name)


        Catch ex As Exception


            ' Exceptions, including a failed move or delete, are logged at production level and
            ' not rethrown, so the caller cannot tell whether the embed took place.
            Logging("MetaDataInformation: " & ex.Message, LogLevel_Production, Reflection.MethodBase.GetCurrentMethod().Name)

        End Try


    End Sub


#End Region
End Class
