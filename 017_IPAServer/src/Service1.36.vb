' Adds helpers to the partial Windows service class that scan the last page of a multipage TIFF in
' TempPath for Data Matrix codes and update small text sidecar files (.stamp, .rename, .store,
' .filenameP, .filenameT). Each sidecar shares the import file's base name and lives under
' TempPath plus a backslash, while the image itself is opened from TempPath joined directly to the
' import name. Each sidecar helper does nothing unless its sidecar exists; otherwise it reads the
' content, builds a new value and writes it back with overwrite, so later steps see the updated
' value. Every method catches and logs its own exceptions instead of throwing.
Imports System.IO
Imports GdPicture14

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase


    ''' <summary>
    ''' Returns the chosen Data Matrix value, or an empty string when the setting is off, the file
    ''' is not a TIFF, no code is found, the .stamp sidecar is missing, no code matches regex, or an
    ''' exception occurs.
    ''' </summary>
    Function ReadDatamatrixOnLastPage_Sub(ImportfileName As String, Optional regex As String = "")

        Dim DMX As String = ""

        Try
            ' ReadDatamatrixOnLastPage is a service setting; when it is False the whole scan is
            ' skipped.
            If ReadDatamatrixOnLastPage = True Then

                ' ToLower makes the extension test case-insensitive, so ".TIFF" is accepted; other
                ' formats fall through to the log-only branch.
                If Path.GetExtension(ImportfileName).ToLower = ".tif" Or Path.GetExtension(ImportfileName).ToLower = ".tiff" Then

                    Logging("Remove and read Barcode / Datamatrix from last page of file: " & ImportfileName, "0", System.Reflection.MethodBase.GetCurrentMethod().Name)

                    'OpenCompressTiffForWrite
                    oGdPictureImaging.TiffOpenMultiPageForWrite(False)

                    Logging("Try to open multipage file: " & TempPath & ImportfileName, "0", System.Reflection.MethodBase.GetCurrentMethod().Name)

                    Dim ImageID1 As Integer = oGdPictureImaging.CreateGdPictureImageFromFile(TempPath & ImportfileName)

                    ' A setting of 100 skips the 1bpp conversion; otherwise the percentage is
                    ' divided by 100 and passed through CInt, so 60 gives 0.6, rounded to 1, and
                    ' 40 gives 0.4, rounded to 0.
                    If HelperBCConvert1bppTreshold <> 100 Then
                        oGdPictureImaging.ConvertTo1BppAT(ImageID1, CInt(HelperBCConvert1bppTreshold / 100))
                    End If

                    Logging("Create GdPicture image from file: " & TempPath & ImportfileName, "0", System.Reflection.MethodBase.GetCurrentMethod().Name)

                    ' GetStat reports the most recent GdPicture call, which is the 1bpp conversion
                    ' when it ran, otherwise the image load.
                    If oGdPictureImaging.GetStat = GdPictureStatus.OK Then

                        Dim pages As Single
                        pages = oGdPictureImaging.GetPageCount(ImageID1)

                        Logging("Amount of pages: " & pages, "0", System.Reflection.MethodBase.GetCurrentMethod().Name)

                        ' GdPicture pages are 1-based, so selecting the page count selects the
                        ' last page.
                        oGdPictureImaging.SelectPage(ImageID1, CInt(pages))

                        Logging("Select page: ", "0", System.Reflection.MethodBase.GetCurrentMethod().Name)


                        oGdPictureImaging.BarcodeDataMatrixReaderDoScan(ImageID1, BarcodeDataMatrixReaderScanMode.BestQuality, 1)

                        If oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeCount() > 0 Then

                            Logging("Barcode / Datamatrix index found. Try to write it to stamp file and remove page from TIFF", "0", System.Reflection.MethodBase.GetCurrentMethod().Name)

                            ' A code is only taken when the .stamp sidecar exists; without it DMX
                            ' stays empty even though codes were found.
                            If System.IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".stamp") Then

                                Dim FileToProcess As String = My.Computer.FileSystem.ReadAllText(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".stamp")

                                Dim tmpFoundbc As String = ""


                                ' Indices run from 1 to the count, and each match overwrites
                                ' tmpFoundbc, so the last matching code wins; for matches "A1"
                                ' then "B2" the result is "B2".
                                For i = 1 To oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeCount()

                                    If RegexMatch(oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeValue(i).ToString(), regex, True) = True Then

                                        tmpFoundbc = oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeValue(i).ToString()
                                    End If

                                Next

                                DMX = tmpFoundbc
                                Logging("Barcode/Datamatrix saved to DMX variable: " & DMX, "0", System.Reflection.MethodBase.GetCurrentMethod().Name)


                            End If


                        Else

                            Logging("No Barcode / Datamatrix code found on last page.", "0", System.Reflection.MethodBase.GetCurrentMethod().Name)

                        End If


                    Else
                        Logging("Error creating GDPicture from file: " & TempPath & ImportfileName, "3", System.Reflection.MethodBase.GetCurrentMethod().Name)

                    End If

                    ' Close and release run after both the status-OK and status-failure branches,
                    ' but an exception thrown earlier jumps to the Catch and skips them.
                    oGdPictureImaging.TiffCloseMultiPageFile(ImageID1)
                    oGdPictureImaging.ReleaseGdPictureImage(ImageID1)
                    Logging("Close all files", "0", System.Reflection.MethodBase.GetCurrentMethod().Name)


                Else
                    Logging("File format not supported. Cant remove Datamatrix / Barcode from last page: " & System.IO.Path.GetExtension(ImportfileName), "0", System.Reflection.MethodBase.GetCurrentMethod().Name)

                End If

            End If
        Catch ex As Exception

            ' Logged at level 4; the function still returns whatever DMX held at that point.
            Logging("Error : " & ex.Message, "4", System.Reflection.MethodBase.GetCurrentMethod().Name)

        End Try

        Return DMX

    End Function


    ''' <summary>
    ''' Replaces the whole content of the .rename sidecar with FileToProcessNewName; what was read
    ''' from it is discarded, and nothing happens if the sidecar is missing.
    ''' </summary>
    Sub RenameFile(Importfilename As String, FileToProcessNewName As String)

        Try
            If System.IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".rename") Then

                Dim FileToProcess As String = My.Computer.FileSystem.ReadAllText(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".rename")

                FileToProcess = FileToProcessNewName

                Logging("Filename extracted from filename: " & FileToProcess, "2", System.Reflection.MethodBase.GetCurrentMethod().Name)

                My.Computer.FileSystem.WriteAllText(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".rename", FileToProcess, False)

            End If

        Catch ex As Exception
            Logging("Error overwrite filename: " & ex.Message, "4", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub


    ''' <summary>
    ''' Keeps only the file name from the .store sidecar and moves it under the cleaned store path,
    ''' e.g. "C:\Old\doc.pdf" with "D:\Archive" becomes "D:\Archive\doc.pdf" if DeleteForbiddenChars
    ''' leaves the path unchanged.
    ''' </summary>
    Sub OverwriteStorePath(Importfilename As String, TheStorePath As String)

        Try

            If System.IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".store") Then

                Dim FileToProcess As String = My.Computer.FileSystem.ReadAllText(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".store")

                'STORE PATH: overwrite the store path so it can be used instead of the original path
                FileToProcess = DeleteForbiddenChars(TheStorePath, "1") & "\" & System.IO.Path.GetFileName(FileToProcess)
                Logging("Overwrite store file: " & FileToProcess, "5", System.Reflection.MethodBase.GetCurrentMethod().Name)

                My.Computer.FileSystem.WriteAllText(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".store", FileToProcess, False)

            End If
        Catch ex As Exception
            Logging("Error overwrite store file: " & ex.Message, "3", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub
    ''' <summary>
    ''' Does the reverse of OverwriteStorePath: it keeps the directory from the .filenameP sidecar
    ''' and swaps in the cleaned final name, e.g. "C:\Out\old.pdf" with "Invoice 7.pdf" becomes
    ''' "C:\Out\Invoice 7.pdf".
    ''' </summary>
    Sub OverwriteFileName(Importfilename As String, TheFinalFileName As String)

        Try

            If System.IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".filenameP") Then

                Dim FileToProcess As String = My.Computer.FileSystem.ReadAllText(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".filenameP")

                FileToProcess = System.IO.Path.GetDirectoryName(FileToProcess) & "\" & DeleteForbiddenChars(TheFinalFileName, "4")
                Logging("Overwrite filename file: " & FileToProcess, "2", System.Reflection.MethodBase.GetCurrentMethod().Name)

                My.Computer.FileSystem.WriteAllText(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".filenameP", FileToProcess, False)

            End If

        Catch ex As Exception
            Logging("Error overwrite filename file: " & ex.Message, "4", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub


    ''' <summary>
    ''' Rewrites the .filenameT sidecar to name the TIFF output; for any OutputFormat other than the
    ''' two TIFF values, the content is written back unchanged.
    ''' </summary>
    Sub OverwriteFileNameConvertToTiff(Importfilename As String)

        Try

            If System.IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".filenameT") Then

                Dim FileToProcess As String = My.Computer.FileSystem.ReadAllText(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".filenameT")

                If OutputFormat = "TIFF-S" Then
                    ' The existing extension is kept and ".tif" is appended, so "C:\Out\scan.pdf"
                    ' becomes "C:\Out\single_pages_scan.pdf.tif".
                    FileToProcess = System.IO.Path.GetDirectoryName(FileToProcess) & "\single_pages_" & System.IO.Path.GetFileName(FileToProcess) & ".tif"


                ElseIf OutputFormat = "TIFF-M" Then
                    ' TIFF-M builds exactly the same name as TIFF-S, including the single_pages_
                    ' prefix.
                    FileToProcess = System.IO.Path.GetDirectoryName(FileToProcess) & "\single_pages_" & System.IO.Path.GetFileName(FileToProcess) & ".tif"

                End If

                Logging("Overwrite filename with new tif filename: " & FileToProcess, "0", System.Reflection.MethodBase.GetCurrentMethod().Name)

                My.Computer.FileSystem.WriteAllText(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(Importfilename) & ".filenameT", FileToProcess, False)

            End If

        Catch ex As Exception
            Logging("Error overwrite filename tiff file: " & ex.Message, "4", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub



    Sub DeleteProcessFile(Importfilename As String)

        Try

            ' The path is TempPath joined directly to the name; File.Delete does not throw when
            ' the file is absent, so the log line still runs in that case.
            File.Delete(TempPath & Importfilename)
            Logging("Delete file: " & TempPath & Importfilename, "1", System.Reflection.MethodBase.GetCurrentMethod().Name)

        Catch ex As Exception

            ' Only exceptions such as a locked file, a denied access or a bad path reach here;
            ' they are logged at level 4 and the file is left in place.
            Logging("Error: " & ex.Message, "4", System.Reflection.MethodBase.GetCurrentMethod().Name)

        End Try

    End Sub


End Class
