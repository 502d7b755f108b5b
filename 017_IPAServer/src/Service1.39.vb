' Splits a multipage TIFF held in the service's temp folder into several multipage TIFFs, starting
' a new output file whenever OCR of a configured page zone matches that zone's configured pattern.
' It is part of the partial Service1 service class and relies on class state not declared here:
' TempPath, AppPath, DeleteSource, the OCR language, the seven zone rectangles with their on/off
' flags and patterns, and the Logging helper. Each output gets the source base name plus a marker
' and the four-digit number of its first page. Companion files next to the source in the temp
' folder are copied once per output under the same numbered name. When splitting ends, the source
' image is released and the companions are removed; the source file itself is removed only when
' DeleteSource is set.
Imports PdfMetamorphosis
Imports HiQPdf
Imports System.Drawing.Rectangle
Imports System.Drawing.Imaging
Imports System.IO
Imports GdPicture14
Imports System.IO.Path
Imports System.DirectoryServices
Imports System.Runtime.CompilerServices
Imports System.Configuration.ConfigurationManager
Imports garnodex
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports LicenseSpring
Imports Microsoft.SharePoint.Client

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Takes a file name relative to TempPath, not a full path: the name is prefixed with TempPath
    ''' below, and every companion path is built from TempPath plus its base name. Nothing is
    ''' returned, so success and every failure show up only in the log.
    ''' </summary>
    Sub TextPageSplittingSub(Importfilename As String)
        Try
            ' Logged before TempPath is prefixed, so the entry shows the name exactly as the
            ' caller passed it.
            Logging(StringDecoder.DecodeString("+iNvFBas0mmwn0ycOYBxP8f+NTbk74keIu4qqbfZ8pQ9yDrX9sQg2Z9VR7zaoY1tlwhWqKw7R/T3r8ucMN3CxGE3oq5YYkQ+uvW7FBMg02r5KM3T7GD/OkqbUkY=", 59070) + Importfilename, StringDecoder.DecodeString("+a7rLyUYMa61v12Tj0jmbv0UsEvqtxt400u6sZFCoN4=", 59912), System.Reflection.MethodInfo.GetCurrentMethod().Name)
            Dim GdPictureImage As Integer
            ' Only two extensions, compared in lower case, are accepted, and the first of them is
            ' also the extension given to every output file. Any other extension falls to the Else
            ' at the end, which logs it and does no work.
            If GetExtension(Importfilename).ToLower = StringDecoder.DecodeString("+p8pkV0lQbiQLX2/+xLXFymNPkfaaz4XTo71bszbOwo=", 59598) Or GetExtension(Importfilename).ToLower = StringDecoder.DecodeString("yIH+VQ0PyLX3oU0u66DB5csMXwkavPGBoBCM69ijEio=", 61070) Then
                ' The same fixed string is placed between the base name and the page number in
                ' every output and companion name built below. A file whose name already carries
                ' it returns at once, without the end-of-run log line, so an output passed back in
                ' is not split again.
                If Importfilename.Contains(StringDecoder.DecodeString("85XoK0SGiT0vpQjKbNuAO95w9ortn99iO2+0iNZFAt4=", 57632)) Then Exit Sub
                Dim GdPictureImaging1 As GdPictureImaging = New GdPictureImaging()
                ' From here Importfilename is the full path. GetDirectoryName on it gives the
                ' folder the outputs are written to, while GetFileNameWithoutExtension still
                ' yields the bare base name used for the companion names.
                Importfilename = TempPath & Importfilename
                ' False means multipage TIFFs loaded after this call are not opened for writing.
                ' The source is only read, and its pages are copied out into new files.
                GdPictureImaging1.TiffOpenMultiPageForWrite(False)
                ' A handle of 0 means the image could not be loaded. In that case nothing is split
                ' or deleted, and only the final log line is written.
                GdPictureImage = GdPictureImaging1.CreateGdPictureImageFromFile(Importfilename)
                If GdPictureImage <> 0 Then
                    ' A single-page file is released and logged but left in place together with
                    ' its companions.
                    If Not GdPictureImaging1.TiffIsMultiPage(GdPictureImage) Then
                        GdPictureImaging1.ReleaseGdPictureImage(GdPictureImage)
                        Logging(StringDecoder.DecodeString("Km8CNHk5QuX3pH2PYtRsNeVXlCQjaj28zrxlj3NrZ0VGmLOOuh5bzA1VwXFdPyJfd6MGoaxxjG8=", 61735), StringDecoder.DecodeString("+a7rLyUYMa61v12Tj0jmbv0UsEvqtxt400u6sZFCoN4=", 59912), System.Reflection.MethodInfo.GetCurrentMethod().Name)
                    Else
                        ' The source compression is kept so that every output TIFF is saved with
                        ' the same scheme.
                        Dim TiffCompression As GdPicture14.TiffCompression
                        TiffCompression = GdPictureImaging1.GetTiffCompression(GdPictureImage)

                        ' pageCount bounds the loop. A split re-reads one page, but pagenumber
                        ' still ends at pageCount, so each page lands in exactly one output.
                        Dim pageCount As Integer = GdPictureImaging1.GetPageCount(GdPictureImage)
                        ' pagedoc is the page selected in the source and moves in step with
                        ' pagenumber; both step back together on a split.
                        Dim pagedoc As Integer = 0
                        Dim NewGdPictureImage As Integer
                        Dim NewGdPictureImagePath As String
                        ' counter equal to 1 means the current page must open a new output file;
                        ' any larger value means an output is open and the page may be appended to
                        ' it.
                        Dim counter As Integer = 1
                        Logging(StringDecoder.DecodeString("tNDUXIQ8cZzl91PTEaQXRcp9K/pR5xS93VSp9GLABNgeM2yIaj9Sd3mY3sarLPiV", 58544) & pageCount & StringDecoder.DecodeString("wbNXbgtY+7dq3VWr4EI+DyRWXDadi5HSvZ60gbBPGAiA/8oEpxGLv7lWczqm1R/Y", 58184), StringDecoder.DecodeString("+a7rLyUYMa61v12Tj0jmbv0UsEvqtxt400u6sZFCoN4=", 59912), System.Reflection.MethodInfo.GetCurrentMethod().Name)
                        ' pagenumber is changed inside the loop. On a split it is decremented, so
                        ' the For statement's increment lands on the same page again in the next
                        ' pass.
                        For pagenumber As Integer = 1 To pageCount
                            pagedoc += 1
                            ' Selecting the page makes it the content that
                            ' CreateClonedGdPictureImage and TiffAddToMultiPageFile take from the
                            ' source handle.
                            GdPictureImaging1.TiffSelectPage(GdPictureImage, pagedoc)
                            ' Four digits keep names in page order when sorted as text: page 7
                            ' becomes 0007 and page 12 becomes 0012. Numbers above 9999 keep all
                            ' their digits and lose that ordering.
                            Dim pagenumberstring As String = pagenumber.ToString.PadLeft(4, "0"c)
                            ' The name uses the number of the page that opens the output, so a
                            ' file holding pages 3 to 5 is named with 0003. Pages appended later
                            ' don't change the name.
                            NewGdPictureImagePath = GetDirectoryName(Importfilename) & StringDecoder.DecodeString("85XoK0SGiT0vpQjKbNuAO99oMSly8dbSh6VZnpJCJvk=", 63210) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("85XoK0SGiT0vpQjKbNuAO95w9ortn99iO2+0iNZFAt4=", 57632) & pagenumberstring & StringDecoder.DecodeString("+p8pkV0lQbiQLX2/+xLXFymNPkfaaz4XTo71bszbOwo=", 59598)
                            ' This branch runs for the first page and for every page that
                            ' triggered a split, and it never runs the zone OCR.
                            If counter = 1 Then
                                ' Cloning while a page is selected gives an image of that page.
                                ' Saving it as a multipage file opens the output, which stays open
                                ' for TiffAddToMultiPageFile until TiffCloseMultiPageFile.
                                NewGdPictureImage = GdPictureImaging1.CreateClonedGdPictureImage(GdPictureImage)
                                GdPictureImaging1.TiffSaveAsMultiPageFile(NewGdPictureImage, NewGdPictureImagePath, TiffCompression)
                                Logging(StringDecoder.DecodeString("dI+mLGTdF997wI2nPsx/WjcLk167EtURVHAkcdex0ClL0iZw3S1xVOgkcU3ji7i66ocEjUCJ/v4sNuE2U78vU+9n6U6jRmzIe6D9dWz/SU5ghUuzbMKYS1DdVOkhdDEDoleRLGiAbf0sxceiIy/XF7w=", 61182) + GetDirectoryName(Importfilename) & StringDecoder.DecodeString("85XoK0SGiT0vpQjKbNuAO99oMSly8dbSh6VZnpJCJvk=", 63210) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("85XoK0SGiT0vpQjKbNuAO95w9ortn99iO2+0iNZFAt4=", 57632) & pagenumberstring & StringDecoder.DecodeString("+p8pkV0lQbiQLX2/+xLXFymNPkfaaz4XTo71bszbOwo=", 59598), StringDecoder.DecodeString("+a7rLyUYMa61v12Tj0jmbv0UsEvqtxt400u6sZFCoN4=", 59912), System.Reflection.MethodInfo.GetCurrentMethod().Name)
                                ' The first companion's name is a fixed prefix, the source base
                                ' name and a fixed suffix; its copy gets the marker and page
                                ' number inserted before the suffix, and True overwrites an
                                ' existing copy. This copy has no File.Exists check, so a missing
                                ' companion throws into the Catch and ends the whole split.
                                My.Computer.FileSystem.CopyFile(TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("JCYBrbip4/QOyTP2zknYkN5RNENOtGiRXR6gccBA5p0=", 58312), TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("85XoK0SGiT0vpQjKbNuAO95w9ortn99iO2+0iNZFAt4=", 57632) & pagenumberstring & StringDecoder.DecodeString("JCYBrbip4/QOyTP2zknYkN5RNENOtGiRXR6gccBA5p0=", 58312), True)
                                Logging(StringDecoder.DecodeString("BfPJWV7RYNQFFFSR5O+4LpZJ8YGFhWdptbRTvPf1n4e0OpQ+1c6Q06k5BecyDTV35jgqfUsxexosrEfDGYl9TQ==", 62508) + TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("7nOYv0tWmJQFhwrALip8HCTOr0aoxOpfXp0u7Pmd2koA8MppymSxuPUqODMoRd9K", 60830) & TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("85XoK0SGiT0vpQjKbNuAO95w9ortn99iO2+0iNZFAt4=", 57632) & pagenumberstring & StringDecoder.DecodeString("JCYBrbip4/QOyTP2zknYkN5RNENOtGiRXR6gccBA5p0=", 58312), StringDecoder.DecodeString("+a7rLyUYMa61v12Tj0jmbv0UsEvqtxt400u6sZFCoN4=", 59912), System.Reflection.MethodInfo.GetCurrentMethod().Name)
                                ' The other three companions are optional: each is copied for this
                                ' output only when it exists.
                                If System.IO.File.Exists(TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename.ToLower) & StringDecoder.DecodeString("A790m9G8580utpw15DzpQGuY9HBh/tf6kFnOjW6fX6E=", 63381)) Then
                                    My.Computer.FileSystem.CopyFile(TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("A790m9G8580utpw15DzpQGuY9HBh/tf6kFnOjW6fX6E=", 63381), TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("85XoK0SGiT0vpQjKbNuAO95w9ortn99iO2+0iNZFAt4=", 57632) & pagenumberstring & StringDecoder.DecodeString("A790m9G8580utpw15DzpQGuY9HBh/tf6kFnOjW6fX6E=", 63381), True)
                                    Logging(StringDecoder.DecodeString("+JHCbm4gKU1YFiYhpmjeE/rcNdpbgtqZSDS8OHd0Jz3BaLCE6eEaQCIueQJBGFU9tvMS0fCw/uHRB3ucQhpqiYYfAraYy2+KtsLkURmEN7K05B8il4NMeuXFNP2Ng4UVDnWRLGiAbf0sxceiIy/XF7w=", 62875) + TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("OZtKBSDL3z9smOWnAE0DxIMtA2GXvdsVibH1f7SNuh8=", 62787) & TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("85XoK0SGiT0vpQjKbNuAO95w9ortn99iO2+0iNZFAt4=", 57632) & pagenumberstring & StringDecoder.DecodeString("A790m9G8580utpw15DzpQGuY9HBh/tf6kFnOjW6fX6E=", 63381), StringDecoder.DecodeString("+a7rLyUYMa61v12Tj0jmbv0UsEvqtxt400u6sZFCoN4=", 59912), System.Reflection.MethodInfo.GetCurrentMethod().Name)
                                End If
                                Dim dummy As String
                                ' The copied companion holds a file path as its text, which is
                                ' read here so it can be renumbered for this output.
                                dummy = My.Computer.FileSystem.ReadAllText(TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("85XoK0SGiT0vpQjKbNuAO95w9ortn99iO2+0iNZFAt4=", 57632) & pagenumberstring & StringDecoder.DecodeString("JCYBrbip4/QOyTP2zknYkN5RNENOtGiRXR6gccBA5p0=", 58312))
                                ' The marker and page number are inserted between the stored
                                ' path's base name and its extension. For page 3, a stored path
                                ' ending in name plus extension becomes its folder, the fixed
                                ' separator, name, the marker, 0003 and the same extension.
                                dummy = GetDirectoryName(dummy) & StringDecoder.DecodeString("85XoK0SGiT0vpQjKbNuAO99oMSly8dbSh6VZnpJCJvk=", 63210) & GetFileNameWithoutExtension(dummy) & StringDecoder.DecodeString("85XoK0SGiT0vpQjKbNuAO95w9ortn99iO2+0iNZFAt4=", 57632) & pagenumberstring & GetExtension(dummy)
                                Logging(StringDecoder.DecodeString("eWDueSblPdTJeNJB7a6esA==", 62879) & dummy, StringDecoder.DecodeString("+a7rLyUYMa61v12Tj0jmbv0UsEvqtxt400u6sZFCoN4=", 59912), System.Reflection.MethodInfo.GetCurrentMethod().Name)
                                ' False overwrites instead of appending, so the numbered copy
                                ' holds only the rewritten path, and the original companion stays
                                ' unchanged for the next output.
                                My.Computer.FileSystem.WriteAllText(TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("85XoK0SGiT0vpQjKbNuAO95w9ortn99iO2+0iNZFAt4=", 57632) & pagenumberstring & StringDecoder.DecodeString("JCYBrbip4/QOyTP2zknYkN5RNENOtGiRXR6gccBA5p0=", 58312), dummy, False)
                                If System.IO.File.Exists(TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("Abcwf2BRhFSpFjt9kgsqXO4ivnqToiAgz0AtajXHCbc=", 58954)) Then
                                    My.Computer.FileSystem.CopyFile(TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("Abcwf2BRhFSpFjt9kgsqXO4ivnqToiAgz0AtajXHCbc=", 58954), TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("85XoK0SGiT0vpQjKbNuAO95w9ortn99iO2+0iNZFAt4=", 57632) & pagenumberstring & StringDecoder.DecodeString("Abcwf2BRhFSpFjt9kgsqXO4ivnqToiAgz0AtajXHCbc=", 58954), True)
                                    Logging(StringDecoder.DecodeString("06LTE4XkZ3FhRAx7fS9gm9uzPFq+8pET+G79v4bEVW2Lh05iilP/w3zdg5kaby9K", 63290) + TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("soUqCvPCy1+mzLI7OQ0WJG0oXaTD/lBsajRbiccUSMs=", 60992) & TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("85XoK0SGiT0vpQjKbNuAO95w9ortn99iO2+0iNZFAt4=", 57632) & pagenumberstring & StringDecoder.DecodeString("Abcwf2BRhFSpFjt9kgsqXO4ivnqToiAgz0AtajXHCbc=", 58954), StringDecoder.DecodeString("+a7rLyUYMa61v12Tj0jmbv0UsEvqtxt400u6sZFCoN4=", 59912), System.Reflection.MethodInfo.GetCurrentMethod().Name)
                                End If
                                If System.IO.File.Exists(TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("FsZeeK+Gh8VLbGNGUvBM6oBkjPjkmrU/L3oTYFefUzo=", 62126)) Then
                                    My.Computer.FileSystem.CopyFile(TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("FsZeeK+Gh8VLbGNGUvBM6oBkjPjkmrU/L3oTYFefUzo=", 62126), TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("85XoK0SGiT0vpQjKbNuAO95w9ortn99iO2+0iNZFAt4=", 57632) & pagenumberstring & StringDecoder.DecodeString("FsZeeK+Gh8VLbGNGUvBM6oBkjPjkmrU/L3oTYFefUzo=", 62126), True)
                                    Logging(StringDecoder.DecodeString("z6dAe0wW9cPJPiUhbWSd5np3SEe4tcUeBCseyCTC7M1V7EkL2avEhGlftOhrJa1y6bK+CKy827y1OswADtfAfAidXs5h+HwYFUSnOww9q5jDf7cSPtNZnIJcnti03N40", 61693) + TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("st6JX8YNZi74t6bsqdyYcmLjfCW/3WPijzUbiAB5SfU=", 62908) & TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("85XoK0SGiT0vpQjKbNuAO95w9ortn99iO2+0iNZFAt4=", 57632) & pagenumberstring & StringDecoder.DecodeString("FsZeeK+Gh8VLbGNGUvBM6oBkjPjkmrU/L3oTYFefUzo=", 62126), StringDecoder.DecodeString("+a7rLyUYMa61v12Tj0jmbv0UsEvqtxt400u6sZFCoN4=", 59912), System.Reflection.MethodInfo.GetCurrentMethod().Name)
                                End If
                                ' Moving counter past 1 sends the following pages to the Else
                                ' branch, which either appends each one or ends this output.
                                counter += 1
                            Else
                                ' Each enabled zone is checked, from 7 down to 1, and each runs
                                ' its OCR even when an earlier zone already matched. A match in
                                ' any one of them sets JobSplitter.
                                Dim JobSplitter As Boolean
                                JobSplitter = False
                                If Zone7IsJobSplitter Then
                                    Dim ocrresult7 As String = ""
                                    ' OCR reads one rectangle, given by the zone's left, top,
                                    ' width and height, on page pagenumber of the full source
                                    ' path, using the configured OCR language.
                                    Dim result2 = zalratec.OCR_routines.OCR_Zone_Tif(Importfilename, AppPath & StringDecoder.DecodeString("wyg3f/AUYaDi9jBUp2d34yqlONKop/jxw7Em4gTtBcs=", 60801), ocrlanguage, StringDecoder.DecodeString("pJ2lRC6sktmlJgO0A9XU9GJLtzjyZ1tvIuKhWtSJoMRIlFzHgSvSk3FtWQgTKxqC", 62483), "", pagenumber, OCRZone7left, OCRZone7top, OCRZone7width, OCRZone7height, StringDecoder.DecodeString("s2ntBV7mDP0WEzKcMlI4zQ==", 59076))
                                    ' On error or exception the text stays empty and is still
                                    ' matched below, so a pattern that matches an empty string
                                    ' would split here.
                                    If Not result2.HasError And Not result2.HasException Then
                                        ' A fixed string is removed from the recognized text
                                        ' before it is matched against the zone's pattern.
                                        ocrresult7 = result2.Result.Replace(StringDecoder.DecodeString("pDowGMB167+fiWvHmruixplsQkejEopVsxNv3GFSELc=", 62772), "")
                                    End If
                                    If RegexMatch(ocrresult7, ZE7IsJobSplitterValue, True) = True Then
                                        JobSplitter = True
                                    End If
                                End If
                                ' Zones 6 to 1 repeat the same steps with their own flag,
                                ' rectangle and pattern.
                                If Zone6IsJobSplitter Then
                                    Dim ocrresult6 As String = ""
                                    Dim result3 = zalratec.OCR_routines.OCR_Zone_Tif(Importfilename, AppPath & StringDecoder.DecodeString("wyg3f/AUYaDi9jBUp2d34yqlONKop/jxw7Em4gTtBcs=", 60801), ocrlanguage, StringDecoder.DecodeString("pJ2lRC6sktmlJgO0A9XU9GJLtzjyZ1tvIuKhWtSJoMRIlFzHgSvSk3FtWQgTKxqC", 62483), "", pagenumber, OCRZone6left, OCRZone6top, OCRZone6width, OCRZone6height, StringDecoder.DecodeString("s2ntBV7mDP0WEzKcMlI4zQ==", 59076))
                                    If Not result3.HasError And Not result3.HasException Then
                                        ocrresult6 = result3.Result.Replace(StringDecoder.DecodeString("pDowGMB167+fiWvHmruixplsQkejEopVsxNv3GFSELc=", 62772), "")
                                    End If
                                    If RegexMatch(ocrresult6, ZE6IsJobSplitterValue, True) = True Then
                                        JobSplitter = True
                                    End If
                                End If
                                If Zone5IsJobSplitter Then
                                    Dim ocrresult5 As String = ""
                                    Dim result4 = zalratec.OCR_routines.OCR_Zone_Tif(Importfilename, AppPath & StringDecoder.DecodeString("wyg3f/AUYaDi9jBUp2d34yqlONKop/jxw7Em4gTtBcs=", 60801), ocrlanguage, StringDecoder.DecodeString("pJ2lRC6sktmlJgO0A9XU9GJLtzjyZ1tvIuKhWtSJoMRIlFzHgSvSk3FtWQgTKxqC", 62483), "", pagenumber, OCRZone5left, OCRZone5top, OCRZone5width, OCRZone5height, StringDecoder.DecodeString("s2ntBV7mDP0WEzKcMlI4zQ==", 59076))
                                    If Not result4.HasError And Not result4.HasException Then
                                        ocrresult5 = result4.Result.Replace(StringDecoder.DecodeString("pDowGMB167+fiWvHmruixplsQkejEopVsxNv3GFSELc=", 62772), "")
                                    End If
                                    If RegexMatch(ocrresult5, ZE5IsJobSplitterValue, True) = True Then
                                        JobSplitter = True
                                    End If
                                End If
                                If Zone4IsJobSplitter Then
                                    Dim ocrresult4 As String = ""
                                    Dim result5 = zalratec.OCR_routines.OCR_Zone_Tif(Importfilename, AppPath & StringDecoder.DecodeString("wyg3f/AUYaDi9jBUp2d34yqlONKop/jxw7Em4gTtBcs=", 60801), ocrlanguage, StringDecoder.DecodeString("pJ2lRC6sktmlJgO0A9XU9GJLtzjyZ1tvIuKhWtSJoMRIlFzHgSvSk3FtWQgTKxqC", 62483), "", pagenumber, OCRZone4left, OCRZone4top, OCRZone4width, OCRZone4height, StringDecoder.DecodeString("s2ntBV7mDP0WEzKcMlI4zQ==", 59076))
                                    If Not result5.HasError And Not result5.HasException Then
                                        ocrresult4 = result5.Result.Replace(StringDecoder.DecodeString("pDowGMB167+fiWvHmruixplsQkejEopVsxNv3GFSELc=", 62772), "")
                                    End If
                                    If RegexMatch(ocrresult4, ZE4IsJobSplitterValue, True) = True Then
                                        JobSplitter = True
                                    End If
                                End If
                                If Zone3IsJobSplitter Then
                                    Dim ocrresult3 As String = ""
                                    Dim result6 = zalratec.OCR_routines.OCR_Zone_Tif(Importfilename, AppPath & StringDecoder.DecodeString("wyg3f/AUYaDi9jBUp2d34yqlONKop/jxw7Em4gTtBcs=", 60801), ocrlanguage, StringDecoder.DecodeString("pJ2lRC6sktmlJgO0A9XU9GJLtzjyZ1tvIuKhWtSJoMRIlFzHgSvSk3FtWQgTKxqC", 62483), "", pagenumber, OCRZone3left, OCRZone3top, OCRZone3width, OCRZone3height, StringDecoder.DecodeString("s2ntBV7mDP0WEzKcMlI4zQ==", 59076))
                                    If Not result6.HasError And Not result6.HasException Then
                                        ocrresult3 = result6.Result.Replace(StringDecoder.DecodeString("pDowGMB167+fiWvHmruixplsQkejEopVsxNv3GFSELc=", 62772), "")
                                    End If
                                    If RegexMatch(ocrresult3, ZE3IsJobSplitterValue, True) = True Then
                                        JobSplitter = True
                                    End If
                                End If
                                If Zone2IsJobSplitter Then
                                    Dim ocrresult2 As String = ""
                                    Dim result7 = zalratec.OCR_routines.OCR_Zone_Tif(Importfilename, AppPath & StringDecoder.DecodeString("wyg3f/AUYaDi9jBUp2d34yqlONKop/jxw7Em4gTtBcs=", 60801), ocrlanguage, StringDecoder.DecodeString("pJ2lRC6sktmlJgO0A9XU9GJLtzjyZ1tvIuKhWtSJoMRIlFzHgSvSk3FtWQgTKxqC", 62483), "", pagenumber, OCRZone2left, OCRZone2top, OCRZone2width, OCRZone2height, StringDecoder.DecodeString("s2ntBV7mDP0WEzKcMlI4zQ==", 59076))
                                    If Not result7.HasError And Not result7.HasException Then
                                        ocrresult2 = result7.Result.Replace(StringDecoder.DecodeString("pDowGMB167+fiWvHmruixplsQkejEopVsxNv3GFSELc=", 62772), "")
                                    End If
                                    If RegexMatch(ocrresult2, ZE2IsJobSplitterValue, True) = True Then
                                        JobSplitter = True
                                    End If
                                End If

                                If Zone1IsJobSplitter Then
                                    Dim ocrresult1 As String = ""
                                    Dim result8 = zalratec.OCR_routines.OCR_Zone_Tif(Importfilename, AppPath & StringDecoder.DecodeString("wyg3f/AUYaDi9jBUp2d34yqlONKop/jxw7Em4gTtBcs=", 60801), ocrlanguage, StringDecoder.DecodeString("pJ2lRC6sktmlJgO0A9XU9GJLtzjyZ1tvIuKhWtSJoMRIlFzHgSvSk3FtWQgTKxqC", 62483), "", pagenumber, OCRZone1left, OCRZone1top, OCRZone1width, OCRZone1height, StringDecoder.DecodeString("s2ntBV7mDP0WEzKcMlI4zQ==", 59076))
                                    If Not result8.HasError And Not result8.HasException Then
                                        ocrresult1 = result8.Result.Replace(StringDecoder.DecodeString("pDowGMB167+fiWvHmruixplsQkejEopVsxNv3GFSELc=", 62772), "")
                                    End If
                                    If RegexMatch(ocrresult1, ZE1IsJobSplitterValue, True) = True Then
                                        JobSplitter = True
                                    End If
                                End If
                                ' A split closes the current output before the matching page is
                                ' added, so that page never ends up in the output it closes.
                                If JobSplitter Then
                                    GdPictureImaging1.TiffCloseMultiPageFile(NewGdPictureImage)
                                    GdPictureImaging1.ReleaseGdPictureImage(NewGdPictureImage)
                                    ' Resetting counter to 1 makes the next pass open a new
                                    ' output.
                                    counter = 1
                                    ' Stepping both page counters back by one makes the next pass
                                    ' reselect this same page. Because that pass takes the first
                                    ' branch, which does no OCR, the page opens a new output and
                                    ' cannot trigger a second split.
                                    pagedoc -= 1
                                    ' Example with five pages and a match on page 3: pages 1 and 2
                                    ' go into the 0001 file, page 3 is visited twice and opens the
                                    ' 0003 file, and pages 4 and 5 are appended to it unless they
                                    ' match too.
                                    pagenumber -= 1
                                Else
                                    ' With no match, the selected source page is appended to the
                                    ' open output.
                                    GdPictureImaging1.TiffAddToMultiPageFile(NewGdPictureImage, GdPictureImage)
                                End If
                            End If
                        Next pagenumber
                        ' The first pass always opens an output and a split opens the next one at
                        ' once, so the output still open after the last page is closed here.
                        GdPictureImaging1.TiffCloseMultiPageFile(NewGdPictureImage)
                        GdPictureImaging1.ReleaseGdPictureImage(NewGdPictureImage)
                        ' The source handle is closed and released only after all outputs are
                        ' finished, because every page is taken from it.
                        GdPictureImaging1.TiffCloseMultiPageFile(GdPictureImage)
                        GdPictureImaging1.ReleaseGdPictureImage(GdPictureImage)
                        ' The source file is removed only when DeleteSource is set. The four
                        ' companions below are removed in any case, after their numbered copies
                        ' were made.
                        If DeleteSource AndAlso IO.File.Exists(Importfilename) Then
                            IO.File.Delete(Importfilename)
                        End If
                        ' Each original companion is deleted only if present, so the optional ones
                        ' missing from the start cause no error.
                        If System.IO.File.Exists(TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("JCYBrbip4/QOyTP2zknYkN5RNENOtGiRXR6gccBA5p0=", 58312)) Then
                            System.IO.File.Delete(TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("JCYBrbip4/QOyTP2zknYkN5RNENOtGiRXR6gccBA5p0=", 58312))
                        End If
                        If System.IO.File.Exists(TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("Abcwf2BRhFSpFjt9kgsqXO4ivnqToiAgz0AtajXHCbc=", 58954)) Then
                            System.IO.File.Delete(TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("Abcwf2BRhFSpFjt9kgsqXO4ivnqToiAgz0AtajXHCbc=", 58954))
                        End If
                        If System.IO.File.Exists(TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("FsZeeK+Gh8VLbGNGUvBM6oBkjPjkmrU/L3oTYFefUzo=", 62126)) Then
                            System.IO.File.Delete(TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("FsZeeK+Gh8VLbGNGUvBM6oBkjPjkmrU/L3oTYFefUzo=", 62126))
                        End If
                        If System.IO.File.Exists(TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("A790m9G8580utpw15DzpQGuY9HBh/tf6kFnOjW6fX6E=", 63381)) Then
                            System.IO.File.Delete(TempPath & StringDecoder.DecodeString("TdaHg0LBMC2s3SNWIuAgX3el4+fYUeZ0YoF61Y3wnOQ=", 57902) & GetFileNameWithoutExtension(Importfilename) & StringDecoder.DecodeString("A790m9G8580utpw15DzpQGuY9HBh/tf6kFnOjW6fX6E=", 63381))
                        End If
                    End If
                End If
            Else
                ' Rejected files are only logged, with their extension, and left where they are.
                Logging(StringDecoder.DecodeString("W4R88rs1j6/JZ+yWYiaTM+5w9ortn99iO2+0iNZFAt6XYUGv5bHil649yK7CD3Go", 63711) + GetExtension(Importfilename), StringDecoder.DecodeString("+a7rLyUYMa61v12Tj0jmbv0UsEvqtxt400u6sZFCoN4=", 59912), System.Reflection.MethodInfo.GetCurrentMethod().Name)
            End If
            ' This completion line is reached on every path except the early Exit Sub and an
            ' exception.
            Logging(StringDecoder.DecodeString("Wgl7Tl8TVMz8ZL29G7AgatxO1zuhr8tWHGKYa8+HIIA=", 59293), StringDecoder.DecodeString("+a7rLyUYMa61v12Tj0jmbv0UsEvqtxt400u6sZFCoN4=", 59912), System.Reflection.MethodInfo.GetCurrentMethod().Name)
        Catch ex As Exception
            ' Any exception, including a missing first companion or a failed copy, is logged with
            ' its message under a separate category and not rethrown, so the caller sees a normal
            ' return. Files already written stay in place.
            Logging(StringDecoder.DecodeString("MxU3U/CnBTeC5U4UiX4EnULgJHjTbXN39FHOZ2nr+ssU5fEbSuyZ08rZ2E0hcANikGLeC+DCN8OGRM9JyNEuXGeD08Q0Mp4d2rBzI1y1Hm4=", 58493) + ex.Message, StringDecoder.DecodeString("bAHMEaQONvCc7b0+AAkuSA==", 59267), System.Reflection.MethodInfo.GetCurrentMethod().Name)
        End Try
    End Sub
End Class
