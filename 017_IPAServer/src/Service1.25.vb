' Copies a finished conversion result from the temp folder back beside the document it came from,
' picking the target name from the requested output type. WriteBack reads a .tmp file named after
' the processed file and takes its text as the original source path. It cleans that path's folder
' and name through DeleteForbiddenChars, copies the matching temp output there and, when set, to
' StoreFileSecondLocation, then deletes the temp output. Name clashes are settled by
' OverwriteExisting or, for the document branch, by InsertAfterLast, InsertBeforeFirst and
' CreateNewFile, which merge pages or add a timestamp. SourceFile, FilepathToStoreBack and
' FilenameToStoreBack are assigned here but live outside the method, so they keep their last
' values after it returns.
Imports System.IO

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' FileToProcess only supplies its base name: every temp path here is TempPath, a backslash,
    ''' that base name and a suffix, so "C:\in\scan.tif" leads to TempPath\scan.tmp and to
    ''' TempPath\scan followed by an output suffix. Extension is compared with the upper-case
    ''' literals PDF, PNG, GIF and JPG; any other value takes the Case Else naming and the final
    ''' Else copy path.
    ''' </summary>
    Public Sub WriteBack(FileToProcess As String, Extension As String)


        ' The whole body sits in one Try, so a failure in any copy, merge or delete skips every
        ' later step, including the delete of the temp output, and falls through to the Catch
        ' record below.
        Try
            '###################################TempFiles2#########################################

            Logging("Starting WriteBack Process.  Filename: " & TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & ".tmp", StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)
            Logging(StringDecoder.DecodeString("", 62870) & Extension, StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)


            ' Without this .tmp file nothing further happens: no copy is made and nothing is
            ' written to tempFiles.txt, because no exception is raised.
            If System.IO.File.Exists(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & ".tmp") Then

                ' The .tmp file's entire text is taken as the source path, so it must hold only
                ' that path; the destination folder and every target name below are derived from
                ' it.
                SourceFile = My.Computer.FileSystem.ReadAllText(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & ".tmp")

                Logging("Using: " & SourceFile, StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)

                ' The destination folder is the source file's own folder after
                ' DeleteForbiddenChars, so results land next to the original, with
                ' StoreFileSecondLocation as an optional extra target.
                FilepathToStoreBack = CStr(DeleteForbiddenChars(Path.GetDirectoryName(SourceFile), StringDecoder.DecodeString("", 63060)))

                ' This Select only builds FilenameToStoreBack; the copying happens in the If chain
                ' further down, which tests Extension again against the same literals.
                Select Case Extension


                    Case "PDF"

                        ' The source name is lower-cased before the three suffix tests, so these
                        ' matches ignore case.
                        If Path.GetFileName(SourceFile.ToLower).EndsWith(StringDecoder.DecodeString("", 58837)) Or Path.GetFileName(SourceFile.ToLower).EndsWith(StringDecoder.DecodeString("", 59514)) Or Path.GetFileName(SourceFile.ToLower).EndsWith(StringDecoder.DecodeString("", 63229)) Then

                            ' On a match the last extension is dropped before the suffix keyed
                            ' 63229 is appended.
                            FilenameToStoreBack = CStr(DeleteForbiddenChars(Path.GetFileNameWithoutExtension(SourceFile), StringDecoder.DecodeString("", 58103)))
                            Logging("1 " & FilenameToStoreBack, StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)

                            FilenameToStoreBack = FilenameToStoreBack & StringDecoder.DecodeString("", 63229)

                        Else

                            '''' BEI OCR RÜCKGABE NUR DAS OCR ERGEBNIS
                            FilenameToStoreBack = CStr(DeleteForbiddenChars(Path.GetFileName(SourceFile), StringDecoder.DecodeString("", 58103)))
                            ' Without a match the whole name, extension included, is kept and the
                            ' suffix goes after it, so "a.docx" becomes "a.docx" followed by that
                            ' suffix.
                            FilenameToStoreBack = FilenameToStoreBack & StringDecoder.DecodeString("", 63229)

                        End If

                    ' PNG output takes the source name with its last extension replaced, through
                    ' Path.ChangeExtension, by the suffix keyed 60706.
                    Case "PNG"

                        ' When the source folder equals FolderToWatch no name is built and
                        ' FilenameToStoreBack is cleared; the PNG copy further down then
                        ' substitutes a decoded default name.
                        If Not FilepathToStoreBack = FolderToWatch Then

                            FilenameToStoreBack = CStr(DeleteForbiddenChars(Path.GetFileName(SourceFile), StringDecoder.DecodeString("", 58103)))
                            FilenameToStoreBack = Path.ChangeExtension(FilenameToStoreBack, StringDecoder.DecodeString("", 60706))

                        Else
                            Logging("Nothing done, since pdf has been placed into same folder and overwrite original is enabled; can't rename to: " & Path.GetFileNameWithoutExtension(SourceFile) & StringDecoder.DecodeString("", 60706), StringDecoder.DecodeString("ȼȹȿȺȳȧǸȻȸȳȿȼȶȥǵȳȼȿȥȰȸȰǸȷȿȸȦȱȥȻǸȺȼȼȧȹȺȵȰȵȰȿȺǸȰȹȿȥȰȹȷȶȥȸȰȼȺȾȸȼȾȦȺȵȹȸȦ", 57801), System.Reflection.MethodBase.GetCurrentMethod().Name)
                            FilenameToStoreBack = ""
                        End If

                    ' GIF and JPG share one naming rule: the extension is kept or dropped as in
                    ' the PDF case, then "." plus the Extension text is added only if the name
                    ' does not already end with the suffix keyed 58837 or 59514.
                    Case "GIF", "JPG"
                        If Path.GetFileName(SourceFile.ToLower).EndsWith(StringDecoder.DecodeString("", 58837)) Or Path.GetFileName(SourceFile.ToLower).EndsWith(StringDecoder.DecodeString("", 59514)) Or Path.GetFileName(SourceFile.ToLower).EndsWith(StringDecoder.DecodeString("", 63229)) Then
                            FilenameToStoreBack = CStr(DeleteForbiddenChars(Path.GetFileNameWithoutExtension(SourceFile), StringDecoder.DecodeString("", 58103)))
                            ' This test runs on the un-lowered name, so it is case sensitive; a
                            ' stripped name such as "scan" that ends with neither suffix becomes
                            ' "scan.JPG" or "scan.GIF".
                            If Not (FilenameToStoreBack.EndsWith(StringDecoder.DecodeString("", 58837)) Or FilenameToStoreBack.EndsWith(StringDecoder.DecodeString("", 59514))) Then
                                FilenameToStoreBack = FilenameToStoreBack & "." & Extension
                            End If

                        Else

                            ' The unmatched case keeps the full file name before the same
                            ' conditional "." plus Extension step.
                            FilenameToStoreBack = CStr(DeleteForbiddenChars(Path.GetFileName(SourceFile), StringDecoder.DecodeString("", 58103)))
                            If Not (FilenameToStoreBack.EndsWith(StringDecoder.DecodeString("", 58837)) Or FilenameToStoreBack.EndsWith(StringDecoder.DecodeString("", 59514))) Then
                                FilenameToStoreBack = FilenameToStoreBack & "." & Extension
                            End If

                        End If

                    Case Else


                        ' Every Extension other than the three named literals gets the PDF naming:
                        ' lower-cased suffix test, then the suffix keyed 63229 added to either the
                        ' stripped or the full name.
                        If Path.GetFileName(SourceFile.ToLower).EndsWith(StringDecoder.DecodeString("", 58837)) Or Path.GetFileName(SourceFile.ToLower).EndsWith(StringDecoder.DecodeString("", 59514)) Or Path.GetFileName(SourceFile.ToLower).EndsWith(StringDecoder.DecodeString("", 63229)) Then

                            FilenameToStoreBack = CStr(DeleteForbiddenChars(Path.GetFileNameWithoutExtension(SourceFile), StringDecoder.DecodeString("", 58103)))
                            Logging("1 " & FilenameToStoreBack, StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)

                            FilenameToStoreBack = FilenameToStoreBack & StringDecoder.DecodeString("", 63229)

                        Else

                            FilenameToStoreBack = CStr(DeleteForbiddenChars(Path.GetFileName(SourceFile), StringDecoder.DecodeString("", 58103)))
                            FilenameToStoreBack = FilenameToStoreBack & StringDecoder.DecodeString("", 63229)

                        End If

                End Select
                ' Both target parts are logged before any copy, so the log shows the intended
                ' destination even when a later step fails.
                Logging("FilepathToStoreBack:" & FilepathToStoreBack, StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)
                Logging("FilenameToStoreBack:" & FilenameToStoreBack, StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)


                ' Each branch below reads the temp output under its own suffix: GIF and JPG the
                ' one keyed 59514, PNG the one keyed 62684, and all other types the one keyed
                ' 63229.
                If Extension = "GIF" Then


                    ' The branch runs when a temp output with either the 59514 or the 58837 suffix
                    ' exists; every copy inside it reads the 59514 file.
                    If System.IO.File.Exists(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514)) Or System.IO.File.Exists(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 58837)) Then

                        ' With OverwriteExisting the target is replaced in place, since the third
                        ' CopyFile argument True allows overwriting, and the second location gets
                        ' the same name.
                        If OverwriteExisting = True Then
                            Logging("Copy: " & TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & ".tmp to:" & FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & ".TXT", StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)
                            ' The GIF target is FilenameToStoreBack with its last extension
                            ' dropped and the 59514 suffix added, so "scan.GIF" is written as
                            ' "scan" plus that suffix.
                            My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514), FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 59514), True)

                            ' An empty StoreFileSecondLocation turns the second copy off.
                            If Not StoreFileSecondLocation = "" Then
                                My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514), StoreFileSecondLocation & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 59514), True)

                            End If

                            ' The temp output is deleted only after every copy has returned, so a
                            ' failed copy leaves it in TempPath for the Catch record.
                            System.IO.File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514))
                        Else
                            If OverwriteExisting = False Then

                                ' Without overwrite, the clash test uses the same folder, stripped
                                ' name and suffix that the copy will write to.
                                If System.IO.File.Exists(FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 59514)) Then

                                    ' A clashing target is renamed with an underscore and a
                                    ' 14-digit stamp: four-digit year, then month, day, hour,
                                    ' minute and second each padded to two digits, so month 3 and
                                    ' second 7 appear as 03 and 07.
                                    FilenameToStoreBack = Path.GetFileNameWithoutExtension(FilenameToStoreBack) & "_" & CStr(Year(Now)) & DateAndTime.Month(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Day(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Hour(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Minute(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Second(Now).ToString.PadLeft(2, "0"c) & StringDecoder.DecodeString("", 59514)

                                    ' The stamped name is written with overwrite still allowed, so
                                    ' a second run within the same second reuses that stamped
                                    ' name.
                                    My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514), FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 59514), True)
                                    Logging(StringDecoder.DecodeString("", 60422) & FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & "_" & CStr(Year(Now)) & DateAndTime.Month(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Day(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Hour(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Minute(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Second(Now).ToString.PadLeft(2, "0"c) & StringDecoder.DecodeString("", 59514), StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    If Not StoreFileSecondLocation = "" Then
                                        My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514), StoreFileSecondLocation & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 59514), True)
                                    End If

                                    System.IO.File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514))
                                Else
                                    ' With no existing target the plain name is used; the main
                                    ' copy, second copy and delete run in the same order as on the
                                    ' overwrite path.
                                    My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514), FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 59514), True)

                                    If Not StoreFileSecondLocation = "" Then
                                        My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514), StoreFileSecondLocation & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 59514), True)
                                    End If

                                    System.IO.File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514))
                                End If
                            End If
                        End If

                    End If

                ElseIf Extension = "JPG" Then


                    ' JPG mirrors GIF but writes the target under the 58837 suffix, so the stored
                    ' name, the clash test and the stamp all use 58837 while the source is still
                    ' the 59514 temp output.
                    If System.IO.File.Exists(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514)) Or System.IO.File.Exists(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 58837)) Then

                        If OverwriteExisting = True Then
                            Logging("Copy: " & TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & ".tmp to:" & FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 58500), StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)
                            ' The main target and the second location both receive the stripped
                            ' name plus the 58837 suffix.
                            My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514), FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 58837), True)

                            If Not StoreFileSecondLocation = "" Then
                                My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514), StoreFileSecondLocation & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 58837), True)

                            End If

                            System.IO.File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514))
                        Else
                            If OverwriteExisting = False Then

                                ' The clash test must use the same suffix as the copy, otherwise
                                ' an existing JPG target would go undetected.
                                If System.IO.File.Exists(FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 58837)) Then

                                    ' The stamp format matches the GIF branch, with the 58837
                                    ' suffix at the end.
                                    FilenameToStoreBack = Path.GetFileNameWithoutExtension(FilenameToStoreBack) & "_" & CStr(Year(Now)) & DateAndTime.Month(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Day(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Hour(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Minute(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Second(Now).ToString.PadLeft(2, "0"c) & StringDecoder.DecodeString("", 58837)

                                    My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514), FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 58837), True)
                                    Logging(StringDecoder.DecodeString("", 60422) & FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & "_" & CStr(Year(Now)) & DateAndTime.Month(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Day(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Hour(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Minute(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Second(Now).ToString.PadLeft(2, "0"c) & StringDecoder.DecodeString("", 58837), StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    If Not StoreFileSecondLocation = "" Then
                                        My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514), StoreFileSecondLocation & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 58837), True)
                                    End If

                                    System.IO.File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514))
                                Else
                                    ' The non-clashing path copies under the unstamped name and
                                    ' then removes the temp output.
                                    My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514), FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 58837), True)

                                    If Not StoreFileSecondLocation = "" Then
                                        My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514), StoreFileSecondLocation & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 58837), True)
                                    End If

                                    System.IO.File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 59514))
                                End If
                            End If
                        End If

                    End If

                ElseIf Extension = "PNG" Then


                    ' PNG reads the 62684 temp output and, unlike GIF and JPG, writes
                    ' FilenameToStoreBack unchanged, because ChangeExtension already set its
                    ' extension.
                    If System.IO.File.Exists(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 62684)) Then

                        ' This replaces the name cleared in the FolderToWatch case, so the copy
                        ' gets the decoded default name instead of the cleared value.
                        If String.IsNullOrEmpty(FilenameToStoreBack) Then
                            FilenameToStoreBack = StringDecoder.DecodeString("", 63601)
                        End If

                        ' On overwrite the full stored name is the target for both locations.
                        If OverwriteExisting = True Then
                            Logging("Copy: " & TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 62384) & FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 59426), StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)
                            My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 62684), FilepathToStoreBack & "\" & FilenameToStoreBack, True)

                            If Not StoreFileSecondLocation = "" Then
                                My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 62684), StoreFileSecondLocation & "\" & FilenameToStoreBack, True)
                            End If

                            System.IO.File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 62684))
                        Else
                            If OverwriteExisting = False Then

                                ' The clash test uses the full stored name, matching the target
                                ' the copy writes to.
                                If System.IO.File.Exists(FilepathToStoreBack & "\" & FilenameToStoreBack) Then

                                    ' After stamping, the suffix keyed 60706 is added, which is
                                    ' the same one ChangeExtension applied when the name was
                                    ' built.
                                    FilenameToStoreBack = Path.GetFileNameWithoutExtension(FilenameToStoreBack) & "_" & CStr(Year(Now)) & DateAndTime.Month(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Day(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Hour(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Minute(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Second(Now).ToString.PadLeft(2, "0"c) & StringDecoder.DecodeString("", 60706)

                                    My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 62684), FilepathToStoreBack & "\" & FilenameToStoreBack, True)
                                    Logging(StringDecoder.DecodeString("", 60422) & FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & "_" & CStr(Year(Now)) & DateAndTime.Month(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Day(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Hour(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Minute(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Second(Now).ToString.PadLeft(2, "0"c) & StringDecoder.DecodeString("", 60706), StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    If Not StoreFileSecondLocation = "" Then
                                        My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 62684), StoreFileSecondLocation & "\" & FilenameToStoreBack, True)
                                    End If

                                    System.IO.File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 62684))
                                Else
                                    Logging("Copy: " & TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 62384) & FilepathToStoreBack & "\" & FilenameToStoreBack & StringDecoder.DecodeString("", 61014), StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    ' Copy, second copy and delete follow the same order as the
                                    ' other branches, so a failure part-way still leaves the temp
                                    ' output in place.
                                    My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 62684), FilepathToStoreBack & "\" & FilenameToStoreBack, True)

                                    If Not StoreFileSecondLocation = "" Then
                                        My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 62684), StoreFileSecondLocation & "\" & FilenameToStoreBack, True)
                                    End If

                                    System.IO.File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 62684))
                                End If
                            End If
                        End If

                    End If

                Else


                    ' The remaining types read the 63229 temp output. The first true flag among
                    ' OverwriteExisting, InsertAfterLast, InsertBeforeFirst and CreateNewFile
                    ' picks the clash handling; with none of them set, nothing is copied or
                    ' deleted.
                    If System.IO.File.Exists(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229)) Then

                        ' Overwrite replaces the target at both locations with the temp output and
                        ' then deletes it.
                        If OverwriteExisting = True Then
                            Logging("Copy: " & TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63163) & FilepathToStoreBack & "\" & FilenameToStoreBack & StringDecoder.DecodeString("", 61014), StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)
                            My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229), FilepathToStoreBack & "\" & FilenameToStoreBack, True)

                            If Not StoreFileSecondLocation = "" Then
                                My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229), StoreFileSecondLocation & "\" & FilenameToStoreBack, True)
                            End If

                            System.IO.File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229))

                        ElseIf InsertAfterLast = True Then

                            ' The existence test uses the full stored name, while the merge is
                            ' given the name without its last extension followed by the 63229
                            ' suffix.
                            If System.IO.File.Exists(FilepathToStoreBack & "\" & FilenameToStoreBack) Then
                                Logging(StringDecoder.DecodeString("", 57451) & FilepathToStoreBack & "\" & FilenameToStoreBack & StringDecoder.DecodeString("", 61014), StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)
                                ' The existing destination is passed first and the temp output
                                ' second.
                                AppendPdfPages(FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 63229), TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229))

                                If Not StoreFileSecondLocation = "" Then
                                    ' The second location receives the merged destination file,
                                    ' not the temp output, so both places hold the combined
                                    ' result.
                                    My.Computer.FileSystem.CopyFile(FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 63229), StoreFileSecondLocation & "\" & FilenameToStoreBack, True)
                                End If
                            Else
                                ' With no existing target there is nothing to merge into, so the
                                ' temp output is copied as a new file and then deleted, as on the
                                ' overwrite path.
                                Logging(StringDecoder.DecodeString("", 60563) & TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63163) & FilepathToStoreBack & "\" & FilenameToStoreBack & StringDecoder.DecodeString("", 61014), StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)
                                My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229), FilepathToStoreBack & "\" & FilenameToStoreBack, True)

                                If Not StoreFileSecondLocation = "" Then
                                    My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229), StoreFileSecondLocation & "\" & FilenameToStoreBack, True)
                                End If

                                System.IO.File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229))
                            End If

                        ElseIf InsertBeforeFirst = True Then

                            ' This uses the same existence test and the same argument order as the
                            ' append branch, but merges through PrependPdfPages.
                            If System.IO.File.Exists(FilepathToStoreBack & "\" & FilenameToStoreBack) Then
                                Logging(StringDecoder.DecodeString("", 63293) & FilepathToStoreBack & "\" & FilenameToStoreBack & StringDecoder.DecodeString("", 61014), StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)
                                PrependPdfPages(FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 63229), TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229))

                                If Not StoreFileSecondLocation = "" Then
                                    ' As after appending, the second location gets a copy of the
                                    ' merged destination.
                                    My.Computer.FileSystem.CopyFile(FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 63229), StoreFileSecondLocation & "\" & FilenameToStoreBack, True)
                                End If
                            Else
                                ' With no existing target the prepend choice falls back to a plain
                                ' copy and a delete.
                                Logging(StringDecoder.DecodeString("", 61132) & TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63163) & FilepathToStoreBack & "\" & FilenameToStoreBack & StringDecoder.DecodeString("", 61014), StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)
                                My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229), FilepathToStoreBack & "\" & FilenameToStoreBack, True)

                                If Not StoreFileSecondLocation = "" Then
                                    My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229), StoreFileSecondLocation & "\" & FilenameToStoreBack, True)
                                End If

                                System.IO.File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229))
                            End If

                        ElseIf CreateNewFile = True Then

                            ' CreateNewFile does no merging here: an existing target is kept, and
                            ' the new result gets the timestamped name.
                            If System.IO.File.Exists(FilepathToStoreBack & "\" & FilenameToStoreBack) Then

                                ' The stamp format is the same as in the GIF branch, ending with
                                ' the 63229 suffix.
                                FilenameToStoreBack = Path.GetFileNameWithoutExtension(FilenameToStoreBack) & "_" & CStr(Year(Now)) & DateAndTime.Month(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Day(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Hour(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Minute(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Second(Now).ToString.PadLeft(2, "0"c) & StringDecoder.DecodeString("", 63229)

                                My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229), FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 63229), True)
                                Logging(StringDecoder.DecodeString("", 60422) & FilepathToStoreBack & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & "_" & CStr(Year(Now)) & DateAndTime.Month(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Day(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Hour(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Minute(Now).ToString.PadLeft(2, "0"c) & DateAndTime.Second(Now).ToString.PadLeft(2, "0"c) & StringDecoder.DecodeString("", 63229), StringDecoder.DecodeString("ȿȽȶȨȹȤȧƯƮƬơƭƯƪȪȤȾȸȳƪƱƬơƱƮƬưưƮƱƬƳƱƬƩƪơƯƱưƬƱƯƦƩƪƦƭƱƭƭ", 59668), System.Reflection.MethodBase.GetCurrentMethod().Name)
                                If Not StoreFileSecondLocation = "" Then
                                    My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229), StoreFileSecondLocation & "\" & Path.GetFileNameWithoutExtension(FilenameToStoreBack) & StringDecoder.DecodeString("", 63229), True)
                                End If

                                System.IO.File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229))
                            Else
                                ' With no clash the stored name is used directly for both
                                ' locations before the temp output is removed.
                                My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229), FilepathToStoreBack & "\" & FilenameToStoreBack, True)

                                If Not StoreFileSecondLocation = "" Then
                                    My.Computer.FileSystem.CopyFile(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229), StoreFileSecondLocation & "\" & FilenameToStoreBack, True)
                                End If

                                System.IO.File.Delete(TempPath & "\" & Path.GetFileNameWithoutExtension(FileToProcess) & StringDecoder.DecodeString("", 63229))
                            End If

                        End If

                    End If

                End If

            End If


        Catch ex As Exception

            ' Only ex.Message is logged, so the stack trace is lost; the second argument is the
            ' error value also used for the skipped-PNG message.
            Logging("Error: " & ex.Message, StringDecoder.DecodeString("ȼȹȿȺȳȧǸȻȸȳȿȼȶȥǵȳȼȿȥȰȸȰǸȷȿȸȦȱȥȻǸȺȼȼȧȹȺȵȰȵȰȿȺǸȰȹȿȥȰȹȷȶȥȸȰȼȺȾȸȼȾȦȺȵȹȸȦ", 57801), System.Reflection.MethodBase.GetCurrentMethod().Name)

            ' The record is written whether the failure came from naming, copying, merging or
            ' deleting, so the file lists pairs whose write-back did not finish.
            If System.IO.File.Exists(AppPath & "tempFiles.txt") Then

                ' Each record is one line: a decoded prefix, SourceFile, a pipe, FileToProcess and
                ' three more pipes, leaving two empty fields, ended by CRLF. The True argument
                ' appends it.
                My.Computer.FileSystem.WriteAllText(AppPath & "tempFiles.txt", StringDecoder.DecodeString("ɮȧȬƵ", 58058) & SourceFile & "|" & FileToProcess & "|" & "|" & "|" & vbCrLf, True)

            Else
                ' On first use a decoded header is written with append False, which creates or
                ' replaces the file, and the record is then appended, so a new tempFiles.txt
                ' starts with the header followed by its first entry.
                My.Computer.FileSystem.WriteAllText(AppPath & "tempFiles.txt", StringDecoder.DecodeString("ɯȬȬǷȼǛɲȹƭ˳ƠǻȿȼȸȷǸȯȠȯȰǹȧȾȽȿǸȸǛȹɲȧȺƷ˳Ơ", 61412), False)
                My.Computer.FileSystem.WriteAllText(AppPath & "tempFiles.txt", StringDecoder.DecodeString("ɮȧȬƵ", 58058) & SourceFile & "|" & FileToProcess & "|" & "|" & "|" & vbCrLf, True)

            End If

        End Try

    End Sub

End Class
