' Detects and corrects the orientation of scanned TIFF pages and turns TIFF files into PDF output
' with the GdPicture14 imaging and OCR classes. AutoRotateSub finds each page's orientation
' through OCR, rotates the in-memory image, writes a rotated copy beside the input and renames it
' to a .temp file. NO_OCR_TIF converts a TIFF straight to a PDF in TempPath using the class-level
' oGdPictureImaging object. OCR_TIF hands the file to OCRMakeSPDF_New, choosing its flag and
' template from the enhancement settings, and then deletes the source with repeated attempts. All
' three read settings fields of this partial class, report through Logging, and catch and log
' exceptions instead of passing them to the caller.
Imports System.IO
Imports System.Threading

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

#Region " Global Declarations "

#End Region

    ''' <summary>
    ''' Does nothing unless AutoRotate is True. The input file itself is never changed. When any
    ''' page needed rotation, the result ends up as "&lt;name&gt;.temp" in the input's folder, for
    ''' example C:\in\scan.tif becomes C:\in\scan.temp, replacing any file of that name.
    ''' </summary>
    Public Sub AutoRotateSub(ByVal Importfilename As String)
        Try
            If AutoRotate = True Then

                ' lResult carries the status of the most recent imaging or OCR call, and it
                ' decides both whether the page loop stops early and whether anything is saved.
                Dim lResult As GdPicture14.GdPictureStatus
                ' Set as soon as one page reports a non-zero orientation, and stays set for the
                ' rest of the file.
                Dim RotateNeeded As Boolean = False
                ' This local imaging object hides the class-level oGdPictureImaging inside this
                ' block, so the image loaded here is separate from the one NO_OCR_TIF uses.
                Using oGdPictureImaging As New GdPicture14.GdPictureImaging()
                    'open source file
                    Dim _DocumentID As Integer = oGdPictureImaging.CreateGdPictureImageFromFile(Importfilename)
                    ' If loading fails, nothing is rotated, saved or released, and RotateNeeded
                    ' stays False, so the rename below is skipped too.
                    lResult = oGdPictureImaging.GetStat()
                    If lResult = GdPicture14.GdPictureStatus.OK Then
                        'loop through document's pages
                        Dim pageCount As Integer = oGdPictureImaging.GetPageCount(_DocumentID)
                        Logging("Pages: " & pageCount, SubNameString, System.Reflection.MethodBase.GetCurrentMethod().Name)

                        ' Pages are numbered from 1 here. Each SelectPage makes that page the
                        ' current image of _DocumentID, and both the OCR and the rotation act on
                        ' that page.
                        For I As Integer = 1 To pageCount
                            lResult = oGdPictureImaging.SelectPage(_DocumentID, I)
                            If lResult = GdPicture14.GdPictureStatus.OK Then

                                ' A new OCR object is created and disposed for each page, so its
                                ' language list is built again from English and German on every
                                ' pass.
                                Using oGdPictureOCR As New GdPicture14.GdPictureOCR
                                    oGdPictureOCR.ResourceFolder = AppPath & "\res\"
                                    oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.English)
                                    oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.German)

                                    Dim orientation As Integer
                                    ' Select Case True runs only the first Case whose test is
                                    ' True, in the listed order. So at most one language from
                                    ' ocrlanguage is added on top of English and German, even if
                                    ' the setting names several.
                                    Select Case True
                                        Case ocrlanguage.Contains("Chinese_PRC") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Chinese_PRC)
                                        Case ocrlanguage.Contains("French") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.French)
                                        Case ocrlanguage.Contains("Japanese") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Japanese)
                                        Case ocrlanguage.Contains("Korean") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Korean)
                                        Case ocrlanguage.Contains("Arabic") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Arabic)
                                        Case ocrlanguage.Contains("Czech") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Czech)
                                        Case ocrlanguage.Contains("Hindi") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Hindi)
                                        Case ocrlanguage.Contains("Galician") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Galician)
                                        Case ocrlanguage.Contains("Polish") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Polish)
                                        Case ocrlanguage.Contains("Turkish") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Turkish)
                                        Case ocrlanguage.Contains("Armenian") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Armenian)
                                        Case ocrlanguage.Contains("Bangla") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Bangla)
                                        Case ocrlanguage.Contains("Dutch") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Dutch)
                                        Case ocrlanguage.Contains("Italian") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Italian)
                                        Case ocrlanguage.Contains("Nepali") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Nepali)
                                        Case ocrlanguage.Contains("Punjabi") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Punjabi)
                                        Case ocrlanguage.Contains("Ukrainian") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Ukrainian)
                                        Case ocrlanguage.Contains("Portuguese-Brazilian") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Portuguese_Brazilian)
                                        Case ocrlanguage.Contains("Romanian") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Romanian)
                                        Case ocrlanguage.Contains("Persian") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Persian)
                                        Case ocrlanguage.Contains("Indonesian") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Indonesian)
                                        Case ocrlanguage.Contains("Russian") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Russian)
                                        Case ocrlanguage.Contains("Swedish") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Swedish)
                                        Case ocrlanguage.Contains("Thai") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Thai)
                                        Case ocrlanguage.Contains("Croatian") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Croatian)
                                        Case ocrlanguage.Contains("Georgian") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Georgian)
                                        Case ocrlanguage.Contains("Latin") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Latin)
                                        Case ocrlanguage.Contains("Maltese") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Maltese)
                                        Case ocrlanguage.Contains("Serbian_SC") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Serbian_SC)
                                        Case ocrlanguage.Contains("Serbian_TC") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Serbian_TC)
                                        Case ocrlanguage.Contains("Slovak") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Slovak)
                                        Case ocrlanguage.Contains("Uighur") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Uighur)
                                        Case ocrlanguage.Contains("Yiddish") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Yiddish)
                                        Case ocrlanguage.Contains("Chinese_Taiwan") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Chinese_Taiwan)
                                        Case ocrlanguage.Contains("Vietnamese") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Vietnamese)
                                        Case ocrlanguage.Contains("Icelandic") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Icelandic)
                                        Case ocrlanguage.Contains("Lithuanian") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Lithuanian)
                                        Case ocrlanguage.Contains("Bosnian_Latin") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Bosnian_Latin)
                                        Case ocrlanguage.Contains("Serbian_Latin") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Serbian_Latin)
                                        Case ocrlanguage.Contains("Norwegian") : oGdPictureOCR.AddLanguage(GdPicture14.OCRLanguage.Norwegian)
                                    End Select
                                    ' OCR reads the currently selected page of the document image.
                                    lResult = oGdPictureOCR.SetImage(_DocumentID)

                                    ' A non-zero value means the page is not upright. The value is
                                    ' an angle that is then taken away from a full turn.
                                    orientation = oGdPictureOCR.GetOrientation
                                    If orientation <> 0 Then
                                        RotateNeeded = True
                                        ' Rotates by the rest of a full turn: an orientation of 90
                                        ' gives RotateAngle 270, and 270 gives 90. The status from
                                        ' this call replaces the one from SetImage.
                                        lResult = oGdPictureImaging.RotateAngle(_DocumentID, 360 - orientation)
                                        Logging("Rotated page " & I & ".", SubNameString, System.Reflection.MethodBase.GetCurrentMethod().Name)

                                    End If

                                End Using
                            End If
                            ' Any failed status on the current page, whether from selection,
                            ' SetImage or rotation, ends the loop. The test below then stops the
                            ' save.
                            If lResult <> GdPicture14.GdPictureStatus.OK Then
                                Exit For
                            End If
                        Next
                        ' A rotated copy is written only when the last status is OK and at least
                        ' one page was turned.
                        If lResult = GdPicture14.GdPictureStatus.OK Then

                            If RotateNeeded = True Then

                                ' A single page is saved as one TIFF frame. Otherwise the
                                ' multipage save writes every page of the image, including the
                                ' ones that needed no rotation.
                                If pageCount = 1 Then
                                    lResult = oGdPictureImaging.SaveAsTIFF(_DocumentID, Path.GetDirectoryName(Importfilename) & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_R.tif", GdPicture14.TiffCompression.TiffCompressionAUTO)
                                Else
                                    lResult = oGdPictureImaging.TiffSaveMultiPageToFile(_DocumentID, Path.GetDirectoryName(Importfilename) & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_R.tif", GdPicture14.TiffCompression.TiffCompressionAUTO)
                                End If

                                Logging("Saved rotated file under " & Path.GetDirectoryName(Importfilename) & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_R.tif", SubNameString, System.Reflection.MethodBase.GetCurrentMethod().Name)
                            End If
                        End If

                        ' Frees the loaded image before the Using block disposes the imaging
                        ' object. This runs whether or not a rotated copy was saved.
                        oGdPictureImaging.ReleaseGdPictureImage(_DocumentID)
                    End If

                End Using
                ' The _R.tif copy is renamed only after the imaging object is disposed. MoveFile
                ' with overwrite True replaces an existing .temp file of the same name.
                If RotateNeeded = True Then
                    My.Computer.FileSystem.MoveFile(Path.GetDirectoryName(Importfilename) & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_R.tif", Path.GetDirectoryName(Importfilename) & "\" & Path.GetFileNameWithoutExtension(Importfilename) & ".temp", True)
                    Logging("Renamed rotated file to " & Path.GetDirectoryName(Importfilename) & "\" & Path.GetFileNameWithoutExtension(Importfilename) & ".temp", SubNameString, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If

                ' Logged whenever AutoRotate is on, whether or not any page was rotated.
                Logging("AutoRotateSub Job:  " & Importfilename, SubNameString, System.Reflection.MethodBase.GetCurrentMethod().Name)

            End If
        Catch ex As Exception
            ' Any exception is logged at the LogLevel name for value 1 and is not passed on, so
            ' the caller cannot tell a failure from a file that needed no rotation.
            Logging("Error in AutoRotateSub. " & ex.Message, [Enum].GetName(GetType(LogLevel), 1), System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub


    ''' <summary>
    ''' Converts a TIFF straight to "&lt;name&gt;.pdf" in TempPath without OCR, using the shared
    ''' class-level oGdPictureImaging. DocID is declared outside the Try so the release after the
    ''' If/Else can reach it.
    ''' </summary>
    Public Sub NO_OCR_TIF(ByVal ImportfileName As String)

        Dim DocID As Integer

        Try
            Logging("Start without OCR for TIFF converting to PDF", [Enum].GetName(GetType(LogLevel), 4), System.Reflection.MethodBase.GetCurrentMethod().Name)

            Logging("Start without OCR for TIFF converting to PDF: " & ImportfileName, [Enum].GetName(GetType(LogLevel), 4), System.Reflection.MethodBase.GetCurrentMethod().Name)

            ' Called on the shared imaging object before the file is loaded into it.
            oGdPictureImaging.TiffOpenMultiPageForWrite(False)

            DocID = oGdPictureImaging.CreateGdPictureImageFromFile(ImportfileName)


            ' GetStat reports the outcome of the load just above.
            If (oGdPictureImaging.GetStat = GdPicture14.GdPictureStatus.OK) Then

                Logging("GDPicture Stat OK", [Enum].GetName(GetType(LogLevel), 4), System.Reflection.MethodBase.GetCurrentMethod().Name)

                If oGdPictureImaging.TiffIsMultiPage(DocID) Then

                    Logging("GDPicture Stat OK is Multipage Tif", [Enum].GetName(GetType(LogLevel), 4), System.Reflection.MethodBase.GetCurrentMethod().Name)

                    ' A multipage TIFF goes through the multipage PDF call, and a single page goes
                    ' through SaveAsPDF. Both write to the same TempPath target with the same
                    ' metadata strings.
                    oGdPictureImaging.PdfCreateFromMultipageTIFF(DocID, TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".pdf", False, "", "Document Server", "", "", "Document Server")

                Else
                    Logging("GDPicture Stat OK, is single page Tif", [Enum].GetName(GetType(LogLevel), 4), System.Reflection.MethodBase.GetCurrentMethod().Name)

                    oGdPictureImaging.SaveAsPDF(DocID, TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".pdf", False, "", "Document Server", "", "", "Document Server")

                End If

                Dim resultstat As GdPicture14.GdPictureStatus
                ' The status is read right after the save and before the release, so it reflects
                ' the PDF write and not the release.
                resultstat = oGdPictureImaging.GetStat()

                oGdPictureImaging.ReleaseGdPictureImage(DocID)

                Logging("GDPicture image released", [Enum].GetName(GetType(LogLevel), 4), System.Reflection.MethodBase.GetCurrentMethod().Name)

                ' Whether the source is deleted depends only on KeepSourceFile. It does not depend
                ' on resultstat.
                If KeepSourceFile = False Then
                    File.Delete(ImportfileName)
                End If

                If resultstat = GdPicture14.GdPictureStatus.OK Then
                    Logging("GDPicture Stat OK is " & TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".pdf", [Enum].GetName(GetType(LogLevel), 4), System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
            Else
                ' On a failed load, with BarcodeSplitting on, a message is written only when the
                ' file name contains "_BC1". Any other failed name produces no log line in that
                ' case.
                If BarcodeSplitting Then
                    If ImportfileName.Contains("_BC1") Then
                        Logging("BarcodeSplitting Job already done", [Enum].GetName(GetType(LogLevel), 1), System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End If
                Else
                    Logging("BC1 GDPicture Error converting to PDF somehow :D (Make the DMS error)", [Enum].GetName(GetType(LogLevel), 1), System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
            End If

            ' Runs after both the success and the failure branches, on whatever value DocID holds
            ' at that point.
            oGdPictureImaging.ReleaseGdPictureImage(DocID)

        Catch ex As Exception
            ' Exceptions here are logged at the LogLevel name for value 3, and the method returns
            ' normally.
            Logging("Error in NO_OCR_TIF " & ex.Message, [Enum].GetName(GetType(LogLevel), 3), System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Produces "&lt;name&gt;.TMP" in TempPath through OCRMakeSPDF_New and then removes the source
    ''' when KeepSourceFile is False. Both output and source are named from the input's base name.
    ''' </summary>
    Public Sub OCR_TIF(ByVal ImportfileName As String)

        Try
            Logging("Start analyzing the TIF file", [Enum].GetName(GetType(LogLevel), 1), System.Reflection.MethodBase.GetCurrentMethod().Name)

            Logging("TIFF file converting to PDF: " & ImportfileName, [Enum].GetName(GetType(LogLevel), 1), System.Reflection.MethodBase.GetCurrentMethod().Name)

            ' The True flag and the NO_OCR template are chosen only when PictureEnhancement and
            ' ConvertToBW are both on and PicBitonalTreshhold is 0. Every other combination passes
            ' False with the placeholder template.
            If PictureEnhancement = True Then

                ' The NO_OCR template is used only if that file exists in AppPath. Otherwise the
                ' placeholder template is passed, still with the True flag.
                If ConvertToBW = True AndAlso PicBitonalTreshhold = 0 Then
                    If File.Exists(AppPath & "\PDF_A_Template_NO_OCR.PDF") Then
                        OCRMakeSPDF_New(ImportfileName, TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".TMP", PDF_A_Standard, True, "\PDF_A_Template_NO_OCR.PDF")
                    Else
                        OCRMakeSPDF_New(ImportfileName, TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".TMP", PDF_A_Standard, True, "\PDF_A_TEMPLATE_PLACEHOLDER.PDF")
                    End If
                Else
                    OCRMakeSPDF_New(ImportfileName, TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".TMP", PDF_A_Standard, False, "\PDF_A_TEMPLATE_PLACEHOLDER.PDF")
                End If
            Else
                OCRMakeSPDF_New(ImportfileName, TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".TMP", PDF_A_Standard, False, "\PDF_A_TEMPLATE_PLACEHOLDER.PDF")
            End If


            ' Deletion is tried up to four times. After the first attempt, each attempt runs only
            ' if the file still exists, with waits of 100, 1000 and 4000 ms, so the whole loop
            ' waits at most 5100 ms.
            If KeepSourceFile = False Then

                If File.Exists(ImportfileName) Then
                    File.Delete(ImportfileName)
                End If

                'durch locker
                If File.Exists(ImportfileName) Then
                    ' The short wait gives a brief hold on the file time to end before the second
                    ' attempt.
                    Thread.Sleep(100)
                    File.Delete(ImportfileName)
                End If

                If File.Exists(ImportfileName) Then
                    Thread.Sleep(1000)
                    File.Delete(ImportfileName)
                End If

                'durch Defender/Antivir
                If File.Exists(ImportfileName) Then
                    ' The longest wait, 4 seconds, before the final attempt. If the file still
                    ' exists after this, it is left in place without any log entry.
                    Thread.Sleep(4000)
                    File.Delete(ImportfileName)
                End If
            End If

        Catch ex As Exception
            ' Errors from the conversion or from the deletion attempts end up here and are logged
            ' at the LogLevel name for value 2. The method does not rethrow.
            Logging("Kalvo Error in OCR_TIF: " & ex.Message, [Enum].GetName(GetType(LogLevel), 2), System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub

End Class
