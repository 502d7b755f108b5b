' Loads and saves the watched root folder setting through an INI file. The loader reads key
' txbRootfolder of section AccessData into RootPathToWatch. The writer stores the txbRootfolder
' text box value under that same key, so a value saved by one is what the other reads back.
Imports LicenseSpring



Imports Convert2PDF_Admin.ixravoSettings
Imports GdPicture14
Imports Google.Apis.Drive.v3
Imports ipa_api.Client
Imports Convert2PDF_Admin.Cursor
Imports System.Deployment.Application
Imports System.Drawing.Text
Imports itemCloud

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


#Region "Configuration User"
#Region "Config Load"

    Public Sub ConfigLoadRootFolder(ByVal Foldername As String)
        Dim Config As New iniFileClass.INIDatei

        Logging("Folder für Startup = " & Foldername, EmbeddedTextLoader.DecodeText("", 58093), System.Reflection.MethodBase.GetCurrentMethod().Name)
        Try

            Config.Pfad = Foldername
            RootPathToWatch = Config.WertLesen("AccessData", "txbRootfolder", "", 1024)

        Catch ex As Exception
            ' If reading fails, RootPathToWatch keeps its previous value and the user is not told.
            Exit Sub
        End Try


    End Sub

#End Region

#Region "Config Write"


    Public Sub ConfigWriteRootFolderToIni_v6(ByVal Foldername As String)

        Logging("Config schreiben", EmbeddedTextLoader.DecodeText("", 60618), System.Reflection.MethodBase.GetCurrentMethod().Name)
        Try
            Dim Config As New iniFileClass.INIDatei
            Logging("Folder für Startup = " & Foldername, 2, System.Reflection.MethodBase.GetCurrentMethod().Name)


            Config.Pfad = Foldername
            ' This writes the text box content, not the parameter, so the form must hold the value
            ' before this call.
            Config.WertSchreiben("AccessData", "txbRootfolder", txbRootfolder.Text)


        Catch ex As Exception
            ' Unlike the loader, a failed write is shown to the user in a message box.
            MsgBox("Fehler beim Schreiben der Konfiguration:" & ex.Message)

        End Try

    End Sub


#End Region

#End Region


End Class
