' A WPF window for managing document types and the metadata fields attached to each one. The
' constructor connects the shared ipa client to a local or cloud database and authenticates it.
' The Loaded handler then fills the document type grid. Clicking a document type fills the second
' grid with its metadata fields. The create and edit dialogs turn a number and a unit radio button
' into one retention code, and store it through ipa calls. After each change the affected grid is
' rebuilt from fresh server data. The ObservableCollections stay bound, so clearing and refilling
' them refreshes the grids in place.
Imports MaterialDesignThemes.Wpf
Imports ipa_api.sellenex.ipadbconnect
Imports ipa_api.sellenex.ipadbconnect.objects
Imports pelvozo
Imports pelvozo.logging
Imports System.Collections.ObjectModel
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class DocTypesWindow65
    '   --------------------- GlobaleVariablen / Funktionen ----------------------
    Private ipa As New ipa_api.sellenex.ipadbconnect.IPA_API

    ''' <summary>
    ''' Used for direct SQL against the account's tables: the field lookup in the constructor and
    ''' the document type delete.
    ''' </summary>
    Private dbc As DBConnecter
    ''' <summary>
    ''' Prefixed to table names, so account 12 works on the table "12_dokumententypen".
    ''' </summary>
    Private accountID As Integer

    Dim docTypeListe As New List(Of DocTypeObject)                  ' List DocType aus DB
    ''' <summary>
    ''' Bound once to datagridDokumententypen in the Loaded handler; LoadDocTypes only clears and
    ''' refills it, and the grid updates through the collection's change notifications.
    ''' </summary>
    Dim WithEvents docTypes As New ObservableCollection(Of Dokumententypen)     ' Observable Collection für Datagrid ( Dokumententyp Name + ID )

    Dim metaDataListe As New List(Of DocTypeMetadataObject)                  ' List DocType Metadaten aus DB
    ''' <summary>
    ''' Bound to datagridMetadaten; it holds only the metadata of the document type selected last,
    ''' because it is cleared before each refill.
    ''' </summary>
    Dim WithEvents metadata As New ObservableCollection(Of Metadatas)
    Dim dict As New ResourceDictionary()

    ' Aufbewahrungsfrist DocType Global setzen !
    Dim resAufbewahrungszeitDoc As String = ""

    '   ---------- Window Layout / Controll Events -------------
    Sub New(ByVal ldbc As DBConnecter, accID As Integer)

        ' Dieser Aufruf ist für den Designer erforderlich.
        Try
            InitializeComponent()

            ' Must be assigned before the getAllFields call below, which uses it straight away.
            dbc = ldbc                                                  ' Klasse zur Endlosdatenbank in DocType Klasse wichtig !!!!!
            accountID = accID                                            ' AccountID auf die Admin zugriff hat ! 

            ' Suche der DB Felder für Vergleiche
            dbc.getAllFields("SELECT * FROM " + accountID.ToString + "_dokumententypen LIMIT 1")

            ' DB Anmeldung für DocType Rest Calls 
            Select Case MainWindow.IsCloud
                Case 0
                    ' Lokal
                    ipa.SetLocalDB(MainWindow.DB_IP, MainWindow.DB_Port, True)
                Case 1
                    ' Cloud
                    Dim dbstring = ipa.SetCloudDB(1)
            End Select

            ' Authentication follows the database choice. Any exception in the constructor is
            ' swallowed, so the window can open with an unauthenticated client, and the first REST
            ' call then reports the error.
            ipa.Authenticate(MainWindow.AdminUsername, MainWindow.adminPass)
        Catch ex As Exception
            ' FEHLERBEHANDLUNG ....
        End Try
    End Sub

    Private Sub DocTypesWindow65_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            ' Merges the shared localized strings into this window, so resource lookups from XAML
            ' resolve here as well.
            Me.Resources.MergedDictionaries.Add(MainWindow.dict)
            ' DocTypes in Datagrid abfragen
            LoadDocTypes()
            ' Binding happens after LoadDocTypes, so the grid shows the filled collection at once;
            ' later refreshes need no rebinding.
            datagridDokumententypen.ItemsSource = docTypes                         '   Datagrid Anzeige befüllen !
            '  ----- Datagrid befüllen !! -----
            datagridMetadaten.ItemsSource = metadata
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ' Routinelauf zum Laden und Refreshen der DocTypes in Datagrid
    Private Sub LoadDocTypes()
        Try
            docTypes.Clear()                                                                   ' Refresh von Observable Collection
            ' Replaces the whole cached list with the server result; nothing from the previous
            ' call is kept.
            docTypeListe = ipa.GetDocTypes()                                                    '  GetDocType Rest Calls
            For Each row As DocTypeObject In docTypeListe                                     ' For Each Schleife : docTypeListe ( Dokumententypen ID / Name )
                Dim DocType As New Dokumententypen                                             ' Neue Instanz DocType
                DocType.DokumententypName = row.Name                                           ' Name 
                DocType.DokumententypID = row.ID                                               ' ID 
                ' DeleteAfter is shown as the retention column, in the same number-plus-unit form
                ' that AddDocType and EditDocType send, for example "5Ye".
                DocType.DokumententypAufbewahrung = row.DeleteAfter                                          ' Aufbewahrung
                docTypes.Add(DocType)                                                         ' Add DocType - Model zu Datagrid und Observable Collection
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    '   ------------------ DocType    --------------------
    ' Button DocType hinzufügen !
    Private Sub btnCreateDoctype_Click(sender As Object, e As RoutedEventArgs) Handles btnCreateDoctype.Click
        Try
            ' Entfarbung der Radio Buttons bei Create DocType
            resAufbewahrungszeitDoc = ""
            ' Hinzufügen von DocTyps
            diaHostCreateDoctype.IsOpen = True                                      ' Dialog aufrufen !                                 
            ' Unchecks the create and edit radio buttons alike, so no unit looks chosen while
            ' resAufbewahrungszeitDoc is empty.
            AufbewahrungsfristAuswahlJahre.IsChecked = False        'Auswahl Aufbewahrungsfrist Edit  ( Create )
            AufbewahrungsfristAuswahlMonate.IsChecked = False       'Create
            AufbewahrungsfristAuswahlTage.IsChecked = False         'Create
            AufbewahrungsfristAuswahlJahreEDIT.IsChecked = False    'Edit
            AufbewahrungsfristAuswahlMonateEDIT.IsChecked = False   'Edit
            AufbewahrungsfristAuswahlTageEDIT.IsChecked = False     'Edit
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs for every closing of the create dialog and does not read e.Parameter. It validates the
    ''' name, then adds the type with a retention code made from the number text and the chosen
    ''' unit.
    ''' </summary>
    Private Sub diaHostCreateDoctype_DialogClosing(ByVal sender As Object,
                                                 ByVal e As DialogClosingEventArgs) Handles diaHostCreateDoctype.DialogClosing
        Try
            ' An empty name shows the localized error and returns before any REST call or grid
            ' reload.
            If txbDocTypeName.Text = "" Then                                                  ' Kein Name eingegeben
                diaHostMessageText.Text = MainWindow.dict("120")
                diaHostMessage.IsOpen = True
                Return
            End If
            ' Exact, case-sensitive comparison against the names loaded now, so "Rechnung" and
            ' "rechnung" count as different.
            If docTypes.Any(Function(p) p.DokumententypName = txbDocTypeName.Text) Then     ' Gibt es den gesonden DocType schon !?
                ' LINQ :   Any -> ( SELECT EXISTS ( SELECT 1 FROM docTypes ) )
                diaHostMessageText.Text = MainWindow.dict("doctype_alreadyexist")
                diaHostMessage.IsOpen = True
                Return
            Else
                ' The retention text decides the code: empty sends the fixed default "31ye". Text
                ' plus a unit sends, for example, "10" + "Mo" = "10Mo". Text without a unit
                ' matches neither branch, so nothing is added.
                If String.IsNullOrEmpty(txbAufbewahrungszeit.Text) Then               ' Aufbewahrungsfrist für Doctypen
                    ipa.AddDocType(txbDocTypeName.Text, "31ye")                          ' Default Lösung für Datagrid Sortierung 
                ElseIf Not String.IsNullOrEmpty(txbAufbewahrungszeit.Text) AndAlso Not String.IsNullOrEmpty(resAufbewahrungszeitDoc) Then
                    ipa.AddDocType(txbDocTypeName.Text, txbAufbewahrungszeit.Text + resAufbewahrungszeitDoc)
                End If
                ' The unit variable is not reset here; btnCreateDoctype_Click clears it the next
                ' time the dialog opens.
                txbAufbewahrungszeit.Text = ""                                        ' Reset Aufbewahrungsfrist DocType TXB
            End If
            ' Also runs when neither add branch fired, so the grid is reloaded either way.
            LoadDocTypes()
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
    End Sub

    ' Create DocType - Radio Button - Set Timelimit
    Private Sub AufbewahrungsfristAuswahlJahre_Checked(ByVal sender As Object, e As RoutedEventArgs)
        Try
            Dim aufbewahrungsfrist As String = CType(sender, System.Windows.Controls.RadioButton).Name
            Select Case aufbewahrungsfrist
                ' The create button and its EDIT twin give the same suffix, because only the
                ' dialog that reads resAufbewahrungszeitDoc decides where it is used.
                Case "AufbewahrungsfristAuswahlJahre", "AufbewahrungsfristAuswahlJahreEDIT"              ' Jahre / Jahre Edit
                    resAufbewahrungszeitDoc = "Ye"                         ' 1 Ye
                Case "AufbewahrungsfristAuswahlMonate", "AufbewahrungsfristAuswahlMonateEDIT"            ' Monate / Monate Edit
                    resAufbewahrungszeitDoc = "Mo"                         ' 12 Mo
                Case "AufbewahrungsfristAuswahlTage", "AufbewahrungsfristAuswahlTageEDIT"                ' Tage / Tage Edit
                    resAufbewahrungszeitDoc = "D"                         ' 365 D
            End Select
        Catch ex As Exception
        End Try
    End Sub

    '   ------------------ DocType Delete    --------------------
    Private Sub btnDeleteDocType(sender As Object, e As RoutedEventArgs)
        Try
            ' SelectedItem is read late-bound; with no row selected the property access throws,
            ' and the catch shows the message instead of opening the dialog.
            diaHostMessageText2.Text = "Soll der Dokumententyp: " & datagridDokumententypen.SelectedItem.DokumententypName
            diaHostMessage2.IsOpen = True
            ' Hides the metadata card, so the fields of a type that may be deleted are no longer
            ' shown.
            cardMetadata.Visibility = Visibility.Hidden             ' Cardschaft Metadaten Tabelle für Doctype
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes only when the dialog closes with the parameter "ja"; any other parameter leaves the
    ''' data unchanged.
    ''' </summary>
    Private Sub diaHostMessage2_DialogClosing(ByVal sender As Object, ByVal e As DialogClosingEventArgs) Handles diaHostMessage2.DialogClosing
        Try
            ' Both values are read before the parameter check, so a missing selection throws even
            ' on cancel; the empty catch then swallows it.
            Dim id As Integer = datagridDokumententypen.SelectedItem.DokumententypID
            Dim name As String = datagridDokumententypen.SelectedItem.DokumententypName
            If e.Parameter = "ja" Then
                ' Runs SQL through dbc rather than ipa. With account 12 and ID 7, the command is
                ' "DELETE FROM 12_dokumententypen WHERE ID = 7".
                dbc.execute("DELETE FROM " + accountID.ToString + "_dokumententypen WHERE ID = " + id.ToString)
                '       -----  DocType refresh für Datagrid nach Löschung ------
                LoadDocTypes()
            End If
        Catch ex As Exception
            ' ERROR Fenster
        End Try
    End Sub

    '   ------------------ Doctype - Metadaten ---------------------------
    Private Sub btnCreateMetadata_Click(sender As Object, e As RoutedEventArgs) Handles btnCreateMetadata.Click
        ' If the type text below matches no Case, this stays at the enum's default value and is
        ' sent as it is.
        Dim meta_datatype As DocTypeMetadataObject.Datentyp
        Try
            ' DATA für Rest Calls ! 
            ' Abfang Fehler

            ' check if data exists
            If IsNothing(datagridDokumententypen.SelectedItem) Then
                Exit Sub
            End If
            If IsNothing(ddlSpecialField.SelectedItem) Then
                ddlSpecialField.SelectedIndex = ddlSpecialField.FindName("string")         ' Default setzen Auswahl String
            End If
            ' Stops silently when a type or special field is still missing after the default
            ' above; no message is shown.
            If IsNothing(ddlMetaType.SelectedItem) Or IsNothing(ddlSpecialField.SelectedItem) Then
                Exit Sub
            End If

            'datatype 
            Select Case ddlMetaType.Text.ToString.ToLower
                Case "string"
                    meta_datatype = DocTypeMetadataObject.Datentyp.Zeichenkette
                Case "integer"
                    meta_datatype = DocTypeMetadataObject.Datentyp.Zahlenwert
                Case "double"
                    meta_datatype = DocTypeMetadataObject.Datentyp.Waehrung
                Case "datetime"
                    meta_datatype = DocTypeMetadataObject.Datentyp.Datum
                Case "structure"
                    meta_datatype = DocTypeMetadataObject.Datentyp.STRUCTURE
                Case "list"
                    meta_datatype = DocTypeMetadataObject.Datentyp.Liste
            End Select

            'runcode
            Dim meta_runcode As DocTypeMetadataObject.Activity
            ' Maps the special-field combo to the run code in the same way; unmatched text leaves
            ' the enum's default value.
            Select Case ddlSpecialField.Text.ToLower
                Case "default"
                    meta_runcode = DocTypeMetadataObject.Activity.Nichts
                Case "list"
                    meta_runcode = DocTypeMetadataObject.Activity.Liste
                Case "year"
                    meta_runcode = DocTypeMetadataObject.Activity.YEAR
                Case "concat_yymm"
                    meta_runcode = DocTypeMetadataObject.Activity.CONCAT_YYMM
                Case "concat_yy_counter"
                    meta_runcode = DocTypeMetadataObject.Activity.CONCAT_YY_COUNTER
                Case "concat_yymm_counter"
                    meta_runcode = DocTypeMetadataObject.Activity.CONCAT_YYMM_COUNTER
            End Select
            ' An empty digits box is sent as 2, the same default that ddlMetaType_SelectionChanged
            ' writes for string and datetime.
            If String.IsNullOrEmpty(txbDigits.Text) Then
                txbDigits.Text = 2
            End If
            ' Compares the button text with the localized edit label; this only works while both
            ' come from the same MainWindow.dict entry.
            If sender.Content = MainWindow.dict("createDoctype_btnEditMetadata") Then
                ' Only the edit path checks the name with Text3, against a limit of 50; the create
                ' path sends txbMetadata.Text unchecked.
                If EingabeTextUeberpruefungen.Text3(txbMetadata.Text, 50) = False Then
                    MsgBox(MainWindow.dict("general_InputError"))
                    Exit Sub
                End If
                ' Edits the field by the id of the selected metadata row, so that row must still
                ' be selected when the button is pressed.
                ipa.EditMetadataFromDoctype(datagridMetadaten.SelectedItem.id, txbMetadata.Text, meta_datatype, chbRequired.IsChecked, meta_runcode, txbSpecialFieldString.Text, txbDigits.Text, chbDuplicates.IsChecked)
                If chbEInvoice.IsChecked Then
                    ' The XRechnung node name is written only while the checkbox is set; clearing
                    ' the checkbox sends no change.
                    ipa.EditNodeNameForXRechnung(datagridMetadaten.SelectedItem.id, ddlEInvoice.SelectedItem.Content)
                End If
                ' Switches the button back to create mode, so the next click adds a new field
                ' unless a row is edited again.
                btnCreateMetadata.Content = MainWindow.dict("createDoctype_btnCreateMetadata")
            Else
                ' Create returns the new field's id in result.Result, which the node-name call
                ' below needs, because the new field has no grid row yet.
                Dim result As OperationalResult(Of String) = ipa.AddMetadataToDoctype(datagridDokumententypen.SelectedItem.DokumententypID, txbMetadata.Text, meta_datatype, chbRequired.IsChecked, meta_runcode, txbSpecialFieldString.Text, txbDigits.Text, chbDuplicates.IsChecked)
                If chbEInvoice.IsChecked Then
                    ipa.EditNodeNameForXRechnung(result.Result, ddlEInvoice.SelectedItem.Content)
                End If
            End If

            '       ---------------             Nach create 
            '       --  Checkbox Required UND Duplicate entfärben
            txbMetadata.Text = ""
            ' Resetting the combos raises their SelectionChanged handlers, which hide the digits
            ' and special-field panels again.
            ddlMetaType.SelectedIndex = -1
            ddlSpecialField.SelectedIndex = -1
            chbRequired.IsChecked = False
            chbDuplicates.IsChecked = False
            txbSpecialFieldString.Text = ""
            ' Set after the combo reset, because the ddlMetaType handler clears txbDigits when the
            ' selection goes to none.
            txbDigits.Text = "2"

            '       -- Datagrid NEU LADEN -- !        
            datagridDokumententypen_MouseLeftButtonUp(Nothing, Nothing)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the selected metadata row into the input controls and switches the create button to
    ''' edit mode, so the next click saves an edit.
    ''' </summary>
    Private Sub btnEditMetadata()
        Try

            ' DATA für Rest Calls ! 
            txbMetadata.Text = datagridMetadaten.SelectedItem.name

            ' The grid holds localized display texts, so each one is matched through
            ' MainWindow.dict and mapped to the matching combo text.
            Select Case datagridMetadaten.SelectedItem.Typ
                Case MainWindow.dict("metadata_datatype_string")
                    ddlMetaType.Text = MainWindow.dict("datatypeEdit_string")
                Case MainWindow.dict("metadata_datatype_integer")
                    ddlMetaType.Text = MainWindow.dict("datatypeEdit_integer")
                Case MainWindow.dict("metadata_datatype_double")
                    ddlMetaType.Text = MainWindow.dict("datatypeEdit_double")
                Case MainWindow.dict("metadata_datatype_datetime")
                    ddlMetaType.Text = MainWindow.dict("datatypeEdit_datetime")
                Case MainWindow.dict("metadata_datatype_structure")
                    ddlMetaType.Text = MainWindow.dict("datatypeEdit_structure")
                Case MainWindow.dict("metadata_datatype_list")
                    ddlMetaType.Text = MainWindow.dict("datatypeEdit_list")
            End Select

            ' ActivityString holds the RunCode text copied in
            ' datagridDokumententypen_MouseLeftButtonUp, not the Activity value.
            Select Case datagridMetadaten.SelectedItem.ActivityString
                Case MainWindow.dict("specialField_Default")
                    ddlSpecialField.Text = MainWindow.dict("activityEdit_default")
                Case MainWindow.dict("specialField_Year")
                    ddlSpecialField.Text = MainWindow.dict("activityEdit_year")
                Case MainWindow.dict("specialField_list")
                    ddlSpecialField.Text = MainWindow.dict("datatypeEdit_list")
                Case MainWindow.dict("specialField_concatYYMM")
                    ddlSpecialField.Text = MainWindow.dict("activityEdit_concatyymm")
                Case MainWindow.dict("specialField_concatYY_counter")
                    ddlSpecialField.Text = MainWindow.dict("activityEdit_concatyycounter")
                Case MainWindow.dict("specialField_concatYYMM_counter")
                    ddlSpecialField.Text = MainWindow.dict("acticvityEdit_concatyymmcounter")
            End Select

            ' A missing special-field string becomes an empty text box instead of calling ToString
            ' on Nothing.
            If Not IsNothing(datagridMetadaten.SelectedItem.SpecialFieldString) Then
                txbSpecialFieldString.Text = datagridMetadaten.SelectedItem.SpecialFieldString.ToString
            Else
                txbSpecialFieldString.Text = ""
            End If

            ' Checkbox Required setzen 
            chbRequired.IsChecked = datagridMetadaten.SelectedItem.Required
            chbDuplicates.IsChecked = datagridMetadaten.SelectedItem.CheckDuplicate

            '   xinvoice node name
            Dim result As OperationalResult(Of String)
            ' A stored node name means the field is mapped for e-invoices, so the checkbox, the
            ' panel and the combo are set to match it.
            If Not String.IsNullOrEmpty(datagridMetadaten.SelectedItem.NodeNameFromXML) Then
                chbEInvoice.IsChecked = True
                stpEInvoice.Visibility = Visibility.Visible
                ddlEInvoice.Text = datagridMetadaten.SelectedItem.NodeNameFromXML
            Else
                chbEInvoice.IsChecked = False
                stpEInvoice.Visibility = Visibility.Hidden
                ddlEInvoice.SelectedIndex = -1
            End If

            '   ipa.GetAllMetadataFromDoctype -> Digits Datagrid Problem !!
            result = ipa.GetAllMetadataFromDoctype(datagridDokumententypen.SelectedItem.DokumententypID)
            For Each metadataItem In result.ResultObjectList
                If metadataItem.id = datagridMetadaten.SelectedItem.id Then
                    '   Stellen setzen
                    txbDigits.Text = metadataItem.stellen
                    ' Ids are compared one by one, and the loop stops at the first match; with no
                    ' match txbDigits keeps its current text.
                    Exit For
                End If
            Next

            btnCreateMetadata.Content = MainWindow.dict("createDoctype_btnEditMetadata")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected metadata field right away, with no confirmation, and then reloads the
    ''' grid.
    ''' </summary>
    Private Sub btnDeleteMetadata()
        Try
            ' Only the document type selection is checked; with no metadata row selected, the
            ' late-bound id access throws and the catch shows it.
            If IsNothing(datagridDokumententypen.SelectedItem) Then Exit Sub
            ipa.DeleteMetadataFromDoctype(datagridMetadaten.SelectedItem.id)
            datagridDokumententypen_MouseLeftButtonUp(Nothing, Nothing)                    '     Datagrid neu anzeigen !
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    '   ------------------ DocType   -> Metadaten abfrage Datagrid --------------------
    Private Sub datagridDokumententypen_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles datagridDokumententypen.MouseLeftButtonUp
        ' Also called directly with Nothing arguments after each metadata change, to reload the
        ' grid of the type still selected.
        Try
            If IsNothing(datagridDokumententypen.SelectedItem) Then Exit Sub                        ' Wenn Doctype NOTHING -> RETURN 
            ' Anzeige Metadaten Rest Call Noter
            ' clear Metadatagrid
            metadata.Clear()                                                                       ' Refresh von Observable Collection

            Dim result As OperationalResult(Of String)                                              '   Neue Variable ResultList ( Datetype Client ObservableCollection !!
            '   -- Checkbox Select EInvoice 
            chbEInvoice.IsChecked = False                                                           ' Anzeigewert ! 
            ddlEInvoice.SelectedIndex = -1                                                          ' Anzeigenwert ! 
            stpEInvoice.Visibility = Visibility.Hidden                                              ' Versteck Einvoice Stackpanel als sub Menü !!
            ' cardschatt einblenden 
            cardMetadata.Visibility = Visibility.Visible                                             ' Cardschaft für DocType stat Hidden -> Visible
            '   ---  Metadaten zu corresponding Doctype - Kommt nur Liste von OBJEKT DocTypeMetadataObject 
            result = ipa.GetAllMetadataFromDoctype(datagridDokumententypen.SelectedItem.DokumententypID)
            '   --------------------------------------------------------------------------------------------------------------

            For Each row As DocTypeMetadataObject In result.ResultObjectList                        ' geänderte FOR schleifen Methode ! 
                ' Each server object is copied into a Metadatas row for display; digits and the
                ' special-field string are not copied here.
                Dim DocTypeMetadata As New Metadatas                                                 ' Neue Instanz Metadaten
                DocTypeMetadata.ID = row.ID                                                 ' ID
                DocTypeMetadata.Name = row.name                                             ' Name
                DocTypeMetadata.Typ = row.Typ                                               ' String,Integer,Double,...
                DocTypeMetadata.Required = row.Required                                     ' True / False
                DocTypeMetadata.CheckDuplicate = row.CheckDuplicate                         ' True / False
                ' Activity takes row.Aktiv, while ActivityString below takes the RunCode text that
                ' btnEditMetadata matches.
                DocTypeMetadata.Activity = row.Aktiv                                                  ' Special : Fields
                DocTypeMetadata.ActivityString = row.RunCode                                ' Special : Fields - Aktiv = 1
                DocTypeMetadata.NodeNameFromXML = row.NodeNameFromXML
                metadata.Add(DocTypeMetadata)    '                   Observable Collection anzeige Datagrid
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    '   ----------- Doctype   -> Metadaten abfrage Datagrid       --------------
    Private Sub ddlMetaType_SelectionChanged(ByVal sender As Object,
                                             ByVal e As SelectionChangedEventArgs) Handles ddlMetaType.SelectionChanged
        Try
            ' Abfrage ddllistmetaType => Integer & Double Checken und Stack Panel Stellen = 0
            ' 0 = Stackpanel digits auf Visibility Hidden = 2
            If IsNothing(ddlMetaType.SelectedItem) Then
                ' With the selection set to none, for example by the reset after a save, the
                ' digits box is emptied and the handler returns early.
                stpDigits.Visibility = Visibility.Hidden
                txbDigits.Text = ""
                Return
            End If
            Select Case ddlMetaType.SelectedItem.Content.ToString.ToLower
                ' The digits panel is hidden here, so btnCreateMetadata fills the empty box with 2
                ' before sending.
                Case "integer", "double", "structure"
                    stpDigits.Visibility = Visibility.Hidden
                    txbDigits.Text = ""
                Case "string", "datetime"
                    stpDigits.Visibility = Visibility.Visible
                    txbDigits.Text = "2"
                    ' 2 = Stackpanel digits auf Visibility Visible = 0
            End Select
            ' Datenbank Speichern
            Select Case ddlMetaType.SelectedItem.Content.ToString.ToLower
                ' "list" matches neither case above, so the digits panel keeps the state it had
                ' from the type chosen before.
                Case "list"
                    lblSpecial.Visibility = Visibility.Visible
                    lblSpecialString.Visibility = Visibility.Visible
                    ddlSpecialField.Visibility = Visibility.Visible
                    txbSpecialFieldString.Visibility = Visibility.Visible
                Case Else
                    ' For any type other than list, the special-field choice and its text are
                    ' cleared, so no value is sent with a type it does not apply to.
                    ddlSpecialField.SelectedIndex = -1
                    txbSpecialFieldString.Text = ""
                    lblSpecial.Visibility = Visibility.Hidden
                    lblSpecialString.Visibility = Visibility.Hidden
                    ddlSpecialField.Visibility = Visibility.Hidden
                    txbSpecialFieldString.Visibility = Visibility.Hidden
            End Select
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps only digits, so "1a2" becomes "12". If the assignment raises the event again, the
    ''' second pass finds nothing to strip.
    ''' </summary>
    Private Sub txbDigits_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txbDigits.TextChanged
        Try
            'Zahlen >=0
            Dim regex As New Regex("[^0-9]+")
            txbDigits.Text = regex.Replace(txbDigits.Text, "")
            ' Moves the caret to the end, because replacing Text would otherwise leave it at the
            ' start.
            txbDigits.SelectionStart = txbDigits.Text.Length + 1
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the special-field text panel for none or "default" and shows it for every other run
    ''' code.
    ''' </summary>
    Private Sub ddlSpecialField_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ddlSpecialField.SelectionChanged
        Try
            If IsNothing(ddlSpecialField.SelectedItem) Then
                stpSpecial.Visibility = Visibility.Hidden
                ' With no selection the text is cleared as well, so a value typed before cannot be
                ' sent later.
                txbSpecialFieldString.Text = ""
                Return
            End If
            ' Datenbank Speichern
            Select Case ddlSpecialField.SelectedItem.Content.ToString.ToLower
                Case "default"
                    stpSpecial.Visibility = Visibility.Hidden
                    txbSpecialFieldString.Text = ""
                Case Else
                    stpSpecial.Visibility = Visibility.Visible
            End Select

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    '   ----------------- Close DocType --------------------
    Private Sub cancel_btn_Click(sender As Object, e As RoutedEventArgs) Handles cancel_btn.Click
        Try
            Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens the edit dialog for the row under the double click and writes its name and ID into a
    ''' label that diaHostEditDoctype_DialogClosing parses later.
    ''' </summary>
    Private Sub datagridDokumententypen_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles datagridDokumententypen.MouseDoubleClick
        Try
            ' Doppelklick auf Zeile -> Dialog Dokumententyp bearbeiten
            Dim data_ID = sender.SelectedItems(0).DokumententypID
            Dim data_Name = sender.SelectedItems(0).DokumententypName
            diaHostEditDoctype.IsOpen = True
            ' This label format is read back when the dialog closes, so changing this text means
            ' changing the parsing there as well.
            txbAusgewaehlterDoctype.Text = "Aktueller Dokumententyp : " & data_Name & " (" & data_ID & ")"
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads the name and ID back from the label text, then saves the retention code by the same
    ''' rules as the create dialog.
    ''' </summary>
    Private Sub diaHostEditDoctype_DialogClosing(ByVal sender As Object, ByVal e As DialogClosingEventArgs) Handles diaHostEditDoctype.DialogClosing
        Try
            ' The label "Aktueller Dokumententyp : Rechnung (7)" splits into "Aktueller
            ' Dokumententyp : Rechnung " and "7)", giving the name "Rechnung" and the ID 7.
            Dim dataDocType() As String = txbAusgewaehlterDoctype.Text.Split("(")                                             ' String Splitten !
            Dim dataName As String = dataDocType(0).TrimStart.TrimEnd.Replace("Aktueller Dokumententyp : ", "")
            Dim dataID As Integer = dataDocType(1).Replace("ID : ", "").Replace(")", "")
            ' Empty retention text sends the default "31Ye". Text without a chosen unit matches
            ' neither branch, so no edit is sent.
            If String.IsNullOrEmpty(txbAufbewahrungszeitEDIT.Text) Then ' Nur Name bearbeiten 
                ipa.EditDocType(dataID, dataName, "31Ye")
            ElseIf Not String.IsNullOrEmpty(txbAufbewahrungszeitEDIT.Text) AndAlso Not String.IsNullOrEmpty(resAufbewahrungszeitDoc) Then
                ipa.EditDocType(dataID, dataName, txbAufbewahrungszeitEDIT.Text + resAufbewahrungszeitDoc)
            End If
            ' Clears the shared unit here, so a later create dialog does not pick up the unit
            ' chosen in this edit.
            resAufbewahrungszeitDoc = ""                    ' Variable leeren ! 
            txbAufbewahrungszeitEDIT.Text = ""              ' Reset für  Aufbewahrungsfrist DocType TXB  
            LoadDocTypes()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the node-name panel only while the checkbox is set; btnCreateMetadata reads the
    ''' checkbox itself, not the panel.
    ''' </summary>
    Private Sub chbEInvoice_Click(sender As Object, e As RoutedEventArgs) Handles chbEInvoice.Click
        Try
            If sender.IsChecked Then
                stpEInvoice.Visibility = Visibility.Visible
            Else
                stpEInvoice.Visibility = Visibility.Hidden
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
