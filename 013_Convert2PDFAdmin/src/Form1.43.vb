' Keeps the admin form's controls in step with the user's choices. The LDAP checkbox adds or
' removes the LDAP variable names in every variable dropdown and in varlst, and shows, hides and
' clears the LDAP connection fields. The data exchanger command decides which value boxes appear
' and how they are labelled, and the output format and metadata options toggle the matching
' controls. The Google Drive handlers open the authorization form, or decrypt the stored
' credentials to build a drive service and list its folders. All handlers but the LDAP one catch
' exceptions and pass them to Logging, so a failure is logged instead of being raised to the user.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs on every check state change of chbLDAPActiv. Checking adds each entry of varsLDAP to
    ''' the variable lists, and unchecking removes the same entries again. The two loops must name
    ''' the same controls so that a check followed by an uncheck leaves every list as it was. Unlike
    ''' the other handlers here, an exception is not caught.
    ''' </summary>
    Private Sub OnLdapActiveChanged(c As Object, e As EventArgs) Handles chbLDAPActiv.CheckedChanged
        If chbLDAPActiv.Checked = True Then

            ' The same element goes into twelve dropdowns, into varlst and into
            ' ddlFileNameVariables, so an LDAP variable can be picked wherever a variable can be
            ' inserted.
            For Each element In varsLDAP
                ddlNewDataExchangerVariable.Items.Add(element)
                ddlStorePathVariables.Items.Add(element)
                ddlMetaFileTextVariables.Items.Add(element)
                ddlStampVariables.Items.Add(element)
                ddlScanlogVariables.Items.Add(element)

                ddlVariablesEmailAn.Items.Add(element)
                ddlVariablesEmailVon.Items.Add(element)
                ddlVariablesEmailCC.Items.Add(element)
                ddlVariablesEmailBCC.Items.Add(element)
                ddlVariablesEmailBetreff.Items.Add(element)
                ddlVariablesEmailBody.Items.Add(element)
                ddlESMVariables.Items.Add(element)

                ' varlst is changed together with the dropdowns, so it always holds the LDAP names
                ' while LDAP is active.
                varlst.Add(element)
                ddlFileNameVariables.Items.Add(element)

            Next

        ElseIf chbLDAPActiv.Checked = False Then
            ' Items.Remove drops the first matching entry in each list. A name that is not present
            ' is simply not found, so the entries added above are taken out one for one.
            For Each element In varsLDAP
                ddlNewDataExchangerVariable.Items.Remove(element)
                ddlStorePathVariables.Items.Remove(element)
                ddlMetaFileTextVariables.Items.Remove(element)
                ddlStampVariables.Items.Remove(element)
                ddlScanlogVariables.Items.Remove(element)

                ddlVariablesEmailAn.Items.Remove(element)
                ddlVariablesEmailVon.Items.Remove(element)
                ddlVariablesEmailCC.Items.Remove(element)
                ddlVariablesEmailBCC.Items.Remove(element)
                ddlVariablesEmailBetreff.Items.Remove(element)
                ddlVariablesEmailBody.Items.Remove(element)
                ddlESMVariables.Items.Remove(element)

                varlst.Remove(element)
                ddlFileNameVariables.Items.Remove(element)
            Next
        End If


        ' The visibility step runs after the variable lists are updated. Only the advanced
        ' settings checkbox is shown on activation, and the detail fields are left to that
        ' checkbox.
        If chbLDAPActiv.Checked = True Then
            chbErweiterteLDAPEinstellungen.Visible = True
        ElseIf chbLDAPActiv.Checked = False Then
            ' Turning LDAP off also unchecks the advanced settings, so the advanced state is not
            ' kept while LDAP is inactive.
            chbErweiterteLDAPEinstellungen.Checked = False
            chbErweiterteLDAPEinstellungen.Visible = False

            ' All five server/root slots, with their labels, the search value, the additional
            ' field and the example and ping labels, are hidden together.
            lblLDAPRoot.Visible = False
            lblLDAPRoot2.Visible = False
            lblLDAPRoot3.Visible = False
            lblLDAPRoot4.Visible = False
            lblLDAPRoot5.Visible = False

            lblLDAPserver.Visible = False
            lblLDAPserver2.Visible = False
            lblLDAPserver3.Visible = False
            lblLDAPserver4.Visible = False
            lblLDAPserver5.Visible = False

            txbLDAProot.Visible = False
            txbLDAProot2.Visible = False
            txbLDAProot3.Visible = False
            txbLDAProot4.Visible = False
            txbLDAProot5.Visible = False

            txbLDAPserver.Visible = False
            txbLDAPserver2.Visible = False
            txbLDAPserver3.Visible = False
            txbLDAPserver4.Visible = False
            txbLDAPserver5.Visible = False

            lblLDAPExample.Visible = False
            lblLDAPping.Visible = False
            lblLDAPSearchvalue.Visible = False
            txbLDAPSearchvalue.Visible = False
            lblLDAPSearchvalueExample.Visible = False

            lblLDAPAdditionalField.Visible = False
            txbLDAPAdditionalField.Visible = False

            ' The entered values are emptied, not only hidden, so none of the five server/root
            ' pairs or the search settings keeps a value after LDAP is switched off.
            txbLDAProot.Text = ""
            txbLDAProot2.Text = ""
            txbLDAProot3.Text = ""
            txbLDAProot4.Text = ""
            txbLDAProot5.Text = ""

            txbLDAPserver.Text = ""
            txbLDAPserver2.Text = ""
            txbLDAPserver3.Text = ""
            txbLDAPserver4.Text = ""
            txbLDAPserver5.Text = ""

            txbLDAPSearchvalue.Text = ""
            ' The logged-in-user variable selection is cleared here as well, although it is not
            ' hidden above.
            ddlLoggedInUserFromVar.Text = ""

            txbLDAPAdditionalField.Text = ""

        End If
    End Sub

    ''' <summary>
    ''' Sets how many value fields a data exchanger command needs and gives their labels the meaning
    ''' for that command. A command can show two fields, one field (only Value1), or none.
    ''' </summary>
    Private Sub OnDataExchangerCommandChanged(c As Object, e As EventArgs) Handles ddlNewDataExchangerCommand.SelectedIndexChanged
        Try
            ' Select Case compares the selected item with each Case value in order and runs the
            ' first one that matches. For example, "Format" shows both boxes and labels both
            ' "Format".
            Select Case ddlNewDataExchangerCommand.SelectedItem
                Case ""
                    lblNewDataExchangerValue1.Visible = False
                    lblNewDataExchangerValue2.Visible = False
                    txbNewDataExchangerValue1.Visible = False
                    txbNewDataExchangerValue2.Visible = False
                Case ""
                    lblNewDataExchangerValue1.Visible = True
                    lblNewDataExchangerValue2.Visible = True
                    txbNewDataExchangerValue1.Visible = True
                    txbNewDataExchangerValue2.Visible = True
                    lblNewDataExchangerValue1.Text = "Suchwert"
                    lblNewDataExchangerValue2.Text = "Ersetzen mit"

                Case ""
                    lblNewDataExchangerValue1.Visible = True
                    lblNewDataExchangerValue2.Visible = True
                    txbNewDataExchangerValue1.Visible = True
                    txbNewDataExchangerValue2.Visible = True
                    lblNewDataExchangerValue1.Text = "Suchwert"
                    lblNewDataExchangerValue2.Text = "Kennzeichen"

                Case ""
                    lblNewDataExchangerValue1.Visible = True
                    lblNewDataExchangerValue2.Visible = True
                    txbNewDataExchangerValue1.Visible = True
                    txbNewDataExchangerValue2.Visible = True
                    lblNewDataExchangerValue1.Text = "Nach"
                    lblNewDataExchangerValue2.Text = "enthält"

                Case ""
                    lblNewDataExchangerValue1.Visible = True
                    lblNewDataExchangerValue2.Visible = True
                    txbNewDataExchangerValue1.Visible = True
                    txbNewDataExchangerValue2.Visible = True
                    lblNewDataExchangerValue1.Text = "Suchwert"
                    lblNewDataExchangerValue2.Text = "Ersetzen Wert"

                Case ""
                    lblNewDataExchangerValue1.Visible = False
                    lblNewDataExchangerValue2.Visible = False
                    txbNewDataExchangerValue1.Visible = False
                    txbNewDataExchangerValue2.Visible = False

                Case ""
                    lblNewDataExchangerValue1.Visible = False
                    lblNewDataExchangerValue2.Visible = False
                    txbNewDataExchangerValue1.Visible = False
                    txbNewDataExchangerValue2.Visible = False

                Case "Format"
                    lblNewDataExchangerValue1.Visible = True
                    lblNewDataExchangerValue2.Visible = True
                    txbNewDataExchangerValue1.Visible = True
                    txbNewDataExchangerValue2.Visible = True
                    lblNewDataExchangerValue1.Text = "Format"
                    lblNewDataExchangerValue2.Text = "Format"

                Case ""
                    lblNewDataExchangerValue1.Visible = False
                    lblNewDataExchangerValue2.Visible = False
                    txbNewDataExchangerValue1.Visible = False
                    txbNewDataExchangerValue2.Visible = False

                ' Commands of this shape show only the first box. The second box keeps its last
                ' text but stays hidden.
                Case ""
                    lblNewDataExchangerValue1.Visible = True
                    lblNewDataExchangerValue2.Visible = False
                    txbNewDataExchangerValue1.Visible = True
                    txbNewDataExchangerValue2.Visible = False
                    lblNewDataExchangerValue1.Text = "Hash-Funktion"

                Case ""
                    lblNewDataExchangerValue1.Visible = True
                    lblNewDataExchangerValue2.Visible = True
                    txbNewDataExchangerValue1.Visible = True
                    txbNewDataExchangerValue2.Visible = True
                    lblNewDataExchangerValue1.Text = "Suchwert"
                    lblNewDataExchangerValue2.Text = "Salt"

                Case ""
                    lblNewDataExchangerValue1.Visible = True
                    lblNewDataExchangerValue2.Visible = False
                    txbNewDataExchangerValue1.Visible = True
                    txbNewDataExchangerValue2.Visible = False
                    lblNewDataExchangerValue1.Text = "Ersetzen mit"

                Case ""
                    lblNewDataExchangerValue1.Visible = True
                    lblNewDataExchangerValue2.Visible = False
                    txbNewDataExchangerValue1.Visible = True
                    txbNewDataExchangerValue2.Visible = False
                    lblNewDataExchangerValue1.Text = "Ersetzen mit"

                Case ""
                    lblNewDataExchangerValue1.Visible = True
                    lblNewDataExchangerValue2.Visible = True
                    txbNewDataExchangerValue1.Visible = True
                    txbNewDataExchangerValue2.Visible = True
                    lblNewDataExchangerValue1.Text = "Format"
                    lblNewDataExchangerValue2.Text = "Ersetzen mit"

                Case ""
                    lblNewDataExchangerValue1.Visible = True
                    lblNewDataExchangerValue2.Visible = True
                    txbNewDataExchangerValue1.Visible = True
                    txbNewDataExchangerValue2.Visible = True
                    lblNewDataExchangerValue1.Text = "Format"
                    lblNewDataExchangerValue2.Text = "Ersetzen mit"
            End Select
        Catch ex As Exception
            ' The tag string plus the exception message is logged, together with the current
            ' method name taken by reflection.
            Logging("ChangedDataExchangeCommand " & ex.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Only the first selected entry of lstDataExchanger is removed, even if several are selected.
    ''' With nothing selected, SelectedItems(0) throws and the error is only logged.
    ''' </summary>
    Private Sub OnRemoveDataExchangerClicked(c As Object, e As EventArgs) Handles pcbMetadataMinus.Click
        Try
            lstDataExchanger.SelectedItems(0).Remove()
        Catch ex As Exception
            Logging("RemoveDataExchangerLine" & ex.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' The PDF/A checkbox and standard dropdown are offered only when the selected output format is
    ''' exactly "PDF". Hiding them for other formats leaves their values as they are.
    ''' </summary>
    Private Sub OnOutputFormatChanged(c As Object, e As EventArgs) Handles ddlOutputFormat.SelectedIndexChanged
        Try
            If ddlOutputFormat.SelectedItem = "PDF" Then
                chbMakePDFA.Visible = True
                ddlPDF_A_Standard.Visible = True
            Else
                chbMakePDFA.Visible = False
                ddlPDF_A_Standard.Visible = False
            End If
        Catch ex As Exception
            Logging("ddlPDFA_ChangeCB1 " & ex.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Unchecking PDF/A empties the standard selection, so no PDF/A standard text remains once the
    ''' option is off.
    ''' </summary>
    Private Sub OnMakePdfaChanged(c As Object, e As EventArgs) Handles chbMakePDFA.CheckedChanged
        Try
            If chbMakePDFA.Checked = False Then
                ddlPDF_A_Standard.Text = ""
            End If
        Catch ex As Exception
            Logging("chbMakePDFA_checkedchanged " & ex.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Opens GDriveAuth without waiting for it to close, so this form stays usable while
    ''' authorization runs.
    ''' </summary>
    Private Sub OnGDriveAuthClicked(c As Object, e As EventArgs) Handles btnGDriveAuthorize.Click
        Try
            GDriveAuth.Show()
        Catch ex As Exception
            Logging("btnGDriveAuthorize_Click " & ex.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Reacts only to the attach checkbox, and only while chbCreateMetafile is checked. If no
    ''' metafile is created, neither branch runs and visibility is left unchanged.
    ''' </summary>
    Private Sub OnMetafileOptionsChanged(c As Object, e As EventArgs) Handles chbAttachMetadataFileToPDF.CheckedChanged
        Try
            If chbAttachMetadataFileToPDF.Checked = True And chbCreateMetafile.Checked = True Then
                ' When the metadata file is attached to the PDF, the separate store path, name
                ' extension and store-variable controls are hidden.
                chbMetafileStorePathLikeFile.Visible = False
                txbMetafileStorePath.Visible = False
                txbMetafileNameExtension.Visible = False
                ddlMetaFileStoreVariables.Visible = False
            ElseIf chbAttachMetadataFileToPDF.Checked = False And chbCreateMetafile.Checked = True Then
                chbMetafileStorePathLikeFile.Visible = True
                txbMetafileStorePath.Visible = True
                txbMetafileNameExtension.Visible = True
                ddlMetaFileStoreVariables.Visible = True
            End If
        Catch ex As Exception
            Logging("chbAttachMetadataFileToPDF_CheckedChanged " & ex.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Runs each time the folder dropdown gains focus, so the folder list is fetched again on every
    ''' entry.
    ''' </summary>
    Private Sub LoadGoogleDriveFolders(c As Object, e As EventArgs) Handles ddlCloudGdriveFolderBrowser.Enter
        Try
            ' The list is cleared first so repeated entries do not stack duplicate folders. If the
            ' credential file is missing, it stays empty.
            ddlCloudGdriveFolderBrowser.Items.Clear()
            If File.Exists(Application.StartupPath + "\gauth.ea") Then
                ' The credential file gauth.ea in the startup folder is read as text and decrypted
                ' with Simple3Des, using the fixed key string given here.
                Dim EncryptHelper As New Simple3Des("<ENCRYPTION_KEY>")
                Dim decrypted As String = My.Computer.FileSystem.ReadAllText(Application.StartupPath + "\gauth.ea")
                ' Double tildes are collapsed before splitting. For example, "p~~c~~s~~r" becomes
                ' "p~c~s~r", which splits into four parts read as project ID, client ID, client
                ' secret and refresh token. Fewer than four parts makes the index access throw,
                ' and that is logged.
                Dim EncryptedSettings() As String = EncryptHelper.DecryptData(decrypted).Replace("~~", "~").Split("~"c)
                Dim projectID As String = EncryptedSettings(0)
                Dim clientID As String = EncryptedSettings(1)
                Dim clientSecret As String = EncryptedSettings(2)
                Dim Refreshtoken As String = EncryptedSettings(3)

                Dim GDS As New GoogleDriveService
                ' The drive service must be created with the credentials before GetMyDriveFolder
                ' is called on the same instance.
                GDS.CreateDriveService(projectID, clientID, clientSecret, Refreshtoken)

                Dim GDMyDriveFolders As pelvozo.logging.OperationalResult(Of List(Of String)) = GDS.GetMyDriveFolder
                ' An empty result adds nothing. Otherwise the names are sorted in place with the
                ' default string comparer and added one by one in that order.
                If GDMyDriveFolders.Result.Count <> 0 Then

                    GDMyDriveFolders.Result.Sort()
                    Dim lenGDMyDriveFolders As Integer = GDMyDriveFolders.Result.Count
                    Dim p As Integer = 0
                    While p < lenGDMyDriveFolders
                        ddlCloudGdriveFolderBrowser.Items.Add(GDMyDriveFolders.Result(p))
                        p += 1
                    End While
                End If

            End If
        Catch ex As Exception
            ' Decryption, parsing and drive errors all end here, so the dropdown may be left empty
            ' without any message to the user.
            Logging("ddlCloudGdriveFolderBrowser_Enter " & ex.Message, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

End Class
