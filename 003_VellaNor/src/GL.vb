''' <summary>
''' Gemeinsame Konstanten des Dienstes: Log-Level-Namen (verglichen mit dem großgeschriebenen
''' IPA_RA_LogLevel), Dateiendungen, Datentypen und Fehlertexte der Textextraktion.
''' </summary>
Public Module GL
    Public Const ipa_RA_debuglog As String = "DEBUG"
    Public Const ipa_RA_normallog As String = "NORMAL"
    Public Const ipa_RA_errorlog As String = "ERROR"

    Public Const fileextension_docx As String = ".docx"
    Public Const fileextension_doc As String = ".doc"

    Public Const datentyp_worddokument As String = "Word-Dokument"
    Public Const datentyp_unknown As String = "Unbekannt"

    Public Const errormsgtext_legacy_not_implemented As String = "Das alte Word-Format (.doc) wird nicht unterstützt."
    Public Const errormsgtext_unsupported_extension As String = "Nicht unterstützte Dateiendung."

    ''' <summary>Ausgabeformat für Datumsangaben in extrahierten Texten.</summary>
    Public Const attrAUSGABEDATUMFORMAT As String = "dd.MM.yyyy HH:mm"
End Module
