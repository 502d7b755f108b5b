' Searches the current account's documents for a LIKE pattern and returns one dictionary row per
' hit, optionally narrowed by an operation prefix carried in the search text. IPASearchEngine
' first gathers candidate ids for each feld20 value of the user's typ 1 documents and removes
' duplicates. It then runs per-id queries through resultsVonST, reading each ResultList by
' position, and adds lookup fields and typed metadata columns to each row. ToSqlNumber normalises
' every numeric value spliced into those SQL strings; a parse failure there, like any other
' exception inside the Try, ends in a failed OperationalResult. Result tables travel in
' ResultObjectList.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports pelvozo.logging
Imports ipa_api.sellenex.ipadbconnect.objects

Partial Public Class IPA_API

    ''' <summary>
    ''' Suchtext is the LIKE pattern, so any wildcards must come from the caller; the two flags add
    ''' commentary (typ 3) and tag matches to the id search.
    ''' </summary>
    Public Function IPASearchEngine(Suchtext As String, Optional SearchInCommentary As Boolean = False, Optional SearchInMetadata As Boolean = False) As OperationalResult(Of String)
        Dim opresult As New OperationalResult(Of String)
        Dim operation As String = ""
        ' Prefix split on the first "-": for "Kunden¿12 -foo%" the dash sits at index 10, so
        ' operation becomes "Kunden¿12" (the character just before the dash is dropped) and
        ' Suchtext becomes "foo%". This runs before the Try, so a dash at index 0 makes Substring
        ' throw to the caller.
        If Suchtext.Contains("-") Then
            operation = Suchtext.Substring(0, Suchtext.IndexOf("-") - 1)
            Suchtext = Suchtext.Substring(Suchtext.IndexOf("-") + 1)
        End If

        Try

            ' Collects the distinct feld20 group values of this user's typ 1 documents; every
            ' later search is scoped to one of these groups.
            Dim opresultSearchIDRange = resultsVonST("select distinct feld20 from document where typ=1" & "  and aid = " & AccountID & " and uid = " & UserID, 1)
            If Not opresultSearchIDRange.Success Then
                Return opresultSearchIDRange
            End If
            Dim SearchIDRange = opresultSearchIDRange.ResultList
            Dim SearchIDList = New List(Of String)

            For Each dossid In SearchIDRange
                ' Direct typ 1 hits inside the current group; ToSqlNumber throws on a non-numeric
                ' group value, which the outer Catch turns into a failed result.
                Dim opresultSearchIDs = resultsVonST("select id from document where typ in (1)" & " and suchtext like " & SqlQuote(Suchtext) & " and aid = " & AccountID & " and feld20 = " & ToSqlNumber(dossid), 1)
                If Not opresultSearchIDs.Success Then
                    Return opresultSearchIDs
                End If
                For Each sid In opresultSearchIDs.ResultList
                    SearchIDList.Add(sid)
                Next
                ' Self-join: any account document matching the text contributes the id of the
                ' document its feld20 points to, kept only when that target is unlocked and
                ' belongs to the current group.
                Dim opresultMaster = resultsVonST("select d.id from document ad left join document d on ad.feld20 = d.id" & " where ad.aid=" & AccountID & " and ad.suchtext like " & SqlQuote(Suchtext) & " and d.lock=0" & " and d.feld20=" & ToSqlNumber(dossid), 1)
                If Not opresultMaster.Success Then
                    Return opresultMaster
                End If
                For Each msid In opresultMaster.ResultList
                    SearchIDList.Add(msid)
                Next

                If SearchInCommentary Then
                    Dim opresultMasterCom = resultsVonST("select id from document where typ in (1,3)" & " and suchtext like " & SqlQuote(Suchtext) & " and feld20 = " & ToSqlNumber(dossid) & " and aid = " & AccountID, 1)
                    If Not opresultMasterCom.Success Then
                        Return opresultMasterCom
                    End If

                    For Each mcid In opresultMasterCom.ResultList
                        SearchIDList.Add(mcid)
                    Next
                End If
                If SearchInMetadata Then
                    Dim opresultSearchID = resultsVonST("select id from document where tag like " & SqlQuote(Suchtext) & " and feld20 = " & ToSqlNumber(dossid) & " and aid = " & AccountID, 1)
                    If Not opresultSearchID.Success Then
                        Return opresultSearchID
                    End If

                    For Each gdv In opresultSearchID.ResultList
                        SearchIDList.Add(gdv)
                    Next
                End If
            Next

            ' Distinct compares the id strings, so the same id reached by several queries is kept
            ' once.
            opresult.ResultList = SearchIDList.Distinct.ToList
            Dim headingList As New List(Of String)
            Dim resultTable As New ObservableCollection(Of BindableDynamicDictionary)

            ' Each id string is converted to Integer here; a non-numeric id raises an exception
            ' that ends in the Catch.
            For Each SearchID As Integer In opresult.ResultList

                Dim OpResultSingleResult = resultsVonST("select dokumentenname,nummer,datum,feld1,institution,kunde,quelle,versionsstatus,kestring,feld17 from document where id=" & SearchID.ToString & " and aid = " & AccountID, 1)
                Dim resultDictionary As New BindableDynamicDictionary
                ' Values are taken from the single-row ResultList by position, not by column name.
                resultDictionary("ID") = OpResultSingleResult.ResultList(0)
                resultDictionary("Dokumentenname") = OpResultSingleResult.ResultList(1)
                ' Round-trips through a short date string in the current culture, which drops the
                ' time of day.
                resultDictionary("Datum") = CDate(Convert.ToDateTime(OpResultSingleResult.ResultList(2)).ToShortDateString())
                resultDictionary("Nummer") = OpResultSingleResult.ResultList(6)
                resultDictionary("Quelle") = OpResultSingleResult.ResultList(4)
                resultDictionary("Kontakt") = OpResultSingleResult.ResultList(7)
                Dim KontaktType = OpResultSingleResult.ResultList(9)
                ' Contact name lookup by knummer among kontakttype 1 contacts; with no row the key
                ' is set to an empty string so every row has it.
                Dim OpresultKontaktName = resultsVonST("select kname from kontakte where aid = " & AccountID & " and kontakttype = 1 and knummer = " & ToSqlNumber(KontaktType), 1)
                If OpresultKontaktName.ResultList.Count > 0 Then
                    resultDictionary("KontaktName") = Convert.ToDateTime(OpresultKontaktName.ResultList(0)).ToShortDateString()
                Else
                    resultDictionary("KontaktName") = ""
                End If
                ' statusName is compared with integers by late binding, so "2" maps to "zur
                ' Prüfung"; text that is not numeric throws and ends in the Catch.
                Dim statusName As String = OpResultSingleResult.ResultList(10)
                If statusName = 0 Then
                    resultDictionary("Versionsstatus") = "Wiedervorlage"
                ElseIf statusName = 1 Then
                    resultDictionary("Versionsstatus") = "Bereit"
                ElseIf statusName = 2 Then
                    resultDictionary("Versionsstatus") = "zur Prüfung"
                ElseIf statusName = 3 Then
                    resultDictionary("Versionsstatus") = "freigegeben"
                ElseIf statusName = 4 Then
                    resultDictionary("Versionsstatus") = "Archiv"
                Else
                    resultDictionary("Versionsstatus") = ""
                End If

                resultDictionary("Institution") = OpResultSingleResult.ResultList(5)
                resultDictionary("Kundenkennung") = OpResultSingleResult.ResultList(8)
                Dim personid = OpResultSingleResult.ResultList(11)
                ' Person, address and sender are filled only when a person id exists, so rows
                ' without one lack the Adresse and Absender keys.
                If Not String.IsNullOrEmpty(personid) Then
                    Dim opresultperson = resultsVonST("select name1x, kundenkennung, anrede from person where aid = " & AccountID & " and id = " & ToSqlNumber(personid), 1)
                    Dim persentKundenkennung = opresultperson.ResultList(3)
                    If Not String.IsNullOrEmpty(persentKundenkennung) Then
                        Dim opresultadresse = resultsVonST("select strasse from adressen where aid = " & AccountID & " and kundenkennung = " & ToSqlNumber(persentKundenkennung), 1)
                        resultDictionary("Adresse") = opresultadresse.ResultList(2)
                    End If
                    resultDictionary("Absender") = opresultperson.ResultList(1)

                End If
                ' Metadata for the document arrives as a flat list of triples: field name, value,
                ' type code.
                Dim felderNamen = resultsVonST("select INHALT from prio_metadate where datensatz = " & SearchID, 1).ResultList

                If felderNamen.Count > 0 Then
                    Dim Zaehlerint As Integer = 3
                    ' Number of triples, the count divided by three: six values give two passes,
                    ' reading indexes 0–2, then 3–5.
                    Dim ZaehlerString As Integer = (felderNamen.Count / Zaehlerint)
                    Dim i As Integer = 0
                    For n = 1 To ZaehlerString
                        Dim typStelleFeld As String = felderNamen(2 + Zaehlerint * i)
                        ' Type codes 0 and 1 are numeric and keyed with suffix FN, 2 is a date
                        ' with FD, 3 to 5 are text with FB; any other code adds nothing. Every
                        ' added key also goes into headingList, duplicates included.
                        If typStelleFeld = 0 OrElse typStelleFeld = 1 Then
                            Try
                                If felderNamen(1 + Zaehlerint * i) = "" Then
                                    ' Empty or unparsable numeric values become -1.
                                    resultDictionary(felderNamen(0 + Zaehlerint * i) & "FN") = -1
                                    headingList.Add(felderNamen(0 + Zaehlerint * i) & "FN")
                                Else
                                    Dim felderDoubleZahl As Double = Convert.ToDouble(felderNamen(1 + Zaehlerint * i))
                                    resultDictionary(felderNamen(0 + Zaehlerint * i) & "FN") = felderDoubleZahl
                                    headingList.Add(felderNamen(0 + Zaehlerint * i) & "FN")
                                End If
                            Catch ex As Exception
                                resultDictionary(felderNamen(0 + Zaehlerint * i) & "FN") = -1
                                headingList.Add(felderNamen(0 + Zaehlerint * i) & "FN")
                            End Try
                        ElseIf typStelleFeld = 2 Then
                            Dim felderDate As Date
                            ' When TryParse fails felderDate keeps Date's default value, and that
                            ' is stored.
                            Date.TryParse(felderNamen(1 + Zaehlerint * i), felderDate)
                            resultDictionary(felderNamen(0 + Zaehlerint * i) & "FD") = felderDate
                            headingList.Add(felderNamen(0 + Zaehlerint * i) & "FD")
                        ElseIf typStelleFeld = 3 OrElse typStelleFeld = 4 OrElse typStelleFeld = 5 Then
                            resultDictionary(felderNamen(0 + Zaehlerint * i) & "FB") = felderNamen(1 + Zaehlerint * i)
                            headingList.Add(felderNamen(0 + Zaehlerint * i) & "FB")
                        End If
                        i += 1
                    Next
                End If
                resultTable.Add(resultDictionary)
            Next
            ' Gives the first row every metadata key seen in any row, setting missing or Nothing
            ' entries to an empty string; the Catch covers a lookup that throws on an absent key.
            If resultTable.Count > 0 Then
                Dim probDictionary = resultTable.Item(0)
                For Each heading In headingList
                    Try
                        If probDictionary.Item(heading) Is Nothing Then
                            probDictionary.Item(heading) = ""
                        End If
                    Catch ex As Exception
                        probDictionary.Item(heading) = ""
                    End Try

                Next
            End If



            Dim returnOpresult As New OperationalResult(Of String)
            ' Without an operation prefix the unfiltered table is the only entry returned.
            If operation = "" Then
                returnOpresult.ResultObjectList.Add(resultTable)
                returnOpresult.Success = True
                Return returnOpresult
            End If
            ' Filter value is the text after "¿"; without "¿", IndexOf gives -1 and the whole
            ' operation string is used.
            Dim sortString As String = operation.Substring(operation.IndexOf("¿") + 1)
            Dim sortTable As New ObservableCollection(Of BindableDynamicDictionary)
            ' Each branch tests prefixes in order. The shorter prefix ("Kunden", "Kontakt",
            ' "Versand", "Dokument") already covers the longer name, so one branch at most runs.
            ' Rows are compared by equality with a field that differs from the prefix name, e.g.
            ' Kunden matches against Nummer.
            If operation.StartsWith("Kundenkennung") Or operation.StartsWith("Kunden") Then
                For Each dictionary In resultTable
                    If dictionary.Item("Nummer") = sortString Then
                        sortTable.Add(dictionary)
                        ' sortTable is added to ResultObjectList again on every match, so that
                        ' list holds one reference to the same collection per matching row.
                        returnOpresult.ResultObjectList.Add(sortTable)
                        returnOpresult.Success = True
                    End If
                Next
            ElseIf operation.StartsWith("Institution·") Then
                For Each dictionary In resultTable
                    If dictionary.Item("Quelle") = sortString Then
                        sortTable.Add(dictionary)
                        returnOpresult.ResultObjectList.Add(sortTable)
                        returnOpresult.Success = True
                    End If
                Next
            ElseIf operation.StartsWith("Kontakt") Or operation.StartsWith("Kontaktperson") Then
                For Each dictionary In resultTable
                    If dictionary.Item("Kontakt") = sortString Then
                        sortTable.Add(dictionary)
                        returnOpresult.ResultObjectList.Add(sortTable)
                        returnOpresult.Success = True
                    End If
                Next
            ElseIf operation.StartsWith("Versand") Or operation.StartsWith("Versandweg") Then
                For Each dictionary In resultTable
                    If dictionary.Item("Institution") = sortString Then
                        sortTable.Add(dictionary)
                        returnOpresult.ResultObjectList.Add(sortTable)
                        returnOpresult.Success = True
                    End If
                Next
            ElseIf operation.StartsWith("Von") Then
                For Each dictionary In resultTable
                    If dictionary.Item("Kundenkennung") = sortString Then
                        sortTable.Add(dictionary)
                        returnOpresult.ResultObjectList.Add(sortTable)
                        returnOpresult.Success = True
                    End If
                Next
            ElseIf operation.StartsWith("Adresse") Then
                For Each dictionary In resultTable
                    If dictionary.Item("Adresse") = sortString Then
                        sortTable.Add(dictionary)
                        returnOpresult.ResultObjectList.Add(sortTable)
                        returnOpresult.Success = True
                    End If
                Next
            ElseIf operation.StartsWith("Absender") Or operation.StartsWith("ABSENDER") Then
                For Each dictionary In resultTable
                    If dictionary.Item("Absender") = sortString Then
                        sortTable.Add(dictionary)
                        returnOpresult.ResultObjectList.Add(sortTable)
                        returnOpresult.Success = True
                    End If
                Next
            ElseIf operation.StartsWith("Dokumentenname") Or operation.StartsWith("Dokument") Then
                For Each dictionary In resultTable
                    ' Only this branch matches on a suffix of the document name instead of
                    ' equality.
                    If dictionary.Item("Dokumentenname").ToString.EndsWith(sortString) Then
                        sortTable.Add(dictionary)
                        returnOpresult.ResultObjectList.Add(sortTable)
                        returnOpresult.Success = True
                    End If
                Next
            End If


            ' The full table is always appended last, after any filtered entries, and Success is
            ' set even when no row matched.
            returnOpresult.ResultObjectList.Add(resultTable)
            returnOpresult.Success = True
            Return returnOpresult

        Catch ex As Exception
            ' Any exception inside the Try is reported through opresult instead of being rethrown.
            opresult.HasError = True
            opresult.HasException = True
            opresult.Exception = ex
            opresult.ExceptionMessage = ex.Message
            opresult.Success = False
            Return opresult
        End Try
    End Function

    ''' <summary>
    ''' Accepts only an optional sign, a decimal point and surrounding whitespace, read in invariant
    ''' culture. Decimal keeps its scale, so " -12.50 " becomes "-12.50". Thousands separators,
    ''' exponents, empty text or Nothing throw instead of producing a value.
    ''' </summary>
    Private Shared Function ToSqlNumber(value As String) As String
        Dim number As Decimal = Decimal.Parse(value, NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite Or NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture)
        Return number.ToString(CultureInfo.InvariantCulture)
    End Function

End Class
