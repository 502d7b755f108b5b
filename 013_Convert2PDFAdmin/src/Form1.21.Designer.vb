' Controls that Form1's code reads settings into (form1.48 "e-mails in process", Form1.47 OpenAI key)
' but that no designer file declared. InitializeComponent creates and places them.
Partial Class Form1
    Friend WithEvents txbGetEmailsInProcessFrom As TextBox
    Friend WithEvents txbGetEmailsInProcessTo As TextBox
    Friend WithEvents rdbGetEmailsInProcessNoEmailServerIMAP As RadioButton
    Friend WithEvents rdbGetEmailsInProcessUseIMAP As RadioButton
    Friend WithEvents txbGetEmailsInProcessIMAPServer As TextBox
    Friend WithEvents txbGetEmailsInProcessIMAPPort As TextBox
    Friend WithEvents txbGetEmailsInProcessIMAPUsername As TextBox
    Friend WithEvents txbGetEmailsInProcessIMAPPassword As TextBox
    Friend WithEvents rdbGetEmailsInProcessUseOAUTH2 As RadioButton
    Friend WithEvents txbGetEmailsInProcessOAUTH2ClientID As TextBox
    Friend WithEvents txbGetEmailsInProcessOAUTH2ClientSecret As TextBox
    Friend WithEvents txbGetEmailsInProcessOAUTH2TenantID As TextBox
    Friend WithEvents rdbGetEmailsInProcessNoEmailServerPOP3 As RadioButton
    Friend WithEvents rdbGetEmailsInProcessUsePOP3 As RadioButton
    Friend WithEvents txbGetEmailsInProcessPOP3Server As TextBox
    Friend WithEvents txbGetEmailsInProcessPOP3Port As TextBox
    Friend WithEvents txbGetEmailsInProcessPOP3Username As TextBox
    Friend WithEvents txbGetEmailsInProcessPOP3Password As TextBox
    Friend WithEvents txbOpenApiKey As TextBox
End Class
