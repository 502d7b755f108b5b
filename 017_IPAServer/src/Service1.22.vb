' Two optional cleanup steps for an incoming scan, each switched on by a service setting and each
' working on a GdPicture image loaded from the path it is given. DeleteBlankPagesSub removes blank
' pages from a multi-page image and leaves the result beside the input as a "_blankpage.tif". For
' a blank one-page document it instead deletes the input with its source and temp files and flags
' the file as stopped. ConvertToBWSub turns every page into 1-bit black and white and leaves the
' result beside the input as a ".tmp.tif". Both log each step and catch all exceptions, logging
' them instead of passing them to the caller.
Imports System.IO
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports GdPicture14
Imports ipa_api
Imports garnodex.m_microsoft_graph_api
Imports zalratec.IGdReadonlyFolder
Imports zalratecrive.m_misc
Imports pelvozo.m_tools
Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Does nothing unless DeleteBlankPages is set. With a page count of zero neither branch runs,
    ''' so only the load and the release happen.
    ''' </summary>
    Public Sub DeleteBlankPagesSub(ByVal ImportfileName As String)
        Try
            If DeleteBlankPages = True Then

                ' Set when the first page is deleted. It decides both whether the trimmed copy is
                ' saved and whether it is renamed after the Using block.
                Dim pagewasdeleted As Boolean = False

                Logging("checking for blank pages: " & ImportfileName, , System.Reflection.MethodBase.GetCurrentMethod().Name)

                Using imaging = New GdPictureImaging()
                    Dim ImportfileNameImageID As Integer = imaging.CreateGdPictureImageFromFile(ImportfileName)

                    Dim LastSelectedPage As Integer = imaging.GetPageCount(ImportfileNameImageID)

                    Logging("pagecount: " & LastSelectedPage, , System.Reflection.MethodBase.GetCurrentMethod().Name)
                    If LastSelectedPage > 1 Then
                        ' Walks from the last page down so that deleting page i never shifts the
                        ' numbers of pages still to be checked. With 3 pages, removing page 3
                        ' leaves pages 1 and 2 where they were.
                        For i = LastSelectedPage To 1 Step -1
                            Logging("checking page: " & i, , System.Reflection.MethodBase.GetCurrentMethod().Name)
                            imaging.SelectPage(ImportfileNameImageID, i)
                            Dim MyConfidence As Integer
                            ' BlankPageConfidence is the threshold passed to the blank test. The
                            ' measured confidence comes back in MyConfidence but is only received
                            ' here, not used.
                            If oGdPictureImaging.IsBlank(ImportfileNameImageID, BlankPageConfidence, False, False, MyConfidence) = True Then
                                Logging("page " & i & " is blank", , System.Reflection.MethodBase.GetCurrentMethod().Name)
                                pagewasdeleted = True
                                ' Deletes the page by number from the loaded image in memory. The
                                ' file on disk changes only through the save below.
                                oGdPictureImaging.TiffDeletePage(ImportfileNameImageID, i)
                                Logging("page " & i & " is deleted", , System.Reflection.MethodBase.GetCurrentMethod().Name)
                            End If
                        Next

                        If pagewasdeleted = True Then

                            Logging("saving without blank page", , System.Reflection.MethodBase.GetCurrentMethod().Name)
                            ' Writes the remaining pages to a new file named after the input plus
                            ' "_.tif", for example C:\in\scan.tif gives C:\in\scan_.tif, and
                            ' leaves the input untouched.
                            imaging.TiffSaveMultiPageToFile(ImportfileNameImageID, Path.GetDirectoryName(ImportfileName) & "\" & Path.GetFileNameWithoutExtension(ImportfileName) & "_.tif", TiffCompression.TiffCompressionCCITT4)
                            Logging("done saving without blank page", , System.Reflection.MethodBase.GetCurrentMethod().Name)
                        End If

                    ElseIf LastSelectedPage = 1 Then
                        ' A single page is tested only when DeleteEmptyPageIf1Page is set. A blank
                        ' one-page document cannot be trimmed, so the whole document and its
                        ' working files are removed instead.
                        If DeleteEmptyPageIf1Page = True Then
                            Logging("DeleteEmptyPageIf1Page is true", , System.Reflection.MethodBase.GetCurrentMethod().Name)
                            imaging.SelectPage(ImportfileNameImageID, 1)
                            If oGdPictureImaging.IsBlank(ImportfileNameImageID, BlankPageConfidence, False) = True Then
                                Logging("page is blank", , System.Reflection.MethodBase.GetCurrentMethod().Name)
                                Logging("deleting blank page:" & ImportfileName, , System.Reflection.MethodBase.GetCurrentMethod().Name)
                                ' File.Delete raises no error for a missing file, so these three
                                ' paths need no existence check. The .glx and .exe files below are
                                ' checked first anyway.
                                File.Delete(ImportfileName)
                                Logging("deleting blank page:" & SourceFileWhenProcessStarts, , System.Reflection.MethodBase.GetCurrentMethod().Name)
                                File.Delete(SourceFileWhenProcessStarts)
                                Logging("deleting blank page:" & TempPath + "\" & Path.GetFileNameWithoutExtension(ImportfileName) & ".converted", , System.Reflection.MethodBase.GetCurrentMethod().Name)
                                File.Delete(TempPath + "\" & Path.GetFileNameWithoutExtension(ImportfileName) & ".converted")

                                If File.Exists(TempPath + "\" & Path.GetFileNameWithoutExtension(ImportfileName) & ".glx") = True Then
                                    Logging("deleting blank page textfile", , System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    File.Delete(TempPath + "\" & Path.GetFileNameWithoutExtension(ImportfileName) & ".glx")
                                End If

                                If File.Exists(TempPath + "\" & Path.GetFileNameWithoutExtension(ImportfileName) & ".exe") = True Then
                                    Logging("deleting exe blank page textfile", , System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    File.Delete(TempPath + "\" & Path.GetFileNameWithoutExtension(ImportfileName) & ".exe")
                                End If

                                Try
                                    ' Works out the name of this document's PDF in TempPath. If
                                    ' the name contains "_000", the regex keeps the shortest
                                    ' prefix ending in an underscore and digits, so
                                    ' "ABC_000123_2.tif" becomes "ABC_000123". Then ".pdf" is
                                    ' appended. A name such as "ABC.tif" simply becomes "ABC.pdf".
                                    Dim Contractnumber = Path.GetFileName(ImportfileName)

                                    If Contractnumber.Contains("_000") = True Then
                                        Dim pattern As String = "(.+?_\d+)"
                                        Contractnumber = Regex.Match(Contractnumber, pattern).Groups("1").Value
                                    End If

                                    Contractnumber = Path.GetFileNameWithoutExtension(Contractnumber)
                                    Contractnumber = Contractnumber & ".pdf"
                                    Logging("contractnumber blank page: " & TempPath + "\" & Contractnumber, , System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    If File.Exists(TempPath + "\" & Contractnumber) = True Then

                                        ' Dir returns an empty string when the ThreadID subfolder
                                        ' of TempPath holds no normal files, and only then is the
                                        ' PDF deleted.
                                        If Dir(TempPath + "\" & ThreadID & "\", vbNormal) = "" Then
                                            Logging("deleting contractnumber" & TempPath + "\" & Contractnumber, , System.Reflection.MethodBase.GetCurrentMethod().Name)
                                            File.Delete(TempPath + "\" & Contractnumber)

                                        End If

                                    End If

                                    ' After the files are gone, the temp area is cleaned and
                                    ' StopProcessForThisFile is set on the instance, marking the
                                    ' current file as abandoned.
                                    Me.CleanTempFiles()
                                    Me.StopProcessForThisFile = True
                                Catch ex As Exception
                                    ' Errors in this cleanup are logged and swallowed, so the
                                    ' blank-page check still finishes.
                                    Logging("outlook error: " & ex.Message, LVerror, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                End Try
                                Logging("deleting doneblank page", , System.Reflection.MethodBase.GetCurrentMethod().Name)
                            End If
                        End If
                    End If

                    ' Releases the loaded image inside the Using block on every branch, including
                    ' the one-page deletion path.
                    imaging.ReleaseGdPictureImage(ImportfileNameImageID)

                End Using

                If pagewasdeleted = True Then
                    ' Renames scan_.tif to scan_blankpage.tif, overwriting any earlier file of
                    ' that name. This runs only after the image is released and the Using block
                    ' has ended.
                    My.Computer.FileSystem.MoveFile(Path.GetDirectoryName(ImportfileName) & "\" & Path.GetFileNameWithoutExtension(ImportfileName) & "_.tif", Path.GetDirectoryName(ImportfileName) & "\" & Path.GetFileNameWithoutExtension(ImportfileName) & "_blankpage.tif", True)
                    Logging("moved _.tif to _blankpage.tif: " & Path.GetDirectoryName(ImportfileName) & "\" & Path.GetFileNameWithoutExtension(ImportfileName) & "_blankpage.tif", , System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                Logging("done checking for blank pages: " & ImportfileName, , System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If

        Catch ex As Exception
            Logging("Error doing deleteblankpages " & ex.Message, LVerror, System.Reflection.MethodBase.GetCurrentMethod().Name)

        End Try

    End Sub

    ''' <summary>
    ''' Does nothing unless ConvertToBW is set and PicBitonalTreshhold is not Nothing. The threshold
    ''' is passed to ConvertTo1Bpp for each page.
    ''' </summary>
    Sub ConvertToBWSub(ByVal Importfilename As String)

        Try
            If ConvertToBW = True Then
                If PicBitonalTreshhold <> Nothing Then
                    Logging("ConvertToBW started:" & Importfilename, LVprocedure, System.Reflection.MethodBase.GetCurrentMethod().Name)

                    Dim oGdPictureStatus As GdPictureStatus
                    Using imaging = New GdPictureImaging()
                        Dim myImageID As Integer = imaging.CreateGdPictureImageFromFile(Importfilename)
                        Dim nPageCt As Integer
                        ' GetStat reports the outcome of the load. If the load failed, no page is
                        ' touched and nothing is saved.
                        oGdPictureStatus = imaging.GetStat()
                        If oGdPictureStatus = GdPictureStatus.OK Then

                            ' Get multi-page TIFF page count
                            nPageCt = imaging.GetPageCount(myImageID)
                            Logging("converttoBWpagecount: " & nPageCt, LVprocedure, System.Reflection.MethodBase.GetCurrentMethod().Name)
                            ' Pages are numbered from 1. The status of each SelectPage is kept, so
                            ' a failure stops the loop and also skips the save below.
                            For index As Integer = 1 To nPageCt
                                oGdPictureStatus = imaging.SelectPage(myImageID, index)
                                If oGdPictureStatus = GdPictureStatus.OK Then
                                    oGdPictureImaging.ConvertTo1Bpp(myImageID, PicBitonalTreshhold)
                                    Logging("Converting loop to BW page:" & index & " done", LVprocedure, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                End If

                                If oGdPictureStatus <> GdPictureStatus.OK Then Exit For

                            Next index

                            If oGdPictureStatus = GdPictureStatus.OK Then

                                ' A one-page image goes through SaveAsTIFF and a longer one
                                ' through TiffSaveMultiPageToFile, both with CCITT4, a bilevel
                                ' compression that suits the 1-bit pages. The output replaces the
                                ' input's extension with .tif in the same folder.
                                If nPageCt = 1 Then
                                    oGdPictureStatus = imaging.SaveAsTIFF(myImageID, Path.GetDirectoryName(Importfilename) & "\" & Path.GetFileNameWithoutExtension(Importfilename) & ".tif", TiffCompression.TiffCompressionCCITT4)
                                Else
                                    oGdPictureStatus = imaging.TiffSaveMultiPageToFile(myImageID, Path.GetDirectoryName(Importfilename) & "\" & Path.GetFileNameWithoutExtension(Importfilename) & ".tif", TiffCompression.TiffCompressionCCITT4)
                                End If

                                Logging("Done Saveving :" & Path.GetDirectoryName(Importfilename) & "\" & Path.GetFileNameWithoutExtension(Importfilename) & ".tif", LVprocedure, System.Reflection.MethodBase.GetCurrentMethod().Name)
                            End If
                            imaging.ReleaseGdPictureImage(myImageID)
                        End If
                        imaging.ReleaseGdPictureImage(myImageID)

                    End Using

                    ' Renames the .tif to .tmp.tif with overwrite, so C:\in\scan.pdf leads to
                    ' C:\in\scan.tmp.tif. If no .tif was written, MoveFile throws and the outer
                    ' Catch logs the error.
                    My.Computer.FileSystem.MoveFile(Path.GetDirectoryName(Importfilename) & "\" & Path.GetFileNameWithoutExtension(Importfilename) & ".tif", Path.GetDirectoryName(Importfilename) & "\" & Path.GetFileNameWithoutExtension(Importfilename) & ".tmp.tif", True)
                    Logging("moveing .tif.tmp to .tmp.tiff " & Path.GetDirectoryName(Importfilename) & "\" & Path.GetFileNameWithoutExtension(Importfilename) & ".tmp.tif", LVprocedure, System.Reflection.MethodBase.GetCurrentMethod().Name)

                    Logging("ConvertToBW finished:" & Importfilename, LVprocedure, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
            End If

        Catch ex As Exception
            Logging("Error ConvertToBW " & ex.Message, LVerror, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub


End Class
