' Builds the list of recycled files for the current account and user. It first collects recycled
' file ids through `data_from_db`, using the class's `AccountID` and `UserID`. It then gathers the
' ids that match the search text by file name or by commentary, and removes duplicates. For each
' remaining id it loads one file row and its key/value comment fields into a
' `BindableDynamicDictionary`. It returns all of them as one `ObservableCollection` inside
' `ResultObjectList`. Any failed query stops the search and returns that query's result unchanged.
Imports connect.CONNECTCore
Imports connect.CONNECTCore.Sicherheit
Imports pelvozo.security
Imports Newtonsoft.Json
Imports System.Collections.ObjectModel
Imports System.Data.OleDb
Imports System.Drawing.Imaging
Imports System.Security.Cryptography
Imports System.Web
Imports System.Windows
Imports System.Windows.Media.Animation
Imports ipa_api.sellenex.ipadbconnect.objects

Partial Public Class IPA_API



    ''' <summary>
    ''' Listet alle gelöschte Dateien in einem Konto auf. Die Suche kann auf bestimmte Dateinamen ODER Dateien eingegrenzt werden.
    ''' </summary>
    ''' <param name="SearchInCommentary">Falls auf true gesetzt, so werden Kommentartexte ebenfalls durchsucht.</param>
    Public Function GetRecycledFiles(ByVal Suchtext As String, Optional ByVal SearchInCommentary As Boolean = False) As pelvozo.logging.OperationalResult(Of String)
        ' Carries the exception details if anything throws; on the normal path a new result object
        ' is returned instead.
        Dim result As New pelvozo.logging.OperationalResult(Of String)
        Try
            ' The query text is built by placing `AccountID` and `UserID` between fixed text
            ' pieces; every `data_from_db` call here passes 1 as its second argument.
            Dim all_files_from_recycleview_resultlist = data_from_db(o.cv("$VzhfLQ5tYCtMcXkrUEdhbDYgUVJ3KAAPWnYrVSpGYl8qNQAecn1VMx1MbA==", 63273) & AccountID & o.cv("$d0xvKlBLfH8pUyAuZBZmHxRZdx0kVio0ajkPYGsyEX9gNw==", 59020) & UserID & o.cv("$d0xvKlBLfH8pUyAuZBZmHxRZdx0kVio0ZTkfUihoMFV6Ol8lC0AMegUhHxpDNDRhXENBKH1h", 59340), 1)

            ' A failed lookup is passed back as it is, so the caller sees the database failure
            ' rather than an empty list.
            If all_files_from_recycleview_resultlist.Success = False Then
                Return all_files_from_recycleview_resultlist
            End If

            ' Each entry of this list is handled as one recycled file id.
            Dim recycled_fileid_list = all_files_from_recycleview_resultlist.ResultList


            ' Both name and commentary hits feed this list, so it can hold the same id several
            ' times until `Distinct` runs below.
            Dim recycled_fileid_all_fitting_list As New List(Of String)

            'COLLECT RECYCLED FILEIDs ACCORDING TO SEARCHTEXT...
            For Each recycled_file_id In recycled_fileid_list

                '...FROM FILENAME...
                Dim file_in_list_matching_file_name
                ' With empty search text the query depends only on the account and the current id,
                ' without any name filter.
                If Suchtext = "" Then
                    file_in_list_matching_file_name = data_from_db(o.cv("$VzhfLQ5tYCtMcXkrUEdhbDYgUVJ3KAAPWnYrVSpGYl8qNQAecn1VMx1MbA==", 57689) & AccountID & o.cv("$d0xvKlBLfH8pUyAuZBZmHxRZdx0kVio0ajkPYGsyEX9gNw==", 58195) & recycled_file_id & o.cv("$d0xvKlBLfH8pUyAuZBZmHxRZdx0kVio0czU0D21xJhpQfyQ=", 61391), 1)
                Else
                    ' The search text goes through `encode_umlaute`, and each single quote is
                    ' doubled so it stays inside the quoted literal of the query, e.g. O'Neil
                    ' becomes O''Neil.
                    file_in_list_matching_file_name = data_from_db(o.cv("$VzhfLQ5tYCtMcXkrUEdhbDYgUVJ3KAAPWnYrVSpGYl8qNQAecn1VMx1MbA==", 59263) & Replace(encode_umlaute(Suchtext), "'", "''") & o.cv("$d0xvKlBLfH8pUyAuZBZmHxRZdx0kVio0YTkfUxlMYn0bNCYSySsxGB9QJjwdFm4=", 58922) & AccountID & o.cv("$d0xvKlBLfH8pUyAuZBZmHxRZdx0kVio0ajkPYGsyEX9gNw==", 58195) & recycled_file_id & o.cv("$d0xvKlBLfH8pUyAuZBZmHxRZdx0kVio0czU0D21xJhpQfyQ=", 61391), 1)
                End If

                ' The variable is untyped, so the success flag is read by late binding; a false
                ' value ends the whole search at once.
                If CallByName(file_in_list_matching_file_name, o.cv("$LjIBegt8GjoT", 61766), CallType.Get) = False Then
                    Return file_in_list_matching_file_name
                End If

                Dim file_in_list_matching_commentary_text

                ' The matching ids are also read by late binding, and each is cast to `String`.
                For Each fileid As String In CallByName(file_in_list_matching_file_name, o.cv("", 61367), CallType.Get)
                    recycled_fileid_all_fitting_list.Add(fileid)
                Next

                ' This commentary query runs once per recycled id, but its text uses `AccountID`
                ' and the search text, not the current file id.
                If Suchtext = "" Then
                    file_in_list_matching_commentary_text = data_from_db(o.cv("$VzhfLQ5tYCtMcXkrUEdhbDYgUVJ3KAAPWnYrVSpGYl8qNQAecn1VMx1MbA==", 60670) & AccountID & o.cv("$d0xvKlBLfH8pUyAuZBZmHxRZdx0kVio0czU0D21xJhpQfyQ=", 61391), 1)
                Else
                    file_in_list_matching_commentary_text = data_from_db(o.cv("$VzhfLQ5tYCtMcXkrUEdhbDYgUVJ3KAAPWnYrVSpGYl8qNQAecn1VMx1MbA==", 60670) & AccountID & o.cv("", 59826) & Replace(encode_umlaute(Suchtext), "'", "''") & o.cv("$d0xvKlBLfH8pUyAuZBZmHxRZdx0kVio0ajkIDmUhHnxQNFYkImUWQzx3GhgmNGE=", 59332), 1)
                End If

                If CallByName(file_in_list_matching_commentary_text, o.cv("$LjIBegt8GjoT", 61766), CallType.Get) = False Then
                    Return file_in_list_matching_commentary_text
                End If

                For Each fileid As String In CallByName(file_in_list_matching_commentary_text, o.cv("", 61367), CallType.Get)
                    recycled_fileid_all_fitting_list.Add(fileid)
                Next

            Next

            '...OR FROM COMMENTARY
            If SearchInCommentary Then
                ' Runs once after the loop, only when `SearchInCommentary` is set; a failure
                ' returns that result.
                Dim commentary_search_result = data_from_db(o.cv("", 61066) & Replace(encode_umlaute(Suchtext), "'", "''") & o.cv("", 57373), 1)

                If Not commentary_search_result.Success Then
                    Return commentary_search_result
                End If

                For Each fileid As String In commentary_search_result.ResultList
                    recycled_fileid_all_fitting_list.Add(fileid)
                Next
            End If

            'NOW WE HAVE ALL RECYCLED FILEIDs THAT MATCH THE CRITERIA.
            result.ResultList = recycled_fileid_all_fitting_list.Distinct.ToList


            Dim field_directory_list As New List(Of String)
            Dim file_result_list_observablecollection As New ObservableCollection(Of sellenex.ipadbconnect.objects.BindableDynamicDictionary)

            ' The loop variable is `Integer`, so each `String` id is converted, and a non-numeric
            ' id throws into the outer `Catch`.
            For Each file_success As Integer In result.ResultList
                ' Expects at least eleven values for the file; fewer make the fixed indexes below
                ' throw an `ArgumentOutOfRangeException`, which the outer `Catch` reports.
                Dim search_file_result = data_from_db(o.cv("$ZR8LMmtmDxVyV287ExNhbmMkd1d3KhQZa2o=", 58144) & file_success & o.cv("$d0xvKlBLfH8pUyAuZBZmHxRZdx0kVio0ajkPYGsyEX9gNw==", 60332) & AccountID & o.cv("$d0xvKlBLfH8pUyAuZBZmHxRZdx0kVio0ZTkfUihoMFV6Ol8lC0AMegUhHxpDNDRhXENBKH1h", 59340), 1)
                Dim file_success_single = New sellenex.ipadbconnect.objects.BindableDynamicDictionary
                ' The positions are not assigned in order: after indexes 0 to 3 come 6, 4, 7, 9,
                ' 10, 5 and 8.
                file_success_single(o.cv("$eD4tGWBy", 58915)) = search_file_result.ResultList(0)
                file_success_single(o.cv("$bQQbAwNj", 59217)) = search_file_result.ResultList(1)
                file_success_single(o.cv("$cDULD2Bz", 57980)) = search_file_result.ResultList(2)
                file_success_single(o.cv("$cT0pRCt3", 58068)) = search_file_result.ResultList(3)
                file_success_single(o.cv("$fwMLA2th", 62778)) = search_file_result.ResultList(6)
                file_success_single(o.cv("$ZT04SXlrfg==", 58761)) = search_file_result.ResultList(4)
                file_success_single(o.cv("$ZT04YG1oehc=", 58673)) = search_file_result.ResultList(7)
                file_success_single(o.cv("$ZnkpC2Vjdhw=", 60855)) = search_file_result.ResultList(9)
                file_success_single(o.cv("$eT4YBQ9rchkz", 62302)) = search_file_result.ResultList(10)
                file_success_single(o.cv("$bTsfOWFrfQ==", 60847)) = search_file_result.ResultList(5)
                file_success_single(o.cv("$YD0bOWFkeQ==", 60964)) = search_file_result.ResultList(8)

                'KOMMENTAR AUSLESEN
                Dim comment_field_string_combined_resultlist = data_from_db(o.cv("$eCkiB2prfDstWTwtLiBLfEQ=", 61231) & file_success & o.cv("$d0xvKlBLfH8pUyAuZBZmHxRZdx0kVio0ZTkfUihoMFV6Ol8lC0AMegUhHxpDNDRhXENBKH1h", 59340), 1).ResultList

                ' Comment data arrives as one flat list that alternates field name and field
                ' value.
                If comment_field_string_combined_resultlist.Count > 0 Then

                    Dim number_of_key_value_pairs As Integer = 2
                    ' `Count / 2` is a floating division rounded to `Integer` with banker's
                    ' rounding: 6 values give 3 pairs, 5 give 2.5, which rounds to 2, and 7 give
                    ' 3.5, which rounds to 4 so the read at index 7 throws.
                    Dim number_of_loop_per_result_row As Integer = comment_field_string_combined_resultlist.Count / number_of_key_value_pairs

                    Dim count_of_result_row As Integer = 0
                    For loop_index As Integer = 1 To number_of_loop_per_result_row
                        ' The name is at index 2*row and the value at 2*row+1, so row 2 uses
                        ' indexes 4 and 5; a repeated name overwrites the earlier value for this
                        ' file.
                        file_success_single(comment_field_string_combined_resultlist(0 + (number_of_key_value_pairs * count_of_result_row))) = comment_field_string_combined_resultlist(1 + (number_of_key_value_pairs * count_of_result_row))
                        ' Field names are gathered across all files, repeats included.
                        field_directory_list.Add(comment_field_string_combined_resultlist(0 + (number_of_key_value_pairs * count_of_result_row)))
                        count_of_result_row = count_of_result_row + 1
                    Next
                End If

                file_result_list_observablecollection.Add(file_success_single)
            Next


            ' Only the first dictionary is padded: each comment field name seen on any file gets
            ' an empty string there if it is absent.
            If file_result_list_observablecollection.Count > 0 Then
                Dim current As sellenex.ipadbconnect.objects.BindableDynamicDictionary = file_result_list_observablecollection(0)
                For Each comment_field As String In field_directory_list
                    ' Whether reading a missing key throws or returns `Nothing`, both paths store
                    ' an empty string.
                    Try
                        If current(comment_field) Is Nothing Then
                            current(comment_field) = ""
                        End If
                    Catch ex As Exception
                        current(comment_field) = ""
                    End Try
                Next
            End If

            ' This fresh result carries only the collection; the filtered id list stored in
            ' `result.ResultList` is not copied over.
            Dim recycled_files_result As New pelvozo.logging.OperationalResult(Of String)
            recycled_files_result.ResultObjectList.Add(file_result_list_observablecollection)
            recycled_files_result.Success = True
            Return recycled_files_result

        Catch ex As Exception
            ' Exceptions are reported through the result flags rather than rethrown.
            result.HasError = True
            result.HasException = True
            result.Exception = ex
            result.ExceptionMessage = ex.Message
            result.Success = False
        End Try

        Return result
    End Function

End Class
