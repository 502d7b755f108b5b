' Joins the helper names that the IPA_API fragments call to the helpers the class writes:
' every query helper runs its SQL through db / dbLogging (mode 1 = read, 2 = execute); the escape,
' quote and Boolean helpers point at Replace_Escapespace, sqlize and BooleanToint; hidden strings hand on to stubs/HiddenStrings.

Partial Public Class IPA_API

    ''' <summary>
    ''' Each alias down to Query_db hands the caller's finished SQL text and mode number on
    ''' unchanged and returns what it gets back. None adds quoting, logging or error handling of its
    ''' own. Changing the behaviour of any alias therefore means changing dbLogging or db, and that
    ''' changes every alias routed to it at the same time.
    ''' </summary>
    Private Function RunSql(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function ExecuteQuery(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function connectToIpaDB(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function ExecuteSql(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    ''' <summary>
    ''' ReadCustomerContacts reads through this alias with mode 1 and takes ResultList(0) as the
    ''' setting's value. So the ResultList that dbLogging returns is what callers index into, and an
    ''' empty list makes that caller report Success = False with an empty value.
    ''' </summary>
    Private Function connectBase(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    ''' <summary>
    ''' This alias behaves like all the others: the command and the mode go straight to dbLogging,
    ''' and the OperationalResult comes back as it is.
    ''' </summary>
    Private Function z(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function connGet(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function SendQuerry(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function Query(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function CustomQuery(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function queryWithResult(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function LoadFullLine(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function ExecuteWebSocketProc(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function ExecuteSqlCommand(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function PerformQuery(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function ExecuteScalarSQLM(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function DataControl(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function _doQuery(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function ExecuteSqlWithResult(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function ExecuteCommand(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function resultsVonST(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function FillData(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function queryandgetID(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function data_from_db(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function _query_liste(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    ''' <summary>
    ''' Unlike the OperationalResult aliases, this one returns db's plain List(Of String), as do
    ''' executereader, readTable, QueryArray, ExecuteList and Query_db. Callers of these six get the
    ''' rows without Success, HasError or message fields and must judge an empty list themselves.
    ''' </summary>
    Private Function _query_simple(ByVal command As String, ByVal exec As Integer) As List(Of String)
        Return db(command, exec)
    End Function
    Private Function DoCommand(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function executereader(ByVal command As String, ByVal exec As Integer) As List(Of String)
        Return db(command, exec)
    End Function
    Private Function executereaderResult(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function RunSQLSelect(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function ExecuteNonQuery(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function getData(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function readTable(ByVal command As String, ByVal exec As Integer) As List(Of String)
        Return db(command, exec)
    End Function
    Private Function test_ExecuteSQLWrite(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function QueryArray(ByVal command As String, ByVal exec As Integer) As List(Of String)
        Return db(command, exec)
    End Function
    Private Function ErrorAwareRunDBQuery(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function GetAnyDataList(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function SelectMultipleValuesFromDB(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function ExecuteSqlSelect(ByVal command As String, ByVal exec As Integer) As OperationalResult(Of String)
        Return dbLogging(command, exec)
    End Function
    Private Function ExecuteList(ByVal command As String, ByVal exec As Integer) As List(Of String)
        Return db(command, exec)
    End Function
    Private Function Query_db(ByVal command As String, ByVal exec As Integer) As List(Of String)
        Return db(command, exec)
    End Function

    ''' <summary>
    ''' SendQuery takes a QueryAction instead of a raw Integer. The enum's members carry 1 and 2,
    ''' the same mode numbers the other aliases pass as plain integers, and the value goes to
    ''' dbLogging as its mode argument.
    ''' </summary>
    Private Function SendQuery(ByVal command As String, ByVal action As QueryAction) As OperationalResult(Of String)
        Return dbLogging(command, action)
    End Function

    ''' <summary>
    ''' sqlize escapes first and then wraps the result in single quotes, so it returns a complete
    ''' literal ready to follow = in a WHERE clause or to sit in a VALUES list. Callers must not add
    ''' quotes of their own. The Replace_Escapespace aliases further down return the escaped text
    ''' without quotes, for SQL that places the quotes itself.
    ''' </summary>
    Private Function sqlize(ByVal value As Object) As String
        Return "'" & Replace_Escapespace(CStr(value)) & "'"
    End Function
    ''' <summary>
    ''' The password goes through GetSHA512Hash before it is quoted, so the SQL receives that
    ''' function's output, never the password text as it was given.
    ''' </summary>
    Private Function sqlizePassword(ByVal password As String) As String
        Return sqlize(GetSHA512Hash(password))
    End Function
    ''' <summary>
    ''' ConvertKonfigValue through encode_umlaute each return only Replace_Escapespace of the
    ''' value's string form, with no quotes added. Names such as RemoveSpecialChars or
    ''' encode_umlaute add nothing beyond that one call. anfPassword, unlike sqlizePassword, applies
    ''' no hash.
    ''' </summary>
    Private Function ConvertKonfigValue(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function ar(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function EscapeSql(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function nonstr(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function pwstr(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function sqlescape(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function sqlstring(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function escape4sql(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function Secure(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function SqlSanitizeString(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function EscapeString(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function EscapeSqlText(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function encode(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function PrepareSearchText(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function dbStr(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function EscapeSqlString(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function anf(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function anfPassword(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function FixSQLString(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function EncodeText(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function RemoveSpecialChars(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    Private Function encode_umlaute(ByVal value As Object) As String
        Return Replace_Escapespace(CStr(value))
    End Function
    ''' <summary>
    ''' check through addapostrophe are quoting aliases: each returns sqlize(value), so the escaped
    ''' value already stands inside single quotes.
    ''' </summary>
    Private Function check(ByVal value As Object) As String
        Return sqlize(value)
    End Function
    Private Function QuoteSql(ByVal value As Object) As String
        Return sqlize(value)
    End Function
    Private Function qts(ByVal value As Object) As String
        Return sqlize(value)
    End Function
    Private Function AQ(ByVal value As Object) As String
        Return sqlize(value)
    End Function
    Private Function addParam(ByVal value As Object) As String
        Return sqlize(value)
    End Function
    Private Function ReturnSQLSaveString(ByVal value As Object) As String
        Return sqlize(value)
    End Function
    Private Function _escapeString(ByVal value As Object) As String
        Return sqlize(value)
    End Function
    Private Function PrepareStringDb(ByVal value As Object) As String
        Return sqlize(value)
    End Function
    Private Function addapostrophe(ByVal value As Object) As String
        Return sqlize(value)
    End Function
    ''' <summary>
    ''' CBool runs before BooleanToint, so this accepts a Boolean, a number (0 gives False, any
    ''' other value True) or a string such as "True". A value CBool cannot convert throws
    ''' InvalidCastException. Every Boolean alias below sqlboolean through ReturnSQLSaveBool goes
    ''' through this one method.
    ''' </summary>
    Private Function BoolToSql(ByVal value As Object) As Integer
        Return BooleanToint(CBool(value))
    End Function
    Private Function sqlboolean(ByVal value As Object) As Integer
        Return BoolToSql(value)
    End Function
    Private Function _boolToSql(ByVal value As Object) As Integer
        Return BoolToSql(value)
    End Function
    Private Function ipadbBool(ByVal value As Object) As Integer
        Return BoolToSql(value)
    End Function
    Private Function btos(ByVal value As Object) As Integer
        Return BoolToSql(value)
    End Function
    Private Function CheckBox(ByVal value As Object) As Integer
        Return BoolToSql(value)
    End Function
    Private Function bconv(ByVal value As Object) As Integer
        Return BoolToSql(value)
    End Function
    Private Function encodeBool(ByVal value As Object) As Integer
        Return BoolToSql(value)
    End Function
    Private Function BoolAsInt(ByVal value As Object) As Integer
        Return BoolToSql(value)
    End Function
    Private Function ReturnSQLSaveBool(ByVal value As Object) As Integer
        Return BoolToSql(value)
    End Function
    ''' <summary>
    ''' This is the reverse direction. CInt runs first, so a value read from the database as text,
    ''' such as "1" or "0", becomes an Integer before intToBoolean sees it.
    ''' </summary>
    Private Function ReturnSQLRealBool(ByVal value As Object) As Boolean
        Return intToBoolean(CInt(value))
    End Function
    ''' <summary>
    ''' The configuration is passed to ConvertKonfigObject, and that method's result is returned.
    ''' </summary>
    Private Function cleanupForSaveconf(ByVal config As objects.C2PDF_Konfig_AltObject) As objects.C2PDF_Konfig_AltObject
        Return ConvertKonfigObject(config)
    End Function

    ''' <summary>
    ''' ToJson and FromJson only rename SerializeObject and DeSerializeObject. FromJson returns
    ''' Object, so callers must cast the result to objectType themselves.
    ''' </summary>
    Private Function ToJson(ByVal value As Object) As String
        Return SerializeObject(value)
    End Function
    Private Function FromJson(ByVal objectType As Type, ByVal text As String) As Object
        Return DeSerializeObject(objectType, text)
    End Function

    ''' <summary>
    ''' getResultItem through Filter_FreeTextTable keep their callers' names, while the work happens
    ''' in GetItemText, ParseDate, ChunkIds, BuildMetadataCondition, BuildTextCondition,
    ''' BuildSearchTerms and HasSpecialCharacters. Filter_FreeTextTable returns
    ''' HasSpecialCharacters' Boolean, not SQL text.
    ''' </summary>
    Private Function getResultItem(ByVal source As Object, ByVal index As Integer) As String
        Return GetItemText(source, index)
    End Function
    Private Function ConvertToDate(ByVal value As String) As Object
        Return ParseDate(value)
    End Function
    Private Function chunkIntegerList(ByVal ids As List(Of Integer), ByVal chunkSize As Integer) As List(Of List(Of Integer))
        Return ChunkIds(ids, chunkSize)
    End Function
    Private Function getSqlComponentMetadataFilter(ByVal filter As objects.MetadataSearchFilter_Obj) As String
        Return BuildMetadataCondition(filter)
    End Function
    ''' <summary>
    ''' columnName, searchText and searchType pass through unchanged, so BuildTextCondition alone
    ''' decides how each TypeOfSearch shapes the condition.
    ''' </summary>
    Private Function addParam_sqlSearchKeyword(ByVal columnName As String, ByVal searchText As String, ByVal searchType As objects.SearchFilter_Obj.TypeOfSearch) As String
        Return BuildTextCondition(columnName, searchText, searchType)
    End Function
    Private Function Filter_ContainsTable(ByVal text As String) As String
        Return BuildSearchTerms(text)
    End Function
    Private Function Filter_FreeTextTable(ByVal text As String) As Boolean
        Return HasSpecialCharacters(text)
    End Function

    ''' <summary>
    ''' All five key getters return whatever CreateFixKey returns on each call. A change to
    ''' CreateFixKey changes the key behind every one of them at once.
    ''' </summary>
    Private Function GetCryptKey() As String
        Return CreateFixKey()
    End Function
    Private Function GetEncryptionPassword() As String
        Return CreateFixKey()
    End Function
    Private Function GetDBEncryptionKey() As String
        Return CreateFixKey()
    End Function
    Private Function GetImportantKey() As String
        Return CreateFixKey()
    End Function
    Private Function GetClusterHashWithSCA() As String
        Return CreateFixKey()
    End Function

    ''' <summary>
    ''' The type argument T is passed on to SortDistinctByID, and the list returned is that method's
    ''' result rather than the list given as argument.
    ''' </summary>
    Private Function NormalizeList(Of T)(ByVal list As List(Of Object)) As List(Of Object)
        Return SortDistinctByID(Of T)(list)
    End Function

    ' Names the fragments' SQL is built from: the account insert of CreateAccount (columns as Authenticate reads them),
    ' the scan-job configuration read of GetAllConfigs_alt (table and account column as AddConfigAlt writes them),
    ' and the database name the T-SQL fragments put before .dbo.
    Private Const InsertCommand As String = "INSERT INTO accounts (accountname, accountmail, password) VALUES ("
    ''' <summary>
    ''' The text ends with "_Id = " and no value, so the caller must append the ID right after it.
    ''' Appending nothing leaves the SELECT incomplete.
    ''' </summary>
    Private Const DB_c2pdfkonfig_alt As String = "SELECT * FROM konfig_alt WHERE _Id = "
    ''' <summary>
    ''' Both database-name constants hold the same text, so T-SQL built with either prefix addresses
    ''' one database. Changing one without the other would send queries built with groupdbname to a
    ''' different database than those built with ipadbname.
    ''' </summary>
    Private Const ipadbname As String = "ipadb"
    Private Const groupdbname As String = "ipadb"

    ''' <summary>
    ''' The members carry 1 and 2 explicitly so that a QueryAction matches the Integer modes used by
    ''' the other aliases. Renumbering them would change what SendQuery asks dbLogging to do.
    ''' </summary>
    Private Enum QueryAction
        tsql_runScalar = 1
        tsql_run = 2
    End Enum

    ''' <summary>
    ''' The shared o.cv and the instance cv below give callers two spellings of the same
    ''' StringDecoder.Decode(text, id) call: o.cv from a shared context, cv on an instance.
    ''' </summary>
    Private NotInheritable Class o
        Public Shared Function cv(ByVal text As String, ByVal id As Integer) As String
            Return StringDecoder.Decode(text, id)
        End Function
    End Class
    Private Function cv(ByVal text As String, ByVal id As Integer) As String
        Return StringDecoder.Decode(text, id)
    End Function
    ''' <summary>
    ''' r0 is the same decode call with the id fixed at 0.
    ''' </summary>
    Private Function r0(ByVal text As String) As String
        Return StringDecoder.Decode(text, 0)
    End Function
End Class
