Imports IPA_DocStore_Analyser

''' <summary>The analyser's jobs through the classes its window calls: Documents_ViewModel (the document list and its
''' filters) and IpaDbService (log-in).</summary>
Public Class AnalyserTests

    Private Shared Function Doc(id As Integer, name As String, status As Integer) As docdetails
        Return New docdetails With {.docID = id, .docname = name, .status = status}
    End Function

    <Fact>
    Public Sub ViewModel_WithoutDatabaseIsEmpty_AndFiltersPickDeletedEndOfLifeStatusAndFilename()
        Dim vm As New Documents_ViewModel(New ipa_api.sellenex.ipadbconnect.IPA_API, "")
        Assert.Empty(vm.ListOfDocuments)

        Dim all As New List(Of docdetails) From {Doc(1, "Rechnung 1.pdf", 1000000), Doc(2, "Rechnung 2.pdf", 8120000),
            Doc(3, "Vertrag.pdf", 9000000), Doc(4, "Brief.pdf", 1220000), Doc(5, "Rechnung alt.pdf", 8000000)}
        Assert.Equal({2, 5}, vm.DeletedDocs(all).Select(Function(d) d.docID))
        Assert.Equal({3}, vm.EndOfLiveDocs(all).Select(Function(d) d.docID))
        Assert.Equal({2, 4}, vm.SpecificStatusDocs(all, "12").Select(Function(d) d.docID))
        Assert.Equal({1, 2, 5}, vm.SpecificFilename(all, "Rechnung").Select(Function(d) d.docID))
        Assert.Empty(vm.SpecificFilename(all, "rechnung"))
        Assert.Equal(5, all.Count)
    End Sub

    <Fact>
    Public Sub Login_ServerAnswersButRefusesTheDatabaseLogin_FailsWithItsMessages()
        ' IpaDbService's constructor reads the registry through the WPF My-extension, whose types Mono cannot load:
        ' the service is made without it, with the address and API client the constructor would set.
        Dim service = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(IpaDbService)), IpaDbService)
        IpaDbService.SharedApiClient = New ipa_api.sellenex.ipadbconnect.IPA_API
        GlobalValues.DB_IP = "127.0.0.1"
        GlobalValues.DB_Port = 3306

        Dim result = service.Login("admin", "secret")

        Assert.False(result.Success)
        Assert.True(result.HasError)
        Assert.Equal("IPADB could not be accessed.", result.ResultMessage)
        Assert.Equal({"Local IPADB is accessible: 127.0.0.1:3306"}, result.ResultMessages)
        Assert.False(GlobalValues.userLoggedIn)
    End Sub
End Class
