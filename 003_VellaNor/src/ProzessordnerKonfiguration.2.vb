' Describes the process-folder configuration: a base folder, an EmailNachrichten value and a list
' of per-subfolder entries. Each entry has a type string and two template paths.
' ProzessordnerTypen maps loose type strings onto its three accepted constants.
Imports System.Collections.Generic

''' <summary>
''' Strukturierte Hauptordner-Konfiguration für die Prozessordner-Verarbeitung.
''' </summary>
Public Class ProzessordnerKonfiguration
    Public Property Basisordner As String
    Public Property EmailNachrichten As String
    Public Property Ordner As List(Of ProzessordnerEintrag)

    Public Sub New()
        ' Ordner starts as an empty list, so entries can be added right after construction.
        Me.Ordner = New List(Of ProzessordnerEintrag)()
    End Sub
End Class

''' <summary>
''' Einzelner Eintrag pro Unterordner.
''' </summary>
Public Class ProzessordnerEintrag
    Public Property OrdnerName As String
    Public Property Typ As String
    Public Property SerializedDocumentTemplatePfad As String
    Public Property SelvoLioTemplateXmlPfad As String
End Class

''' <summary>
''' Erlaubte Verarbeitungstypen der Prozessordner.
''' </summary>
Public NotInheritable Class ProzessordnerTypen
    Public Const Scan As String = "SCAN"
    Public Const Email As String = "EMAIL"
    Public Const Bea As String = "BEA"

    Public Shared Function Normalize(value As String) As String
        ' Null becomes empty and matching uses trimmed upper-case text, so " mail " gives EMAIL.
        ' Unknown or empty values give String.Empty.
        Dim normalizedValue As String = If(value, String.Empty).Trim().ToUpperInvariant()
        Select Case normalizedValue
            Case Scan
                Return Scan
            Case Email, "MAIL"
                Return Email
            Case Bea, "BEA_ANWALT", "BEAANWALT"
                Return Bea
            Case Else
                Return String.Empty
        End Select
    End Function
End Class
