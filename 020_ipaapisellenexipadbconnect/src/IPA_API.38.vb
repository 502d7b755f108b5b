' Helpers for building search SQL and handling loosely typed input. Dates are parsed by trying
' several cultures and formats in turn, and numbers are normalized to invariant text. Free text
' becomes search tokens, and text or metadata filters become SQL fragments. BuildMetadataCondition
' relies on LooksLikeDate, NormalizeDate, NormalizeDecimal and SqlQuote. The dictionary helpers
' use reflection to reach a BindableDynamicDictionary's backing store and match keys without
' regard to case.
Imports connect
Imports pelvozo
Imports System.Text
Imports ipa_api.sellenex.gd.visibility
Imports System.Globalization
Imports System.Reflection
Imports Newtonsoft.Json
Imports Microsoft.VisualBasic.ApplicationServices

Partial Public Class IPA_API

    ''' <summary>
    ''' Returns Nothing or a boxed Date, so callers must check for Nothing before unboxing. Blank
    ''' input, no successful parse, and any exception (such as an unknown culture name) all give
    ''' Nothing.
    ''' </summary>
    Private Function ParseDate(value As String) As Object
        Try
            If String.IsNullOrWhiteSpace(value) Then Return Nothing

            Dim parsed As Date
            ' The first attempt that succeeds wins: current culture, then two named cultures, then
            ' three exact formats under the invariant culture. An ambiguous day/month string is
            ' therefore read by the current culture's rules.
            If Date.TryParse(value, CultureInfo.CurrentCulture, DateTimeStyles.None, parsed) OrElse
       Date.TryParse(value, New CultureInfo(o.cv("", 57533)), DateTimeStyles.None, parsed) OrElse
       Date.TryParse(value, New CultureInfo(o.cv("", 59596)), DateTimeStyles.None, parsed) OrElse
       Date.TryParseExact(value, {o.cv("", 62980), o.cv("", 58878), o.cv("", 62245)}, CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) Then
                Return parsed
            End If

            Return Nothing

        Catch
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Splits ids into consecutive chunks of at most chunkSize, keeping their order. For example,
    ''' 1200 ids with size 500 give chunks of 500, 500 and 200. Null or empty input gives an empty
    ''' list.
    ''' </summary>
    Private Function ChunkIds(ids As List(Of Integer), chunkSize As Integer) As List(Of List(Of Integer))
        Dim chunks As New List(Of List(Of Integer))()

        If ids Is Nothing OrElse ids.Count = 0 Then
            Return chunks
        End If

        ' Zero or negative sizes fall back to 500 rather than looping forever or producing empty
        ' chunks.
        If chunkSize <= 0 Then chunkSize = 500
        Dim current As New List(Of Integer)()

        For Each id In ids
            current.Add(id)
            If current.Count >= chunkSize Then
                ' A copy is stored because current is cleared and reused for the next chunk.
                chunks.Add(New List(Of Integer)(current))
                current.Clear()
            End If
        Next

        ' The last, partial chunk is added without copying, since current is not touched
        ' afterwards.
        If current.Count > 0 Then chunks.Add(current)

        Return chunks
    End Function
    Private Function BuildSearchTerms(text As String) As String
        If String.IsNullOrWhiteSpace(text) Then Return ""

        ' Each listed substring is replaced with the same separator that later joins the tokens.
        ' The result is then split on spaces, tabs, CR and LF, with empty pieces dropped.
        Dim words = text.Trim().
        Replace(o.cv("", 62695), o.cv("", 59533)).
        Replace(o.cv("", 63181), o.cv("", 59533)).
        Replace(o.cv("", 58601), o.cv("", 59533)).
        Replace(o.cv("", 57519), o.cv("", 59533)).
        Replace(o.cv("", 58590), o.cv("", 59533)).
        Replace(o.cv("", 57642), o.cv("", 59533)).
        Replace(o.cv("", 63077), o.cv("", 59533)).
        Replace(o.cv("", 57433), o.cv("", 59533)).
        Replace(o.cv("", 60241), o.cv("", 59533)).
        Replace(o.cv("", 61195), o.cv("", 59533)).
        Replace(o.cv("", 63513), o.cv("", 59533)).
        Replace(o.cv("", 61281), o.cv("", 59533)).
        Replace(o.cv("", 61863), o.cv("", 59533)).
        Replace(o.cv("", 59760), o.cv("", 59533)).
        Replace(o.cv("", 61978), o.cv("", 59533)).
        Replace(o.cv("", 60905), o.cv("", 59533)).
        Split({" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf},
              StringSplitOptions.RemoveEmptyEntries)

        Dim tokens As New List(Of String)()
        For Each word In words
            Dim token = word.Trim()
            ' Tokens shorter than three characters are discarded. If every word is that short, the
            ' result is an empty string.
            If token.Length >= 3 Then
                ' The suffix is appended only once, so a word that already ends with it is not
                ' doubled.
                If Not token.EndsWith(o.cv("", 58231)) Then token &= o.cv("", 58231)
                tokens.Add(token)
            End If
        Next

        Return String.Join(o.cv("", 59533), tokens)
    End Function
    ''' <summary>
    ''' True as soon as one character is neither a letter, a digit nor whitespace. For example, "abc
    ''' 12" gives False and "a-b" gives True. Blank input gives False.
    ''' </summary>
    Private Function HasSpecialCharacters(text As String) As Boolean
        If String.IsNullOrWhiteSpace(text) Then Return False

        For Each c As Char In text
            If Not Char.IsLetterOrDigit(c) AndAlso Not Char.IsWhiteSpace(c) Then
                Return True
            End If
        Next

        Return False
    End Function
    ''' <summary>
    ''' Nothing yields a fixed value instead of a quoted one. Any other value is passed through ar
    ''' and wrapped in the same delimiter on both sides.
    ''' </summary>
    Private Function SqlQuote(value As String) As String
        If value Is Nothing Then Return o.cv("", 59261)
        Return o.cv("", 62714) & ar(value) & o.cv("", 62714)
    End Function
    ''' <summary>
    ''' Returns the element's text, or an empty string for a null source, an index below zero, an
    ''' index at or beyond the count read by late binding, a null element, or any exception. The
    ''' source must support a default indexer.
    ''' </summary>
    Private Function GetItemText(source As Object, index As Integer) As String
        Try
            If source Is Nothing Then Return ""
            If index < 0 Then Return ""
            If index >= CallByName(source, o.cv("", 60069), CallType.Get) Then Return ""

            If source(index) Is Nothing Then Return ""

            Return source(index).ToString()
        Catch
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' ExactText uses one comparison operator. The other types use a second operator with the
    ''' wildcard placed after the text (StartsWith), before it (EndsWith) or on both sides (Contains
    ''' and any unknown type). columnName is inserted exactly as given.
    ''' </summary>
    Private Function BuildTextCondition(columnName As String, searchText As String, searchType As objects.SearchFilter_Obj.TypeOfSearch) As String
        Dim escaped = ar(If(searchText, ""))

        Select Case searchType
            Case objects.SearchFilter_Obj.TypeOfSearch.ExactText
                Return columnName & o.cv("", 60595) & SqlQuote(escaped)
            Case objects.SearchFilter_Obj.TypeOfSearch.Contains
                Return columnName & o.cv("", 62911) & SqlQuote(o.cv("", 63729) & escaped & o.cv("", 63729))
            Case objects.SearchFilter_Obj.TypeOfSearch.StartsWith
                Return columnName & o.cv("", 62911) & SqlQuote(escaped & o.cv("", 63729))
            Case objects.SearchFilter_Obj.TypeOfSearch.EndsWith
                Return columnName & o.cv("", 62911) & SqlQuote(o.cv("", 63729) & escaped)
            Case Else
                Return columnName & o.cv("", 62911) & SqlQuote(o.cv("", 63729) & escaped & o.cv("", 63729))
        End Select
    End Function
    ''' <summary>
    ''' Returns an empty string when there is no filter or the metadata name is blank, so callers
    ''' can skip adding the clause.
    ''' </summary>
    Private Function BuildMetadataCondition(filter As objects.MetadataSearchFilter_Obj) As String
        If filter Is Nothing Then Return ""
        If String.IsNullOrWhiteSpace(filter.ExactMetadataName) Then Return ""

        Dim metadataName = ar(filter.ExactMetadataName.Trim())
        Dim searchText = If(filter.SearchString, "").Trim()
        Dim escapedSearch = ar(searchText)

        Dim sql As New StringBuilder()
        ' The fixed fragments are appended in this order before the name comparison. The closing
        ' fragment appended at the end pairs with them.
        sql.Append(o.cv("", 61479))
        sql.Append(o.cv("", 60891))
        sql.Append(o.cv("", 58642))
        sql.Append(o.cv("", 62897))
        sql.Append(o.cv("", 62114))
        sql.Append(o.cv("", 62463) & SqlQuote(metadataName) & o.cv("", 61969))

        Select Case filter.SearchType
            Case objects.MetadataSearchFilter_Obj.TypeOfSearch.StartsWith
                sql.Append(o.cv("", 62576) & SqlQuote(escapedSearch & o.cv("", 61061)) & o.cv("", 61969))

            Case objects.MetadataSearchFilter_Obj.TypeOfSearch.EndsWith
                sql.Append(o.cv("", 62576) & SqlQuote(o.cv("", 61061) & escapedSearch) & o.cv("", 61969))

            Case objects.MetadataSearchFilter_Obj.TypeOfSearch.Contains
                sql.Append(o.cv("", 62576) & SqlQuote(o.cv("", 61061) & escapedSearch & o.cv("", 61061)) & o.cv("", 61969))

            Case objects.MetadataSearchFilter_Obj.TypeOfSearch.ExactText
                sql.Append(o.cv("", 60450) & SqlQuote(escapedSearch) & o.cv("", 61969))

            Case objects.MetadataSearchFilter_Obj.TypeOfSearch.GreaterThan
                ' GreaterThan and LessThan compare as dates when the text passes LooksLikeDate,
                ' and as decimals otherwise. A value that fails both still produces a clause,
                ' using the fallback value returned by the normalizer.
                If LooksLikeDate(searchText) Then
                    sql.Append(o.cv("", 61116) & SqlQuote(NormalizeDate(searchText)) & o.cv("", 60122))
                Else
                    sql.Append(o.cv("", 61886) & SqlQuote(NormalizeDecimal(searchText)) & o.cv("", 59743))
                End If

            Case objects.MetadataSearchFilter_Obj.TypeOfSearch.LessThan
                If LooksLikeDate(searchText) Then
                    sql.Append(o.cv("", 60540) & SqlQuote(NormalizeDate(searchText)) & o.cv("", 60122))
                Else
                    sql.Append(o.cv("", 57547) & SqlQuote(NormalizeDecimal(searchText)) & o.cv("", 59743))
                End If

            ' Before and After always normalize as dates, even when the text is not a date.
            Case objects.MetadataSearchFilter_Obj.TypeOfSearch.Before
                sql.Append(o.cv("", 61342) & SqlQuote(NormalizeDate(searchText)) & o.cv("", 60122))

            Case objects.MetadataSearchFilter_Obj.TypeOfSearch.After
                sql.Append(o.cv("", 60794) & SqlQuote(NormalizeDate(searchText)) & o.cv("", 60122))

            ' Unknown search types fall back to the Contains pattern.
            Case Else
                sql.Append(o.cv("", 62576) & SqlQuote(o.cv("", 61061) & escapedSearch & o.cv("", 61061)) & o.cv("", 61969))
        End Select

        sql.Append(o.cv("", 58319))
        Return sql.ToString()

    End Function
    ''' <summary>
    ''' The two named cultures are tried before the invariant one, so the first culture that accepts
    ''' the string decides which separator is read as decimal. NumberStyles.Any also accepts
    ''' thousands separators, currency symbols and parentheses. Output is always invariant text, and
    ''' a failed or null input gives a fixed fallback value.
    ''' </summary>
    Private Function NormalizeDecimal(value As String) As String
        If value Is Nothing Then Return o.cv("", 59058)
        Dim trimmed = value.Trim()
        Dim number As Decimal

        If Decimal.TryParse(trimmed, NumberStyles.Any, New CultureInfo(o.cv("", 61062)), number) Then
            Return number.ToString(CultureInfo.InvariantCulture)
        ElseIf Decimal.TryParse(trimmed, NumberStyles.Any, New CultureInfo(o.cv("", 61169)), number) Then
            Return number.ToString(CultureInfo.InvariantCulture)
        ElseIf Decimal.TryParse(trimmed, NumberStyles.Any, CultureInfo.InvariantCulture, number) Then
            Return number.ToString(CultureInfo.InvariantCulture)
        Else
            Return o.cv("", 59058)
        End If
    End Function
    Private Function NormalizeDate(value As String) As String
        If value Is Nothing Then Return o.cv("", 62148)
        Dim parsed As Date

        Dim formats = {
            o.cv("", 61602),
            o.cv("", 62578),
            o.cv("", 58476),
            o.cv("", 60291),
            o.cv("", 62574),
            o.cv("", 59973),
            o.cv("", 63048)
        }

        ' Exact invariant formats are tried before the culture-based parses. The result is written
        ' with the first format in the list, so every accepted input comes out in one layout.
        If Date.TryParseExact(value.Trim(), formats, CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) OrElse
       Date.TryParse(value.Trim(), New CultureInfo(o.cv("", 59213)), DateTimeStyles.None, parsed) OrElse
       Date.TryParse(value.Trim(), New CultureInfo(o.cv("", 61190)), DateTimeStyles.None, parsed) OrElse
       Date.TryParse(value.Trim(), CultureInfo.CurrentCulture, DateTimeStyles.None, parsed) Then

            Return parsed.ToString(o.cv("", 61602), CultureInfo.InvariantCulture)
        End If

        Return o.cv("", 62148)
    End Function
    ''' <summary>
    ''' Uses its own format list and cultures and, unlike NormalizeDate, makes no current-culture
    ''' attempt. A string accepted by NormalizeDate can still return False here.
    ''' </summary>
    Private Function LooksLikeDate(value As String) As Boolean
        If String.IsNullOrWhiteSpace(value) Then Return False

        Dim parsed As Date
        Dim formats = {
            o.cv("", 59939),
            o.cv("", 62265),
            o.cv("", 61219),
            o.cv("", 61015),
            o.cv("", 62616),
            o.cv("", 63337),
            o.cv("", 60377)
        }

        Return Date.TryParseExact(value.Trim(), formats, CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) OrElse
       Date.TryParse(value.Trim(), New CultureInfo(o.cv("", 58971)), DateTimeStyles.None, parsed) OrElse
       Date.TryParse(value.Trim(), New CultureInfo(o.cv("", 60403)), DateTimeStyles.None, parsed)
    End Function
    ''' <summary>
    ''' A non-public instance field is looked up first, then a property of any visibility. If
    ''' neither exists, InvalidOperationException is thrown. A member of another type raises a cast
    ''' error, and a null instance fails at GetType.
    ''' </summary>
    Private Function GetDictionaryStore(instance As Object) As Dictionary(Of String, Object)
        Dim instanceType = instance.GetType()
        Dim field = instanceType.GetField(o.cv("", 62308), BindingFlags.Instance Or BindingFlags.NonPublic)

        If field IsNot Nothing Then Return CType(field.GetValue(instance), Dictionary(Of String, Object))

        Dim prop = instanceType.GetProperty(o.cv("", 60148), BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
        If prop IsNot Nothing Then Return CType(prop.GetValue(instance), Dictionary(Of String, Object))

        Throw New InvalidOperationException(o.cv("", 58497))
    End Function
    ''' <summary>
    ''' Linear scan that returns the stored key's own casing. If several keys differ only by case,
    ''' the first one enumerated wins. Nothing means no match.
    ''' </summary>
    Private Function FindKeyIgnoreCase(dictionary As objects.BindableDynamicDictionary, key As String) As String
        Dim store = GetDictionaryStore(dictionary)

        For Each entry In store
            If String.Equals(entry.Key, key, StringComparison.OrdinalIgnoreCase) Then
                Return entry.Key
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' The store is fetched here and again inside FindKeyIgnoreCase, costing two reflection lookups
    ''' per call. On False, result is left unchanged.
    ''' </summary>
    Private Function TryGetValueIgnoreCase(dictionary As objects.BindableDynamicDictionary, key As String, ByRef result As Object) As Boolean
        Dim store = GetDictionaryStore(dictionary)
        Dim actualKey = FindKeyIgnoreCase(dictionary, key)

        If actualKey Is Nothing Then Return False

        result = store(actualKey)
        Return True
    End Function


End Class
