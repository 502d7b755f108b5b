' Code-behind for the main window's licensing dialog and user-management actions. Trial
' activation, the refresh button and the dialog opening each get an IPA_Lizenz from a
' LicenseService built on IpaApi and keep it in myLicense. When the license is valid, each writes
' the key to the account and builds a text of Run fragments for txbLicFunktionen: key, server and
' client counts, features, trial details and this month's usage. Refresh verifies whatever
' myLicense holds, and closing the dialog reads it, so both depend on an earlier open or
' activation. The two user handlers change a user through IpaApi and then reload the list with
' LoadUsers.
Imports System.Windows
Imports System.Windows.Controls
Imports MaterialDesignThemes.Wpf
Imports ipa_api

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Shared license state between the handlers: the dialog-open handler and trial activation
    ''' replace it, refresh passes it back to VerifyLicense, and the closing handler reads
    ''' IstGueltig from it. While it is Nothing, any member access throws and the surrounding Try
    ''' swallows the error.
    ''' </summary>
    Private myLicense As IPA_Lizenz
    ' Licence feature code of the translation quota (characters)
    Private Const LizenzuebersetzungCode As String = "601"


    ''' <summary>
    ''' Activates a trial license from the e-mail, first name and last name text boxes. If anything
    ''' throws, the catch at the end swallows it and the dialog keeps its previous text.
    ''' </summary>
    Private Sub btnLicActivateTrialLicense_Click(ByVal c As Object, ByVal d As RoutedEventArgs) Handles btnLicActivateTrialLicense.Click
        Try
            Dim mylic As New LicenseService(IpaApi)

            ' The returned license replaces myLicense even when it is not valid, so later
            ' refreshes verify this result.
            myLicense = mylic.ActivateLicense("", True, txbLicTrialUserEmail.Text, txbLicTrialUserFirstName.Text, txbLicTrialUserLastName.Text)

            ' The server count from the service is shown after the licensed count, as "licensed /
            ' count".
            Dim anzahlUsers As Integer = mylic.GetLicensedServerCount()
            ' Only a valid license is written to the account and rendered; an invalid one goes to
            ' the Else branch that shows its error message.
            If myLicense.IstGueltig = True Then
                IpaApi.EditLicenseKeyToAccount(myLicense.Lizenzschluessel)

                'Ausgabe aufbereiten
                Dim strLicInfos As String = ""
                ' Run fragments are built as string content; doubled quotes escape the attribute
                ' quotes inside the interpolated string.
                strLicInfos += dict(RM_Constants.KEY_LicSerialnumber) + $": <Run FontWeight=""Bold"" >{myLicense.Lizenzschluessel}</Run>" + Environment.NewLine
                strLicInfos += dict(RM_Constants.KEY_LicCountServer) + $": <Run FontWeight=""Bold"" >{myLicense.AnzahlLizenzierteServer}</Run> / {anzahlUsers}" + Environment.NewLine
                strLicInfos += dict(RM_Constants.KEY_LicCountClients) + $": <Run FontWeight=""Bold"" >{myLicense.AnzahlLizenzierteClients}</Run>" + Environment.NewLine
                strLicInfos += dict(RM_Constants.KEY_LicFunktionen) + ":" + Environment.NewLine
                ' In this handler the quota is always 100000. The trial branch sets the same value
                ' again, and no feature code changes it here, unlike the refresh and dialog-open
                ' handlers.
                Dim countAi1000s As Integer = 100000
                Dim totalTokens As Integer = -1

                'License functions out of the features
                For Each feature In myLicense.LS_Features

                    ' Only the feature whose code matches LizenzuebersetzungCode shows used and
                    ' maximum amounts (the unit text is fixed German wording, not taken from
                    ' dict); every other feature shows only its name.
                    If feature.Code = LizenzuebersetzungCode Then
                        strLicInfos += $"<Run FontWeight='Normal' >{feature.Name}:  </Run> <Run FontWeight = 'Bold' >{feature.TotalConsumption}</Run><Run FontWeight = 'Normal' > von maximal</Run> <Run FontWeight = 'Bold'> {feature.MaxConsumption}</Run><Run FontWeight = 'Normal' > Zeichen</Run>" & Environment.NewLine

                    Else
                        strLicInfos += feature.Name + Environment.NewLine
                    End If
                Next

                'if trial
                If myLicense.IstTrial = True Then
                    ' Trial licenses add the licensed e-mail, a trial notice and the remaining
                    ' trial days. The activate/deactivate and e-mail panels are then collapsed, so
                    ' they stay hidden for the rest of the window's life.
                    strLicInfos += $"{dict(RM_Constants.KEY_LicTrialUseremail)}: <Run FontWeight=""Bold"" >{myLicense.licensedUserEmail}</Run>" + Environment.NewLine
                    strLicInfos += dict(RM_Constants.KEY_LicTrial) + Environment.NewLine
                    strLicInfos += $"{dict(RM_Constants.KEY_LicRestTrialDays)}: <Run FontWeight=""Bold"" >{myLicense.LS_RestTrialTage}</Run>" + Environment.NewLine


                    ' der Trial Button muss "aktiviert" worden sein , weil er nur die Trial Funktionen hat. Dies wird auch im Code vorbelegt. Somit kann der "Hinweis" verborgen werden.
                    tbtLicActivateTrialLicense.IsChecked = True

                    'disable activate and deactivate button
                    pnlLicActivateDeactivateButtons.Visibility = Windows.Visibility.Collapsed
                    pnlLicEmail.Visibility = Windows.Visibility.Collapsed

                    'Die max. Chars sind mit der Trial-Lizenz identisch
                    countAi1000s = 100000

                End If

                'Get consumed Tokens
                Try
                    ' Casts the first entry of the monthly summary list. An empty list, a Nothing
                    ' result or a different type throws inside this Try, so totalTokens stays -1
                    ' and the usage line is left out.
                    totalTokens = CType(CType(IpaApi.GetAllChatGptLogsOfActualMonth().ResultObjectList, List(Of Object))(0), sellenex.ipadbconnect.objects.ChatGPTLogMonthlySummary).TotalTokens
                Catch ex As Exception

                End Try

                ' A value of 0 is also left out. For example, 2500 tokens adds a line with the
                ' quota 100000 followed by 2500.
                If totalTokens > 0 Then
                    strLicInfos += $"{dict(RM_Constants.KEY_LicChatGPT)}: {countAi1000s} / {totalTokens}"
                End If

                ' in GUI reinschreiben
                txbLicFunktionen.Text = strLicInfos
            Else

                ' For an invalid license with no message, txbLicFunktionen keeps whatever it
                ' showed before.
                If Not String.IsNullOrEmpty(myLicense.ExceptionMessage) Then ' License check wasn't successful: show the exception message.
                    txbLicFunktionen.Text = myLicense.ExceptionMessage
                Else
                    ' alles ok - nichts zu tun
                End If


            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Verifies the license held in myLicense again and redraws the same text as the dialog-open
    ''' handler. It needs a license from an earlier open or activation.
    ''' </summary>
    Private Sub btnLicRefreshLicense_Click(ByVal c As Object, ByVal d As RoutedEventArgs) Handles btnLicRefreshLicense.Click
        Try
            Dim mylic As New LicenseService(IpaApi)

            ' The verified result replaces the stored license, so the closing handler sees the
            ' outcome of this check.
            myLicense = mylic.VerifyLicense(myLicense)

            ' Fetched again on each refresh, so the displayed server count follows the service.
            Dim anzahlUsers As Integer = mylic.GetLicensedServerCount()
            If myLicense.IstGueltig = True Then
                IpaApi.EditLicenseKeyToAccount(myLicense.Lizenzschluessel)

                'Ausgabe aufbereiten
                Dim strLicInfos As String = ""
                strLicInfos += dict(RM_Constants.KEY_LicSerialnumber) + $": <Run FontWeight=""Bold"" >{myLicense.Lizenzschluessel}</Run>" + Environment.NewLine
                strLicInfos += dict(RM_Constants.KEY_LicCountServer) + $": <Run FontWeight=""Bold"" >{myLicense.AnzahlLizenzierteServer}</Run> / {anzahlUsers}" + Environment.NewLine
                strLicInfos += dict(RM_Constants.KEY_LicCountClients) + $": <Run FontWeight=""Bold"" >{myLicense.AnzahlLizenzierteClients}</Run>" + Environment.NewLine
                strLicInfos += dict(RM_Constants.KEY_LicFunktionen) + ":" + Environment.NewLine
                ' Doubles here, unlike the integers used in trial activation, because the monthly
                ' cost value is fractional.
                Dim countAi1000s As Double = 0
                Dim totalTokens As Double = -1


                'Lizenzfunktionen aus Feature zusammenbauen
                For Each feature In myLicense.LS_Features
                    ' The same feature line is built as in activation; the AI checks below run on
                    ' every feature, not only on those in the Else branch.
                    If feature.Code = LizenzuebersetzungCode Then
                        strLicInfos += $"<Run FontWeight='Normal' >{feature.Name}:  </Run> <Run FontWeight = 'Bold' >{feature.TotalConsumption}</Run><Run FontWeight = 'Normal' > von maximal</Run> <Run FontWeight = 'Bold'> {feature.MaxConsumption}</Run><Run FontWeight = 'Normal' > Zeichen</Run>" & Environment.NewLine
                    Else
                        strLicInfos += feature.Name + Environment.NewLine
                    End If

                    'Max. Chars ermitteln (we won`t use it in the text. We will use it for the Chatgpt-Costs)
                    If feature.Code = GlobalVariables.LS_AI100_Code Then
                        ' If several AI feature codes are present, the last one in LS_Features
                        ' wins. For example, AI100 followed by AI10000 leaves AI10000.
                        countAi1000s = GlobalVariables.AI100
                    End If

                    If feature.Code = GlobalVariables.LS_AI1000_Code Then
                        countAi1000s = GlobalVariables.AI1000
                    End If

                    If feature.Code = GlobalVariables.LS_AI10000_Code Then
                        countAi1000s = GlobalVariables.AI10000
                    End If
                Next


                'if trial
                If myLicense.IstTrial = True Then
                    strLicInfos += $"{dict(RM_Constants.KEY_LicTrialUseremail)}: <Run FontWeight=""Bold"" >{myLicense.licensedUserEmail}</Run>" + Environment.NewLine
                    strLicInfos += dict(RM_Constants.KEY_LicTrial) + Environment.NewLine
                    strLicInfos += $"{dict(RM_Constants.KEY_LicRestTrialDays)}: <Run FontWeight=""Bold"" >{myLicense.LS_RestTrialTage}</Run>" + Environment.NewLine


                    ' der Trial Button muss "aktiviert" worden sein , weil er nur die Trial Funktionen hat. Dies wird auch im Code vorbelegt. Somit kann der "Hinweis" verborgen werden.
                    tbtLicActivateTrialLicense.IsChecked = True

                    'disable activate and deactivate button
                    pnlLicActivateDeactivateButtons.Visibility = Windows.Visibility.Collapsed
                    pnlLicEmail.Visibility = Windows.Visibility.Collapsed


                    'Die max. Chars sind mit der Trial-Lizenz identisch
                    countAi1000s = GlobalVariables.AI1000
                End If

                ' Steps are applied in order and the last one wins: the feature value, then the
                ' trial value AI1000, then AI_Individual when it is above 0. A trial license
                ' holding the AI10000 feature therefore shows AI1000, unless AI_Individual is set.
                If GlobalVariables.AI_Individual > 0 Then
                    countAi1000s = GlobalVariables.AI_Individual
                End If


                'Get consumed Tokens
                Try
                    ' Reads the monthly cost summary instead of the token summary used in
                    ' activation. Failures are handled the same way: totalTokens stays -1 and the
                    ' cost line is omitted.
                    totalTokens = CType(CType(IpaApi.GetAllChatGptCOSTLogsOfActualMonth().ResultObjectList, List(Of Object))(0), sellenex.ipadbconnect.objects.ChatGPTCOSTLogMonthlySummary).TotalCost
                Catch ex As Exception

                End Try


                If totalTokens > 0 Then
                    ' Appended last, without a trailing newline; the amount is labelled USD.
                    strLicInfos += $"{dict(RM_Constants.KEY_LicChatGPTTokenFor)} {countAi1000s} {dict(RM_Constants.KEY_LicChatGPTCostsTokens)} {totalTokens} USD"
                End If

                ' in GUI reinschreiben
                txbLicFunktionen.Text = strLicInfos
            Else

                ' An invalid license shows the service's error text when it has one; otherwise the
                ' previous text stays.
                If Not String.IsNullOrEmpty(myLicense.ExceptionMessage) Then ' License check wasn't successful: show the exception message.
                    txbLicFunktionen.Text = myLicense.ExceptionMessage
                Else
                    ' alles ok - nichts zu tun
                End If


            End If

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Lizenzierung überprüfen, wenn der Dialog geöffnet wird, und die Lizenzinformationen anzeigen
    ''' </summary>
    Private Sub diaHostLizenzierung_DialogOpened(ByVal c As Object, ByVal d As DialogOpenedEventArgs) Handles diaHostLizenzierung.DialogOpened
        ' Runs whenever the licensing dialog opens, so the license is fetched fresh from the
        ' service each time.
        Try
            Dim mylic As New LicenseService(IpaApi)

            ' The new empty license is overwritten by RefreshLicense on the next line; the
            ' refreshed result is what later refresh and closing handlers use.
            myLicense = New IPA_Lizenz

            'Neu Lizenz aus Web
            myLicense = mylic.RefreshLicense()
            ' The server count is requested after the license, for the "licensed / count" line.
            Dim anzahlUsers As Integer = mylic.GetLicensedServerCount()

            If myLicense.IstGueltig = True Then
                ' Only this handler also fills txbLicSerialnumber with the key.
                IpaApi.EditLicenseKeyToAccount(myLicense.Lizenzschluessel)

                'GUI
                txbLicSerialnumber.Text = myLicense.Lizenzschluessel


                'Ausgabe aufbereiten
                Dim strLicInfos As String = ""
                strLicInfos += dict(RM_Constants.KEY_LicSerialnumber) + $": <Run FontWeight=""Bold"" >{myLicense.Lizenzschluessel}</Run>" + Environment.NewLine
                strLicInfos += dict(RM_Constants.KEY_LicCountServer) + $": <Run FontWeight=""Bold"" >{myLicense.AnzahlLizenzierteServer}</Run> / {anzahlUsers}" + Environment.NewLine
                strLicInfos += dict(RM_Constants.KEY_LicCountClients) + $": <Run FontWeight=""Bold"" >{myLicense.AnzahlLizenzierteClients}</Run>" + Environment.NewLine
                strLicInfos += dict(RM_Constants.KEY_LicFunktionen) + ":" + Environment.NewLine
                ' Quota selection follows the same order as in refresh: feature codes, then trial,
                ' then AI_Individual.
                Dim countAi1000s As Double = 0
                Dim totalTokens As Double = -1


                'Lizenzfunktionen aus Feature zusammenbauen
                For Each feature In myLicense.LS_Features
                    If feature.Code = LizenzuebersetzungCode Then
                        strLicInfos += $"<Run FontWeight='Normal' >{feature.Name}:  </Run> <Run FontWeight = 'Bold' >{feature.TotalConsumption}</Run><Run FontWeight = 'Normal' > von maximal</Run> <Run FontWeight = 'Bold'> {feature.MaxConsumption}</Run><Run FontWeight = 'Normal' > Zeichen</Run>" & Environment.NewLine
                    Else
                        strLicInfos += feature.Name + Environment.NewLine
                    End If

                    'Max. Chars ermitteln (we won`t use it in the text. We will use it for the Chatgpt-Costs)
                    If feature.Code = GlobalVariables.LS_AI100_Code Then
                        ' The last matching AI feature in list order decides the value.
                        countAi1000s = GlobalVariables.AI100
                    End If

                    If feature.Code = GlobalVariables.LS_AI1000_Code Then
                        countAi1000s = GlobalVariables.AI1000
                    End If

                    If feature.Code = GlobalVariables.LS_AI10000_Code Then
                        countAi1000s = GlobalVariables.AI10000
                    End If
                Next


                'if trial
                If myLicense.IstTrial = True Then
                    ' Trial details and the collapsed panels match the other two license handlers.
                    strLicInfos += $"{dict(RM_Constants.KEY_LicTrialUseremail)}: <Run FontWeight=""Bold"" >{myLicense.licensedUserEmail}</Run>" + Environment.NewLine
                    strLicInfos += dict(RM_Constants.KEY_LicTrial) + Environment.NewLine
                    strLicInfos += $"{dict(RM_Constants.KEY_LicRestTrialDays)}: <Run FontWeight=""Bold"" >{myLicense.LS_RestTrialTage}</Run>" + Environment.NewLine


                    ' der Trial Button muss "aktiviert" worden sein , weil er nur die Trial Funktionen hat. Dies wird auch im Code vorbelegt. Somit kann der "Hinweis" verborgen werden.
                    tbtLicActivateTrialLicense.IsChecked = True


                    'disable activate and deactivate button
                    pnlLicActivateDeactivateButtons.Visibility = Windows.Visibility.Collapsed
                    pnlLicEmail.Visibility = Windows.Visibility.Collapsed


                    'Die max. Chars sind mit der Trial-Lizenz identisch
                    countAi1000s = GlobalVariables.AI1000
                End If


                ' A positive individual quota overrides both feature and trial values; zero or
                ' less leaves them.
                If GlobalVariables.AI_Individual > 0 Then
                    countAi1000s = GlobalVariables.AI_Individual
                End If


                'Get consumed Tokens
                Try
                    ' Any failure reading the first summary entry leaves -1, so the cost line is
                    ' skipped.
                    totalTokens = CType(CType(IpaApi.GetAllChatGptCOSTLogsOfActualMonth().ResultObjectList, List(Of Object))(0), sellenex.ipadbconnect.objects.ChatGPTCOSTLogMonthlySummary).TotalCost
                Catch ex As Exception

                End Try

                If totalTokens > 0 Then
                    strLicInfos += $"{dict(RM_Constants.KEY_LicChatGPTTokenFor)} {countAi1000s} {dict(RM_Constants.KEY_LicChatGPTCostsTokens)} {totalTokens} USD"
                End If


                ' in GUI reinschreiben
                txbLicFunktionen.Text = strLicInfos
            Else
                ' An empty message leaves txbLicFunktionen unchanged.
                If Not String.IsNullOrEmpty(myLicense.ExceptionMessage) Then ' License check wasn't successful: show the exception message.
                    txbLicFunktionen.Text = myLicense.ExceptionMessage
                Else
                    ' alles ok - nichts zu tun
                End If
            End If


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs when the licensing dialog closes.
    ''' </summary>
    Private Sub diaHostLizenzierung_DialogClosing(ByVal c As Object, ByVal d As MaterialDesignThemes.Wpf.DialogClosingEventArgs) Handles diaHostLizenzierung.DialogClosing
        Try
            ' The window is enabled only for a valid license; otherwise IsEnabled keeps its
            ' current value. If myLicense is Nothing, the exception is swallowed.
            If myLicense.IstGueltig = True Then

                Me.IsEnabled = True

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' c is accessed late-bound: it must expose IsChecked, and its Tag must expose UserId, or the
    ''' catch shows the error in a message box.
    ''' </summary>
    Private Sub ToggleUserEnabled(ByVal c As Object, ByVal d As RoutedEventArgs)

        Try

            Dim isActive = c.IsChecked
            Dim userid As Integer = c.Tag.UserId

            ' An unchecked state disables the user and a checked one enables it; the call result
            ' is not inspected.
            If isActive = False Then
                IpaApi.DisableUser(userid)
            Else
                IpaApi.EnableUser(userid)
            End If

            ' Reloads the user list so the display matches the server after the change.
            LoadUsers()
        Catch ex As Exception

            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sends the permission flags held on c.Tag to the server, then reloads the users. Errors go to
    ''' a message box.
    ''' </summary>
    Private Sub SaveUserPermissions(ByVal c As Object, ByVal d As RoutedEventArgs)
        Try


            Dim localUserObject = c.Tag

            ' The condition is constant true, and Exit While ends the loop after its first pass,
            ' so the body runs once.
            While -64 > -98

                Dim userid As Integer = c.Tag.UserId

                ' Arguments must stay in the order EditUserPerms expects: admin, send mails,
                ' import data, basic website access, online app access.
                IpaApi.EditUserPerms(userid, c.Tag.isAdmin, c.Tag.CanSendMails, c.Tag.CanImportData, c.Tag.CanAccessBasicIpaWebsite, c.Tag.CanAccessIpaOnlineApp)

                Exit While
            End While
            ' The reload runs after the save, so the list shows the stored permissions rather than
            ' the unsaved Tag values.
            LoadUsers()
        Catch ex As Exception

            MsgBox(ex.Message)
        End Try
    End Sub
End Class
