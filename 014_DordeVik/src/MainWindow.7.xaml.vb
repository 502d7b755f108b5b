' Holds the admin maintenance actions and license dialog logic of the main window. A background
' worker pair resets documents in a status range and reports how many could not be changed. Two
' destructive actions, emptying the recycle bin with a log export and wiping account data, are
' gated by a confirmation textbox. Each of the three connects to the local or cloud database by
' IsCloud and authenticates as admin first. The license handlers activate, deactivate, refresh and
' toggle trial mode through LicenseService, share the myLicense field, and rebuild the feature
' summary in txbLicFunktionen.
Imports ipa_api.sellenex.ipadbconnect
Imports System.Text.RegularExpressions
Imports LicenseSpring
Imports System.ComponentModel
Imports ipa_api.sellenex.ipadbconnect.objects
Imports System.IO
Imports pelvozo
Imports pelvozo.logging
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class MainWindow
    Inherits Window

#Region "Prop"

    ''' <summary>
    ''' Database User-Name
    ''' </summary>
    ''' <remarks></remarks>

#End Region

#Region "Methods"


    ''' <summary>
    ''' Runs as a DoWork handler. It loads the ids of documents whose status lies in the range, sets
    ''' each to 1000000 and saves it together with its current text. The result is a two-element
    ''' list of the number found and the number still not saved; for example 5 found with 4 saved
    ''' gives [5, 1].
    ''' </summary>
    Private Function ResetDocStatusWork(sender As Object, e As DoWorkEventArgs)
        Try

            Dim resultList As New List(Of Object)

            ' If IsCloud is neither 0 nor 1, neither branch runs and no connection is chosen here.
            If IsCloud = 0 Then
                IpaApi.SetLocalDB(DB_IP, DB_Port, True)
            ElseIf IsCloud = 1 Then
                IpaApi.SetCloudDB(1)
            End If

            IpaApi.Authenticate(AdminUsername, adminPass)

            Dim statusList As New List(Of Integer)

            statusList = IpaApi.GetAllDocsWithStatus(1000001, 7999999)

            Dim oldAmount As Integer = statusList.Count

            ' The original count is stored before the loop, so the completion handler sees it even
            ' though oldAmount is then counted down.
            resultList.Add(oldAmount)
            For Each docId In statusList
                Dim docObject As New DocObject
                docObject = IpaApi.GetDocInfo(docId)
                docObject.status = 1000000

                Dim docText As New DocTextObject
                ' The document's existing text is loaded so that EditDoc receives it alongside the
                ' changed status.
                docText = IpaApi.GetDocText(docObject.ID)

                ' Only a successful edit lowers the count, so each failed save stays in the second
                ' result.
                If IpaApi.EditDoc(docId, docObject, docText).Success Then
                    oldAmount -= 1
                End If
            Next

            resultList.Add(oldAmount)

            ' If anything above throws, e.Result is never set and the completion handler's
            ' indexing fails inside its own catch, so no message appears.
            e.Result = resultList

        Catch ex As Exception

        End Try


    End Function

    ''' <summary>
    ''' Runs after the worker finishes. It shows both counts in the message dialog, disables the
    ''' reset button so the reset cannot be started again, and sets the cursor back to the arrow.
    ''' </summary>
    Private Function OnResetStatusCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Try

            Dim oldStatusAmount = e.Result(0)
            Dim newStatusAmount = e.Result(1)

            diaHostMessageText.Text = oldStatusAmount & "" & newStatusAmount

            diaHostMessage.IsOpen = True
            Me.btnResetStatus.IsEnabled = False

            Me.Cursor = Cursors.Arrow

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Empties the recycle bin once the confirmation check passes, then appends one line per entry
    ''' returned by EmptyRecycleBin to a file under appPath.
    ''' </summary>
    Private Sub EmptyRecycleBinAndExportLog()
        Try
            If txbConfirmDelete.Text = "" Then


                Dim resultDB As Boolean
                Dim resultLogin As Boolean

                If IsCloud = 0 Then
                    resultDB = IpaApi.SetLocalDB(DB_IP, DB_Port, True)
                ElseIf IsCloud = 1 Then
                    resultDB = IpaApi.SetCloudDB(1)
                End If

                resultLogin = IpaApi.Authenticate(AdminUsername, adminPass)

                ' resultDB starts as False, so an IsCloud value other than 0 or 1 also skips the
                ' operation, as does a failed login.
                If resultDB And resultLogin Then
                    Dim resultAllUsers As OperationalResult(Of String) = IpaApi.EmptyRecycleBin(True)

                    ' Creates the log file if it is missing, before the loop appends to it.
                    If Not File.Exists(appPath & "") Then
                        File.WriteAllText(appPath & "", "")
                    End If

                    ' Each entry of the first result object is treated as a dictionary, and three
                    ' of its fields are joined into one line; the True argument appends, so
                    ' earlier log lines are kept.
                    For Each user As BindableDynamicDictionary In resultAllUsers.ResultObjectList(0)
                        My.Computer.FileSystem.WriteAllText(appPath & "", user("") & user("") & user("") & vbNewLine, True)
                    Next
                End If
            Else
                MsgBox("")
                Exit Sub
            End If


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Wipes the database for "all" behind two gates: the confirmation text check and an OK/Cancel
    ''' prompt. Cancel does nothing, and any failure is swallowed.
    ''' </summary>
    Private Sub WipeAccountDatabase()
        Try
            If txbConfirmDelete.Text = "" Then
                If MsgBox("", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                    Dim resultDB As Boolean
                    Dim resultLogin As Boolean

                    If IsCloud = 0 Then
                        resultDB = IpaApi.SetLocalDB(DB_IP, DB_Port, True)
                    ElseIf IsCloud = 1 Then
                        resultDB = IpaApi.SetCloudDB(1)
                    End If
                    resultLogin = IpaApi.Authenticate(AdminUsername, adminPass)

                    If resultDB And resultLogin Then
                        IpaApi.WipeDatabaseForAccount("all", True, True, True, True, False, True, True, True, True, True)
                    End If
                End If
            Else
                MsgBox("")
                Exit Sub
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each click opens a new, non-modal Dashboard window, so repeated clicks open several.
    ''' </summary>
    Private Sub btnDashboard_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Try
            Dim db = New Dashboard
            db.Show()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnLicense_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnLicense.Click
        Try

            diaHostLizenzierung.IsOpen = True


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Activates the license for the entered serial, stores the key on the account when it is
    ''' valid, and writes a summary of key, server count, client limit and features into
    ''' txbLicFunktionen. An empty serial does nothing.
    ''' </summary>
    Private Sub btnLicActivateLicense_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnLicActivateLicense.Click
        Try
            If Not String.IsNullOrEmpty(txbLicSerialnumber.Text) Then
                Dim checker As New LicenseService(IpaApi)

                myLicense = checker.ActivateLicense(txbLicSerialnumber.Text, False, "", "", "")
                ' The licensed server count is read after activation and shown beside the
                ' license's own server count.
                Dim licCount As Integer = checker.GetLicensedServerCount()

                If myLicense.IstGueltig Then
                    IpaApi.EditLicenseKeyToAccount(myLicense.Lizenzschluessel)
                    Dim funktionen As String = ""
                    funktionen += CStr(dict($"Lizenz")) & ": " & myLicense.Lizenzschluessel & vbNewLine
                    funktionen += CStr(dict($"Lizensierte")) & ": " & myLicense.AnzahlLizenzierteServer & " ((" & licCount & vbNewLine
                    funktionen += CStr(dict($"Maximale")) & ": " & myLicense.AnzahlLizenzierteClients & vbNewLine & vbNewLine
                    funktionen += CStr(dict($"Funktionen")) & ":" & vbNewLine
                    Dim aiLimit As Double = 0
                    Dim usage As Double = -1
                    ' The openAI feature lists its token use against its maximum, and any other
                    ' feature lists only its name. When several of the three AI codes are present,
                    ' the last one in the loop sets aiLimit.
                    For Each feat In myLicense.LS_Features
                        If feat.Code = $"openAI" Then
                            funktionen += feat.Name & ": " & feat.TotalConsumption & $" tokens (max.: " & feat.MaxConsumption & $")" & vbNewLine
                        Else
                            funktionen += feat.Name & vbNewLine
                        End If

                        If feat.Code = $"123_GPT_35_TURBO_16K" Then aiLimit = GlobalVariables.AI100
                        If feat.Code = $"123_GPT_35_TURBO_16K_1000" Then aiLimit = GlobalVariables.AI1000
                        If feat.Code = $"123_GPT_35_TURBO_16K_10000" Then aiLimit = GlobalVariables.AI10000
                    Next

                    ' A positive individual limit replaces any limit derived from the features.
                    If GlobalVariables.AI_Individual > 0 Then
                        aiLimit = GlobalVariables.AI_Individual
                    End If

                    ' usage stays -1 if the monthly cost lookup throws, so the limit line below is
                    ' skipped; it is also skipped when the cost is exactly zero.
                    Try
                        usage = CType(IpaApi.GetAllChatGptCOSTLogsOfActualMonth().ResultObjectList(0), ChatGPTCOSTLogMonthlySummary).TotalCost
                    Catch ex As Exception

                    End Try

                    If usage > 0 Then
                        funktionen += $"AI-Monatslimit: " & aiLimit & ", monatl. Verbr.: " & usage & " EUR" & vbNewLine
                    End If

                    ' Assigning the text raises txbLicFunktionen_TextChanged, which reveals the
                    ' close button for a license without an exception message.
                    txbLicFunktionen.Text = funktionen
                    btnLicDeactivateLicense.Visibility = Visibility.Visible
                    btnLicRefreshLicense.Visibility = Visibility.Visible
                ElseIf Not String.IsNullOrEmpty(myLicense.ExceptionMessage) Then
                    txbLicFunktionen.Text = myLicense.ExceptionMessage
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Shows the close button only for non-empty text while myLicense has no exception message;
    ''' this handler never hides it.
    ''' </summary>
    Private Sub txbLicFunktionen_TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs) Handles txbLicFunktionen.TextChanged
        Try
            If Not String.IsNullOrEmpty(txbLicFunktionen.Text) Then
                If String.IsNullOrEmpty(myLicense.ExceptionMessage) Then
                    btnLicCloseDialoghost.Visibility = Visibility.Visible

                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Deactivates online when the check URL is reachable and offline otherwise, then refreshes the
    ''' license. Only if it is no longer valid are the account key, fields and buttons cleared and
    ''' the window disabled.
    ''' </summary>
    Private Sub btnLicDeactivateLicense_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnLicDeactivateLicense.Click
        Try
            Dim checkConnection = OtherFunctions.CheckUrlIfReachable($"https://dorsavia.sellenex.org/checkconnection")


            Dim checker As New LicenseService(IpaApi)
            If checkConnection Then
                checker.DeactivateLicense()
            Else
                checker.DeactivateLicenseOffline()
            End If

            myLicense = checker.RefreshLicense()
            If Not myLicense.IstGueltig Then
                IpaApi.DeleteLicenseKeyToAccount()
                txbLicSerialnumber.Text = ""
                txbLicFunktionen.Text = ""
                btnLicCloseDialoghost.Visibility = Visibility.Collapsed
                ' Disables the whole window, not just the license dialog.
                Me.IsEnabled = False

                ' Set after the clearing above, so an exception message is the only text left
                ' showing.
                If Not String.IsNullOrEmpty(myLicense.ExceptionMessage) Then
                    txbLicFunktionen.Text = myLicense.ExceptionMessage
                End If

                btnLicDeactivateLicense.Visibility = Visibility.Collapsed
                btnLicRefreshLicense.Visibility = Visibility.Collapsed
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checking the toggle shows the e-mail panel and locks the serial field. Unchecking restores
    ''' the buttons, clears all entry fields, deactivates a current trial license, and then
    ''' refreshes myLicense in every unchecked case.
    ''' </summary>
    Private Sub tbtLicActivateTrialLicense_Click(sender As Object, e As RoutedEventArgs) Handles tbtLicActivateTrialLicense.Click
        Try

            Select Case tbtLicActivateTrialLicense.IsChecked
                Case True
                    pnlLicEmail.Visibility = Visibility.Visible
                    pnlLicActivateDeactivateButtons.Visibility = Visibility.Collapsed
                    txbLicSerialnumber.IsReadOnly = True
                Case Else
                    pnlLicEmail.Visibility = Visibility.Collapsed
                    pnlLicActivateDeactivateButtons.Visibility = Visibility.Visible
                    txbLicSerialnumber.IsReadOnly = False


                    txbLicTrialUserEmail.Text = ""
                    txbLicTrialUserFirstName.Text = ""
                    txbLicTrialUserLastName.Text = ""
                    txbLicFunktionen.Text = ""
                    txbLicSerialnumber.Text = ""

                    Dim checker As New LicenseService(IpaApi)
                    If myLicense.IstTrial Then
                        ' Wrapped separately so that a failed key removal does not stop the
                        ' deactivation after it.
                        Try
                            IpaApi.DeleteLicenseKeyToAccount()
                        Catch ex As Exception

                        End Try
                        If OtherFunctions.CheckUrlIfReachable($"https://dorsavia.sellenex.org/checkconnection") Then
                            checker.DeactivateLicense()
                        Else
                            checker.DeactivateLicenseOffline()
                        End If

                        btnLicCloseDialoghost.Visibility = Visibility.Collapsed
                        Me.IsEnabled = False

                    End If
                    myLicense = checker.RefreshLicense()
            End Select

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Revalidates on every change: a failing address turns red and disables trial activation, and
    ''' a passing one turns green and enables it.
    ''' </summary>
    Private Sub txbLicTrialUserEmail_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txbLicTrialUserEmail.TextChanged
        Try

            ' The text is read late-bound from sender through CallByName; if that throws, colours
            ' and button state stay as they were.
            If Not IsEmail(CallByName(sender, "", CallType.Get).ToString()) Then
                txbLicTrialUserEmail.Foreground = Brushes.Red
                btnLicActivateTrialLicense.IsEnabled = False
            Else
                txbLicTrialUserEmail.Foreground = Brushes.Green
                btnLicActivateTrialLicense.IsEnabled = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The Static regex is built once per window instance and reused. Only letters, digits,
    ''' underscore, hyphen and dot are allowed before the @, and the domain is fixed, so an address
    ''' at any other domain, or containing a character such as +, fails.
    ''' </summary>
    Public Function IsEmail(email As String) As Boolean
        Static PatternMatcher As New Regex("^([a-zA-Z0-9_\-\.]+)@sellenex.org$")
        Return PatternMatcher.IsMatch(email)
    End Function

#End Region

End Class
