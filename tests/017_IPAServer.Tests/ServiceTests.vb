' Checks single Service1 jobs and helpers in isolation: the temp-folder loop and how it stops, ini
' loading, text search into the meta fields, placeholder replacement, StartProcess on queued
' files, saving eml attachments and WriteBack. Each test gets a new GUID-named temp folder and
' sets only the service fields its call reads. Private members are reached through reflection, and
' TestService exists only to expose the protected OnStop.
Imports System.Threading

' The service's jobs as the service joins them, from behind the licence gate: OnStart stops at the
' gate (no licensed server), so these tests set up the state OnStart would leave and call the
' loops and drivers directly.
Public Class ServiceTests

    ' Service1 with OnStop reachable from the test.
    Private Class TestService
        Inherits Service1
        Public Sub StopService()
            OnStop()
        End Sub
    End Class

    Private Shared Function NewFolder() As String
        Dim d = Path.Combine(Path.GetTempPath(), "ipa017_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    <Fact>
    Public Sub OnStop_ends_the_temp_folder_loop()
        Dim svc As New TestService()
        svc.TempPath = NewFolder() & Path.DirectorySeparatorChar
        ' With a 50 ms sleep the loop runs several rounds during the 300 ms wait, so IsAlive shows
        ' that it keeps looping rather than having already returned.
        svc.sleeptime = 50
        Dim loopThread As New Thread(AddressOf svc.WatchTemp)
        loopThread.Start()
        Thread.Sleep(300)
        Assert.True(loopThread.IsAlive)

        ' OnStop must set EndAllLoops, and WatchTemp must notice the flag and return within 5 s,
        ' or the Join check fails.
        svc.StopService()

        Assert.True(svc.EndAllLoops)
        Assert.True(loopThread.Join(5000), "WatchTemp still runs after OnStop")
    End Sub

    <Fact>
    Public Sub ConfigLoadStartIni_reads_the_service_settings_from_Config_ini()
        Dim folder = NewFolder() & Path.DirectorySeparatorChar
        File.WriteAllText(folder & "Config.ini",
            "[IPA_Server]" & vbCrLf &
            "RootFolderToWatch=/srv/ipa/in" & vbCrLf &
            "subfolders=True" & vbCrLf &
            "fileFilterOCR=pdf;tif" & vbCrLf &
            "IsMasterServer=True" & vbCrLf &
            "IsSlaveServer=False" & vbCrLf &
            "sleeptime=250" & vbCrLf &
            "IgnorePDFfinishedFlag=False" & vbCrLf &
            "WaitForFilesInUseTime=3" & vbCrLf)
        Dim svc As New Service1()

        svc.ConfigLoadStartIni(folder)

        ' Three of the nine keys are checked: a string, an integer and a Boolean.
        Assert.Equal("/srv/ipa/in", svc.RootFolderToWatch)
        Assert.Equal(250, svc.sleeptime)
        Assert.True(svc.IsMasterServer)
    End Sub

    <Fact>
    Public Sub The_ini_file_beside_the_launcher_is_loaded_and_reported_as_loaded()
        Dim temp = NewFolder() & Path.DirectorySeparatorChar
        Dim launcher = NewFolder()
        File.WriteAllText(Path.Combine(launcher, "ClientDevelopment2.ini"), "[IPA_Server]" & vbCrLf & "sleeptime=321" & vbCrLf)
        ' The .bat pointer names an executable in the launcher folder. Given "job1.pdf", the
        ' lookup is expected to follow job1.bat to that folder and load the ini file there, so
        ' sleeptime becomes 321 and the call returns True.
        File.WriteAllText(temp & "job1.bat", Path.Combine(launcher, "start.exe"))
        Dim svc As New Service1() With {.TempPath = temp}

        ' TryLoadNearestConfig is private, so it is called through reflection, and Invoke returns
        ' its Boolean boxed as an Object.
        Dim loaded = GetType(Service1).GetMethod("TryLoadNearestConfig", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(svc, {"job1.pdf"})

        Assert.Equal(321, svc.sleeptime)
        Assert.True(CBool(loaded))
    End Sub

    <Fact>
    Public Sub A_text_search_between_its_markers_fills_the_meta_fields()
        Dim order = Path.Combine(NewFolder(), "order.txt")
        File.WriteAllText(order, "Auftrag 4711 vom 01.02.2026")
        Dim svc As New Service1() With {.ReadSTRING = True}

        ' The pattern lies between the §§BEGIN Search§§ and §§END Search§§ markers. Its two
        ' capture groups are expected in _Meta1 and _Meta2 in that order, here "4711" and
        ' "01.02.2026".
        svc.InterpretSTRING(order, "§§BEGIN Search§§Auftrag (\d+) vom ([0-9.]+)§§END Search§§")

        Assert.Equal("4711", svc._Meta1)
        Assert.Equal("01.02.2026", svc._Meta2)
    End Sub

    <Fact>
    Public Sub ExchangeVariables_puts_the_values_in_their_placeholders()
        Dim svc As New Service1()
        ' "B1" fills no placeholder in this template. <barcode2> takes "B2", <Meta1> and
        ' <Org_Filename> take their named arguments, and the unknown placeholder stays as written.
        Dim r = svc.ExchangeVariables("<barcode2>_<Meta1>_<Org_Filename>_<unknown>", "B1", "B2", Meta1:="M1", Org_Filename:="scan.pdf")
        Assert.Equal("B2_M1_scan.pdf_<unknown>", r)
    End Sub

    <Fact>
    Public Sub StartProcess_drops_a_queued_file_whose_folder_has_no_configuration()
        Dim temp = NewFolder() & Path.DirectorySeparatorChar
        Dim svc As New Service1()
        svc.TempPath = temp
        File.WriteAllText(temp & "job1.pdf", "%PDF-1.4")
        ' The .tmp names a folder that has no configuration, so both the PDF and its pointer file
        ' are expected to be removed.
        File.WriteAllText(temp & "job1.tmp", "/nowhere/configured/job1.pdf")

        svc.StartProcess()

        Assert.False(File.Exists(temp & "job1.pdf"))
        Assert.False(File.Exists(temp & "job1.tmp"))
    End Sub

    <Fact>
    Public Sub StartProcess_leaves_files_without_pointer_file()
        Dim temp = NewFolder() & Path.DirectorySeparatorChar
        Dim svc As New Service1()
        svc.TempPath = temp
        ' Without a .tmp file of the same base name, the PDF is not a job and must stay where it
        ' is.
        File.WriteAllText(temp & "other.pdf", "%PDF-1.4")

        svc.StartProcess()

        Assert.True(File.Exists(temp & "other.pdf"))
    End Sub

    <Fact>
    Public Sub Mail_attachments_of_an_eml_are_saved_under_unique_names()
        Dim folder = NewFolder()
        Dim msg As New MimeKit.MimeMessage()
        msg.From.Add(New MimeKit.MailboxAddress("Sender", "sender@example.org"))
        msg.To.Add(New MimeKit.MailboxAddress("In", "in@example.org"))
        msg.Subject = "Scan"
        Dim body As New MimeKit.BodyBuilder() With {.TextBody = "see attachments"}
        body.Attachments.Add("invoice.pdf", System.Text.Encoding.ASCII.GetBytes("%PDF-1.4 one"))
        ' Both attachments are named invoice.pdf, so the saved paths must differ, and the order of
        ' the saved paths follows the order of the attachments in the message.
        body.Attachments.Add("invoice.pdf", System.Text.Encoding.ASCII.GetBytes("%PDF-1.4 two"))
        msg.Body = body.ToMessageBody()
        Dim eml = Path.Combine(folder, "mail.eml")
        msg.WriteTo(eml)
        Dim outDir = Path.Combine(folder, "out")

        Dim saved = New Service1().SaveAttachmentsUniqueFromEml_Limilabs(eml, outDir)

        Assert.Equal(2, saved.Count)
        Assert.Equal(2, saved.Distinct().Count())
        Assert.Equal("%PDF-1.4 one", File.ReadAllText(saved(0)))
        Assert.Equal("%PDF-1.4 two", File.ReadAllText(saved(1)))
    End Sub

    <Fact>
    Public Sub A_png_result_of_a_file_in_the_watched_folder_leaves_the_previous_files_name_alone()
        Dim watch = NewFolder()
        Dim temp = NewFolder() & Path.DirectorySeparatorChar
        File.WriteAllText(Path.Combine(watch, "earlier.png"), "earlier result")
        ' The pointer sends the result of "scan" back to the watched folder while
        ' FilenameToStoreBack still names an earlier file. Even with overwriting on, earlier.png
        ' must keep its content.
        File.WriteAllText(temp & "scan.tmp", Path.Combine(watch, "scan.tif"))
        File.WriteAllText(temp & "scan", "png of scan")
        Dim svc As New Service1() With {.TempPath = temp, .FilenameToStoreBack = "earlier.png", .OverwriteExisting = True}
        ' FolderToWatch is private, so reflection sets it to the watched folder.
        GetType(Service1).GetField("FolderToWatch", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(svc, watch)

        svc.WriteBack("scan", "PNG")

        Assert.Equal("earlier result", File.ReadAllText(Path.Combine(watch, "earlier.png")))
    End Sub
End Class
