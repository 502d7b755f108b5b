' Extends IPA_API with operations on an Akte: deleting it, listing those linked to a document, and
' adding or removing a document or user link. Every operation builds its command text by joining
' decoded fragments with the AccountID field and the given IDs, then runs it through
' ExecuteWebSocketProc. The four link methods act only when the localdb field is True. They first
' run two lookups, one for the document or user and one for the Akte, both scoped to AccountID.
' The change itself is sent only when both lookups return rows, so a missing item leaves nothing
' altered.
Imports pelvozo

Partial Public Class IPA_API

    ''' <summary>
    ''' AccountID is placed before AkteID in the command, so the deletion is built against the
    ''' current account; the result of ExecuteWebSocketProc goes back to the caller unchanged.
    ''' </summary>
    Public Function DeleteAkte(AkteID As Integer) As logging.OperationalResult(Of String)
        Return ExecuteWebSocketProc(StringDecoder.Decode("", 57476) & AccountID & StringDecoder.Decode("", 61433) & AkteID & StringDecoder.Decode("", 59803), 2)
    End Function

    ''' <summary>
    ''' Unlike DeleteAkte, DocID comes first and AccountID second; the raw result, including its
    ''' ResultList, is returned for the caller to read.
    ''' </summary>
    Public Function GetAktenByDocID(DocID As Integer) As logging.OperationalResult(Of String)
        Return ExecuteWebSocketProc(StringDecoder.Decode("", 60698) & DocID & StringDecoder.Decode("", 59531) & AccountID & StringDecoder.Decode("", 60258), 1)
    End Function

    Public Function AddDocToAkte(AkteID As Integer, DocID As Integer) As logging.OperationalResult(Of String)

        ' rr is what the caller sees; when localdb is False it is returned exactly as constructed,
        ' with no command sent.
        Dim rr As New logging.OperationalResult(Of String)
        If localdb = True Then
            ' Zero rows means the document was not found for this account, and the method stops
            ' before the Akte lookup. Example: AddDocToAkte(5, 12) checks 12 here, then 5 below.
            If ExecuteWebSocketProc(StringDecoder.Decode("", 58019) & AccountID & StringDecoder.Decode("", 60608) & DocID & StringDecoder.Decode("", 62047), 1).ResultList.Count <= 0 Then
                rr.Success = False
                Return rr
            End If
            If ExecuteWebSocketProc(StringDecoder.Decode("", 58883) & AccountID & StringDecoder.Decode("", 62828) & AkteID & StringDecoder.Decode("", 62047), 1).ResultList.Count <= 0 Then
                rr.Success = False
                Return rr
            End If

            ' Reached only after both lookups returned at least one row.
            Dim r As logging.OperationalResult(Of String) = ExecuteWebSocketProc(StringDecoder.Decode("", 57503) & DocID & StringDecoder.Decode("", 57871) & AkteID & StringDecoder.Decode("", 60925), 2)
            If r.Success = False Then
                ' On failure the link call's own result is passed on, keeping whatever details it
                ' carries; on success a fresh rr is returned instead, without r's ResultList.
                rr = r
                Return rr
            End If
            rr.Success = True
        End If
        Return rr
    End Function

    Public Function DeleteDocFromAkte(AkteID As Integer, DocID As Integer) As logging.OperationalResult(Of String)

        ' Same sequence as AddDocToAkte: document lookup, then Akte lookup, then the unlink call,
        ' all skipped when localdb is False.
        Dim rr As New logging.OperationalResult(Of String)
        If localdb = True Then
            If ExecuteWebSocketProc(StringDecoder.Decode("", 63641) & AccountID & StringDecoder.Decode("", 61208) & DocID & StringDecoder.Decode("", 62447), 1).ResultList.Count <= 0 Then
                rr.Success = False
                Return rr
            End If
            If ExecuteWebSocketProc(StringDecoder.Decode("", 59766) & AccountID & StringDecoder.Decode("", 57346) & AkteID & StringDecoder.Decode("", 62447), 1).ResultList.Count <= 0 Then
                rr.Success = False
                Return rr
            End If

            Dim r As logging.OperationalResult(Of String) = ExecuteWebSocketProc(StringDecoder.Decode("", 59525) & DocID & StringDecoder.Decode("", 63067) & AkteID & StringDecoder.Decode("", 62447), 2)
            If r.Success = False Then
                rr = r
                Return rr
            End If
            rr.Success = True
        End If
        Return rr
    End Function

    Public Function AddUserToAkte(AkteID As Integer, UserID As Integer) As logging.OperationalResult(Of String)

        ' Follows the AddDocToAkte pattern with UserID in place of DocID; the user is checked
        ' against AccountID before the Akte.
        Dim rr As New logging.OperationalResult(Of String)
        If localdb = True Then
            If ExecuteWebSocketProc(StringDecoder.Decode("", 61798) & AccountID & StringDecoder.Decode("", 62015) & UserID & StringDecoder.Decode("", 59995), 1).ResultList.Count <= 0 Then
                rr.Success = False
                Return rr
            End If
            If ExecuteWebSocketProc(StringDecoder.Decode("", 58130) & AccountID & StringDecoder.Decode("", 62430) & AkteID & StringDecoder.Decode("", 59995), 1).ResultList.Count <= 0 Then
                rr.Success = False
                Return rr
            End If

            Dim r As logging.OperationalResult(Of String) = ExecuteWebSocketProc(StringDecoder.Decode("", 62511) & UserID & StringDecoder.Decode("", 59135) & AkteID & StringDecoder.Decode("", 60455), 2)
            If r.Success = False Then
                rr = r
                Return rr
            End If
            rr.Success = True
        End If
        Return rr
    End Function

    Public Function DeleteUserFromAkte(AkteID As Integer, UserID As Integer) As logging.OperationalResult(Of String)

        ' Mirrors AddUserToAkte; an empty result from either lookup returns Success False without
        ' sending the removal.
        Dim rr As New logging.OperationalResult(Of String)
        If localdb = True Then
            If ExecuteWebSocketProc(StringDecoder.Decode("", 60656) & AccountID & StringDecoder.Decode("", 58609) & UserID & StringDecoder.Decode("", 60051), 1).ResultList.Count <= 0 Then
                rr.Success = False
                Return rr
            End If
            If ExecuteWebSocketProc(StringDecoder.Decode("", 61491) & AccountID & StringDecoder.Decode("", 61738) & AkteID & StringDecoder.Decode("", 60051), 1).ResultList.Count <= 0 Then
                rr.Success = False
                Return rr
            End If

            Dim r As logging.OperationalResult(Of String) = ExecuteWebSocketProc(StringDecoder.Decode("", 63062) & UserID & StringDecoder.Decode("", 61569) & AkteID & StringDecoder.Decode("", 60051), 2)
            ' A failed removal returns its own result rather than rr.
            If r.Success = False Then
                rr = r
                Return rr
            End If
            rr.Success = True
        End If
        Return rr
    End Function

End Class
