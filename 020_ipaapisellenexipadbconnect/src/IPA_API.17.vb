' Runs account-scoped queries against documents and their stored versions, and moves version files
' between a storage folder and a caller-supplied path. Each method builds query text around its
' arguments and the shared AccountID or UserID, passes it to SendQuery, and returns a
' pelvozo.logging.OperationalResult(Of String). Scalar queries return their values flattened into
' ResultList, so callers read columns by position. Most change methods first read a value for the
' document and go on only when it equals AccountID. AddVersionForDocID chains several queries with
' zalratec.gd_routines and FileEncryption to store a file, a thumbnail and their names.
Imports System.Data.SqlClient
Imports zalratec
Imports Newtonsoft.Json
Imports ipa_api.sellenex.ipadbconnect.objects
Imports System.IO



Partial Public Class IPA_API

    ''' <summary>
    ''' Sends one run query built from AccountID and DocID and returns SendQuery's result unchanged.
    ''' Nothing is checked first, and no exception is caught here.
    ''' </summary>
    Public Function RestoreRecycledDocument(DocID As Integer) As pelvozo.logging.OperationalResult(Of String)
        Return SendQuery(r0("WmydVBhcy9JbnNlcnREb2N1bWVudC5hc3B4aWQ9Ig") & AccountID & r0("NjZDMSlmfiI4bmx0eXZdV3U9InBf") & DocID & r0("WHFcSFtADFJJXEFNDVBsfGAiEGgmB1tmM2xmLWBaVnMsPg08dHF4KiI0bjVleDtVd3k9NA"), QueryAction.tsql_run)
    End Function

    Public Function SetBoxForDocumentDoc(DocID As Integer, BoxID As Integer) As pelvozo.logging.OperationalResult(Of String)
        Dim result As New pelvozo.logging.OperationalResult(Of String)

        Try
            ' The scalar query reads a value for DocID. Its first entry is compared with AccountID
            ' below, so a document whose value differs is never changed.
            result = SendQuery(r0("YnU8PyQnJHh9Yi0/CTpqcC54fXw8Lm9nKHkwCWJzPj4JMTEsLjw/In8obiAh") & DocID & r0("YnU8PyQnJHh9Yi0/CTYrfHB3YzIQMwY9MCI-cSh4LyknP2darnBy"), QueryAction.tsql_runScalar)

            ' If the lookup fails, the lookup's own result and message go back to the caller.
            If result.Success = False Then Return result

            ' ResultList.Item(0) is converted to Double and compared with AccountID. An empty
            ' ResultList throws here and lands in the Catch block.
            If CType(result.ResultList.Item(0), Double) = AccountID Then
                Dim sBoxID As String
                ' BoxID -1 is a sentinel that puts a fixed fragment into the query instead of a
                ' number. Any other value, for example 7, is wrapped as fragment & 7 & fragment.
                If BoxID = -1 Then
                    sBoxID = r0("eGeg")
                Else
                    sBoxID = r0("YSB9JjE4dA") & BoxID & r0("YSB9JjE4dA")
                End If


                ' sBoxID and DocID are spliced into the run query. Its result replaces the lookup
                ' result, so a Success returned from this method reflects this update.
                result = SendQuery(r0("YGl0YW9veCoqJmsqfjgmN2I-OiU+PzkydDEhInAwaDBmOWNrY3l1OCJxcTExOD4qNyE-ZyYrKn8uY2x7Lylud3l1OCJxcTExOD4qNyE-Zzh3eTw2OnlkO2FkZz8-PX9ud3text5byB/JjEvd3lvNjQuI3k9OzQ9c3k9Pjc7JiIxOT08Nzw5ICkwMW9loHI") & sBoxID & "" & DocID & r0("YnU8PyQnJHh9Yi0/CTYrfHB3YzIQMwY9MCI-cSh4LyknP2darnBy"), QueryAction.tsql_run)

                If result.Success = False Then Return result
            Else
                ' When the account does not match, nothing is updated and the caller gets Success
                ' False with a fixed message.
                result.Success = False
                result.ResultMessage = r0("Z2J2KHkqNz8+OjU7NiU9OHU4PzVvNjk3OWRgc3BgUEE7QERecXFycmBjS1ZrRGBIWXJyb2tlVkxqY3FnZi9ccGVqZmBkSlJieGBmYkBfZW9ydn41NH4")
            End If
        Catch ex As Exception
            ' Any exception, including a failed Double conversion, is reported through the flags
            ' and ex.Message instead of being thrown.
            result.HasError = True
            result.Success = False
            result.HasException = True
            result.ResultMessage = ex.Message
        End Try

        Return result
    End Function

    Public Function AddReportForDocID(DocId As Integer, EditID As Integer, IsLoggedIn As Boolean, Optional additionalInfo As String = "") As pelvozo.logging.OperationalResult(Of String)
        Dim result As New pelvozo.logging.OperationalResult(Of String)
        Try
            Dim changingUser As String
            ' IsLoggedIn decides which user goes into the entry. When it is true, the shared
            ' UserID is used, wrapped in fragments. When it is false, a fixed fragment is used.
            If IsLoggedIn Then
                changingUser = r0("Xg==") & UserID.ToString & r0("Xg==")
            Else
                changingUser = r0("XyBYWUE=")
            End If

            ' One run query carries AccountID, DocId, changingUser, the current local time in a
            ' fixed format, EditID and additionalInfo after Replace_Escapespace. The default empty
            ' additionalInfo is passed through as well. No account lookup comes before this query.
            result = SendQuery(r0("Y290b3Q8Pn9heQl7cH9wYWYJZzh-d3s5CTtjYDxhCXV5Pz4gYmJ7e0BreX5qdxVmf3h-CWcifHVmYAlzYyJ9U2p4enkJZgk-IiJhInsiJTU-I34iIzY7IiknNzwnIi0veiw2LjkwMi4iPjEwNCYvLi86Lj00I3Y0NCY0JiIrPigrcn41PCM-L35xfXIJIiU-cCF9BSggLyIgPSMnKigpLj42LjEiP36glwk-ZiAxIn4gKSIgP33kNic0NHl5eXl5eXl5ennFxcXFxfF6") & AccountID & r0("IjFMa3l-andiLjslfzwgaH90Ly05MDciMXB5fXgJdSs=") & DocId & r0("mpfISFKyEtQ0FfxZGFGxB2aHB5KXcpCTRtZig8MS95JDwgLmhrOX52ewljbSI7IiU-Kn4ifHt3Lyh9Kik8bSh1CWwtK3l7bQlpbXlqe3k9YW31*") & changingUser & r0("MG4zaCJ4PHk-DyN5fi4geH8iLWg6NSBhOzp9dhtsbHx3ZjF8a20xIyElN31s") & System.DateTime.Now.ToString(r0("eTwgMWhrOS4qPn81NDQwenU1Pyg*")) & r0("IjFMa3l-andiLjslfzwgaH90Ly05MDciMXB5fXgJdSs=") & EditID & r0("IjFMa3l-andiLjslfzwgaH90Ly05MDciMXB5fXgJdSs=") & Replace_Escapespace(additionalInfo) & r0("InB7dnpraAk9MBkyeXx1JSExPjQhLTB3c3ZveXNiL3B8Ii90Pn16eWknP30sybNubypENjY-LT80QkJ4dHcbZHY9LzU+MDYoeyUsLit5e2l7J3wreyA3PnYhNWs0MDV4YASQ;"), QueryAction.tsql_run)
        Catch ex As Exception
            result.HasError = True
            result.Success = False
            result.HasException = True
            result.ResultMessage = ex.Message
        End Try

        Return result
    End Function

    Public Function AddVersionForDocID(DocID As Integer, filepath As String) As pelvozo.logging.OperationalResult(Of String)
        Dim result As New pelvozo.logging.OperationalResult(Of String)

        ' This is the same account check as in SetBoxForDocumentDoc. There is no Try block in this
        ' method, so an empty list or a conversion error throws to the caller.
        result = SendQuery(r0("YnU8PyQnJHh9Yi0/CTc-cX93Ng8wJjU3KTI0OzR6MQ") & DocID & r0("YnU8PyQnJHh9Yi0/CTYrfHB3YzIQMwY9MCI-cSh4LyknP2darnBy"), QueryAction.tsql_runScalar)
        If result.Success = False Then Return result

        If CType(result.ResultList.Item(0), Double) = AccountID Then

            ' A second scalar query for DocID, whose positions 0 and 1 are read as the document's
            ' subfolder and filename.
            result = SendQuery(r0("ZnZycCk2NCwyPQ8vODIwJz8xZyIxfzciNCouPzxzNSI-JDwcc2UtIykue3R7bDhvJiAnI3whMCNnaSwtcXl1bHUnKCh5egk9cHE3bnFvNyM0Y2AiOiA5P2J4LT4+NYHY") & DocID & r0("YnU8PyQnJHh9Yi0/CTYrfHB3YzIQMwY9MCI-cSh4LyknP2darnBy"), QueryAction.tsql_runScalar)

            If result.ResultList.Count > 0 Then
                Dim subfolder = result.ResultList.Item(0)
                Dim filename = result.ResultList.Item(1)

                ' This run query records AccountID, DocID, the old subfolder and filename, and a
                ' timestamp. It runs before any file is written, so a later failure leaves this
                ' entry in place.
                result = SendQuery(r0("YyZ0dH0nfmZCBnptK2Z+fA0xGyY8eHogcSQ5cCw7KHIqcmMnfSEzdX8sfHcgMzc2NCAgLygmPDAhbgk1Nj0vbDhvJiAnI3whMCNnaSwtcXl1bHUnKCh5egk9cHE3bnFvNyM0Y2AiOiA5P2J4LT4+NYHY") & AccountID & r0("YnU8PyQnJHh9Yi0/CVdzUnI-MyU1ICIrKyN7fm8hMw8wJiYlNjs0NXF1IzE3YjN2eHMmfXB0JXUhKSph") & DocID & r0("YnU8PyQnJHh9Yi0/CVdzUnI-MyU1ICIrKyN7fm8hMw8wJiYlNjs0NXF1IzE3YjN2eHMmfXB0JXUhKSph") & subfolder & r0("YnU8PyQnJHh9Yi0/CVdzUnI-MyU1ICIrKyN7fm8hMw8wJiYlNjs0NXF1IzE3YjN2eHMmfXB0JXUhKSph") & filename & r0("YnU8PyQnJHh9Yi0/CVdzUnI-MyU1ICIrKyN7fm8hMw8wJiYlNjs0NXF1IzE3YjN2eHMmfXB0JXUhKSph") & System.DateTime.Now.ToString(r0("aXo4PCMjKzw4ayszKDs0NywnKDo7OWs2LjU0bxF+d2pjdm1y")) & r0("bXg+MXg0d0pvTm8wbjs1NCMhLD54ND48Kz1ucShob2wrOD1te25zK394MyEwcQ"), QueryAction.tsql_run)
                If result.Success = False Then Return result

                ' Reads the account's storage values. Position 0 is treated as the current
                ' subfolder and position 1 as a file counter.
                Dim accountResult = SendQuery(r0("enYleHU1YyghNnM2K2NvbXYlKCtyJysgPzpxJyo1fHF0KHRjczR4dDcqdzAxJnxkIj1jfGJ5dmp0") & AccountID & r0("YnU8PyQnJHh9Yi0/CTYrfHB3YzIQMwY9MCI-cSh4LyknP2darnBy"), QueryAction.tsql_runScalar)

                If accountResult.Success = False Then Return accountResult

                Dim newSubfolder = accountResult.ResultList.Item(0)
                Dim newFilename = accountResult.ResultList.Item(1)
                Dim newResult As New pelvozo.logging.OperationalResult(Of String)

                ' The counter decides what gets updated. Above 1000, the subfolder number goes up
                ' by one, so subfolder 3 with counter 1001 becomes 4. Otherwise the counter is
                ' written back plus one, so 500 becomes 501, and newSubfolder keeps its read
                ' value.
                If System.Convert.ToInt32(newFilename) > 1000 Then
                    newSubfolder = (System.Convert.ToInt32(newSubfolder) + 1).ToString
                    newResult = SendQuery(r0("e3QqeyskLDQzOy8tN2ArMzcqYCYve3cjIDE-IiJwInxkYnRqdCguJ35-dSQxYXpycnh8fHYtMjl3MDAzJ3dvdSh6bGNjeC0zM3AlOjA9MX44ITU6bxF+d2pjdm1y") & newSubfolder & r0("CyY1KSY3bCAsI3dvazkhPSE0NXU-MjU0JiQ8cSx4b3wjMjgiLyA8IS0zMDE0NCAxIHckJzVweHd4Ij13JC8xeXt4JT8nPTc3MCcgP3shIH8qIzkzc") & AccountID & r0("YnU8PyQnJHh9Yi0/CTYrfHB3YzIQMwY9MCI-cSh4LyknP2darnBy"), QueryAction.tsql_run)
                Else
                    newResult = SendQuery(r0("e3QqeyskLDQzOy8tN2ArMzcqYCYve3cjIDE-IiJwInxkYnRqdCguJ35-dSQxYXpycnh8fHYtMjl3MDAzJ3dvdSh6bGNjeC0zM3AlOjA9MX44KjA9cSw4ORF-d2pjdm1y") & (CDbl(newFilename) + 1) & r0("CyY1KSY3bCAsI3dvazkhPSE0NXU-MjU0JiQ8cSx4b3wiOy87OXYqLz0sNDk9bCktPT89LCw9cSYhNGg5NyQ1cGxmbHNlZ3U-JDQjeydodzx4OWs7Nig3bCcjICoweiQ6dSAyJTQwIGQ4Pj16a20kJDAwNDEtMz4xbTA4") & AccountID & r0("YnU8PyQnJHh9Yi0/CTYrfHB3YzIQMwY9MCI-cSh4LyknP2darnBy"), QueryAction.tsql_run)
                End If

                ' On success, result still holds the version-entry result until the final query
                ' replaces it.
                If newResult.Success = False Then
                    result = newResult
                    Return result
                End If

                ' The account query runs again after the update. Its first value becomes the base
                ' of destinationPath, followed by newSubfolder with the same fragment on both
                ' sides.
                Dim accountResultSubfolder = SendQuery(r0("enYleHU1YyghNnM2K2NvbXYlKCtyJysgPzpxJyo1fHF0KHRjczR4dDcqdzAxJnxkIj1jfGJ5dmp0") & AccountID & r0("YnU8PyQnJHh9Yi0/CTYrfHB3YzIQMwY9MCI-cSh4LyknP2darnBy"), QueryAction.tsql_runScalar)
                If accountResultSubfolder.Success = False Then
                    result = accountResultSubfolder
                    Return result
                End If

                Dim destinationPath = accountResultSubfolder.ResultList.Item(0) & r0("ei0-MGg3OyA9bi0-KiI2Ljw") & newSubfolder & r0("ei0-MGg3OyA9bi0-KiI2Ljw")
                ' A fresh GUID names both the stored file and its thumbnail, so repeated versions
                ' of one document get distinct names in the same subfolder.
                Dim guidName = Guid.NewGuid.ToString
                Dim filenameEncrypted = r0("Oj80Mmx8MSojbjsje3xubzE3OW95bCZ3eS0uMjFuvggyk7Nu") & guidName & r0("MG0uNiN9eX51ND0mbmg-JDIbbnotNCZycSU8NTYzJm4vNiJ6bW8vKDo3JjF4dSojbnNub3c1Kw")

                ' ScaleToHeigthxPixel takes filepath and a temp-directory target under the GUID
                ' name, with 199 as its size argument. That temp file is the source for the second
                ' Verschluesseln call.
                zalratec.gd_routines.ScaleToHeigthxPixel(filepath, IO.Path.GetTempPath & guidName & r0("MG0uNiN9eX51ND09KnFzcSh0MxhsLSc4LS0xK3M3PSQmanZyc2sgLTo0PXR0aXF0cnp5"), 199)

                'encrypt the file
                Dim fsc As New FileEncryption
                ' The upload and the temp thumbnail are each written through Verschluesseln into
                ' destinationPath. The temp copy is not removed here.
                fsc.Verschluesseln(filepath, destinationPath & filenameEncrypted)

                'encrypt the thumbnail
                fsc.Verschluesseln(IO.Path.GetTempPath & guidName & r0("MG0uNiN9eX51ND09KnFzcSh0MxhsLSc4LS0xK3M3PSQmanZyc2sgLTo0PXR0aXF0cnp5"), destinationPath & r0("Oj80Mmx8MSojbjsje3xubzE3OW95bCZ3eS0uMjFuvggyk7Nu") & guidName & r0("MG0uNiN9eX51ND09KnFzcSh0MxhsLSc4LS0xK3M3PSQmanZyc2sgLTo0PXR0aXF0cnp5"))

                Dim filenameEncryptedThumb = r0("Oj80Mmx8MSojbjsje3xubzE3OW95bCZ3eS0uMjFuvggyk7Nu") & guidName & r0("MG0uNiN9eX51ND09KnFzcSh0MxhsLSc4LS0xK3M3PSQmanZyc2sgLTo0PXR0aXF0cnp5")

                ' The last run query stores newSubfolder, both generated names, AccountID and
                ' DocID. Its result is what a successful call returns.
                result = SendQuery(r0("c3N0KG1._cDF-NnB2MTd3PS8mPzo0Lj9rMT15JDl3fydievKAg6mh6aKLcyM2JTtrYG4-IC0xa3olMT0-c2MzcwB3cm5xN3N2bHI8Nn0ifWl7ajwmdXRjc3hsdnR4Mnh1fW1zYm44") & newSubfolder & r0("cRgmOWFseeCBr7TEsIwIJSk3MzUwPz07OiU+a2puaX9wYnBsdGxzbH1xNiY6PStuZmo-O3hzcn5zcnl5bXMeeXR+fw") & filenameEncrypted & r0("azdsbCUgJiQwIzosInt2cHgrdXNsa2RxdHZ0LW4hfiI3OXV3Jn5xcn52eCsYbn1-PCM-bmU3djI7MCo-c3NrcSwgPTR1dzUrJHA1MGR5cWx3eCI0Nz04fyE6c3p9IjolKTIldiE2ez0qfmFgGCAlb3ElMyYxJn04JSUxNX04eWJxICU8Cel1c2goPiN7ODVxdHQreDJncm8rP2M3OHh-JHc0bm1vaD0wc29-JSEzKzIpIHY2X3l7IjkpPz13JH03dXRgN3F0byM8Y2Jhcnh1eHxqYmtjaG5jbzt7b2h-") & filenameEncryptedThumb & "" & AccountID & "" & DocID & "", QueryAction.tsql_run)


            Else
                ' No subfolder or filename came back for DocID, so nothing is written.
                result.ResultMessage = r0("e396anwvNi4ye3gyMDV6IjQ=")
                result.Success = False
                Return result
            End If
        Else
            ' On an account mismatch, the method stops before any version or account data is read.
            result.Success = False
            result.ResultMessage = r0("dupYYUBBSVVob12CekROT0haTlVYYg==")
            Return result
        End If


        Return result
    End Function

    Public Function EncryptVersion(VersionID As Integer, filepath As String) As pelvozo.logging.OperationalResult(Of String)
        Dim result As New pelvozo.logging.OperationalResult(Of String)

        Try

            ' This scalar query combines AccountID and VersionID. Positions 0 and 1 of its
            ' ResultList are joined into checkoutPath below.
            Dim versionResult = SendQuery(r0("YHZ3ciUnKGg7ZChnO2M9giEyJiM1IjZkcyEwcCI4eXx3fGkwaHV7MWo7fGtteXklZH8ge20ieWo7cn4mMDIlJyU0JSclODdhdXBjdW9laH5vd3U1KTg1cCQ7Ozl2JiEobTM8Oz0sNg") & AccountID & r0("JSc-IiU7IGgnM3tkMC1-Lzpjb3N6dWU9IjglIDxpfX95ZS88dT4-PzAlMyBzJnI-IiAtPzk-bCIzJj83fiIqImk") & VersionID & r0("IyAmOSE-dWImcCYwenh4eXlpbn1tcnxtY3AhfCh+MTM1MDYif2KvpbKppayxpaOzomJsbzAyJyEnIiIueCF9d2pjdCZ0fSNyd3p9MHs6bypqNH0_eSg6bH16PyU1fn0mcX5veG0pdHk7NnRzf2k9b3ReN3V0Metwd3V2T3Et"), QueryAction.tsql_runScalar)
            If versionResult.Success = False Then Return versionResult

            ' Position 0 of the account query is the base of checkoutPath, giving base & fragment
            ' & subfolder & fragment & filename.
            Dim accountResult = SendQuery(r0("enYleHU1YyghNnM2K2NvbXYlKCtyJysgPzpxJyo1fHF0KHRjczR4dDcqdzAxJnxkIj1jfGJ5dmp0") & AccountID & r0("IyAmOSE-dWImcCYwenh4eXlpbn1tcnxtY3AhfCh+MTM1MDYif2KvpbKppayxpaOzomJsbzAyJyEnIiIueCF9d2pjdCZ0fSNyd3p9MHs6bypqNH0_eSg6bH16PyU1fn0mcX5veG0pdHk7NnRzf2k9b3ReN3V0Metwd3V2T3Et"), QueryAction.tsql_runScalar)
            If accountResult.Success = False Then Return accountResult


            Dim checkoutPath = accountResult.ResultList.Item(0) & r0("cQ") & versionResult.ResultList.Item(0) & r0("cQ") & versionResult.ResultList.Item(1)

            Dim fsc As New FileEncryption

            ' Entschluesseln is given checkoutPath as source and filepath as target. When it
            ' succeeds, the method returns the initial result object unchanged.
            fsc.Entschluesseln(checkoutPath, filepath)


        Catch ex As Exception
            ' Here the exception object and its message go into Exception and ExceptionMessage,
            ' not ResultMessage as in the sibling methods.
            result.HasError = True
            result.HasException = True
            result.Exception = ex
            result.ExceptionMessage = ex.Message
            result.Success = False
        End Try

        Return result

    End Function

    Public Function GetVersionsForDocID(DocID As Integer) As pelvozo.logging.OperationalResult(Of String)
        Dim result As New pelvozo.logging.OperationalResult(Of String)

        Try

            ' This scalar query for DocID includes AccountID. Its rows come back flattened, four
            ' values per version.
            result = SendQuery(r0("enYleHU1YyghNnM2K2NvbXYlKCtyJysgPzpxJyo1fHF0KHRjczR4dDcqdzAxJnxkIj1jfGJ5dmp0") & AccountID & r0("bmF-O2B7eH1tICxkcnoxMzg5PjoifHkqJywtfyI4PFhYaXQ0d3AiJC48bnI&YCklfj8pcys-fyA9Iid-dTQhNiAvfyM6VWR1fjo7JCIzOjY8MS07ODdLd2pienN9eXZ4d4ecn4mIpo+DhpefiZyQpouSkYOBpKCZmqaUmJSITUZ1PkNoNks8RilfSEpeQ0FwJEglJzMiJT97b3EkNSgmQD1wNSRIJ+U") & DocID & "", QueryAction.tsql_runScalar)

            If result.Success = False Then Return result

            Dim resultList = result.ResultList

            If resultList.Count > 0 Then
                ' With four values per version, row k occupies positions 4k to 4k+3. For example,
                ' 8 values yield two DocVersion_Object items, from positions 0–3 and 4–7. The
                ' offsets are driven by counter, not by i.
                Dim batchSize = 4

                Dim counter As Integer = 0

                For i As Integer = 1 To (resultList.Count / batchSize)
                    Dim curObject As New DocVersion_Object
                    curObject.VersionID = resultList.Item(0 + batchSize * counter)
                    curObject.subfolder = resultList.Item(1 + batchSize * counter)
                    curObject.filename = resultList.Item(2 + batchSize * counter)
                    curObject.timestamp = resultList.Item(3 + batchSize * counter)
                    ' Each parsed version goes into ResultObjectList, the part of the result the
                    ' caller reads.
                    result.ResultObjectList.Add(curObject)
                    counter += 1
                Next
            End If
        Catch ex As Exception
            result.HasError = True
            result.Success = False
            result.HasException = True
            result.ResultMessage = ex.Message
        End Try

        ' The flat ResultList is cleared on every path, including after an exception, so only
        ' ResultObjectList and the flags remain.
        result.ResultList.Clear()

        Return result
    End Function

End Class
