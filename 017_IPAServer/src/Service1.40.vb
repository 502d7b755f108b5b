' Splits a multi-page TIFF or PDF in the temp folder into chunks of FixedPageSplittingValue pages
' each. Each chunk is saved as a numbered TIFF beside the source and gets its own copies of the
' source's sidecar files. The single method loads the image through GdPictureImaging and walks the
' pages with one running counter. On the first page of each chunk it clones the page to start a
' new multipage file, then appends the rest. The source's sidecars are deleted only after a
' complete split, each early exit leaves files untouched, and errors are logged rather than
' raised.
Imports GdPicture14
Imports System.IO
Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase
#Region "Fixed Page Splitting"
    Public Sub FixedPageSplittingSub(Importfilename As String)
        Try
            If Path.GetExtension(Importfilename).ToLower = ".tif" Or Path.GetExtension(Importfilename).ToLower = ".pdf" Then
                ' Names containing "_c_" are the chunk outputs this method writes, so skipping
                ' them keeps a chunk from being split again.
                If Importfilename.Contains("_c_") Then
                    Exit Sub
                End If
                Dim GdPicst As GdPictureStatus = GdPictureStatus.OK
                Dim GdPicCloneID As Integer
                Dim myGdPictureImaging As New GdPictureImaging
                Importfilename = TempPath & Importfilename
                Logging("File Name:" & Importfilename, CurrentStatusName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                ' A zero or negative value disables splitting, and the method exits without
                ' deleting anything.
                If FixedPageSplittingValue > 0 Then
                    myGdPictureImaging.TiffOpenMultiPageForWrite(False)
                    Dim imageID As Integer = myGdPictureImaging.CreateGdPictureImageFromFile(Importfilename)
                    Dim Pagecount As Integer
                    Dim tifCompression As TiffCompression

                    If imageID <> 0 Then
                        If myGdPictureImaging.TiffIsMultiPage(imageID) Then
                            tifCompression = myGdPictureImaging.GetTiffCompression(imageID)
                            Pagecount = myGdPictureImaging.GetPageCount(imageID)
                            ' A document shorter than one chunk is left as it is, while one with
                            ' exactly FixedPageSplittingValue pages still yields a single chunk
                            ' _c_0001 and has its originals removed.
                            If Pagecount < FixedPageSplittingValue Then
                                myGdPictureImaging.ReleaseGdPictureImage(imageID)
                                Exit Sub
                            End If
                            Dim CountPNumber As Integer = 0

                            ' With 10 pages and a value of 4, 10 / 4 = 2.5 rounds up to 3 chunks
                            ' covering pages 1-4, 5-8 and 9-10; Math.Ceiling returns a Double that
                            ' is narrowed into the Integer.
                            Dim N As Integer = Math.Ceiling(Pagecount / FixedPageSplittingValue)
                            Logging("NumberOfPages:" & Pagecount & ") Page(s)", CurrentStatusName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                            Logging("FixedPageSplittingValue:" & FixedPageSplittingValue & ") Page(s)", CurrentStatusName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                            For NSplit = 1 To N
                                ' The four-digit zero padding turns chunk 3 into "0003", so chunk
                                ' names sort in page order up to chunk 9999.
                                Dim Split As String = NSplit.ToString.PadLeft(4, "0")
                                ' The output is a .tif even when the input is a PDF, and it is
                                ' written in the source's directory.
                                Dim ExportFilename = Path.GetDirectoryName(Importfilename) & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_c_" & Split & ".tif"
                                Logging("NumberSplit:" & Split & " of " & N, CurrentStatusName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                ' The inner loop always runs the full chunk size, so in the
                                ' 10-page example the last chunk reaches positions 11 and 12,
                                ' which the page-count check below skips.
                                For I As Integer = 1 To FixedPageSplittingValue
                                    Logging("(Page#" & I & " of (" & NSplit, CurrentStatusName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    CountPNumber = CountPNumber + 1
                                    If CountPNumber <= Pagecount And GdPicst = GdPictureStatus.OK Then
                                        ' CountPNumber is the 1-based page number in the whole
                                        ' document, not within the chunk.
                                        myGdPictureImaging.TiffSelectPage(imageID, CountPNumber)
                                        myGdPictureImaging.ApplyExifRotation(imageID)
                                        If I = 1 Then
                                            ' The clone becomes the head of a new multipage file,
                                            ' and its ID is what later pages are appended to and
                                            ' what is closed and released at the end of the chunk;
                                            ' the sidecars are copied once per chunk in this
                                            ' branch.
                                            GdPicCloneID = myGdPictureImaging.CreateClonedGdPictureImage(imageID)
                                            GdPicst = myGdPictureImaging.TiffSaveAsMultiPageFile(GdPicCloneID, ExportFilename, tifCompression)
                                            Logging("Created: " & Path.GetDirectoryName(Importfilename) & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_c_" & Split & ".tif", CurrentStatusName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                            ' CopyFile throws if the source .tmp is missing, which
                                            ' lands in the Catch and stops the split after the
                                            ' chunks already written.
                                            My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & ".tmp", TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_c_" & Split & ".tmp", True)
                                            Logging("Copied " & TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & ".tmp to " & TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_c_" & Split & ".tmp", CurrentStatusName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                            If File.Exists(TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename.ToLower) & ".pdf") Then
                                                My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & ".pdf", TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_c_" & Split & ".pdf", True)
                                                Logging("Copied " & TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & ".pdf to " & TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_c_" & Split & ".pdf", CurrentStatusName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                            End If
                                            ' The copied .tmp holds a path that is rewritten to
                                            ' carry the chunk suffix, so "D:\in\scan.tif" becomes
                                            ' "D:\in\scan_c_0001.tif" for chunk 1.
                                            Dim A1 As String = My.Computer.FileSystem.ReadAllText(TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_c_" & Split & ".tmp")
                                            A1 = Path.GetDirectoryName(A1) & "\" & Path.GetFileNameWithoutExtension(A1) & "_c_" & Split & Path.GetExtension(A1)
                                            Logging("Content: " & A1, CurrentStatusName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                            My.Computer.FileSystem.WriteAllText(TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_c_" & Split & ".tmp", A1, False)
                                            ' The _r.tsd and _r.xml sidecars are optional and are
                                            ' copied only when present.
                                            If File.Exists(TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_r.tsd") Then
                                                My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_r.tsd", TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_c_" & Split & "_r.tsd", True)
                                                Logging("Copied " & TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_r.tsd to " & TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_c_" & Split & "_r.tsd", CurrentStatusName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                            End If
                                            If File.Exists(TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_r.xml") Then
                                                My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_r.xml", TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_c_" & Split & "_r.xml", True)
                                                Logging("Copied " & TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & ".xml to " & TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_c_" & Split & "_r.xml", CurrentStatusName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                            End If
                                        Else
                                            ' Later pages of the chunk are appended to the file
                                            ' opened by the clone on page 1.
                                            GdPicst = myGdPictureImaging.TiffAddToMultiPageFile(GdPicCloneID, imageID)
                                        End If
                                    End If
                                Next
                                ' Closing here finishes the current chunk file before the next
                                ' chunk starts its own.
                                myGdPictureImaging.TiffCloseMultiPageFile(GdPicCloneID)
                                myGdPictureImaging.ReleaseGdPictureImage(GdPicCloneID)
                            Next
                        Else
                            Logging("The file is not a multi-page Document " & Importfilename, CurrentStatusName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                            myGdPictureImaging.ReleaseGdPictureImage(imageID)
                            Exit Sub
                        End If
                        ' The source image is released once, after all chunks have been written.
                        myGdPictureImaging.ReleaseGdPictureImage(imageID)
                    Else
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If

                ' This cleanup runs only after every chunk loop has finished, because every
                ' earlier exit leaves the method.
                If DeleteSource = True Then
                    If File.Exists(Importfilename) Then File.Delete(Importfilename)
                End If

                ' When the source is a .tif directly in TempPath, this is the same file as
                ' Importfilename, so it is removed even when DeleteSource is False.
                If File.Exists(TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & ".tif") Then
                    File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & ".tif")
                End If
                If File.Exists(TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_r.tsd") Then
                    File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_r.tsd")
                End If
                If File.Exists(TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_r.xml") Then
                    File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & "_r.xml")
                End If
                If File.Exists(TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & ".pdf") Then
                    File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(Importfilename) & ".pdf")
                End If
                Logging("Deleted Original Files", CurrentStatusName, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Else
                Logging("Incorrect Extension" & Path.GetExtension(Importfilename), CurrentStatusName, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        Catch ex As Exception
            ' Any exception, including a failed copy partway through, is logged with MyErrorStatus
            ' and swallowed, so chunk files already written stay in place.
            Logging("FixedPageSplit_Error: " & ex.Message, MyErrorStatus, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
#End Region

End Class
