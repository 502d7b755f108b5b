' Handles a group of main-window actions: resetting server licenses and rebuilding the license
' summary text, showing and testing the SMTP settings, opening child windows, and choosing the
' language resource dictionary. The license and SMTP handlers read shared window state (myLicense,
' smtpConfig, o365OAuth2Object, IpaApi and the resource dictionary dict), so that state must be
' set before these events fire. LoadLanguageResources adds dict to the window's merged
' dictionaries, and later language selections only swap its Source. Some handlers show exception
' messages in a message box, while others silently discard them.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports MaterialDesignThemes.Wpf
Imports ipa_api
Imports ipa_api.GlobalEnums
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo

Partial Public Class MainWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Resets server activations through LicenseService. On failure it shows message "54" and
    ''' stops. On success it shows "64" and, for a valid license, re-registers the key with the
    ''' account and rebuilds the feature summary.
    ''' </summary>
    Private Sub btnLicResetServerlicenses_Click(sender As Object, e As RoutedEventArgs) Handles btnLicResetServerlicenses.Click
        Try
            Dim DeleteActivations As New LicenseService(IpaApi)

            ' The early Return leaves the serial number and summary boxes untouched when the reset
            ' fails.
            If Not DeleteActivations.ResetServerLicenses() Then
                diaHostMessageText.Text = dict("54")
                diaHostMessage.IsOpen = True
                Return
            Else
                diaHostMessageText.Text = dict("64")
            End If

            diaHostMessage.IsOpen = True

            ' The summary is built from the myLicense object already in memory, because nothing in
            ' this handler reloads it after the reset.
            If myLicense.IstGueltig Then
                IpaApi.EditLicenseKeyToAccount(myLicense.Lizenzschluessel)
                txbLicSerialnumber.Text = myLicense.Lizenzschluessel
                Dim aussage As String = ""
                aussage += dict("0") & StringDecryptor.Decrypt("", 60746) & myLicense.Lizenzschluessel & StringDecryptor.Decrypt("", 62000)

                aussage += dict("17") & StringDecryptor.Decrypt("", 60746) & myLicense.AnzahlLizenzierteServer & " Server" & vbCrLf

                aussage += dict("47") & StringDecryptor.Decrypt("", 60746) & myLicense.AnzahlLizenzierteClients & " Clients" & vbCrLf
                aussage += dict("114") & StringDecryptor.Decrypt("", 58618)

                'AI
                Dim AIinDB As Double = 0
                Dim AIinDBCost As Double = -1
                ' Feature code 601 is listed as "used of max" consumption, and every other feature
                ' by name only. AIinDB keeps the value of the last tier code among 604, 605 and
                ' 606 met in list order.
                For Each feature In myLicense.LS_Features
                    If feature.Code = "601" Then
                        aussage += feature.Name & ": " & feature.TotalConsumption & " von " & feature.MaxConsumption & " verbraucht" & vbCrLf
                    Else
                        aussage += feature.Name & StringDecryptor.Decrypt("", 62000)
                    End If
                    If feature.Code = "604" Then AIinDB = GlobalVariables.AI100
                    If feature.Code = "605" Then AIinDB = GlobalVariables.AI1000
                    If feature.Code = "606" Then AIinDB = GlobalVariables.AI10000
                Next

                ' A trial license adds the user email and remaining days, switches the trial
                ' toggle on and hides the activation buttons and the email panel.
                If myLicense.IstTrial Then
                    aussage += dict("25") & StringDecryptor.Decrypt("", 60746) & myLicense.licensedUserEmail & "," & vbCrLf
                    aussage += dict("59") & StringDecryptor.Decrypt("", 62000)
                    aussage += dict("13") & StringDecryptor.Decrypt("", 60746) & myLicense.LS_RestTrialTage & StringDecryptor.Decrypt("", 62000)

                    tbtLicActivateTrialLicense.IsChecked = True
                    pnlLicActivateDeactivateButtons.Visibility = Visibility.Collapsed
                    pnlLicEmail.Visibility = Visibility.Collapsed

                    ' The trial value replaces any tier value taken from the feature list.
                    AIinDB = GlobalVariables.AI1000
                End If

                ' A positive individual value overrides both the tier and the trial. For example,
                ' feature 605 first gives AI1000, then AI_Individual = 250 makes AIinDB 250.
                If GlobalVariables.AI_Individual > 0 Then AIinDB = GlobalVariables.AI_Individual

                ' Any failure while reading the first monthly cost summary, such as an empty
                ' result list, is swallowed, and AIinDBCost stays at -1.
                Try
                    AIinDBCost = CType(IpaApi.GetAllChatGptCOSTLogsOfActualMonth().ResultObjectList(0), ChatGPTCOSTLogMonthlySummary).TotalCost
                Catch ex As Exception

                End Try

                ' The AI line is only appended for a positive cost, so both the -1 default and a
                ' zero cost hide it.
                If AIinDBCost > 0 Then
                    aussage += " | AI/Month: " & AIinDB & " val | inDB: " & AIinDBCost & " $ |" & vbCrLf
                End If

                txbLicFunktionen.Text = aussage
            Else
                ' For an invalid license with no exception message, the text box keeps whatever it
                ' showed before.
                If Not String.IsNullOrEmpty(myLicense.ExceptionMessage) Then
                    txbLicFunktionen.Text = myLicense.ExceptionMessage
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' SMTP details are shown when the token checkbox is checked or a server name is already
    ''' entered. An indeterminate (Nothing) checkbox state counts as unchecked through
    ''' GetValueOrDefault.
    ''' </summary>
    Private Sub diaHostGlobaleEinstellungen_DialogOpened(sender As Object, e As DialogOpenedEventArgs) Handles diaHostGlobaleEinstellungen.DialogOpened
        Try
            Dim showsmtpdetails As Boolean? = chbSmtpO365Token.IsChecked

            If Not String.IsNullOrEmpty(txbSmtpServer.Text) Then
                showsmtpdetails = True
            End If

            If Not showsmtpdetails.GetValueOrDefault() Then Return

            ' This handler only turns the card on, and hiding it is left to tbtSmtpUseLocal_Click.
            tbtSmtpUseLocal.IsChecked = True
            cardSmtp.Visibility = Visibility.Visible

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends a test email. With no SMTP user entered, the recipient is prompted for, and the prompt
    ''' is prefilled with the OAuth username when AuthType is "oauth". Otherwise the user field is
    ''' the recipient.
    ''' </summary>
    Private Sub btnSmtpTest_Click(sender As Object, e As RoutedEventArgs) Handles btnSmtpTest.Click
        Try
            txbSmtpTestResult.Text = ""

            Dim emadress As String = ""
            If String.IsNullOrEmpty(txbSmtpUser.Text) Then
                If smtpConfig.AuthType = "oauth" Then
                    emadress = InputBox("Enter the email adress where the test email wil be send to.", , o365OAuth2Object.username)
                Else
                    emadress = InputBox("Enter the email adress where the test email wil be send to.")

                End If
            Else
                emadress = txbSmtpUser.Text
                ' This writes into the shared smtpConfig, so later tests and other readers of
                ' smtpConfig see password authentication.
                smtpConfig.AuthType = "email_password"
            End If

            ' InputBox returns an empty string on cancel, so cancelling either prompt ends the
            ' test without sending.
            If emadress = "" Then Return
            Dim subject As String = InputBox("Enter the subject of the email")
            If subject = "" Then Return

            ' result_ is late-bound and stays Nothing when no branch assigns it. In that case
            ' reading WasSuccesfull raises an exception that the outer Catch reports.
            Dim result_
            ' The HTML in appPath\tmp\TestMail.html becomes the body when the file exists.
            ' Otherwise a fixed German text is sent.
            If IO.File.Exists((appPath & "\tmp\TestMail.html")) Then
                Dim content As String = IO.File.ReadAllText((appPath & "\tmp\TestMail.html"))

                If Not IsNothing(smtpConfig) Then
                    If smtpConfig.AuthType = "email_password" Or smtpConfig.AuthType = "" Then
                        ' One fixed recipient address gets "Custom Port Configuration" as the
                        ' second argument, and every other address gets an empty string.
                        If emadress <> "dive0415@smtp.li3b.com" Then

                            result_ = OtherFunctions.SendEmail2(emadress, "", subject, "", content, emadress, txbSmtpPass.Password, txbSmtpServer.Text, txbSmtpPort.Text, chbSmtpSsl.IsChecked)
                        Else
                            result_ = OtherFunctions.SendEmail2("dive0415@smtp.li3b.com", "Custom Port Configuration", subject, "", content, emadress, txbSmtpPass.Password, txbSmtpServer.Text, txbSmtpPort.Text, chbSmtpSsl.IsChecked)
                        End If
                    ElseIf smtpConfig.AuthType = "oauth" Then
                        ' The OAuth path always uses port 587 and False for the final flag,
                        ' ignoring the port and SSL fields.
                        result_ = OtherFunctions.SendEmailO365OAuth2(emadress, "", subject, "", content, o365OAuth2Object.username, o365OAuth2Object.token, StringDecryptor.Decrypt("", 58102), 587, False)
                    End If
                End If


            Else
                ' Unlike the template branch, this branch reads smtpConfig without first checking
                ' it for Nothing.
                If smtpConfig.AuthType = "email_password" Or smtpConfig.AuthType = "" Then
                    result_ = OtherFunctions.SendEmail2(emadress, "", subject, "", "Dies ist eine test Mail vom IPA Admin Tool.", emadress, txbSmtpPass.Password, txbSmtpServer.Text, txbSmtpPort.Text, chbSmtpSsl.IsChecked)
                ElseIf smtpConfig.AuthType = "oauth" Then
                    result_ = OtherFunctions.SendEmailO365OAuth2(emadress, "", subject, "", "Dies ist eine test Mail vom IPA Admin Tool.", o365OAuth2Object.username, o365OAuth2Object.token, StringDecryptor.Decrypt("", 58102), 587, False)
                End If
            End If

            If result_.WasSuccesfull Then
                txbSmtpTestResult.Text = "Test Email succesfully send."
            Else
                ' For a cancelled result, the text is read through CallByName by property name
                ' instead of from ResultMessage.
                If Not result_.WasCanceled Then
                    txbSmtpTestResult.Text = "Error: " & result_.ResultMessage
                Else
                    txbSmtpTestResult.Text = "Error: " & CallByName(result_, StringDecryptor.Decrypt("", 58755), CallType.Get)
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' sender is used late-bound. Unchecking hides the card and clears the server name, so the next
    ''' settings dialog open depends only on the token checkbox.
    ''' </summary>
    Private Sub tbtSmtpUseLocal_Click(sender As Object, e As RoutedEventArgs) Handles tbtSmtpUseLocal.Click
        Try
            If sender.IsChecked Then
                cardSmtp.Visibility = Visibility.Visible
            Else
                cardSmtp.Visibility = Visibility.Collapsed
                txbSmtpServer.Text = ""
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the objects window modelessly, and any exception is ignored.
    ''' </summary>
    Private Sub btnObjects_Click(sender As Object, e As RoutedEventArgs) Handles btnObjects.Click
        Try
            Dim newObjWindow As New Objekte
            newObjWindow.Show()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' LoadUsers runs only after the modal dialog closes, so the user list picks up changes made
    ''' there.
    ''' </summary>
    Private Sub btnDefineDockState_Click(sender As Object, e As RoutedEventArgs) Handles btnDefineDockState.Click
        Try
            Dim dockWindow As New UserViews
            dockWindow.ShowDialog()

            LoadUsers()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Like the dock-state dialog, this reloads users after the modal window closes.
    ''' </summary>
    Private Sub btnOpenUserRights_Click(sender As Object, e As RoutedEventArgs) Handles btnOpenUserRights.Click
        Try
            Dim userRightWindow As New UserRights
            userRightWindow.ShowDialog()

            LoadUsers()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens the log window modally, and any exception is ignored.
    ''' </summary>
    Private Sub btnShowDbLog_Click(sender As Object, e As RoutedEventArgs) Handles btnShowDbLog.Click
        Try
            Dim logWindow As New VersionLogWindow
            logWindow.ShowDialog()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Selects the dictionary from the current thread culture's three-letter code: "eng" loads EN,
    ''' and every other code, including "ger", loads DE.
    ''' </summary>
    Private Sub LoadLanguageResources()
        Try
            Dim lang As String = Thread.CurrentThread.CurrentCulture.ThreeLetterISOLanguageName.ToString().ToLower()
            Select Case lang
                Case "eng"

                    dict.Source = New Uri("Language\Lang.EN.xaml", UriKind.Relative)
                Case "ger"

                    dict.Source = New Uri("Language\Lang.DE.xaml", UriKind.Relative)
                Case Else
                    dict.Source = New Uri("Language\Lang.DE.xaml", UriKind.Relative)
            End Select

            Resources.MergedDictionaries.Add(dict)
            ' guiLanguage stores the raw culture code (for example "eng"), whereas the selection
            ' handler stores "german" or "english".
            guiLanguage = Thread.CurrentThread.CurrentCulture.ThreeLetterISOLanguageName.ToString().ToLower()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads a property from the selected item by name through CallByName. "english_us" returns
    ''' with no change, "deutsch" loads DE, and anything else loads EN.
    ''' </summary>
    Private Sub OnLanguageSelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ddlSprache.SelectionChanged
        Try
            If CallByName(ddlSprache.SelectedItem, StringDecryptor.Decrypt("", 57754), CallType.Get).ToString.ToLower = "english_us" Then

                Return
            End If

            Select Case CallByName(ddlSprache.SelectedItem, StringDecryptor.Decrypt("", 57754), CallType.Get).ToString.ToLower
                Case "deutsch"

                    ' Setting Source on the already-merged dict reloads its entries, so later
                    ' dict(...) lookups return the new language.
                    dict.Source = New Uri("Language\Lang.DE.xaml", UriKind.Relative)
                    guiLanguage = "german"
                Case "english"

                    dict.Source = New Uri("Language\Lang.EN.xaml", UriKind.Relative)
                    guiLanguage = "english"
                Case Else
                    dict.Source = New Uri("Language\Lang.EN.xaml", UriKind.Relative)
                    guiLanguage = "english"
            End Select
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Opens the debtor list modelessly, and any exception is ignored.
    ''' </summary>
    Private Sub btnShowDebitorlist_Click(sender As Object, e As RoutedEventArgs) Handles btnShowDebitorlist.Click
        Try
            Dim debitorenFenster As New DebitorenWindow
            debitorenFenster.Show()
        Catch ex As Exception

        End Try
    End Sub

End Class
