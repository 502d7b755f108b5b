' Reads per-account figures from the database for the IPA_API class and records one document
' status change. Every query is built as a string with the instance's AccountID inlined and is run
' through connGet. The count methods convert the first entry of the returned ResultList to an
' Integer, while the row methods return connGet's OperationalResult unchanged. For each status
' code, the count method and the row method apply the same filter (account, not deleted, that
' code), so both describe the same set of history rows at the moment each runs.
Imports System.Web.Script.Serialization
Imports ipa_api.sellenex.registermotojson
Imports pelvozo.logging
Imports connect
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports Microsoft.VisualBasic.FileIO
Imports ipa_api.Extensions
Imports ipa_api.Extensions.Strings
Imports ipa_api.sellenex.shared
Imports System.Security.Cryptography.X509Certificates
Imports pelvozo
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports ipa_api.Extensions.Tools
Imports System.Text.RegularExpressions

Partial Public Class IPA_API

    Public Function GetTemplateWithAnchorCountDb() As Integer

        ' Counts anchor rows for the current account, reached through the document type and the
        ' account-to-type mapping. An anchor is counted only when the anchor, its type and the
        ' mapping row all have IsDeleted = 0. CInt throws if the first result entry is not
        ' numeric.
        Return CInt(connGet("SELECT count(DTA.ID) FROM IPASAGYA_DocumentTypeAnchor DTA Inner Join IPASAGYA_DocumentTypeMaster DTM on DTM.ID = DTA.TypeID INNER JOIN IPASAGYA_AccountDocumentTypeMapping DTMap on DTA.TypeId = DTMap.DocumentTypeId inner join IPASAGYA_AccountMaster AM on AM.ID = DTMap.AccountId WHERE AM.ID = " & AccountID & " AND DTMap.IsDeleted=0 AND DTA.IsDeleted=0 AND DTM.IsDeleted=0", 1).ResultList(0))

    End Function

    Public Function GetStatus1000000CountDb() As Integer

        ' StatusCode is compared against a quoted string literal, so the column is matched as
        ' text. The six count methods below differ from this one only in that literal.
        Return CInt(connGet("SELECT count(*) FROM (SELECT * FROM IPASAGYA_DocumentStatusHistory WHERE AccountID = " & AccountID & " AND IsDeleted = 0 AND StatusCode = '1000000') d", 1).ResultList(0))

    End Function

    Public Function GetStatus1220000CountDb() As Integer

        Return CInt(connGet("SELECT count(*) FROM (SELECT * FROM IPASAGYA_DocumentStatusHistory WHERE AccountID = " & AccountID & " AND IsDeleted = 0 AND StatusCode = '1220000') d", 1).ResultList(0))

    End Function

    Public Function GetStatus1222000CountDb() As Integer

        Return CInt(connGet("SELECT count(*) FROM (SELECT * FROM IPASAGYA_DocumentStatusHistory WHERE AccountID = " & AccountID & " AND IsDeleted = 0 AND StatusCode = '1222000') d", 1).ResultList(0))

    End Function

    Public Function GetStatus1222100CountDb() As Integer

        Return CInt(connGet("SELECT count(*) FROM (SELECT * FROM IPASAGYA_DocumentStatusHistory WHERE AccountID = " & AccountID & " AND IsDeleted = 0 AND StatusCode = '1222100') d", 1).ResultList(0))

    End Function

    Public Function GetStatus1222200CountDb() As Integer

        Return CInt(connGet("SELECT count(*) FROM (SELECT * FROM IPASAGYA_DocumentStatusHistory WHERE AccountID = " & AccountID & " AND IsDeleted = 0 AND StatusCode = '1222200') d", 1).ResultList(0))

    End Function

    Public Function GetStatus1222300CountDb() As Integer

        Return CInt(connGet("SELECT count(*) FROM (SELECT * FROM IPASAGYA_DocumentStatusHistory WHERE AccountID = " & AccountID & " AND IsDeleted = 0 AND StatusCode = '1222300') d", 1).ResultList(0))

    End Function

    Public Function GetStatus1222900CountDb() As Integer

        Return CInt(connGet("SELECT count(*) FROM (SELECT * FROM IPASAGYA_DocumentStatusHistory WHERE AccountID = " & AccountID & " AND IsDeleted = 0 AND StatusCode = '1222900') d", 1).ResultList(0))

    End Function

    Public Function GetIpaServerProcessFilesCountDb() As Integer

        ' Uses the same count pattern, over process-file rows for the account whose lowercase
        ' isDeleted column is 0.
        Return CInt(connGet("SELECT count(*) FROM (SELECT * FROM IPASAGYA_IpaServerProcessFiles WHERE AccountID = " & AccountID & " AND isDeleted = 0) u", 1).ResultList(0))

    End Function

    ''' <summary>
    ''' Passes the status, the fixed value 1, AccountID and docID, in that order, as positional
    ''' arguments to the stored procedure, and returns whatever connGet produces.
    ''' </summary>
    Public Function SetDocStatusByDocId(docID As Integer, Optional docstatus As String = "1000000") As OperationalResult(Of String)

        Dim result As New OperationalResult(Of String)

        ' Nothing becomes an empty string and every non-digit is removed, so "1-222-100" is sent
        ' as 1222100. A status with no digits leaves an empty argument before the first comma.
        Return connGet("exec [dbo].[IPASAGYA_CreateDocumentStatusHistory] " & Regex.Replace(If(docstatus, ""), "[^0-9]", "") & ",1," & AccountID & "," & docID, 2)

    End Function

    Public Function GetStatus1000000Db() As OperationalResult(Of String)

        ' Returns the full history rows that GetStatus1000000CountDb counts. The six methods after
        ' this one follow the same pattern, each for its own code.
        Return connGet("SELECT * FROM IPASAGYA_DocumentStatusHistory WHERE AccountID = " & AccountID & " AND IsDeleted = 0 AND StatusCode = '1000000'", 1)

    End Function

    Public Function GetStatus1220000Db() As OperationalResult(Of String)

        Return connGet("SELECT * FROM IPASAGYA_DocumentStatusHistory WHERE AccountID = " & AccountID & " AND IsDeleted = 0 AND StatusCode = '1220000'", 1)

    End Function

    Public Function GetStatus1222000Db() As OperationalResult(Of String)

        Return connGet("SELECT * FROM IPASAGYA_DocumentStatusHistory WHERE AccountID = " & AccountID & " AND IsDeleted = 0 AND StatusCode = '1222000'", 1)

    End Function

    Public Function GetStatus1222100Db() As OperationalResult(Of String)

        Return connGet("SELECT * FROM IPASAGYA_DocumentStatusHistory WHERE AccountID = " & AccountID & " AND IsDeleted = 0 AND StatusCode = '1222100'", 1)

    End Function

    Public Function GetStatus1222200Db() As OperationalResult(Of String)

        Return connGet("SELECT * FROM IPASAGYA_DocumentStatusHistory WHERE AccountID = " & AccountID & " AND IsDeleted = 0 AND StatusCode = '1222200'", 1)

    End Function

    Public Function GetStatus1222300Db() As OperationalResult(Of String)

        Return connGet("SELECT * FROM IPASAGYA_DocumentStatusHistory WHERE AccountID = " & AccountID & " AND IsDeleted = 0 AND StatusCode = '1222300'", 1)

    End Function

    Public Function GetStatus1222900Db() As OperationalResult(Of String)

        ' As with the other row methods, the result is not checked here, so the caller reads the
        ' outcome from the OperationalResult.
        Return connGet("SELECT * FROM IPASAGYA_DocumentStatusHistory WHERE AccountID = " & AccountID & " AND IsDeleted = 0 AND StatusCode = '1222900'", 1)

    End Function


End Class
