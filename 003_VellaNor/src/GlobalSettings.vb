' Holds process-wide settings as shared fields and constants: paths, server addresses, polling
' intervals and limits, and AI options. Field initializers supply the defaults. The shared
' constructor runs once, before the first use of a shared field, and overwrites each listed field
' whose name appears as an appSettings key in the .config file.
Imports pelvozo.logging
Imports System.IO

Public Class GlobalSettings
    '-------------------------------------------------------------------------------------------------------------------
    Public Shared RA_Folder_Posteingang As String = "H:\Beispielfirma\Projekte\AI_01_Allgemein\1_Dummy_Daten_Max\Posteingang"
    '-------------------------------------------------------------------------------------------------------------------
    Public Shared BenutzerIniPfad As String = "C:\Beispielfirma_config\UserConfiguration.ini_DISABLED"
    Public Shared TempBasisOrdner As String = "C:\IPA_D\Temp\Mail\"
    Public Shared ProzessordnerKonfigurationFile As String = "C:\IPA_D\KonfigIPA_RA.ini"
    Public Shared BudgetWebhookNotifierJson As String = "C:\IPA_D\webhooks.json"
    Public Shared ProcessEMsgAttachments As Boolean = False
    ''' <summary>
    ''' Values beginning with "ENC:" are kept exactly as written; nothing in this class converts
    ''' them, so any code reading these fields gets the prefixed text.
    ''' </summary>
    Public Shared IPA_RA_TemplateXmlOrdner As String = "ENC:GA72pb9wp1QM"
    Public Shared IPA_RA_SerializedDocumentTemplate As String = "ENC:HajEngeP21Ec0nH"
    Public Shared IPA_RA_SerializedSubfolder As String = "ENC:Ia2N4SJ21Z9Iwmjdxb0YamtY/OJg"
    Public Shared IPA_RA_StateOrdner As String = "ENC:M6r/fR8yYMLtmJXuhWf8ySOhiu0A"
    Public Shared IPA_Logdatei_Ordner As String = "ENC:M6r/fR85UsyIY87J3mOLEgASfg=="
    Public Shared IPA_RA_LogLevel As String = "ENC:IJS3ESjc0OOCs68qZ+c9QQ=="

    ' NEW: E-Mail for customer notifications
    Public Shared EmailFuerKundenNachrichten As String = ""
    ' NEW: Database configuration file (Erreichbarkeiten)
    Public Shared DbConfigurationFile As String = "C:\IPA_D\Credentials_slk.xml"

    ' Connection strings loaded from configuration
    Public Shared connStrEloakte As String = String.Empty
    Public Shared connStrKalender As String = String.Empty
    Public Shared connStrSelvoLio As String = String.Empty
    Public Shared LicensekeyString As String = ""
    Public Shared LicenseLicensedUserEmail As String = ""

    ''' <summary>
    ''' As Const values these are compiled into each caller, cannot come from the .config file and
    ''' change only with a rebuild; ScanIntervallMs is 30 × ProcessIntervallMs.
    ''' </summary>
    Public Const ProcessIntervallMs As Integer = 1000
    Public Const ScanIntervallMs As Integer = 30000
    Public Const MaxProcessProZyklus As Integer = 200
    Public Const PendingEinzelprozessMaxAlterSekunden As Integer = 120

    Public Const StabilitaetsRetryMs As Integer = 250
    Public Const StabilitaetsMaxVersuche As Integer = 20

    ' Wartezeit zwischen DeleteProcessed()-Scans
    Public Const SchleifenIntervallDeleteProcessedMs As Integer = 1000

    ' NEW: Global KI budget [Promptinput] tokens
    Public Shared AiBudget As Integer = 0
    Public Shared webhookUrl_AiOverlimit As String = "ENC:BLST7sTT+j40cwwvs1bgbNmRClL2gvYV62GKwnaNv8k="
    Public Shared webhookUrl_WarningAiOverlimit As String = "ENC:NV07hNIh45ImajNYNR5NHZf1Mwy6wyji49XOe1htR7H8f7flCnqfDpR+"
    Public Shared LizenzsperrUrl As String = "ENC:R+Gtac7OrpPmj6IN18hs6cX7z+/6/byz"

    ' ── Azure OpenAI ────────────────────────────────────────────────────────
    Public Shared AzureOpenAiBaseUri As String = "ENC:KuLEU6lf4vqwB8pzwurcAdftWiCjVSVCNIBl3DXocxZu7rd/NlX/f7yoJc6v2Bj2RgPSfJ9EjEctCu5sYXWOLA=="
    Public Shared AzureOpenAiApiKey As String = "ENC:lf4zj84/OVbfBdqAPeaF/P9wEKxkVw6aqfK2/SsZUQ=="
    Public Shared AzureOpenAiModel As String = "ENC:lf4zj84/OVbfBdqAPeaF/JOqesAbovR64LRW8iCpxhyn/cH/RGagpJaen3PIEvQS"
    ''' <summary>
    ''' These numeric and Boolean AI settings are not in EinstellbareFelder, so the .config file
    ''' cannot change them.
    ''' </summary>
    Public Shared AzureOpenAiTimeoutMinutes As Integer = 5
    Public Shared AzureOpenAiMaxOutputTokens As Integer = 4000
    Public Shared AzureOpenAiMaxExtractedTextChars As Integer = 200000
    Public Shared AzureOpenAiSendExtractedTextAlways As Boolean = True

    ' Werte aus den appSettings der .config-Datei (Schlüssel = Feldname) ersetzen die Vorgaben oben, aber nur
    ' für Ordner, Dateien und Server-Adressen: Lizenz-, Budget- und KI-Zugangsfelder bleiben unerreichbar.
    Private Shared ReadOnly EinstellbareFelder As String() = {"RA_Folder_Posteingang", "BenutzerIniPfad", "TempBasisOrdner",
        "ProzessordnerKonfigurationFile", "BudgetWebhookNotifierJson", "IPA_RA_TemplateXmlOrdner", "IPA_RA_SerializedDocumentTemplate",
        "IPA_RA_SerializedSubfolder", "IPA_RA_StateOrdner", "IPA_Logdatei_Ordner", "DbConfigurationFile",
        "webhookUrl_AiOverlimit", "webhookUrl_WarningAiOverlimit", "LizenzsperrUrl", "AzureOpenAiBaseUri"}

    ''' <summary>
    ''' Because field initializers run before this body, a config value wins over the default. Each
    ''' listed field is a String, so the raw appSettings value is assigned as it is, an empty value
    ''' included.
    ''' </summary>
    Shared Sub New()
        Dim werte = System.Configuration.ConfigurationManager.AppSettings
        ' Intersect keeps only keys equal to a listed name, case included, and each one only once;
        ' other keys are ignored, and a listed name without a key keeps its default.
        For Each schluessel As String In werte.AllKeys.Intersect(EinstellbareFelder)
            ' GetField looks up the public shared field by name, and Nothing as the target sets
            ' the shared value.
            GetType(GlobalSettings).GetField(schluessel).SetValue(Nothing, werte(schluessel))
        Next
    End Sub

End Class
