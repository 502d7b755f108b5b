' Drives the product licence through the LicenseSpring SDK and mirrors the result into the
' database behind the ipa object. RefreshLicense, ActivateLicense and VerifyLicense each start a
' fresh IPA_Lizenz in the shared myLicense field, initialise a LicenseManager from LSConfig, and
' copy any stored SDK licence into it through ApplyLicenseDetails. ApplyLicenseSettings then
' writes the server count, client count and feature text to the database. When a licence is
' invalid, an expired trial, or an offline activation not checked online for over 365 days,
' DeactivateLicense or DeactivateLicenseOffline zeroes those limits, resets server licences and
' removes the local licence, picking the path from manager.IsOnline. Helpers write into myLicense
' rather than returning it, so they must run after the caller has reset that field.
Imports ipa_api.sellenex.ipadbconnect
Imports LicenseSpring

Class LicenseService

    ''' <summary>
    ''' Result object shared by all methods; each entry point replaces it and the helpers fill it in
    ''' place, so it holds the state of the last call.
    ''' </summary>
    Private myLicense As IPA_Lizenz
    Private ipa As ipa_api.sellenex.ipadbconnect.IPA_API = Nothing
    ''' <summary>
    ''' Feature text read from the database by HasLicenseFunction; only whether it is empty decides
    ''' that method's result.
    ''' </summary>
    Private Lizenzfunktionen As String

    ''' <summary>
    ''' Set from manager.IsOnline right before a deactivation or activation to choose the online or
    ''' offline path.
    ''' </summary>
    Private useOnlineMode = False

    ''' <summary>
    ''' Keeps the database API that every settings call uses; myLicense stays empty until an entry
    ''' point runs.
    ''' </summary>
    Public Sub New(ipaApi As ipa_api.sellenex.ipadbconnect.IPA_API)
        ipa = ipaApi
        myLicense = New IPA_Lizenz
    End Sub

    Public Function RefreshLicense() As IPA_Lizenz

        ' Rebuilds the licence state from the SDK's locally stored licence, in this order:
        ' database feature check, SDK and product info, local check, trial expiry, invalid
        ' licence, online-check age, server check. Exceptions end up in ExceptionMessage instead
        ' of being thrown.
        myLicense = New IPA_Lizenz

        Try
            'Prüfen ob eine lokale Lizenz hinterlegt ist
            myLicense.LizenzInDb = HasLicenseFunction()

            ' The loop body runs once, as every path leaves through a Return or the Exit Do at its
            ' end.
            Do
                Dim config As Configuration = LSConfig.CreateConfiguration()

                ' Versions are recorded before initialisation so they are present even when the
                ' method returns early.
                myLicense.LS_SdkVersion = config.SdkVersion
                myLicense.LS_ApiVersion = config.LicenseSpringAPIVersion
                myLicense.LS_DeterminedOSVersion = config.OSVersion

                Dim manager = New LicenseManager()
                LicenseSpring.LicenseManager.GetInstance()
                manager.Initialize(config)

                Dim product As ProductDetails = manager.GetProductDetails()
                myLicense.LS_ProductName = product.ProductName
                myLicense.LS_IsTrialAllowed = product.IsTrialAllowed
                ' First value only; ApplyLicenseDetails overwrites LS_RestTrialTage with the days
                ' left to the validity date.
                myLicense.LS_RestTrialTage = CInt(product.TrialPeriod)

                Dim lizenz As ILicense = manager.CurrentLicense()


                If lizenz IsNot Nothing Then
                    ' A failing LocalCheck stores its message, which later makes
                    ' ApplyLicenseDetails mark the licence invalid even when the SDK reports it
                    ' valid.
                    Dim lizenzcheck As Boolean = RunLocalCheck(lizenz)
                Else
                    myLicense.IstGueltig = False
                    Return myLicense
                End If

                ApplyLicenseDetails(lizenz)

                ' Trial licences always return here: valid while LS_ValidityPeriodUTC lies after
                ' Now, otherwise deactivated and returned invalid.
                If myLicense.IstTrial = True Then
                    If myLicense.LS_ValidityPeriodUTC < Now Then
                        MsgBox("Die Testlizenz ist abgelafen! Um die IPA-Suite V4 weiter nutzen zu können, benötigen Sie eine gültige Lizenz")
                        myLicense.IstGueltig = False

                        If manager.IsOnline = True Then
                            useOnlineMode = True
                        Else
                            useOnlineMode = False
                        End If

                        If useOnlineMode = False Then
                            DeactivateLicenseOffline()
                        Else
                            DeactivateLicense()
                        End If

                        Return myLicense
                    Else
                        myLicense.IstGueltig = True
                        Return myLicense
                    End If
                    'Testlizenz abgelaufen
                End If

                ' IstGueltig is False when IsValid fails or an error was recorded. The database
                ' limits are zeroed first, then the licence is removed offline or online; this
                ' branch does not return and continues to the online-check test.
                If myLicense.IstGueltig = False Then
                    MsgBox("Die Lizenz ist abgelafen! Um die IPA-Suite V4 weiter nutzen zu können, benötigen Sie eine gültige Lizenz")

                    If manager.IsOnline = True Then
                        useOnlineMode = True
                    Else
                        useOnlineMode = False
                    End If

                    If useOnlineMode = False Then
                        myLicense.AnzahlLizenzierteServer = 0
                        myLicense.AnzahlLizenzierteClients = 0
                        myLicense.IstTrial = False
                        myLicense.Funktionen = ""
                        ApplyLicenseSettings(myLicense)

                        ' DeactivateOffline returns text that is shown to the user with the
                        ' removal message.
                        Dim deaktivierungResult As String = lizenz.DeactivateOffline()
                        manager.ClearLocalStorage()

                        MsgBox("Die Lizenz wurde erfolgreich entfernt." & vbCrLf & deaktivierungResult)

                    Else
                        myLicense.AnzahlLizenzierteServer = 0
                        myLicense.AnzahlLizenzierteClients = 0
                        myLicense.IstTrial = False
                        myLicense.Funktionen = ""
                        ApplyLicenseSettings(myLicense)


                        ' Each sync has its own Try so a failure for Clients skips neither the
                        ' Server sync nor the deactivation.
                        Try
                            lizenz.SyncFeatureConsumption("Clients")
                        Catch ex As Exception
                            'nur falls im Core Clients noch nicht freigegeben sind
                        End Try

                        Try
                            lizenz.SyncFeatureConsumption("Server")
                        Catch ex As Exception
                            'nur falls im Core server noch nicht freigegeben sind
                        End Try


                        ' Local storage is cleared whether or not the server-side Deactivate
                        ' succeeds.
                        Try
                            lizenz.Deactivate()
                            manager.ClearLocalStorage()
                        Catch ex As Exception
                            manager.ClearLocalStorage()
                        End Try

                    End If
                    'Lizenz ist nicht mehr gültig
                End If


                ' Online-check gate. At 10 days the method returns at once. At 40 days an
                ' offline-activated licence returns unchanged, while an online-activated one goes
                ' on to CheckLicense. Only above 365 days is an offline-activated licence
                ' deactivated, and it then still reaches CheckLicense.
                If myLicense.LS_LastOnlineCheckPassedDays > 31 Then
                    If myLicense.LS_IstOfflineAktiviert = True Then
                        If myLicense.LS_LastOnlineCheckPassedDays > 365 Then

                            MsgBox("Da der letzte Onlinecheck für die Lizenz ist mehr als 365 Tage abgelaufen! Um die IPA-Suite V4 weiter nutzen zu können, benötigen Sie eine gültige Lizenz")

                            If manager.IsOnline = True Then
                                useOnlineMode = True
                            Else
                                useOnlineMode = False
                            End If

                            If useOnlineMode = False Then
                                DeactivateLicenseOffline()
                            Else
                                DeactivateLicense()
                            End If
                        Else
                            Return myLicense
                        End If
                    End If
                Else
                    Return myLicense
                End If

                ' CheckLicense contacts the licence server; on failure its message is kept, the
                ' licence is removed and the result is returned invalid.
                If Not CheckLicense(lizenz) Then
                    MsgBox("Die Lizenz ist abgelafen! Um die IPA-Suite V4 weiter nutzen zu können, benötigen Sie eine gültige Lizenz")
                    If manager.IsOnline = True Then
                        useOnlineMode = True
                    Else
                        useOnlineMode = False
                    End If

                    If useOnlineMode = False Then
                        DeactivateLicenseOffline()
                    Else
                        DeactivateLicense()
                    End If

                    myLicense.IstGueltig = False
                    Return myLicense
                End If

                ' Details are read again after the server check, then written to the database
                ' after the loop.
                ApplyLicenseDetails(lizenz)

                Exit Do
            Loop

            ApplyLicenseSettings(myLicense)

        Catch ex As Exception
            ' The partly filled object is still returned, carrying the exception text.
            myLicense.ExceptionMessage = ex.Message

        End Try

        Return myLicense

    End Function

    ''' <summary>
    ''' True only when the database returns non-empty feature text; any exception counts as no
    ''' licence.
    ''' </summary>
    Public Function HasLicenseFunction() As Boolean
        Dim exists As Boolean = False
        Try
            Lizenzfunktionen = ipa.GetLicenseFunction()

            If String.IsNullOrEmpty(Lizenzfunktionen) Then
                exists = False
            Else
                exists = True
            End If
        Catch ex As Exception
            exists = False
        End Try

        Return exists
    End Function

    ''' <summary>
    ''' Runs the SDK's LocalCheck. True only when it completes; Nothing gives False without touching
    ''' myLicense, while an exception marks myLicense invalid and stores the message.
    ''' </summary>
    Public Function RunLocalCheck(ByRef license As ILicense)
        Dim result As Boolean = False


        Try
            If license IsNot Nothing Then
                license.LocalCheck()
                result = True
            End If

        Catch ex As Exception
            result = False

            myLicense.ExceptionMessage = ex.Message
            myLicense.IstGueltig = False
        End Try

        Return result
    End Function


    ''' <summary>
    ''' Copies SDK licence data into myLicense and builds the pipe-separated Funktionen text.
    ''' Returns False for Nothing, or on any exception, whose message is stored.
    ''' </summary>
    Public Function ApplyLicenseDetails(ByRef license As ILicense) As Boolean
        Dim result As Boolean = False
        Try
            If license Is Nothing Then
                result = False
                Return result
            End If

            If Not String.IsNullOrEmpty(license.Key) Then
                myLicense.Lizenzschluessel = license.Key
            End If

            If Not String.IsNullOrEmpty(license.User()) Then
            End If

            myLicense.LS_Type = CInt(license.Type())

            myLicense.LS_Status = license.Status().ToString()

            myLicense.IstTrial = license.IsTrial()

            myLicense.LS_IstOfflineAktiviert = license.IsOfflineActivated

            myLicense.LS_TransferCount = license.TransferCount

            myLicense.LS_AnzahlAktivierungen = license.TimesActivated

            myLicense.LS_MaximaleAktivierungen = license.MaxActivations

            myLicense.LS_ValidityPeriod = license.ValidityPeriod
            myLicense.LS_ValidityPeriodUTC = license.ValidityPeriodUTC()
            myLicense.LS_MaintenancePeriod = license.MaintenancePeriod
            myLicense.LS_MaintenancePeriodUTC = license.MaintenancePeriodUTC
            myLicense.LS_LastOnlineCheckDate = license.LastCheckDate()
            myLicense.LS_LastOnlineCheckPassedDays = license.DaysPassedSinceLastCheck()

            myLicense.LS_Features = license.Features()
            myLicense.LS_CustomFields = license.CustomFields()

            myLicense.licensedUserEmail = license.Owner.Email
            myLicense.licensedUserFirstName = license.Owner.FirstName
            myLicense.licensedUserLastName = license.Owner.LastName

            ' Days left are counted inclusively: a validity time 10 days after now gives DateDiff
            ' 10 plus 1, so 11.
            myLicense.LS_RestTrialTage = CInt(DateDiff(DateInterval.Day, Now, myLicense.LS_ValidityPeriodUTC) + 1)

            If license.Features.Count > 0 Then
                For Each feature As LicenseSpring.LicenseFeature In license.Features

                    myLicense.Funktionen += feature.ToString() & "|"

                Next

                myLicense.Funktionen = myLicense.Funktionen.Substring(0, myLicense.Funktionen.Length - 1) & "|"

            End If

            ' Server, Clients and AI_Anzahl set the licensed counts and the global AI_Individual;
            ' a non-numeric value makes CInt throw, so the Catch is reached with later fields
            ' unread and IstGueltig not yet set.
            For Each customfield As LicenseSpring.CustomField In license.CustomFields
                If customfield.Name = "Server" Then
                    myLicense.AnzahlLizenzierteServer = CInt(customfield.Value)
                End If

                If customfield.Name = "Clients" Then
                    myLicense.AnzahlLizenzierteClients = CInt(customfield.Value)
                End If

                If customfield.Name = "AI_Anzahl" Then
                    GlobalVariables.AI_Individual = CInt(customfield.Value)
                End If
            Next

            ' Appended after the feature entries; the final Gültig bis entry has the year followed
            ' by two-digit month and day, so day 5 of month 3 ends in 0305, with no trailing pipe.
            myLicense.Funktionen += "AI_Anzahl:" & GlobalVariables.AI_Individual & "|"
            myLicense.Funktionen += "Schlüssel:" & myLicense.Lizenzschluessel & "|"


            myLicense.Funktionen += "Eigentümer:" & myLicense.licensedUserEmail & "|"
            myLicense.Funktionen += "Gültig bis:" & myLicense.LS_ValidityPeriod.Year & myLicense.LS_ValidityPeriod.Month.ToString("00") & myLicense.LS_ValidityPeriod.Day.ToString("00")

            ' Validity needs both the SDK result and no earlier recorded error, such as one from
            ' RunLocalCheck.
            If license.IsValid() AndAlso String.IsNullOrEmpty(myLicense.ExceptionMessage) Then
                myLicense.IstGueltig = True
            Else
                myLicense.IstGueltig = False
            End If

            ' Trials get fixed limits of 1 server and 100 clients, overriding any custom field
            ' values.
            If myLicense.IstTrial = True Then
                myLicense.AnzahlLizenzierteServer = 1
                myLicense.AnzahlLizenzierteClients = 100
            End If

            result = True

        Catch ex As Exception
            result = False
            myLicense.ExceptionMessage = ex.Message
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Online removal: unless the last error is the no-server-access message, state is refreshed
    ''' first; then limits are zeroed, server licences reset and the SDK licence deactivated. A
    ''' Nothing licence throws inside the Try, so local storage is cleared in every case.
    ''' </summary>
    Public Sub DeactivateLicense()
        If myLicense.ExceptionMessage <> "Kein Zugriff auf den Lizenzserver" Then
            myLicense = RefreshLicense()

        End If

        myLicense.AnzahlLizenzierteServer = 0
        myLicense.AnzahlLizenzierteClients = 0
        myLicense.IstTrial = False
        myLicense.Funktionen = ""
        ApplyLicenseSettings(myLicense)

        ResetServerLicenses()

        Dim config As Configuration = LSConfig.CreateConfiguration()
        Dim manager = New LicenseManager()
        LicenseSpring.LicenseManager.GetInstance()
        manager.Initialize(config)

        Dim licence As ILicense = manager.CurrentLicense()

        Try
            licence.Deactivate()
            manager.ClearLocalStorage()
        Catch ex As Exception

            manager.ClearLocalStorage()
        End Try

    End Sub

    ''' <summary>
    ''' Offline removal with the same database reset; DeactivateOffline yields text for the user
    ''' before local storage is cleared. There is no Try here, so a missing current licence throws
    ''' to the caller.
    ''' </summary>
    Public Sub DeactivateLicenseOffline()
        myLicense.AnzahlLizenzierteServer = 0
        myLicense.AnzahlLizenzierteClients = 0
        myLicense.IstTrial = False
        myLicense.Funktionen = ""
        ApplyLicenseSettings(myLicense)

        ResetServerLicenses()

        Dim config As Configuration = LSConfig.CreateConfiguration()
        Dim manager = New LicenseManager()
        LicenseSpring.LicenseManager.GetInstance()
        manager.Initialize(config)
        Dim deaktivierungResult As String = manager.CurrentLicense().DeactivateOffline()
        manager.ClearLocalStorage()

        MsgBox("Die Lizenz wurde entfernt. Die nutzbare Lizenzanzahl wird demnächst aktualisiert. " & vbCrLf & deaktivierungResult)
    End Sub

    ''' <summary>
    ''' Runs the SDK server check; True when it does not throw, otherwise the message goes to
    ''' myLicense.ExceptionMessage.
    ''' </summary>
    Public Function CheckLicense(ByRef license As ILicense) As Boolean
        Dim result As Boolean = False
        Try
            license.Check(Nothing)
            result = True
        Catch ex As Exception
            result = False
            myLicense.ExceptionMessage = ex.Message
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Activates only when no licence is stored locally; otherwise the stored one is copied and
    ''' written to the database. A trial request blanks the key, so FromKey yields an empty ID and a
    ''' trial ID is requested under the trial policy.
    ''' </summary>
    Public Function ActivateLicense(Lizenzschluessel As String, Optional Testlizenz As Boolean = False, Optional email As String = "", Optional userFirstname As String = "", Optional userLastname As String = "") As IPA_Lizenz

        myLicense = New IPA_Lizenz
        Try
            Dim config As Configuration = LSConfig.CreateConfiguration()
            Dim manager = New LicenseManager()
            LicenseSpring.LicenseManager.GetInstance()
            manager.Initialize(config)

            Dim lizenz As ILicense = manager.CurrentLicense()


            If manager.IsOnline = True Then
                useOnlineMode = True
            Else
                useOnlineMode = False
            End If

            ' An lso.ini file in the application path forces offline activation even when the
            ' server is reachable.
            If System.IO.File.Exists(GlobalVariables.appPath & "lso.ini") Then
                useOnlineMode = False
            End If

            If lizenz Is Nothing Then
                If Testlizenz = True Then
                    Lizenzschluessel = ""
                End If


                Dim licenseID As LicenseID = LicenseID.FromKey(Lizenzschluessel)
                Dim customer As Customer = New Customer With {
                    .FirstName = userFirstname,
                    .LastName = userLastname,
                    .Email = email
                }


                If useOnlineMode Then
                    If licenseID.IsEmpty Then
                        licenseID = manager.GetTrialLicense(customer, "TRIAL-LICENSE-POLICY")
                    End If

                    lizenz = manager.ActivateLicense(licenseID)

                Else
                    If licenseID.IsEmpty Then
                        licenseID = manager.GetTrialLicense(customer, "TRIAL-LICENSE-POLICY")
                    End If

                    ' Offline flow: an activation request is produced, the user is prompted, and a
                    ' chosen .ono response file activates the licence. Cancelling the dialog
                    ' leaves lizenz Nothing, so ApplyLicenseDetails returns False.
                    Dim text As String = manager.GetOfflineActivationFile(licenseID)
                    MsgBox("Bitte laden Sie die Lizenz-Bestätigungsdatei hoch, nachdem OK gedrückt wurde")

                    Dim dialog As Microsoft.Win32.OpenFileDialog = New Microsoft.Win32.OpenFileDialog()
                    dialog.Multiselect = False
                    dialog.Filter = "*.ono|*.ono"
                    dialog.ShowDialog()

                    If Not String.IsNullOrEmpty(dialog.FileName) Then
                        If System.IO.File.Exists(dialog.FileName) Then
                            lizenz = manager.ActivateLicenseOffline(dialog.FileName)
                        End If
                    End If
                End If

            End If

            ' Runs on every path, including when a licence was already stored.
            ApplyLicenseDetails(lizenz)

            ApplyLicenseSettings(myLicense)

        Catch ex As Exception
            myLicense.ExceptionMessage = ex.Message
        End Try


        Return myLicense

    End Function

    ''' <summary>
    ''' Writes server count, client count and feature text to the database; trials store only Gültig
    ''' bis with the validity period instead of the feature list. True only when all three results
    ''' report success; exceptions are not caught here.
    ''' </summary>
    Function ApplyLicenseSettings(l As IPA_Lizenz) As Boolean
        Dim success As Boolean

        Dim myresultserver = ipa.SetMaxServer(l.AnzahlLizenzierteServer, "")

        Dim myresultclient = ipa.SetMaxClients(l.AnzahlLizenzierteClients, "")

        Dim myresultfunctions
        If l.IstTrial = False Then
            myresultfunctions = ipa.SetLicenseFunction(l.Funktionen, "")
        Else
            ' The implicit Date to String conversion uses the current culture's default date
            ' format.
            Dim restTage As String = l.LS_ValidityPeriod
            myresultfunctions = ipa.SetLicenseFunction("Gültig bis: " & restTage, "")
        End If


        If myresultserver.Success = True AndAlso myresultclient.Success = True AndAlso myresultfunctions.success Then
            success = True
        Else
            success = False
        End If

        Return success
    End Function

    ''' <summary>
    ''' Online re-check of the stored licence; when offline it returns a fresh IPA_Lizenz without
    ''' any details.
    ''' </summary>
    Function VerifyLicense(l As IPA_Lizenz) As IPA_Lizenz
        myLicense = New IPA_Lizenz

        Try
            Dim config As Configuration = LSConfig.CreateConfiguration()
            Do
                Dim manager = New LicenseManager()
                LicenseSpring.LicenseManager.GetInstance()
                manager.Initialize(config)

                Dim lizenz As ILicense = manager.CurrentLicense()

                If manager.IsOnline = True Then
                    useOnlineMode = True
                Else
                    useOnlineMode = False
                End If

                If useOnlineMode Then
                    ' Check throws when the server rejects the licence or lizenz is Nothing; the
                    ' Catch then keeps only the message.
                    lizenz.Check()

                    ApplyLicenseDetails(lizenz)

                    If myLicense.IstGueltig = False Then
                        MsgBox("Da die Lizenz nicht mehr als gültig ist, wird diese von diesem Server entfernt.")
                        If useOnlineMode = False Then
                            DeactivateLicenseOffline()
                        Else
                            DeactivateLicense()
                        End If

                        myLicense.IstGueltig = False

                        Return myLicense
                    End If

                    ApplyLicenseSettings(myLicense)

                End If

                Exit Do
            Loop


        Catch ex As Exception
            myLicense.ExceptionMessage = ex.Message

        End Try


        Return myLicense

    End Function

    ''' <summary>
    ''' True only when the database reports success; an exception gives False.
    ''' </summary>
    Function ResetServerLicenses() As Boolean
        Dim result As Boolean = False

        Try
            Dim r = ipa.ResetServerlicenses()

            If r.Success = True Then
                result = True
            Else
                result = False
            End If

        Catch ex As Exception
            result = False
        End Try


        Return result
    End Function

    ''' <summary>
    ''' Returns 0 when the database call throws.
    ''' </summary>
    Function GetLicensedServerCount() As Integer
        Dim result As Integer = 0

        Try
            result = ipa.GetLicensedServerCount
        Catch ex As Exception

        End Try


        Return result
    End Function

End Class
