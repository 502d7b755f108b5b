' Both methods build SQL text filtered by the current AccountID and pass it to the shared Query
' and QueryArray helpers.
Imports ipa_api.sellenex.ipadbconnect.objects

Partial Public Class IPA_API

    Public Function DeleteDocType(DocTypeID As Integer) As pelvozo.logging.OperationalResult(Of String)
        ' The join keeps only a doc type linked to this account; Query's result is returned
        ' unchanged.
        Return Query("select ipaintern.doctype.id from ipaintern.accountdoctype inner join ipaintern.doctype on ipaintern.doctype.id= ipaintern.accountdoctype.doctype where accountID= " & AccountID & " and doctype.id= " & DocTypeID & "", 2)
    End Function

    Public Function GetDocText(docid As Integer) As DocTextObject
        Dim DocText As New DocTextObject
        Dim datalist As New List(Of String)
        If localdb = True Then
            datalist = QueryArray("select text, headertext, doctextid as id, docid from logic_doctext where docid= " & docid & " and accountid= " & AccountID & "", 1)

            ' Indexes follow the select's column order: 0 text, 1 headertext, 2 id, 3 docid.
            DocText.ID = datalist.Item(2)
            DocText.DocID = datalist.Item(3)
            DocText.text = datalist.Item(0)
            DocText.headertext = datalist.Item(1)
        End If
        ' When localdb is False, no query runs and the new, unfilled object is returned.
        Return DocText
    End Function

End Class
