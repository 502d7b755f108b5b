' Reads an import text file line by line and fills device and metadata fields of the service from
' regular-expression captures, and separately reads one attribute from the XML declaration of a
' file. InterpretOneQ runs only when ReadASCII is set. Each line that satisfies the pattern fills
' the next field in a fixed order: device IP, hostname, network username, then _Meta1 through
' _Meta15. So the order of matching lines in the file decides which field receives which value.
' Progress and errors go through Logging, tagged with the current method's name, while
' ExtractXmlValue stands alone and returns an empty string whenever it cannot find its value.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase




    ''' <summary>
    ''' Fills shared fields from one import file. The caller's pattern is used twice: a simplified
    ''' form decides whether a line counts, and the full form, case-insensitive, supplies the
    ''' groups. Lines that fail the simplified test are skipped without using up a field slot.
    ''' Exceptions are logged and not rethrown, and fields assigned before a failure keep their
    ''' values.
    ''' </summary>
    Public Sub InterpretOneQ(ByVal ImportfileName As String, ByVal SearchRegEx As String)

        Try

            ' When ReadASCII is not True the method does nothing at all, not even logging.
            If ReadASCII = True Then

                Logging("Import File " & ImportfileName, "", System.Reflection.MethodBase.GetCurrentMethod().Name)


                Dim strline As String = ""
                ' The path is opened as given; a missing or locked file throws here and is handled
                ' by the Catch at the end.
                Dim myFile As System.IO.StreamReader = New StreamReader(ImportfileName)

                ' Counts matching lines starting at 1 and picks which field the next match fills.
                ' It rises only on a match, so non-matching lines between matches don't shift the
                ' mapping.
                Dim i As Integer = 1

                ' Peek returns -1 at the end of the stream, so the loop runs until the file is
                ' exhausted; an empty file skips it entirely and assigns no field.
                While myFile.Peek() <> -1
                    strline = myFile.ReadLine
                    Logging("looking for RegEx in line: " & strline, "", System.Reflection.MethodBase.GetCurrentMethod().Name)

                    ' The presence test removes every comma and every "(|" sequence from the
                    ' pattern, so "a,b" becomes "ab", and it matches case-sensitively. The pattern
                    ' is rebuilt on each line from the same input.
                    Dim strMatch As New Regex(SearchRegEx.Replace(",", "").Replace("(|", ""))


                    If strMatch.Match(strline).Success = True Then
                        Logging("Found RegEx expression " & SearchRegEx.Replace(",", "").Replace("(|", ""), "", System.Reflection.MethodBase.GetCurrentMethod().Name)

                        ' The second match uses the unaltered pattern with IgnoreCase. If it fails
                        ' on a line that passed the first test, every group value is empty and the
                        ' field for this i is set to an empty string, while i still advances.
                        Dim r As New Regex(SearchRegEx, RegexOptions.IgnoreCase)
                        Dim m As Match = r.Match(strline)

                        ' Asking for a group number the pattern doesn't define returns an empty
                        ' Group rather than throwing, so groups 1 to 13 can be logged whatever the
                        ' pattern's group count.
                        Logging("Group1 = " & m.Groups(1).Value & vbTab & "     Group2 = " & m.Groups(2).Value & vbTab & "     Group3 = " & m.Groups(3).Value & vbTab & "     Group4 = " & m.Groups(4).Value & vbTab & "     Group5 = " & m.Groups(5).Value & vbTab & "     Group6 = " & m.Groups(6).Value & vbTab & "     Group7 = " & m.Groups(7).Value & vbTab & "     Group8 = " & m.Groups(8).Value & vbTab & "     Group9= " & m.Groups(9).Value & vbTab & "     Group10 = " & m.Groups(10).Value & vbTab & "     Group11 = " & m.Groups(11).Value & vbTab & "     Group12 = " & m.Groups(12).Value & vbTab & "     Group13= " & m.Groups(13).Value, "", System.Reflection.MethodBase.GetCurrentMethod().Name)

                        ' Each field joins its groups with nothing between them, so text outside
                        ' the captures is lost: pattern "(\d+)\.(\d+)" on line "10.0" gives groups
                        ' "10" and "0" and stores "100". The first three fields use groups 1 to
                        ' 13, the metadata fields groups 1 to 18.
                        If i = 1 Then _DeviceIP = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value
                        If i = 2 Then _DeviceHostname = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value
                        If i = 3 Then XST_NetworkUsername = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value
                        If i = 4 Then _Meta1 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value & m.Groups(16).Value & m.Groups(17).Value & m.Groups(18).Value
                        If i = 5 Then _Meta2 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value & m.Groups(16).Value & m.Groups(17).Value & m.Groups(18).Value
                        If i = 6 Then _Meta3 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value & m.Groups(16).Value & m.Groups(17).Value & m.Groups(18).Value
                        If i = 7 Then _Meta4 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value & m.Groups(16).Value & m.Groups(17).Value & m.Groups(18).Value
                        If i = 8 Then _Meta5 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value & m.Groups(16).Value & m.Groups(17).Value & m.Groups(18).Value
                        If i = 9 Then _Meta6 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value & m.Groups(16).Value & m.Groups(17).Value & m.Groups(18).Value
                        If i = 10 Then _Meta7 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value & m.Groups(16).Value & m.Groups(17).Value & m.Groups(18).Value
                        If i = 11 Then _Meta8 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value & m.Groups(16).Value & m.Groups(17).Value & m.Groups(18).Value
                        If i = 12 Then _Meta9 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value & m.Groups(16).Value & m.Groups(17).Value & m.Groups(18).Value
                        If i = 13 Then _Meta10 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value & m.Groups(16).Value & m.Groups(17).Value & m.Groups(18).Value
                        If i = 14 Then _Meta11 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value & m.Groups(16).Value & m.Groups(17).Value & m.Groups(18).Value
                        If i = 15 Then _Meta12 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value & m.Groups(16).Value & m.Groups(17).Value & m.Groups(18).Value
                        If i = 16 Then _Meta13 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value & m.Groups(16).Value & m.Groups(17).Value & m.Groups(18).Value
                        If i = 17 Then _Meta14 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value & m.Groups(16).Value & m.Groups(17).Value & m.Groups(18).Value
                        If i = 18 Then _Meta15 = m.Groups(1).Value & m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value & m.Groups(5).Value & m.Groups(6).Value & m.Groups(7).Value & m.Groups(8).Value & m.Groups(9).Value & m.Groups(10).Value & m.Groups(11).Value & m.Groups(12).Value & m.Groups(13).Value & m.Groups(14).Value & m.Groups(15).Value & m.Groups(16).Value & m.Groups(17).Value & m.Groups(18).Value

                        ' Only the field that was just assigned for this value of i is logged.
                        If i = 1 Then Logging("Device IP " & _DeviceIP, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        If i = 2 Then Logging("Device Hostname " & _DeviceHostname, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        If i = 3 Then Logging("Network Account Username " & XST_NetworkUsername, "", System.Reflection.MethodBase.GetCurrentMethod().Name)

                        If i = 4 Then Logging("_Meta1 " & _Meta1, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        If i = 5 Then Logging("_Meta2 " & _Meta2, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        If i = 6 Then Logging("_Meta3 " & _Meta3, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        If i = 7 Then Logging("_Meta4 " & _Meta4, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        If i = 8 Then Logging("_Meta5 " & _Meta5, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        If i = 9 Then Logging("_Meta6 " & _Meta6, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        If i = 10 Then Logging("_Meta7 " & _Meta7, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        If i = 11 Then Logging("_Meta8 " & _Meta8, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        If i = 12 Then Logging("_Meta9 " & _Meta9, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        If i = 13 Then Logging("_Meta10 " & _Meta10, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        If i = 14 Then Logging("_Meta11 " & _Meta11, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        If i = 15 Then Logging("_Meta12 " & _Meta12, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        If i = 16 Then Logging("_Meta13 " & _Meta13, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        If i = 17 Then Logging("_Meta14 " & _Meta14, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        If i = 18 Then Logging("_Meta15 " & _Meta15, "", System.Reflection.MethodBase.GetCurrentMethod().Name)
                        ' After the eighteenth match i passes 18, so further matching lines are
                        ' still logged with their groups but assign no field.
                        i = i + 1
                    End If

                End While

                myFile.Close()
                ' Written after every completed pass through the file, whether or not any line
                ' matched.
                Logging("nothing found " & ImportfileName, "", System.Reflection.MethodBase.GetCurrentMethod().Name)

            End If
        Catch ex As Exception
            ' Only the message is logged. The exception ends the read at the line where it
            ' occurred, and fields filled from earlier lines stay set.
            Logging("An error occured: " & ex.Message.ToString(), "", System.Reflection.MethodBase.GetCurrentMethod().Name)

        End Try


    End Sub


    ''' <summary>
    ''' Returns the value of an attribute called "Name" on the XML declaration of the document at
    ''' the given location. It returns an empty string when the document has no declaration, when
    ''' the attribute is absent, or when reading fails.
    ''' </summary>
    Private Function ExtractXmlValue(ByVal key As String) As String

        ' Any exception, such as a missing file or malformed XML, is swallowed here and leads to
        ' the empty string returned below.
        Try

            ' The string constructor treats key as a file path or URL to read from, not as XML
            ' text.
            Dim xmlr As New XmlTextReader(key)

            ' read the first node of the document
            xmlr.Read()

            ' only the attributes of the XML declaration are examined
            If xmlr.NodeType = XmlNodeType.XmlDeclaration Then
                ' MoveToNextAttribute returns False once the declaration's attributes run out,
                ' which ends the loop and falls through to the empty result.
                While xmlr.MoveToNextAttribute()
                    ' if the attribute is the one we want
                    If xmlr.Name = "Name" Then
                        ' return value of node if true
                        ExtractXmlValue = xmlr.Value
                        ' Exit Function returns the value already assigned to the function name on
                        ' the line above.
                        Exit Function
                    End If
                End While
            End If
        Catch ex As Exception

        End Try

        ' return empty string if there is no attribute matching Name
        Return ""

    End Function


End Class
