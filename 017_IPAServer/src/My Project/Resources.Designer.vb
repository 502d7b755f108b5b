' Strongly typed access to My Project/Resources.resx (the texts the mail intake of Service1.12.vb
' reads). Texts the sources don't hold are empty; separators, file extensions and the file-name
' date format follow from their names and uses.
Namespace My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("IPA_Server.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = Value
            End Set
        End Property

        Friend ReadOnly Property Attachment() As String
            Get
                Return ResourceManager.GetString("Attachment", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AttachmentNumber() As String
            Get
                Return ResourceManager.GetString("AttachmentNumber", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BR() As String
            Get
                Return ResourceManager.GetString("BR", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BR2() As String
            Get
                Return ResourceManager.GetString("BR2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CCEMailAddress() As String
            Get
                Return ResourceManager.GetString("CCEMailAddress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CatReadEmail() As String
            Get
                Return ResourceManager.GetString("CatReadEmail", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConcatenationOfTimestamp() As String
            Get
                Return ResourceManager.GetString("ConcatenationOfTimestamp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DateFormatforFileName() As String
            Get
                Return ResourceManager.GetString("DateFormatforFileName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DatumEmail() As String
            Get
                Return ResourceManager.GetString("DatumEmail", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EmailSize() As String
            Get
                Return ResourceManager.GetString("EmailSize", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EmpfangenPasswort() As String
            Get
                Return ResourceManager.GetString("EmpfangenPasswort", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorDuringDeletionOfTempFiles() As String
            Get
                Return ResourceManager.GetString("ErrorDuringDeletionOfTempFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorDuringFinalDeletionOfTempFiles() As String
            Get
                Return ResourceManager.GetString("ErrorDuringFinalDeletionOfTempFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorDuringGettingTheRequestedEmailWhileCheckingForNewEmails() As String
            Get
                Return ResourceManager.GetString("ErrorDuringGettingTheRequestedEmailWhileCheckingForNewEmails", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorDuringHTMLToPDFConversion() As String
            Get
                Return ResourceManager.GetString("ErrorDuringHTMLToPDFConversion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorDuringMergeOfAttachments() As String
            Get
                Return ResourceManager.GetString("ErrorDuringMergeOfAttachments", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorDuringOutputOfAttachments() As String
            Get
                Return ResourceManager.GetString("ErrorDuringOutputOfAttachments", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorDuringRealignment() As String
            Get
                Return ResourceManager.GetString("ErrorDuringRealignment", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorDuringSortingOfAttachments() As String
            Get
                Return ResourceManager.GetString("ErrorDuringSortingOfAttachments", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorDuringTheAdaptationOfTheHTMLFile() As String
            Get
                Return ResourceManager.GetString("ErrorDuringTheAdaptationOfTheHTMLFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInTheGPSecondAttempt() As String
            Get
                Return ResourceManager.GetString("ErrorInTheGPSecondAttempt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileFilterPDF() As String
            Get
                Return ResourceManager.GetString("FileFilterPDF", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileHTMLFilter() As String
            Get
                Return ResourceManager.GetString("FileHTMLFilter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileHTMLFilterEdited() As String
            Get
                Return ResourceManager.GetString("FileHTMLFilterEdited", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Filename() As String
            Get
                Return ResourceManager.GetString("Filename", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Folder() As String
            Get
                Return ResourceManager.GetString("Folder", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FriendlyNameSender() As String
            Get
                Return ResourceManager.GetString("FriendlyNameSender", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FromEmailAddress() As String
            Get
                Return ResourceManager.GetString("FromEmailAddress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MailBodyText() As String
            Get
                Return ResourceManager.GetString("MailBodyText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MailExtract() As String
            Get
                Return ResourceManager.GetString("MailExtract", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MaximumFileSize() As String
            Get
                Return ResourceManager.GetString("MaximumFileSize", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MinimumAttachmentSize() As String
            Get
                Return ResourceManager.GetString("MinimumAttachmentSize", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoServerConfigured() As String
            Get
                Return ResourceManager.GetString("NoServerConfigured", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NumberformattingforMailExcelFax() As String
            Get
                Return ResourceManager.GetString("NumberformattingforMailExcelFax", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PDFFilter() As String
            Get
                Return ResourceManager.GetString("PDFFilter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PathDocumentSaveFilter() As String
            Get
                Return ResourceManager.GetString("PathDocumentSaveFilter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProcessEmail() As String
            Get
                Return ResourceManager.GetString("ProcessEmail", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProcessSetting() As String
            Get
                Return ResourceManager.GetString("ProcessSetting", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReceiverFriendlyName() As String
            Get
                Return ResourceManager.GetString("ReceiverFriendlyName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Regex() As String
            Get
                Return ResourceManager.GetString("Regex", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Regexforxlfiles() As String
            Get
                Return ResourceManager.GetString("Regexforxlfiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Regexforxlsfiles() As String
            Get
                Return ResourceManager.GetString("Regexforxlsfiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Regexforxlsxfiles() As String
            Get
                Return ResourceManager.GetString("Regexforxlsxfiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SSL() As String
            Get
                Return ResourceManager.GetString("SSL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SemicolonWithSpace() As String
            Get
                Return ResourceManager.GetString("SemicolonWithSpace", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SlashReverse() As String
            Get
                Return ResourceManager.GetString("SlashReverse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StartHTMLTag() As String
            Get
                Return ResourceManager.GetString("StartHTMLTag", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Subject() As String
            Get
                Return ResourceManager.GetString("Subject", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TOEMailAddress() As String
            Get
                Return ResourceManager.GetString("TOEMailAddress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TXT() As String
            Get
                Return ResourceManager.GetString("TXT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Username() As String
            Get
                Return ResourceManager.GetString("Username", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property attachmentdir() As String
            Get
                Return ResourceManager.GetString("attachmentdir", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
