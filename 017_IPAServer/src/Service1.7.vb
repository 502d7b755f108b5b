' Finds the watch configuration that belongs to an incoming file's folder and applies it. The
' method loads every configuration from IpaApi, compares each FolderToWatch with the file's
' directory, and, when subfolders is set, also with each parent directory. The match is stored in
' selectedConfiguration and passed to ApplyConfiguration.
Imports zalratec
Imports System.Net.Http
Imports System.IO
Imports Newtonsoft.Json
Imports ipa_api.sellenex.ipadbconnect
Imports garnodex
Imports ipa_api.sellenex.ipadbconnect.objects
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports iniFileClass
Imports zalratecrive
Imports LicenseSpring
Imports System.Management
Imports System.Collections.Generic
Imports pelvozo

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase


#Region "VARIABLEN"

#End Region

#Region "FUNKTIONEN"

    Public Function ConfigLoadFromDB(Foldername As String) As Boolean
        Dim ret As Boolean = False
        Try


            ConfigListe = IpaApi.GetAllConfigs_alt

            ' The argument is a file path, so only its directory is compared, e.g. "C:\in\a\x.pdf"
            ' becomes "C:\in\a".
            Foldername = System.IO.Path.GetDirectoryName(Foldername)

            If Foldername.EndsWith("\") Then
                Foldername.Substring(0, Foldername.Length - 1)
            End If

            For Each c As C2PDF_Konfig_AltObject In ConfigListe
                ' The comparison ignores case, and the first matching configuration in list order
                ' wins.
                If c.FolderToWatch.ToLower() = Foldername.ToLower Then
                    selectedConfiguration = c
                    ret = True
                    Exit For
                End If
            Next

            If subfolders Then
                If ret = False Then
                    ' Pfadzusammensetzungen
                    Do Until Foldername.Length <= 3 Or ret = True
                        ' Each pass drops the last segment, e.g. "C:\in\a" becomes "C:\in" and
                        ' then "C:", where the length check ends the loop.
                        Foldername = Foldername.Substring(0, Foldername.LastIndexOf("\"))
                        For Each c As C2PDF_Konfig_AltObject In ConfigListe
                            If c.FolderToWatch.ToLower() = Foldername.ToLower() Then
                                selectedConfiguration = c
                                ret = True
                                Exit For
                            End If
                        Next
                    Loop
                End If
            End If

            If ret = True Then
                Dim tmpC As New C2PDF_Konfig_AltObject
                tmpC = selectedConfiguration
                Dim result = ApplyConfiguration(tmpC)
                ' A failed mapping is only logged, so the method still returns True.
                If Not result.Success Then
                    Logging("Fehler beim Mapping: " & result.ResultMessage, "Warning", System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                tmpC = Nothing
            End If
        Catch ex As Exception
            ' On any exception the method returns False, even if a match was found earlier.
            Logging("Fehler ConfigLoadFromDB: " & ex.Message, "Error", System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
        Return ret

    End Function

#End Region

End Class
