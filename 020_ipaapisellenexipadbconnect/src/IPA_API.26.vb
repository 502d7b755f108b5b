' Manages per-account settings, cloud-store document versions and files, document lookup by
' company group, and commentary rows in the history table, all for the instance's AccountID. Each
' method builds SQL text by concatenation and passes it to RunSQL, with mode 1 for SELECTs and
' mode 2 for INSERT and UPDATE statements. Query rows come back flattened into ResultList. Most
' methods return an OperationalResult(Of String) that carries typed objects in ResultObjectList or
' the raw RunSQL outcome.
Imports connect.sellenex.connect
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect.objects
Imports System.IO
Imports System.Text


Partial Public Class IPA_API


    Public Function GetGlobalAccountSettings() As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        Dim GlobalAccountSettings As New GlobalAccountSettings
        Dim DocStoreInCloud = RunSQL("SELECT FromAccouunt FROM AccountsCloudStoreSettings WHERE ForAccount = " & AccountID & " AND Active = 1 AND InCloudStore = 1", 1)
        ' When the account has no active cloud-store row, DocStoreInDB is False if an active
        ' ext_docstore_gruppen row exists and True otherwise. Both other flags default to False.
        If DocStoreInCloud.ResultList.Count = 0 Then
            Dim DocStoreInOther = RunSQL("SELECT Acc_ID FROM ext_docstore_gruppen WHERE Acc_ID = " & AccountID & " AND Active = 1", 1)
            If DocStoreInOther.ResultList.Count > 0 Then
                GlobalAccountSettings.DocStoreInDB = False
            Else
                GlobalAccountSettings.DocStoreInDB = True
            End If
            GlobalAccountSettings.DeactivateUserNotifications = False
            GlobalAccountSettings.StoreFilesEncrypted = False
            ' Persists the defaults just derived as a new accountsettings row for this account.
            RunSQL("Insert INTO accountsettings " &
                   "(ForAccount, DocStoreInDB, DeactivateUserNotifications, StoreFilesEncrypted)  " &
                   "VALUES (" & AccountID & "," & ipadbBool(GlobalAccountSettings.DocStoreInDB) & "," & ipadbBool(GlobalAccountSettings.DeactivateUserNotifications) & "," & ipadbBool(GlobalAccountSettings.StoreFilesEncrypted) & ")", 2)
        Else
            ' Otherwise the flags are read from the first three entries of the flattened result
            ' list, in the order DocStoreInDB, DeactivateUserNotifications, StoreFilesEncrypted,
            ' each converted implicitly to Boolean.
            GlobalAccountSettings.DocStoreInDB = DocStoreInCloud.ResultList(0)
            GlobalAccountSettings.DeactivateUserNotifications = DocStoreInCloud.ResultList(1)
            GlobalAccountSettings.StoreFilesEncrypted = DocStoreInCloud.ResultList(2)
        End If
        ' The settings reach the caller only through ResultObjectList; Success is left as the new
        ' result's default.
        result.ResultObjectList.Add(GlobalAccountSettings)
        Return result
    End Function

    Public Function EditGlobalAccountSettings(NewSettings As GlobalAccountSettings) As OperationalResult(Of String)
        ' Only the accountsettings row whose ForAccount matches the current account is changed,
        ' with each flag rendered through ipadbBool.
        Return RunSQL("UPDATE accountsettings " &
                      "SET DocStoreInDB=" & ipadbBool(NewSettings.DocStoreInDB) & ", " &
                      "DeactivateUserNotifications=" & ipadbBool(NewSettings.DeactivateUserNotifications) & ", " &
                      "StoreFilesEncrypted=" & ipadbBool(NewSettings.StoreFilesEncrypted) &
                      " WHERE ForAccount = " & AccountID, 2)
    End Function

    Public Function GetAllVersionsOfDocIDinCloudStoreAsCloudStoreIDs(docID As Integer) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        Try
            result = RunSQL("SELECT CloudStore_ID " &
                            "FROM cloudstorecontent " &
                            "WHERE Acc_ID = " & AccountID & " AND doc_id = " & docID, 1)
            ' A failed query is returned as is, with its ResultList still filled.
            If result.Success = False Then Return result

            Dim list = result.ResultList
            If list.Count > 0 Then
                Dim numberOfColumns As Integer = 2
                ' The flat list is read as pairs of VersionID and timestamp. For example, 6
                ' entries give itemCount 3, and pass l = 2 reads list(4) and list(5).
                Dim itemCount As Integer = CInt(list.Count / numberOfColumns)
                Dim l As Integer = 0
                For j As Integer = 1 To itemCount
                    Dim dcv As New DocCloudVersion_Object
                    dcv.VersionID = list(0 + numberOfColumns * l)
                    dcv.timestamp = list(1 + numberOfColumns * l)
                    result.ResultObjectList.Add(dcv)

                    l = l + 1
                Next
            End If
        Catch ex As Exception
            ' The error path marks the result failed and keeps only the exception message; objects
            ' already added stay in the list.
            result.HasError = True
            result.Success = False
            result.HasException = True
            result.ResultMessage = ex.Message

        End Try
        ' Clearing the flat list on every path leaves callers with only the DocCloudVersion_Object
        ' entries.
        result.ResultList.Clear()

        Return result
    End Function

    Public Function GenerateFileFromCloudStoreID(cloudstoreID As Integer, filepath As String) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        result.Success = True
        Try
            Dim Crypty As New connect.sellenex.connect.Cryptography(GetImportantKey(), "")
            Dim operationalResult = RunSQL("SELECT FileContent FROM cloudstorecontent WHERE CloudStore_ID = " &
                                     cloudstoreID & " AND Acc_ID = " & AccountID, 1)
            If operationalResult.Success = False Then Return operationalResult

            ' The first entry is the content stored under the requested ID.
            Dim contents = operationalResult.ResultList(0)

            ' The content of every row of this account with a higher CloudStore_ID is appended
            ' after the starting chunk, in the order RunSQL returns those rows.
            Dim res2 = RunSQL("SELECT FileContent FROM cloudstorecontent WHERE CloudStore_ID > " & cloudstoreID & " AND Acc_ID = " & AccountID, 1)
            If res2.ResultList.Count > 0 Then
                For Each str As String In res2.ResultList
                    contents += str
                Next
            End If

            Dim B64_Content As String = ""
            Try
                ' If the combined text is Base64, the decoded bytes are turned into a string with
                ' Encoding.Default. Text that fails to decode is used unchanged.
                B64_Content = Encoding.Default.GetString(Convert.FromBase64String(contents))
            Catch ex As Exception
                B64_Content = contents
            End Try

            Dim bytes As Byte() = Encoding.Default.GetBytes(B64_Content)
            ' WriteAllBytes creates the file or overwrites an existing one at filepath.
            File.WriteAllBytes(filepath, bytes)

        Catch ex As Exception
            result.HasError = True
            result.Success = False
            result.HasException = True
            result.ResultMessage = ex.Message
        End Try

        Return result
    End Function

    Public Function GetAllDocsWithStatusForUser(LowerStatus As Integer, UpperStatus As Integer) As List(Of Integer)
        Dim doclist As New List(Of String)

        Dim CompanyGroupList = RunSQL("SELECT ID FROM sys_company_groups WHERE Acc_ID = " & AccountID & "" & UserID, 1)
        If CompanyGroupList.Success Then
            Dim cgList = CompanyGroupList.ResultList
            For Each groupid As String In cgList
                Dim docResult = RunSQL("SELECT ID FROM para_doc WHERE Acc_ID = " & LowerStatus & " AND Acc_ID = " & UpperStatus & " AND Acc_ID = " & AccountID & " AND VisibleTo = " & groupid, 1)
                ' A failed document query stops the loop over the remaining groups, but IDs
                ' already collected are kept.
                If Not docResult.Success Then Exit For
                For Each y In docResult.ResultList
                    doclist.Add(y)
                Next
            Next
        End If

        ' The collected string IDs are converted to Integer. If the group query fails or finds
        ' nothing, an empty list is returned.
        Return doclist.ConvertAll(Function(i As Integer) Convert.ToInt32(i))
    End Function

    Public Function AddCommentaryForDocID(DocID As Integer, Commentary As String) As OperationalResult(Of String)
        Dim res As OperationalResult(Of String) = RunSQL("SELECT Acc_ID FROM para_doc WHERE ID = " & DocID & " AND Active = 1" & AccountID, 1)

        ' The commentary is written only when the first Acc_ID returned equals the current
        ' AccountID. A document that returns no row is rejected.
        If res.ResultList.Count > 0 AndAlso res.ResultList(0) = AccountID Then
            ' Single quotes in the text are doubled so it stays one SQL string literal. The date
            ' is written in yyyyMMdd form.
            Return RunSQL("INSERT INTO history (A,B,C,D,E,F) " &
                          "VALUES( '" & Replace(Commentary, "'", "''") & "', '" & UserID & "', '" & DateTime.Now.ToString("yyyyMMdd") & "', '" & DocID & "', 1)", 2)
        Else
            ' The rejection reason is placed in Result rather than ResultMessage.
            Return New OperationalResult(Of String)() With {
                    .HasError = True,
                    .Success = False,
                    .Result = "document not from this account"
                }
        End If
    End Function

    Public Function SetCommentary(CommentaryID As Integer, commentary As String) As OperationalResult(Of String)
        ' Only the text column A changes, and only for a row belonging to this account. Quotes are
        ' doubled as in AddCommentaryForDocID.
        Return RunSQL("UPDATE history SET A = '" & Replace(commentary, "'", "''") & "' WHERE Acc_ID = " & AccountID & " AND ID = " & CommentaryID, 2)
    End Function

    Public Function DeleteCommentary(CommentaryID As Integer) As OperationalResult(Of String)
        ' Deletion is soft: the row stays in history with Active set to 0.
        Return RunSQL("UPDATE history SET Active = 0 WHERE Acc_ID = " & AccountID & " AND ID = " & CommentaryID, 2)
    End Function

End Class
