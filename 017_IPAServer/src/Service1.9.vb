' Loads the service's start settings and keeps the in-memory lists of configurations and mailboxes
' current. ConfigLoadStartIni takes the database address, port and cloud flag from the registry.
' It then reads the IPA_Server section of Config.ini into shared fields, after first renaming a
' c2pdf.ini in that folder to Config.ini. AktualisiereConfiglisteUndEmailboxenliste reloads both
' lists from IpaApi, but only while ProzessLaeuft is False. While it runs, it raises
' LadeConfigsNach.
Imports System.ServiceProcess
Imports zalratecrive
Imports iniFileClass
Imports ipa_ipa_functions
Imports ipa_xml_importer
Imports System.IO
Imports GdPicture
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports garnodex
Imports ipa_c2pdf
Imports ipa_server_mail
Imports ipa_api.sellenex.ipadbconnect

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Foldername is joined directly to file names, so it must end with a path separator.
    ''' </summary>
    Public Sub ConfigLoadStartIni(ByVal Foldername As String)
        Try

            DB_IP = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\OBVIZO\IPA", "DB_IP", CStr(Nothing)))
            ' A missing value yields 3308. A missing key yields Nothing, which the empty check
            ' below also turns into 3308.
            Dim _DB_Port As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\OBVIZO\IPA", "DB_Port", 3308)

            If Not String.IsNullOrEmpty(_DB_Port) Then
                ' A non-numeric value such as "abc" throws here and jumps to the outer Catch.
                ' isCloud and every ini setting are then not read in that call.
                Me.DB_Port = Convert.ToSingle(_DB_Port)
            Else
                Me.DB_Port = 3308
            End If

            isCloud = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\OBVIZO\IPA", "isCloud", 0)

            ' An existing Config.ini is deleted first, because File.Move will not overwrite. A
            ' c2pdf.ini therefore always wins over the current Config.ini.
            If System.IO.File.Exists(Foldername & "c2pdf.ini") Then

                If System.IO.File.Exists(Foldername & "Config.ini") Then
                    System.IO.File.Delete(Foldername & "Config.ini")
                End If

                System.IO.File.Move(Foldername & "c2pdf.ini", Foldername & "Config.ini")

            End If

            Dim myIniFile As New INIDatei
            myIniFile.Pfad = Foldername & "Config.ini"

            If File.Exists(Foldername & "Config.ini") Then
                ' Each CBool or CInt throws on an empty or non-numeric entry. Fields read before
                ' that entry keep their new values, and the rest keep their old ones. For example,
                ' an empty sleeptime leaves IgnorePDFfinishedFlag and WaitForFilesInUseTime
                ' unchanged.
                Try
                    RootFolderToWatch = myIniFile.WertLesen("IPA_Server", "RootFolderToWatch", "", 1024)

                    subfolders = CBool(myIniFile.WertLesen("IPA_Server", "subfolders", "", 1024))
                    fileFilterOCR = myIniFile.WertLesen("IPA_Server", "fileFilterOCR", "", 1024)
                    IsMasterServer = CBool(myIniFile.WertLesen("IPA_Server", "IsMasterServer", "", 1024))
                    IsSlaveServer = CBool(myIniFile.WertLesen("IPA_Server", "IsSlaveServer", "", 1024))
                    sleeptime = CInt(myIniFile.WertLesen("IPA_Server", "sleeptime", "", 1024))
                    IgnorePDFfinishedFlag = CBool(myIniFile.WertLesen("IPA_Server", "IgnorePDFfinishedFlag", "", 1024))

                    WaitForFilesInUseTime = CInt(myIniFile.WertLesen("IPA_Server", "WaitForFilesInUseTime", "", 1024))

                    ' Only the thread with ID "0" writes the settings to the log, so the log gets
                    ' one copy of them.
                    If ThreadID = "0" Then
                        Logging("Config.ini gefunden und ausgelesen", loglevel, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        Logging("isCloud: " & isCloud, loglevel, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        If isCloud = 0 Then
                            Logging("DB_IP: " & DB_IP, loglevel, System.Reflection.MethodBase.GetCurrentMethod.Name)
                            Logging("DB_Port: " & DB_Port, loglevel, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        End If
                        Logging("FolderToWatch: " & FolderToWatch, loglevel, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        Logging("subfolders: " & subfolders, loglevel, System.Reflection.MethodBase.GetCurrentMethod.Name)

                        Logging("fileFilterOCR: " & fileFilterOCR, loglevel, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        Logging("IsMasterServer: " & IsMasterServer, loglevel, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        Logging("IsSlaveServer: " & IsSlaveServer, loglevel, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        Logging("sleeptime: " & sleeptime, loglevel, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        Logging("IgnorePDFfinishedFlag: " & IgnorePDFfinishedFlag, loglevel, System.Reflection.MethodBase.GetCurrentMethod.Name)

                        Logging("loglevel: " & loglevel, loglevel, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        Logging(vbCrLf, "0", System.Reflection.MethodBase.GetCurrentMethod.Name)
                    End If
                Catch ex As Exception
                    Logging("ERROR in ReadINI", loglevel, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End Try
            End If

        Catch ex As Exception
            Logging("ERROR in ConfigLoadStartIni", loglevel, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    Sub AktualisiereConfiglisteUndEmailboxenliste()
        ' The reload is skipped while a process is running, so the lists are not swapped under
        ' active work.
        If Me.ProzessLaeuft = False Then
            LadeConfigsNach = True
            Try
                ConfigListe.Clear()
                ' If GetAllConfigs_alt throws, ConfigListe stays cleared and EmailboxenListe keeps
                ' its old entries.
                ConfigListe = IpaApi.GetAllConfigs_alt

                EmailboxenListe.clear()

                For Each config In ConfigListe
                    ' Mailboxes are collected only for configurations whose watch folder exists on
                    ' this machine.
                    If Directory.Exists(config.FolderToWatch) Then
                        For Each m In IpaApi.GetAllEmailByConfID(config.ID)
                            EmailboxenListe.Add(m)
                        Next
                    End If
                Next

            Catch ex As Exception
                Logging("ERROR bei Laden der Configs aus DB: " & ex.Message, ThreadID, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Try

            ' The flag is reset whether or not loading failed, because the Catch does not leave
            ' the method.
            LadeConfigsNach = False
        End If
    End Sub

End Class
