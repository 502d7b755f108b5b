Imports System.ServiceProcess
Imports System.IO
Imports GdPicture14

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    Public Sub ConvertUPFRONTToTiff(FileToProcess As String, orgdocname As String)


        Try


            Logging("Processing Transcript: " & orgdocname, "Info", System.Reflection.MethodBase.GetCurrentMethod().Name)

            Dim MyImage As GdPictureImaging
            Dim MyPDF As GdPicturePDF
            Dim MyFirstPage As Integer
            ' The loop body runs once and exits at once, so it only creates the two GdPicture
            ' objects.
            While 1 = 1

                MyImage = New GdPicture14.GdPictureImaging
                MyPDF = New GdPicture14.GdPicturePDF
                Exit While
            End While
            Using MyPDF

                ' A failed load skips all conversion and goes straight to the failure log below.
                Dim status As GdPictureStatus = MyPDF.LoadFromFile(orgdocname, False)
                If status = GdPicture14.GdPictureStatus.OK Then
                    Logging("PDF loaded: " & status, "Info", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Dim PageCount As Integer = MyPDF.GetPageCount()
                    Logging("PageCount: " & PageCount, "Info", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    For page As Integer = 1 To PageCount
                        MyPDF.SelectPage(page)

                        Dim PageImage As Integer = MyPDF.RenderPageToGdPictureImage(DPIConvert2TIF, True)
                        status = MyImage.ApplyExifRotation(PageImage)
                        ' The first rendered page becomes the handle of the multipage file. Later
                        ' pages are appended to that handle and released at once, so only the
                        ' first image stays alive until the file is closed.
                        If page = 1 Then
                            MyFirstPage = PageImage
                            status = MyImage.ApplyExifRotation(MyFirstPage)
                            ' For orgdocname C:\in\a.pdf the file is built as TempPath\a.tif.
                            status = MyImage.TiffSaveAsMultiPageFile(MyFirstPage, TempPath & "\" & IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif", TiffCompression.TiffCompressionAUTO)
                        Else
                            status = MyImage.TiffAddToMultiPageFile(MyFirstPage, PageImage)
                            MyImage.ReleaseGdPictureImage(PageImage)
                        End If
                    Next page
                    Logging("Finished PDF to TIF4", "Info", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    ' Closing must come before releasing the first page and before the copy,
                    ' because the TIFF is not complete until it is closed.
                    Dim s2 As GdPictureStatus = MyImage.TiffCloseMultiPageFile(MyFirstPage)
                    MyImage.ReleaseGdPictureImage(MyFirstPage)
                    MyPDF.CloseDocument()

                    If File.Exists(TempPath & "\" & IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif") Then
                        ' This overwrites any existing TIFF of the same name next to the source,
                        ' for example C:\in\a.tif.
                        File.Copy(TempPath & "\" & IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif", IO.Path.GetDirectoryName(orgdocname) & "\" & IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif", True)
                        File.Delete(TempPath & "\" & IO.Path.GetFileNameWithoutExtension(orgdocname) & ".tif")
                    End If
                    Logging("Finished PDF to TIF5", "Info", System.Reflection.MethodBase.GetCurrentMethod().Name)
                Else
                    ' A load failure is logged at Info level and produces no output file.
                    Logging("Failed to open: " & orgdocname, "Info", System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
            End Using
        Catch ex As Exception
            ' Errors are logged and swallowed, so the caller gets no signal that conversion
            ' failed.
            Logging("Error Converting to Tiff: " & ex.Message, "Error", System.Reflection.MethodBase.GetCurrentMethod().Name)

        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when ConfigLoad was reached. Errors and a failed search both return False.
    ''' </summary>
    Private Function TryLoadNearestConfig(c As String) As Boolean
        Dim r As Boolean = False
        Try
            Logging("Loading ClientDevelopment.ini", "Info", System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' The whole text of the .bat file named after c is treated as a path, and its
            ' directory is the starting point of the search.
            Dim LauncherDirectory As String = System.IO.Path.GetDirectoryName(My.Computer.FileSystem.ReadAllText(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(c) & ".bat"))
            Logging("Launcher Directory is: " & LauncherDirectory, "Info", System.Reflection.MethodBase.GetCurrentMethod().Name)
            If File.Exists(LauncherDirectory & "\ClientDevelopment2.ini") Then
                Logging("Launcher file path is: " & LauncherDirectory, "Info", System.Reflection.MethodBase.GetCurrentMethod().Name)
                ConfigLoad(LauncherDirectory & "\ClientDevelopment2.ini", False)
                r = True
                ' Exit Try skips the "Finished" log below.
                Exit Try
            Else
                ' Each pass drops the last path segment. For example, C:\a\b checks C:\a\b, then
                ' C:\a, then becomes C: and stops, so the drive root is never searched. A path
                ' with no backslash makes Substring throw, and the Catch handles it.
                Do Until File.Exists(LauncherDirectory & "\ClientDevelopment2.ini") Or LauncherDirectory.Length <= 3
                    Logging("Directory is: " & LauncherDirectory, "Info", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    LauncherDirectory = LauncherDirectory.Substring(0, LauncherDirectory.LastIndexOf("\"))
                Loop
                ' Reaching three characters or fewer counts as not found.
                If LauncherDirectory.Length <= 3 Then
                    Logging("Unable to locate ClientDevelopment.ini, therefore we must exit", "Info", System.Reflection.MethodBase.GetCurrentMethod().Name)
                Else
                    Logging("Launcher file path is: " & LauncherDirectory, "Info", System.Reflection.MethodBase.GetCurrentMethod().Name)
                    ConfigLoad(LauncherDirectory & "\ClientDevelopment2.ini", False)
                    r = True
                End If
            End If
            Logging("Finished Loading ClientDevelopment.ini", "Info", System.Reflection.MethodBase.GetCurrentMethod().Name)



        Catch ex As Exception
            Logging("Error Loading ClientDevelopment.ini: " & ex.Message, "Error", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

        Return r
    End Function
End Class
