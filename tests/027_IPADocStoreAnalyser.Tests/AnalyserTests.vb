Imports IPA_DocStore_Analyser
Imports MySqlConnector

''' <summary>The analyser's jobs through the classes its window calls: IpaDbService (log-in, as the window creates it)
''' and Documents_ViewModel's filters.</summary>
Public Class AnalyserTests

    Private Shared Function Doc(id As Integer, name As String, status As Integer) As docdetails
        Return New docdetails With {.docID = id, .docname = name, .status = status}
    End Function

    <Fact>
    Public Sub Filters_PickDeletedEndOfLifeStatusAndFilename()
        Dim vm As New Documents_ViewModel(New ipa_api.sellenex.ipadbconnect.IPA_API, "")

        Dim all As New List(Of docdetails) From {Doc(1, "Rechnung 1.pdf", 1000000), Doc(2, "Rechnung 2.pdf", 8120000),
            Doc(3, "Vertrag.pdf", 9000000), Doc(4, "Brief.pdf", 1220000), Doc(5, "Rechnung alt.pdf", 8000000)}
        Assert.Equal({2, 5}, vm.DeletedDocs(all).Select(Function(d) d.docID))
        Assert.Equal({3}, vm.EndOfLiveDocs(all).Select(Function(d) d.docID))
        Assert.Equal({2, 4}, vm.SpecificStatusDocs(all, "12").Select(Function(d) d.docID))
        Assert.Equal({1, 2, 5}, vm.SpecificFilename(all, "Rechnung").Select(Function(d) d.docID))
        Assert.Empty(vm.SpecificFilename(all, "rechnung"))
        Assert.Equal(5, all.Count)
    End Sub

    ' IpaDbService reads the registry through 027's WPF My-extension (MyServices), whose window holder names
    ' System.Windows.Window as a generic constraint; Mono has no PresentationFramework, so that name is answered with an
    ' empty type of that name, which lets the module load (nothing of WPF runs).
    Private Shared Function WindowTypeOnly(sender As Object, e As ResolveEventArgs) As Reflection.Assembly
        If Not e.Name.StartsWith("PresentationFramework,") Then Return Nothing
        Dim asm = AppDomain.CurrentDomain.DefineDynamicAssembly(New Reflection.AssemblyName("PresentationFramework"), Reflection.Emit.AssemblyBuilderAccess.Run)
        asm.DefineDynamicModule("PresentationFramework").DefineType("System.Windows.Window", Reflection.TypeAttributes.Public).CreateType()
        Return asm
    End Function

    ' The service reads the server from its registry key (the port set here: the program's default is 3308) and logs in
    ' through the 3-argument SetLocalDB, which this machine's MariaDB takes as its anonymous account in ipadb.
    <Fact>
    Public Sub Login_AsTheWindowCreatesTheService_TakesTheAccountAndRefusesAWrongPassword()
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf WindowTypeOnly
        Dim accountName = "a027" & Guid.NewGuid().ToString("N").Substring(0, 10)
        Dim ipadb = Sub(sql As String)
                        Using con As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=ipa;Password=ipa_test;Database=ipadb")
                            con.Open()
                            Using cmd As New MySqlCommand(sql, con)
                                cmd.Parameters.AddWithValue("@name", accountName)
                                cmd.Parameters.AddWithValue("@password", "pw" & accountName)
                                cmd.ExecuteNonQuery()
                            End Using
                        End Using
                    End Sub
        Dim vendorKeyWasThere = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\ExampleVendor") IsNot Nothing
        Microsoft.Win32.Registry.SetValue(GlobalValues.RegKey, GlobalValues.RegKeyDB_Port, "3306")
        ipadb("INSERT INTO accounts (accountname, password) VALUES (@name, SHA2(@password, 512))")
        Try
            Dim service As New IpaDbService

            Dim refused = service.Login(accountName, "falsch")
            Assert.False(refused.Success)
            Assert.False(GlobalValues.userLoggedIn)
            Assert.Equal({"Local IPADB is accessible: 127.0.0.1:3306", "IPADB was accessed.", "Login nicht erfolgreich"}, refused.ResultMessages)

            Dim result = service.Login(accountName, "pw" & accountName)
            Assert.True(result.Success, String.Join(" / ", result.ResultMessages) & result.ExceptionMessage)
            Assert.False(result.HasError)
            Assert.True(GlobalValues.userLoggedIn)
        Finally
            ipadb("DELETE FROM accounts WHERE accountname = @name")
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(If(vendorKeyWasThere, "Software\ExampleVendor\IPA-DocSTore-Analyser", "Software\ExampleVendor"), False)
            RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf WindowTypeOnly
        End Try
    End Sub
End Class
