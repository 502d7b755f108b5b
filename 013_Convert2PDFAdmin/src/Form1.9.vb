' Saves the watch-folder configuration selected in the tree when the save button is clicked. The
' handler first runs two path checks that only show a message in the display language. Otherwise
' it stores the mailbox settings and calls ConfigWriteDB for SelectedFolder. If a marker file
' exists there, it copies up to seven files into a staging folder under appPath, zips that folder
' into a timestamped archive, and deletes the originals once the zip succeeds. It then rewrites
' the shared subconfig file in the startup folder: the entry for the selected tree path is dropped
' and, if active, rebuilt from the Xerox controls. Finally it starts the service if needed, logs
' the save and shows a confirmation.
Imports System.IO
Imports System.ServiceProcess
Imports System.Text
Imports pelvozo

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub SaveConfiguration_Click(c As Object, e As EventArgs) Handles btnSpeichernSubFolder.Click
        Try
            ' VB's Or and And do not short-circuit, so every comparison here and LoopSecurity are
            ' evaluated. The path test lowercases both sides and compares prefixes as plain text,
            ' so with root "d:\scan" both "D:\Scan\out" and "d:\scan2" count as inside it. An
            ' empty final path, or an empty root (StartsWith("") is True), also passes.
            If (ddlOutputFormat.SelectedItem = EmbeddedTextLoader.DecodeText("", 58763) _
            Or ddlOutputFormat.SelectedItem = EmbeddedTextLoader.DecodeText("", 61580) _
            Or ddlOutputFormat.SelectedItem = EmbeddedTextLoader.DecodeText("", 61735)) _
            And (txbFinalStorePath.Text = "" Or txbFinalStorePath.Text.ToLower.StartsWith(txbRootfolder.Text.ToLower)) _
            And LoopSecurity Then

                ' Only the two decoded language values produce a message; any other Anzeigesprache
                ' shows nothing.
                Select Case Anzeigesprache
                    Case EmbeddedTextLoader.DecodeText("", 58373)
                        MsgBox(EmbeddedTextLoader.DecodeText("", 62457))
                    Case EmbeddedTextLoader.DecodeText("", 61854)
                        MsgBox(EmbeddedTextLoader.DecodeText("", 61503))
                End Select

            ElseIf txbRootfolder.Text.ToLower <> "" AndAlso txbBackup.Text.ToLower.StartsWith(txbRootfolder.Text.ToLower) Then

                Select Case Anzeigesprache
                    Case EmbeddedTextLoader.DecodeText("", 58373)
                        MsgBox(EmbeddedTextLoader.DecodeText("", 61289))
                    Case EmbeddedTextLoader.DecodeText("", 61854)
                        MsgBox(EmbeddedTextLoader.DecodeText("", 61865))
                End Select

            Else

                ' When mailbox watching is off, only the first entry of EmailboxenListe is passed
                ' to DeleteEmail_Alt, and only if the list is non-empty.
                If Not chbWatchMailbox.Checked Then
                    If EmailboxenListe.Count > 0 Then _ipaApi.DeleteEmail_Alt(EmailboxenListe(0).ID)
                End If

                If chbWatchMailbox.Checked Then
                    SaveEmailSettings()
                End If
                ConfigWriteDB(SelectedFolder)
                ' The archive step runs only when this one file exists in SelectedFolder; the
                ' other six files are each copied only if present.
                If System.IO.File.Exists(SelectedFolder + EmbeddedTextLoader.DecodeText("", 60766)) Then
                    If Not System.IO.Directory.Exists(appPath + EmbeddedTextLoader.DecodeText("", 58545)) Then
                        System.IO.Directory.CreateDirectory(appPath + EmbeddedTextLoader.DecodeText("", 58545))
                    End If

                    ' vs is the tail of SelectedFolder starting at the last separator, separator
                    ' included: for "a" + S + "b" it is S + "b". If the separator is absent,
                    ' LastIndexOf returns -1, Substring throws, and the outer handler logs it,
                    ' skipping everything below.
                    Dim vs = SelectedFolder.Substring(SelectedFolder.LastIndexOf(EmbeddedTextLoader.DecodeText("", 62684)))
                    If Not System.IO.Directory.Exists(appPath + EmbeddedTextLoader.DecodeText("", 58545) + vs) Then
                        System.IO.Directory.CreateDirectory(appPath + EmbeddedTextLoader.DecodeText("", 58545) + vs)
                    End If

                    ' File.Copy is called without overwrite, so a file already in the staging
                    ' folder makes it throw. The outer catch then logs the error, and the UI
                    ' update, the subconfig rewrite and the service start are all skipped.
                    If System.IO.File.Exists(SelectedFolder + EmbeddedTextLoader.DecodeText("", 60766)) Then System.IO.File.Copy(SelectedFolder + EmbeddedTextLoader.DecodeText("", 60766), appPath + EmbeddedTextLoader.DecodeText("", 58545) + vs + EmbeddedTextLoader.DecodeText("", 60766))
                    If System.IO.File.Exists(SelectedFolder + EmbeddedTextLoader.DecodeText("", 63623)) Then System.IO.File.Copy(SelectedFolder + EmbeddedTextLoader.DecodeText("", 63623), appPath + EmbeddedTextLoader.DecodeText("", 58545) + vs + EmbeddedTextLoader.DecodeText("", 63623))
                    If System.IO.File.Exists(SelectedFolder + EmbeddedTextLoader.DecodeText("", 58035)) Then System.IO.File.Copy(SelectedFolder + EmbeddedTextLoader.DecodeText("", 58035), appPath + EmbeddedTextLoader.DecodeText("", 58545) + vs + EmbeddedTextLoader.DecodeText("", 58035))
                    If System.IO.File.Exists(SelectedFolder + EmbeddedTextLoader.DecodeText("", 59002)) Then System.IO.File.Copy(SelectedFolder + EmbeddedTextLoader.DecodeText("", 59002), appPath + EmbeddedTextLoader.DecodeText("", 58545) + vs + EmbeddedTextLoader.DecodeText("", 59002))
                    If System.IO.File.Exists(SelectedFolder + EmbeddedTextLoader.DecodeText("", 63233)) Then System.IO.File.Copy(SelectedFolder + EmbeddedTextLoader.DecodeText("", 63233), appPath + EmbeddedTextLoader.DecodeText("", 58545) + vs + EmbeddedTextLoader.DecodeText("", 63233))
                    If System.IO.File.Exists(SelectedFolder + EmbeddedTextLoader.DecodeText("", 57585)) Then System.IO.File.Copy(SelectedFolder + EmbeddedTextLoader.DecodeText("", 57585), appPath + EmbeddedTextLoader.DecodeText("", 58545) + vs + EmbeddedTextLoader.DecodeText("", 57585))
                    If System.IO.File.Exists(SelectedFolder + EmbeddedTextLoader.DecodeText("", 59396)) Then System.IO.File.Copy(SelectedFolder + EmbeddedTextLoader.DecodeText("", 59396), appPath + EmbeddedTextLoader.DecodeText("", 58545) + vs + EmbeddedTextLoader.DecodeText("", 59396))

                    ' The timestamp joins year, month, day and time of day with the same decoded
                    ' separator, and one substring of the time text is replaced. Month and day are
                    ' not zero-padded, so month 3 gives "3", not "03".
                    Dim zipresult = Now.Year.ToString + EmbeddedTextLoader.DecodeText("", 58502) + Now.Month.ToString + EmbeddedTextLoader.DecodeText("", 58502) + Now.Day.ToString + EmbeddedTextLoader.DecodeText("", 58502) + Now.TimeOfDay.ToString.Replace(EmbeddedTextLoader.DecodeText("", 60586), EmbeddedTextLoader.DecodeText("", 62134)) + EmbeddedTextLoader.DecodeText("", 58502)
                    ' The archive path is appPath, a decoded folder, the timestamp, vs with its
                    ' separator removed and a decoded suffix. Because of the timestamp, each save
                    ' writes a new archive name.
                    Dim zipresult2 = pelvozo.FilesystemFunctions.ZipAndUnzip(appPath + EmbeddedTextLoader.DecodeText("", 58545) + vs, EmbeddedTextLoader.DecodeText("", 58116), appPath + EmbeddedTextLoader.DecodeText("", 61765) + zipresult + vs.Replace(EmbeddedTextLoader.DecodeText("", 62684), "") + EmbeddedTextLoader.DecodeText("", 61979), "")
                    ' The originals and the staging folder are deleted only after a successful
                    ' zip. On failure both stay in place, and the next save's copy then meets
                    ' existing files.
                    If zipresult2.Success Then
                        If System.IO.File.Exists(SelectedFolder + EmbeddedTextLoader.DecodeText("", 60766)) Then System.IO.File.Delete(SelectedFolder + EmbeddedTextLoader.DecodeText("", 60766))
                        If System.IO.File.Exists(SelectedFolder + EmbeddedTextLoader.DecodeText("", 63623)) Then System.IO.File.Delete(SelectedFolder + EmbeddedTextLoader.DecodeText("", 63623))
                        If System.IO.File.Exists(SelectedFolder + EmbeddedTextLoader.DecodeText("", 58035)) Then System.IO.File.Delete(SelectedFolder + EmbeddedTextLoader.DecodeText("", 58035))
                        If System.IO.File.Exists(SelectedFolder + EmbeddedTextLoader.DecodeText("", 59002)) Then System.IO.File.Delete(SelectedFolder + EmbeddedTextLoader.DecodeText("", 59002))
                        If System.IO.File.Exists(SelectedFolder + EmbeddedTextLoader.DecodeText("", 63233)) Then System.IO.File.Delete(SelectedFolder + EmbeddedTextLoader.DecodeText("", 63233))
                        If System.IO.File.Exists(SelectedFolder + EmbeddedTextLoader.DecodeText("", 57585)) Then System.IO.File.Delete(SelectedFolder + EmbeddedTextLoader.DecodeText("", 57585))
                        If System.IO.File.Exists(SelectedFolder + EmbeddedTextLoader.DecodeText("", 59396)) Then System.IO.File.Delete(SelectedFolder + EmbeddedTextLoader.DecodeText("", 59396))

                        ' Directory.Delete with True removes the staging folder recursively,
                        ' including all copied files.
                        If System.IO.Directory.Exists(appPath + EmbeddedTextLoader.DecodeText("", 58545) + vs) Then System.IO.Directory.Delete(appPath + EmbeddedTextLoader.DecodeText("", 58545) + vs, True)

                    End If
                End If
                Dim tns = tvwFolder.Nodes
                ' These flags switch the panel to the configured state whenever the save branch
                ' gets past the archive step without an exception.
                imgConfig.Visible = True
                imgNoConfig.Visible = False
                imgDeleteConfig.Visible = True
                lblConfig.Visible = True
                lblNoConfig.Visible = False


                btnSpeichernSubFolder.Visible = True
                Try
                    ' The subconfig file is created empty if missing, so the StreamReader below
                    ' always has a file to open.
                    If Not System.IO.File.Exists(Application.StartupPath + EmbeddedTextLoader.DecodeText("", 63182)) Then System.IO.File.WriteAllText(Application.StartupPath + EmbeddedTextLoader.DecodeText("", 63182), "")
                    ' SelectedNode.FullPath joins node texts with the TreeView's PathSeparator,
                    ' and those separators are replaced. A null SelectedNode throws here, and the
                    ' inner catch logs it, so the subconfig file stays untouched.
                    Dim subconfig_anfang = EmbeddedTextLoader.DecodeText("", 59897) + tvwFolder.SelectedNode.FullPath.ToString.Replace(EmbeddedTextLoader.DecodeText("", 62684), EmbeddedTextLoader.DecodeText("", 58597)) + EmbeddedTextLoader.DecodeText("", 60161)
                    Dim subconfig_XeroxProcessname = EmbeddedTextLoader.DecodeText("", 58322) + txbXeroxEmbProcessname.Text + EmbeddedTextLoader.DecodeText("", 59229)
                    ' The description has one decoded text replaced. That text has the same decode
                    ' ID as the one appended between entries when the file is written.
                    Dim subconfig_XeroxDescription As String = EmbeddedTextLoader.DecodeText("", 62513) + txbXeroxEmbDescription.Text.Replace(EmbeddedTextLoader.DecodeText("", 62698), EmbeddedTextLoader.DecodeText("", 62626)) + EmbeddedTextLoader.DecodeText("", 59229)
                    ' The job string starts from a fixed fragment. Each dropdown below then
                    ' appends fragments for matching selections; the checks are independent Ifs,
                    ' so nothing stops two fragments from being added.
                    Dim subconfig_XeroxJob As String = EmbeddedTextLoader.DecodeText("", 59789)


                    If ddlXeroxEmbVorlagenaufdruck.SelectedItem = EmbeddedTextLoader.DecodeText("", 58907) _
                    Or ddlXeroxEmbVorlagenaufdruck.SelectedItem = EmbeddedTextLoader.DecodeText("", 59026) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 58863)
                    End If

                    If ddlXeroxEmbVorlagenaufdruck.SelectedItem = EmbeddedTextLoader.DecodeText("", 58965) _
                    Or ddlXeroxEmbVorlagenaufdruck.SelectedItem = EmbeddedTextLoader.DecodeText("", 59541) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 62790)
                    End If

                    If ddlXeroxEmbVorlagenaufdruck.SelectedItem = EmbeddedTextLoader.DecodeText("", 60332) _
                    Or ddlXeroxEmbVorlagenaufdruck.SelectedItem = EmbeddedTextLoader.DecodeText("", 59343) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 58019)
                    End If

                    If ddlXeroxEmbOutputformat.SelectedItem = EmbeddedTextLoader.DecodeText("", 63514) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 60168)
                    End If

                    If ddlXeroxEmbOutputformat.SelectedItem = EmbeddedTextLoader.DecodeText("", 61050) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 62052)
                    End If

                    If ddlXeroxEmbAuflösung.SelectedItem = EmbeddedTextLoader.DecodeText("", 62817) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 63659)
                    End If
                    If ddlXeroxEmbAuflösung.SelectedItem = EmbeddedTextLoader.DecodeText("", 62404) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 61995)
                    End If
                    If ddlXeroxEmbAuflösung.SelectedItem = EmbeddedTextLoader.DecodeText("", 61567) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 62072)
                    End If
                    If ddlXeroxEmbAuflösung.SelectedItem = EmbeddedTextLoader.DecodeText("", 58755) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 61027)
                    End If

                    If ddlXeroxEmbAusgabefarbe.SelectedItem = EmbeddedTextLoader.DecodeText("", 57755) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 63521)
                    End If
                    If ddlXeroxEmbAusgabefarbe.SelectedItem = EmbeddedTextLoader.DecodeText("", 61415) Or ddlXeroxEmbAusgabefarbe.SelectedItem = EmbeddedTextLoader.DecodeText("", 62448) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 60313)
                    End If

                    If ddlXeroxEmbAusgabefarbe.SelectedItem = EmbeddedTextLoader.DecodeText("", 59700) Or ddlXeroxEmbAusgabefarbe.SelectedItem = EmbeddedTextLoader.DecodeText("", 62583) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 61683)
                    End If

                    If ddlXeroxEmbAusgabefarbe.SelectedItem = EmbeddedTextLoader.DecodeText("", 58688) Or ddlXeroxEmbAusgabefarbe.SelectedItem = EmbeddedTextLoader.DecodeText("", 59960) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 62734)
                    End If

                    ' The first Vorlagenformat check uses the same decoded value and fragment as
                    ' the first Ausgabefarbe check.
                    If ddlXeroxEmbVorlagenformat.SelectedItem = EmbeddedTextLoader.DecodeText("", 57755) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 63521)
                    End If

                    If ddlXeroxEmbVorlagenformat.SelectedItem = EmbeddedTextLoader.DecodeText("", 60182) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 61544)
                    End If

                    If ddlXeroxEmbVorlagenformat.SelectedItem = EmbeddedTextLoader.DecodeText("", 58408) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 60834)
                    End If

                    If ddlXeroxEmbVorlagenformat.SelectedItem = EmbeddedTextLoader.DecodeText("", 57491) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 59975)
                    End If

                    If ddlXeroxEmbVorlagenformat.SelectedItem = EmbeddedTextLoader.DecodeText("", 63135) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 62576)
                    End If

                    If ddlXeroxEmbVorlagenformat.SelectedItem = EmbeddedTextLoader.DecodeText("", 63154) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 58009)
                    End If

                    If ddlXeroxEmbXst.SelectedItem = EmbeddedTextLoader.DecodeText("", 59638) Or ddlXeroxEmbXst.SelectedItem = EmbeddedTextLoader.DecodeText("", 61459) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 62262)
                    End If

                    If ddlXeroxEmbXst.SelectedItem = EmbeddedTextLoader.DecodeText("", 60951) Or ddlXeroxEmbXst.SelectedItem = EmbeddedTextLoader.DecodeText("", 61583) Then
                        subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 59134)
                    End If

                    ' A closing fragment ends the job part; the entry is prefix+path, process
                    ' name, description, then job.
                    subconfig_XeroxJob += EmbeddedTextLoader.DecodeText("", 63633)

                    Dim subconfig_xerox As String = subconfig_anfang + subconfig_XeroxProcessname + subconfig_XeroxDescription + subconfig_XeroxJob
                    Dim subconfigliste As New List(Of String)
                    Dim subconfigfinal As String = String.Empty
                    Dim line = String.Empty
                    ' The file is read and later written with Encoding.Default (the system ANSI
                    ' code page), so entries round-trip in that encoding.
                    Using sr As New StreamReader(Application.StartupPath + EmbeddedTextLoader.DecodeText("", 63182), System.Text.Encoding.Default)

                        line = sr.ReadLine()
                        While Not line Is Nothing

                            If line.EndsWith(EmbeddedTextLoader.DecodeText("", 60833)) Then
                                line.Replace(EmbeddedTextLoader.DecodeText("", 60814), EmbeddedTextLoader.DecodeText("", 63633))
                            End If

                            ' Lines starting with either of two decoded markers are not carried
                            ' over. The second marker is the same text appended as the closing
                            ' after the loop, so the old closing is dropped and written again
                            ' once.
                            If Not (line.StartsWith(EmbeddedTextLoader.DecodeText("", 60512)) Or line.StartsWith(EmbeddedTextLoader.DecodeText("", 62294))) Then
                                ' Any line containing the selected node's converted path followed
                                ' by the separator is dropped. Saving therefore replaces this
                                ' folder's old entry instead of adding a duplicate.
                                If Not line.Contains(tvwFolder.SelectedNode.FullPath.ToString.Replace(EmbeddedTextLoader.DecodeText("", 62684), EmbeddedTextLoader.DecodeText("", 58597)) + EmbeddedTextLoader.DecodeText("", 62684)) Then
                                    ' Lines that already contain the replacement separator are
                                    ' kept unchanged. All others have the separator replaced, so
                                    ' older lines end up in the same path form as new ones.
                                    If line.Contains(EmbeddedTextLoader.DecodeText("", 58597)) Then
                                        subconfigliste.Add(line)
                                    Else
                                        subconfigliste.Add(line.Replace(EmbeddedTextLoader.DecodeText("", 62684), EmbeddedTextLoader.DecodeText("", 58597)))
                                    End If

                                End If
                            End If
                            line = sr.ReadLine()

                        End While
                    End Using
                    ' The rebuilt entry is added only while the Xerox option is active, so saving
                    ' with it unchecked just removes this folder's entry.
                    If chbXeroxEmbActive.Checked Then
                        subconfigliste.Add(subconfig_xerox)
                    End If

                    Try
                        ' The output is an opening text, the entries in read order with the new
                        ' one last, then the closing. With no entries, only the opening and
                        ' closing are written.
                        subconfigfinal += EmbeddedTextLoader.DecodeText("", 59097)

                        For lid = 0 To subconfigliste.Count - 1
                            ' The last entry gets two replacements and no trailing separator. Each
                            ' earlier entry gets one replacement, followed by one of two
                            ' separators depending on whether it ends with the decoded text.
                            If lid = subconfigliste.Count - 1 Then
                                subconfigfinal += subconfigliste.Item(lid).Replace(EmbeddedTextLoader.DecodeText("", 60814), EmbeddedTextLoader.DecodeText("", 63633)).Replace(EmbeddedTextLoader.DecodeText("", 63195), EmbeddedTextLoader.DecodeText("", 63633))
                            Else
                                If subconfigliste.Item(lid).EndsWith(EmbeddedTextLoader.DecodeText("", 60833)) Then
                                    subconfigfinal += subconfigliste.Item(lid).Replace(EmbeddedTextLoader.DecodeText("", 63195), EmbeddedTextLoader.DecodeText("", 63633)) + EmbeddedTextLoader.DecodeText("", 62698)
                                Else
                                    subconfigfinal += subconfigliste.Item(lid).Replace(EmbeddedTextLoader.DecodeText("", 63195), EmbeddedTextLoader.DecodeText("", 63633)) + EmbeddedTextLoader.DecodeText("", 62334)
                                End If
                            End If
                        Next
                        subconfigfinal += EmbeddedTextLoader.DecodeText("", 62294)

                        ' WriteAllText replaces the whole file with the rebuilt content.
                        System.IO.File.WriteAllText(Application.StartupPath + EmbeddedTextLoader.DecodeText("", 63182), subconfigfinal, System.Text.Encoding.Default)
                    Catch ex As Exception
                        ' Write errors are shown to the user rather than logged; errors earlier in
                        ' this block are logged by the catch below.
                        MsgBox(ex.Message)
                    End Try
                    subconfigliste.Clear()
                Catch ex As Exception
                    Logging(EmbeddedTextLoader.DecodeText("", 62006) + ex.Message, EmbeddedTextLoader.DecodeText("", 61093), System.Reflection.MethodBase.GetCurrentMethod().Name)
                End Try

            End If

            ' This and the lines below sit outside the If, so they also run after the two refusal
            ' messages, unless something threw. The service is started when its status differs
            ' from the decoded value.
            If Not ServiceStatus() = EmbeddedTextLoader.DecodeText("", 57809) Then ServiceStart(True)


            ' The log message holds SelectedFolder, the Windows user name and the current time.
            ' Now is turned into text by VB's implicit Date-to-String conversion.
            Dim msg = EmbeddedTextLoader.DecodeText("", 57565)

            msg += SelectedFolder + EmbeddedTextLoader.DecodeText("", 59420)
            msg += Environment.UserName + EmbeddedTextLoader.DecodeText("", 58308)
            msg += Now

            Logging(EmbeddedTextLoader.DecodeText("", 58331) + msg + EmbeddedTextLoader.DecodeText("", 63252), EmbeddedTextLoader.DecodeText("", 60278), System.Reflection.MethodBase.GetCurrentMethod().Name)
            Select Case Anzeigesprache
                Case EmbeddedTextLoader.DecodeText("", 58373)
                    MsgBox(EmbeddedTextLoader.DecodeText("", 60340))
                Case EmbeddedTextLoader.DecodeText("", 61854)
                    MsgBox(EmbeddedTextLoader.DecodeText("", 62173))
            End Select

        Catch ex As Exception
            ' Any exception not caught inside, such as from ConfigWriteDB, the file copies or the
            ' service calls, ends the handler here with a log entry and no confirmation message.
            Logging(EmbeddedTextLoader.DecodeText("", 62006) + ex.Message, EmbeddedTextLoader.DecodeText("", 61093), System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

End Class
