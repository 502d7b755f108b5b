' Splits a PDF in the temp folder into parts with a fixed page count, and gives each part its own
' copy of the sidecar files kept under TempPath\pdf. FixedPageSplittingPDFSub reads the shared
' TempPath, FixedPageSplittingValue and DeleteSource settings. It writes each part as
' name_pNNNN.pdf next to the source and copies the base .xml, plus any .nao, .lnl and .nao.xml
' files, under the same suffix. The .xml copy is rewritten so that the path it holds also carries
' the part suffix. Only after every part is written are the base sidecars deleted, and the source
' PDF too if DeleteSource is set.
Imports System.ServiceProcess
Imports System.IO
Imports SELLENEX.Infrastructure
Imports GlobalVars = SELLENEX.GlobalVars

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Importfilename is a name relative to TempPath. Nothing is returned and failures are logged
    ''' rather than thrown, so callers learn the outcome only from the log and from the files left
    ''' in the folders.
    ''' </summary>
    Public Sub FixedPageSplittingPDFSub(Importfilename As String)
        Try
            ' The extension test is case-insensitive, so .PDF also qualifies; any other file is
            ' only logged.
            If (Path.GetExtension(Importfilename).ToLower = ".pdf") Then
                ' Any name containing _p is skipped, including the part files this method writes,
                ' so they are not split again if fed back in; a source whose own name happens to
                ' contain _p is skipped as well.
                If Importfilename.Contains("_p") Then
                    Exit Sub
                End If
                Dim GD_status As GdPicture14.GdPictureStatus
                GD_status = GdPicture14.GdPictureStatus.OK
                Dim _gdPictureImaging As New GdPicture14.GdPictureImaging
                ' From here on Importfilename is the full path; the sidecar paths below use only
                ' its bare name, so they still resolve under TempPath\pdf.
                Importfilename = TempPath + Importfilename
                Logging("FixedPageSplittingPDFSub Importfilename: " + Importfilename, GlobalVars.Application_Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                If FixedPageSplittingValue > 0 Then
                    Dim CurrentFixedNumberOfPages As Integer = 0
                    Dim _gdPicturePDF As New GdPicture14.GdPicturePDF

                    ' A conversion failure is logged and leaves the count at 0, which falls into
                    ' the not-positive branch further down.
                    Try
                        CurrentFixedNumberOfPages = CInt(Val(FixedPageSplittingValue))
                        Logging("FixedPageSplittingPDFSubPages: " + CStr(CurrentFixedNumberOfPages), GlobalVars.Application_Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Catch ex As Exception
                        Logging("Error FixedPageSplittingPDFSub 1: " + ex.Message, ERR_ERROR_, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    End Try

                    If CurrentFixedNumberOfPages > 0 Then
                        ' The source stays open while the parts are built because ClonePage reads
                        ' pages from it; it is closed both after the loop and on the single-page
                        ' path.
                        If _gdPicturePDF.LoadFromFile(Importfilename, False) = GdPicture14.GdPictureStatus.OK Then
                            Dim CurrentPageCount As Integer = _gdPicturePDF.GetPageCount
                            Logging("CurrentPageCount: " + CStr(CurrentPageCount), GlobalVars.Application_Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                            ' A one-page or empty PDF is not split, and because the method exits
                            ' here its source file and sidecars are left in place.
                            If CurrentPageCount > 1 Then
                                Dim CurrentPage As New Integer
                                CurrentPage = 0
                                Dim SplitInvoiceFilename As String
                                ' The division is floating point, so a partial last part is
                                ' counted: 7 pages with a value of 3 gives Ceiling(2.33) = 3
                                ' parts.
                                Dim SplitCount As Integer = CInt(Math.Ceiling(CurrentPageCount / CurrentFixedNumberOfPages))
                                Logging("Split into init: " + CStr(SplitCount), GlobalVars.Application_Name, System.Reflection.MethodBase.GetCurrentMethod().Name)

                                For SPC As Integer = 1 To SplitCount
                                    Logging("# " + CStr(SPC), GlobalVars.Application_Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    Dim _gdPicturePDF_Org As New GdPicture14.GdPicturePDF
                                    _gdPicturePDF_Org.NewPDF()
                                    ' Part numbers are padded to four digits, so part 1 becomes
                                    ' _p0001 and names sort in order up to part 9999.
                                    Dim SCount As String = SPC.ToString.PadLeft(4, "0"c)
                                    SplitInvoiceFilename = Path.GetDirectoryName(Importfilename) + "\" + Path.GetFileNameWithoutExtension(Importfilename) + "_p" + SCount + ".pdf"
                                    Dim xmlContent As String

                                    ' CurrentPage is not reset for each part, so pages are taken
                                    ' consecutively across parts. With 7 pages and 3 per part,
                                    ' part 1 gets pages 1-3, part 2 gets 4-6 and part 3 gets 7.
                                    ' The counter values 8 and 9 fail the page-count check, so
                                    ' nothing is cloned for them.
                                    For CP = 1 To CurrentFixedNumberOfPages
                                        CurrentPage = CurrentPage + 1
                                        If CurrentPage <= CurrentPageCount And GD_status = GdPicture14.GdPictureStatus.OK Then
                                            _gdPicturePDF_Org.ClonePage(_gdPicturePDF, CurrentPage)
                                        End If
                                    Next

                                    ' The base .xml is copied without an existence check. If it is
                                    ' absent, CopyFile throws and the outer handler logs it; parts
                                    ' already saved remain, and the cleanup below is skipped.
                                    My.Computer.FileSystem.CopyFile(TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".xml", TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + "_p" + SCount + ".xml", True)
                                    Logging("My.Computer.FileSystem.CopyFile " + TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".xml" + " to " + TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + "_p" + SCount + ".xml", GlobalVars.Application_Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    If File.Exists(TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename.ToLower) + ".nao") Then
                                        My.Computer.FileSystem.CopyFile(TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".nao", TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + "_p" + SCount + ".nao", True)
                                        Logging("My.Computer.FileSystem.CopyFile " + TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".nao" + " to " + TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + "_p" + SCount + ".nao", GlobalVars.Application_Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    End If
                                    ' The content of the xml file is treated as a single path. For
                                    ' example, C:\in\doc.pdf becomes C:\in\doc_p0001.pdf, so each
                                    ' part's sidecar names that part's file.
                                    xmlContent = My.Computer.FileSystem.ReadAllText(TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + "_p" + SCount + ".xml")
                                    xmlContent = System.IO.Path.GetDirectoryName(xmlContent) + "\" + System.IO.Path.GetFileNameWithoutExtension(xmlContent) + "_p" + SCount + System.IO.Path.GetExtension(xmlContent)

                                    Logging("xmlContent: " + xmlContent, GlobalVars.Application_Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    ' Overwrites the copy just made, replacing its whole content
                                    ' with the adjusted path.
                                    My.Computer.FileSystem.WriteAllText(TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + "_p" + SCount + ".xml", xmlContent, False)
                                    ' The .lnl and .nao.xml files are optional and are copied only
                                    ' when the base file exists.
                                    If File.Exists(TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".lnl") Then
                                        My.Computer.FileSystem.CopyFile(TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".lnl", TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + "_p" + SCount + ".lnl", True)
                                        Logging("My.Computer.FileSystem.CopyFile " + TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".lnl" + " to " + TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + "_p" + SCount + ".lnl", GlobalVars.Application_Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    End If

                                    If File.Exists(TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".nao.xml") Then
                                        My.Computer.FileSystem.CopyFile(TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".nao.xml", TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + "_p" + SCount + ".nao.xml", True)
                                        Logging("My.Computer.FileSystem.CopyFile " + TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".lnl" + " to " + TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + "_p" + SCount + ".nao.xml", GlobalVars.Application_Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    End If

                                    ' Each part document is saved and closed within its own
                                    ' iteration, and a fresh GdPicturePDF is created for every
                                    ' part.
                                    _gdPicturePDF_Org.SaveToFile(SplitInvoiceFilename)
                                    _gdPicturePDF_Org.CloseDocument()
                                Next
                            Else
                                Logging("CurrentPageCount is less than '0'", GlobalVars.Application_Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                _gdPicturePDF.CloseDocument()
                                Exit Sub
                            End If
                            _gdPicturePDF.CloseDocument()
                        Else
                            Logging("Could not load PDF file Step 2.5: " + Importfilename, GlobalVars.Application_Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                            Exit Sub
                        End If
                    Else
                        Logging("CurrentNumberOfPages is less than '0'", GlobalVars.Application_Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                        Exit Sub
                    End If

                Else
                    Logging("FixedPageSplittingValue:", GlobalVars.Application_Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    Exit Sub
                End If

                ' Cleanup runs only after all parts are written. DeleteSource governs only the
                ' PDF, while the base sidecars are always removed so that only the per-part copies
                ' remain.
                If DeleteSource = True Then
                    If File.Exists(Importfilename) Then File.Delete(Importfilename)
                End If
                If File.Exists(TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".xml") Then File.Delete(TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".xml")
                If File.Exists(TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".lnl") Then File.Delete(TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".lnl")
                If File.Exists(TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".nao.xml") Then File.Delete(TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".nao.xml")
                If File.Exists(TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".nao") Then File.Delete(TempPath + "pdf\" + System.IO.Path.GetFileNameWithoutExtension(Importfilename) + ".nao")
                Logging("Exit FixedPageSplittingPDFSub", GlobalVars.Application_Name, System.Reflection.MethodBase.GetCurrentMethod().Name)

            Else
                Logging("Old File, not a pdf: Step 1.2: " & Path.GetExtension(Importfilename), GlobalVars.Application_Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If
        Catch ex As Exception
            ' Any exception, including file copy and read errors, ends up here with the same
            ' message, so the text does not always mean that loading failed.
            Logging("Error FixedPageSplittingPDFSub Step 2, Could not load PDF file: " + ex.Message, ERR_ERROR_, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

End Class
