' Lets an administrator edit a list of data exchanger commands and browse folders on the main
' form, and supplies a timestamp helper. A click handler builds one list view row from the chosen
' variable, the chosen command and two value text boxes; the command decides which value columns
' are filled. The timestamp function returns the current time, optionally shifted by some seconds,
' formatted with DATEFORMAT_MYSQL and invC. LoadSubfolders fills a tree node with the names of the
' folders inside the path that node stands for. Every handler catches its exceptions and passes
' them to Logging with its own method name.
Imports Convert2PDF_Admin.Globals

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' End stops the process at once, without raising the forms' closing events.
    ''' </summary>
    Private Sub ExitApplication(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeendenToolStripMenuItem.Click
        End
    End Sub

    Private Sub AddDataExchangerItem(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pcbMetadataPlus.Click
        Try
            ' A row is built only when a command is chosen.
            If ddlNewDataExchangerCommand.SelectedItem <> "" Then
                ' Each row holds the variable as its text, then the command, then two value
                ' columns. A command not listed below creates no row.
                Dim lvi As New ListViewItem
                Select Case ddlNewDataExchangerCommand.SelectedItem
                    ' LogMessage, Proof Errormessage, DateTimeNowNET, MetaData and Rule take no
                    ' values, so both value columns stay empty.
                    Case "LogMessage"
                        lvi.Text = ddlNewDataExchangerVariable.SelectedItem
                        lvi.SubItems.Add(ddlNewDataExchangerCommand.SelectedItem)
                        lvi.SubItems.Add("")
                        lvi.SubItems.Add("")
                        lstDataExchanger.Items.Add(lvi)
                    Case "Proof Errormessage"
                        lvi.Text = ddlNewDataExchangerVariable.SelectedItem
                        lvi.SubItems.Add(ddlNewDataExchangerCommand.SelectedItem)
                        lvi.SubItems.Add("")
                        lvi.SubItems.Add("")
                        lstDataExchanger.Items.Add(lvi)
                    Case "SetvariablesValue"
                        lvi.Text = ddlNewDataExchangerVariable.SelectedItem
                        lvi.SubItems.Add(ddlNewDataExchangerCommand.SelectedItem)
                        ' SetvariablesValue and AddtoList join both text boxes into the first
                        ' value column with ";", so "a" and "b" become "a;b", and the last column
                        ' stays empty.
                        lvi.SubItems.Add(txbNewDataExchangerValue1.Text & ";" & txbNewDataExchangerValue2.Text)
                        lvi.SubItems.Add("")
                        lstDataExchanger.Items.Add(lvi)
                    Case "AddtoList"
                        lvi.Text = ddlNewDataExchangerVariable.SelectedItem
                        lvi.SubItems.Add(ddlNewDataExchangerCommand.SelectedItem)
                        lvi.SubItems.Add(txbNewDataExchangerValue1.Text & ";" & txbNewDataExchangerValue2.Text)
                        lvi.SubItems.Add("")
                        lstDataExchanger.Items.Add(lvi)
                    Case "DateTimeNow"
                        lvi.Text = ddlNewDataExchangerVariable.SelectedItem
                        lvi.SubItems.Add(ddlNewDataExchangerCommand.SelectedItem)
                        ' DateTimeNow, HashNET_256, DBUpdateInsert, IFMATCHCase, CreateGuid and
                        ' DateTimeNowNETAdds keep the two values in separate columns.
                        lvi.SubItems.Add(txbNewDataExchangerValue1.Text)
                        lvi.SubItems.Add(txbNewDataExchangerValue2.Text)
                        lstDataExchanger.Items.Add(lvi)
                    Case "HashNET_256"
                        lvi.Text = ddlNewDataExchangerVariable.SelectedItem
                        lvi.SubItems.Add(ddlNewDataExchangerCommand.SelectedItem)
                        lvi.SubItems.Add(txbNewDataExchangerValue1.Text)
                        lvi.SubItems.Add(txbNewDataExchangerValue2.Text)
                        lstDataExchanger.Items.Add(lvi)
                    Case "DateTimeNowNET"
                        lvi.Text = ddlNewDataExchangerVariable.SelectedItem
                        lvi.SubItems.Add(ddlNewDataExchangerCommand.SelectedItem)
                        lvi.SubItems.Add("")
                        lvi.SubItems.Add("")
                        lstDataExchanger.Items.Add(lvi)
                    Case "MetaData"
                        lvi.Text = ddlNewDataExchangerVariable.SelectedItem
                        lvi.SubItems.Add(ddlNewDataExchangerCommand.SelectedItem)
                        lvi.SubItems.Add("")
                        lvi.SubItems.Add("")
                        lstDataExchanger.Items.Add(lvi)
                    Case "DBUpdateInsert"
                        lvi.Text = ddlNewDataExchangerVariable.SelectedItem
                        lvi.SubItems.Add(ddlNewDataExchangerCommand.SelectedItem)
                        lvi.SubItems.Add(txbNewDataExchangerValue1.Text)
                        lvi.SubItems.Add(txbNewDataExchangerValue2.Text)
                        lstDataExchanger.Items.Add(lvi)
                    Case "Rule"
                        lvi.Text = ddlNewDataExchangerVariable.SelectedItem
                        lvi.SubItems.Add(ddlNewDataExchangerCommand.SelectedItem)
                        lvi.SubItems.Add("")
                        lvi.SubItems.Add("")
                        lstDataExchanger.Items.Add(lvi)
                    Case "RulePlusReset"
                        lvi.Text = ddlNewDataExchangerVariable.SelectedItem
                        lvi.SubItems.Add(ddlNewDataExchangerCommand.SelectedItem)
                        ' RulePlusReset, IfMatch and MoveFile use only the first text box; the
                        ' last column stays empty.
                        lvi.SubItems.Add(txbNewDataExchangerValue1.Text)
                        lvi.SubItems.Add("")
                        lstDataExchanger.Items.Add(lvi)
                    Case "IFMATCHCase"
                        lvi.Text = ddlNewDataExchangerVariable.SelectedItem
                        lvi.SubItems.Add(ddlNewDataExchangerCommand.SelectedItem)
                        lvi.SubItems.Add(txbNewDataExchangerValue1.Text)
                        lvi.SubItems.Add(txbNewDataExchangerValue2.Text)
                        lstDataExchanger.Items.Add(lvi)
                    Case "IfMatch"
                        lvi.Text = ddlNewDataExchangerVariable.SelectedItem
                        lvi.SubItems.Add(ddlNewDataExchangerCommand.SelectedItem)
                        lvi.SubItems.Add(txbNewDataExchangerValue1.Text)
                        lvi.SubItems.Add("")
                        lstDataExchanger.Items.Add(lvi)
                    Case "MoveFile"
                        lvi.Text = ddlNewDataExchangerVariable.SelectedItem
                        lvi.SubItems.Add(ddlNewDataExchangerCommand.SelectedItem)
                        lvi.SubItems.Add(txbNewDataExchangerValue1.Text)
                        lvi.SubItems.Add("")
                        lstDataExchanger.Items.Add(lvi)
                    Case "CreateGuid"
                        lvi.Text = ddlNewDataExchangerVariable.SelectedItem
                        lvi.SubItems.Add(ddlNewDataExchangerCommand.SelectedItem)
                        lvi.SubItems.Add(txbNewDataExchangerValue1.Text)
                        lvi.SubItems.Add(txbNewDataExchangerValue2.Text)
                        lstDataExchanger.Items.Add(lvi)
                    Case "DateTimeNowNETAdds"
                        lvi.Text = ddlNewDataExchangerVariable.SelectedItem
                        lvi.SubItems.Add(ddlNewDataExchangerCommand.SelectedItem)
                        lvi.SubItems.Add(txbNewDataExchangerValue1.Text)
                        lvi.SubItems.Add(txbNewDataExchangerValue2.Text)
                        lstDataExchanger.Items.Add(lvi)
                End Select
                ' Columns are resized after each add so new text fits, and this also runs when no
                ' row was added.
                lstDataExchanger.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            End If
        Catch ex As Exception
            ' The exception is logged as an error and not rethrown, so the form stays open.
            Logging("Error adding client: " & ex.Message, LOGTYPE_ERROR, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub
    ''' <summary>
    ''' No return type is declared, so the formatted string comes back typed as Object.
    ''' </summary>
    Function MyConvertDateTimeSeconds(Optional addon As Integer = 0)
        Dim myDT As Date
        Try

            ' Only a positive addon shifts the time: 30 at 12:00:00 gives 12:00:30, while 0 or -5
            ' give the current time unchanged.
            If addon > 0 Then
                myDT = Now.AddSeconds(addon)
            Else
                myDT = Now
            End If


        Catch ex As Exception
            ' AddSeconds throws when the shifted time passes the largest Date. The error is
            ' logged, and myDT keeps the default Date, which is then formatted and returned.
            Logging("MyConvert " & ex.Message.ToString(), LOGTYPE_ERROR, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
        Return myDT.ToString(DATEFORMAT_MYSQL, invC)
    End Function
    Private Sub LoadSubfolders(ByVal currentNode As TreeNode)
        Try
            ' Old children are removed first, so reloading a node does not add the same folders
            ' twice.
            currentNode.Nodes.Clear()

            '' Create a DirectoryInfo object for the specified directory.
            Dim dirInfo1 As New System.IO.DirectoryInfo(currentNode.FullPath)
            'Add nodes only if there are new directories to be added.
            If dirInfo1.GetDirectories.Length <> currentNode.GetNodeCount(False) Then
                '' Fill the subdirectories for this folder.
                For Each dir As System.IO.DirectoryInfo In dirInfo1.GetDirectories
                    ' Only one level is added here; deeper folders appear when this method is
                    ' called for the new node.
                    Dim newNode As New TreeNode(dir.Name)
                    currentNode.Nodes.Add(newNode)
                Next
            End If
            ' The whole tree is expanded, not only the node that was loaded.
            tvwFolder.ExpandAll()
        Catch ex As Exception
            ' A folder that is missing or cannot be read is logged as a warning, and the node
            ' stays with its children removed.
            Logging("Error adding folder: " & ex.Message, LOGTYPE_WARNING, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

End Class
