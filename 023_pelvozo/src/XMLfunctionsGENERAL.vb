' Shared helpers that create, extend, edit and query flat XML files whose root element holds a
' list of child elements carrying all their data as attributes. The writers either start a new
' file with one root and one child, or load the whole file into an XmlDocument, add or change
' direct children of the root, and save it back over the same path. The readers either stream
' every element at any depth with XmlTextReader and compare attribute values without regard to
' case, or load the document and copy one element's attributes into a dictionary. No state is
' shared between calls, and every file-touching method opens the file itself. Most methods swallow
' exceptions, so a failure shows up only as an unchanged file or an empty or false result.
Imports System.Text
Imports System.Xml

Public Class XMLfunctionsGENERAL

    Shared Sub XMLWriterNewXMLFile(xmlFile As String, RootTag As String, StartTag As String, XMLattributes As Dictionary(Of String, String))
        Try
            ' UnicodeEncoding makes the file UTF-16, and giving XmlTextWriter a path creates the
            ' file or overwrites any existing one.
            Dim uformat As UnicodeEncoding = New UnicodeEncoding()
            Dim Writer As XmlTextWriter = New XmlTextWriter(xmlFile, uformat)
            Writer.Formatting = Formatting.Indented
            Writer.Indentation = 4

            Writer.WriteStartDocument()
            Writer.WriteStartElement(RootTag)
            Writer.WriteStartElement(StartTag)
            ' Each pair becomes one attribute on the single child element, written in the
            ' dictionary's enumeration order.
            For Each att In XMLattributes
                Writer.WriteAttributeString(att.Key, att.Value)
            Next
            ' The child is closed before the root, producing RootTag wrapping one empty StartTag
            ' element.
            Writer.WriteEndElement()
            Writer.WriteEndElement()
            Writer.Close()
            Writer = Nothing
        Catch ex As Exception
        End Try
    End Sub

    Shared Sub XMLWriterAppendToExisitingXML(xmlFile As String, RootTag As String, StartTag As String, XMLattributes As Dictionary(Of String, String))
        Try

            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(xmlFile)
            ' Passing Nothing as the namespace creates the element without a namespace URI.
            Dim xnode As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, StartTag, Nothing)
            For Each att In XMLattributes
                Dim xNODEAtt As XmlNode = xmlDoc.CreateAttribute(att.Key)
                xNODEAtt.InnerText = att.Value
                xnode.Attributes.Append(xNODEAtt)
            Next
            ' The new element becomes the last child of whatever root the file already has.
            xmlDoc.DocumentElement.AppendChild(xnode)

            xmlDoc.Save(xmlFile)
        Catch ex As Exception
        End Try

    End Sub

    Shared Sub XMLWriterAppendDictionaryToExisitingXML(xmlFile As String, RootTag As String, StartTag As String, dic As List(Of Dictionary(Of String, String)))
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(xmlFile)

            ' One element is built per dictionary, and the file is saved only once after all of
            ' them, so a failure part way through leaves the file untouched.
            For Each dicto In dic
                Dim xnode As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, StartTag, Nothing)
                For Each att In dicto
                    Dim xNODEAtt As XmlNode = xmlDoc.CreateAttribute(att.Key)
                    xNODEAtt.InnerText = att.Value
                    xnode.Attributes.Append(xNODEAtt)
                Next
                xmlDoc.DocumentElement.AppendChild(xnode)
            Next

            xmlDoc.Save(xmlFile)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Does the same single-element append as XMLWriterAppendToExisitingXML, but returns True only
    ''' once the save has finished, and False on any exception.
    ''' </summary>
    Shared Function XMLWriterAppendLicenseToLicenseDB(xmlFile As String, StartTag As String, XMLattributes As Dictionary(Of String, String)) As Boolean
        Dim Result As Boolean = False
        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(xmlFile)
            Dim xmlElement As XmlElement

            xmlElement = xmlDoc.CreateNode(XmlNodeType.Element, StartTag, Nothing)
            For Each att In XMLattributes
                Dim xNODEAtt As XmlNode = xmlDoc.CreateAttribute(att.Key)
                xNODEAtt.InnerText = att.Value
                xmlElement.Attributes.Append(xNODEAtt)
            Next
            xmlDoc.DocumentElement.AppendChild(xmlElement)
            xmlDoc.Save(xmlFile)
            Result = True
        Catch ex As Exception
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Only direct children of the root are examined, and every element with the given name that
    ''' has the attribute gets the new value, not just the first one.
    ''' </summary>
    Shared Function XMLUpdateAttribute(xmlFile As String, elementName As String, attributeToUpdate As String, newValue As String) As logging.OperationalResult(Of String)
        Dim Result As New logging.OperationalResult(Of String)

        Try

            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(xmlFile)
            Dim xmlElement As XmlElement
            ' Each child node is cast to XmlElement, so a non-element child such as a comment
            ' makes the cast fail and sends the call to the exception branch before anything is
            ' saved.
            For Each xmlElement In xmlDoc.DocumentElement
                If xmlElement.Name = elementName Then
                    If xmlElement.HasAttribute(attributeToUpdate) Then
                        For Each currentAttri In xmlElement.Attributes
                            If currentAttri.name = attributeToUpdate Then
                                currentAttri.value = newValue
                            End If
                        Next
                    End If
                End If
            Next
            ' The file is saved and Success is set even when no element matched.
            xmlDoc.Save(xmlFile)
            Result.Success = True
        Catch ex As Exception
            Result.HasException = True
            Result.ExceptionMessage = ex.Message
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Attribute names are compared with case, while values are compared after lowercasing both
    ''' sides. For example, a stored "ABC" matches a Value of "abc". The scan continues to the end
    ''' of the file even after a hit.
    ''' </summary>
    Shared Function XMLValueExists(xmlFile As String, attributeToCheck As String, Value As String)

        Dim Result As Boolean = False


        Try
            Dim XmlRd1 As XmlReader
            XmlRd1 = New XmlTextReader(xmlFile)
            Do While (XmlRd1.Read())
                Dim type = XmlRd1.NodeType
                If type = XmlNodeType.Element Then
                    If (XmlRd1.AttributeCount > 0) Then
                        While (XmlRd1.MoveToNextAttribute())
                            If XmlRd1.Name = attributeToCheck Then
                                If XmlRd1.Value.ToString().ToLower = Value.ToLower Then
                                    Result = True
                                End If
                            End If
                        End While
                    End If
                End If
            Loop
            XmlRd1.Close()
            XmlRd1 = Nothing
        Catch ex As Exception

        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Uses the same matching as XMLValueExists, but also returns the stored value in its original
    ''' casing. If several attributes match, the last one wins.
    ''' </summary>
    Shared Function XMLValueExistsWithValueReturn(xmlFile As String, attributeToCheck As String, Value As String) As logging.OperationalResult(Of String)

        Dim Result As New logging.OperationalResult(Of String)

        Try
            Dim XmlRd1 As XmlReader
            XmlRd1 = New XmlTextReader(xmlFile)
            Do While (XmlRd1.Read())
                Dim type = XmlRd1.NodeType
                If type = XmlNodeType.Element Then
                    If (XmlRd1.AttributeCount > 0) Then
                        While (XmlRd1.MoveToNextAttribute())
                            If XmlRd1.Name = attributeToCheck Then
                                If XmlRd1.Value.ToString().ToLower = Value.ToLower Then
                                    Result.Result = True
                                    Result.ResultMessage = XmlRd1.Value.ToString
                                End If
                            End If
                        End While
                    End If
                End If
            Loop
            XmlRd1.Close()
            XmlRd1 = Nothing
        Catch ex As Exception

        End Try

        ' When no match ever set Result, it is set to False so callers always get a definite
        ' answer.
        If Result.Result = Nothing Then
            Result.Result = False
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Matches when the attribute value contains Value as a substring, ignoring case. Each hit
    ''' records the matched value and a message taken from a "resultmessage" attribute.
    ''' </summary>
    Shared Function XMLValueContains(xmlFile As String, attributeToCheck As String, Value As String)
        Dim RSLT As New logging.OperationalResult(Of String)
        RSLT.Success = False
        Dim ersmatches As Integer = 0
        Dim resultMSG As String = ""
        Try
            Dim XmlRd1 As XmlReader
            XmlRd1 = New XmlTextReader(xmlFile)
            Do While (XmlRd1.Read())
                Dim type = XmlRd1.NodeType
                If type = XmlNodeType.Element Then
                    If (XmlRd1.AttributeCount > 0) Then
                        While (XmlRd1.MoveToNextAttribute())
                            ' The message is whatever "resultmessage" value was read most
                            ' recently. If that attribute comes after the checked attribute in the
                            ' same element, the message recorded is from an earlier element, or
                            ' empty.
                            If XmlRd1.Name = "resultmessage" Then
                                resultMSG = XmlRd1.Value.ToString
                            End If
                            If XmlRd1.Name = attributeToCheck Then
                                If XmlRd1.Value.ToString().ToLower.Contains(Value.ToLower) Then
                                    ersmatches = ersmatches + 1
                                    RSLT.HasError = False
                                    RSLT.Success = True
                                    RSLT.Result = XmlRd1.Value.ToString()
                                    RSLT.ResultMessages.Add(resultMSG)
                                End If
                            End If
                        End While
                    End If
                End If
            Loop
            XmlRd1.Close()
            XmlRd1 = Nothing
        Catch ex As Exception

        End Try
        ' One hit leaves Result as the matched value. No hits set Result to "Error" and Success to
        ' False. Several hits replace Result with the hit count, so three matches give 3, while
        ' ResultMessages keeps one entry per hit.
        If ersmatches = 1 Then
            Return RSLT
        ElseIf ersmatches = 0 Then
            RSLT.Success = False
            RSLT.Result = "Error"
            Return RSLT
        Else
            RSLT.Success = True
            RSLT.Result = ersmatches
            Return RSLT
        End If
    End Function

    ''' <summary>
    ''' attributeName only decides which elements are included. All attributes of those elements are
    ''' then copied with the attribute value as the key and the attribute name as the value.
    ''' </summary>
    Shared Function XMLgetDicOfEntriesByElementNameAndAttributeName(xmlFile As String, elementName As String, attributeName As String) As Dictionary(Of String, String)

        Dim Result As New Dictionary(Of String, String)

        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(xmlFile)
            Dim xmlElement As XmlElement

            For Each xmlElement In xmlDoc.DocumentElement
                If xmlElement.Name = elementName Then
                    If xmlElement.HasAttribute(attributeName) Then
                        For Each currentAttri In xmlElement.Attributes
                            Dim key As String = currentAttri.value
                            Dim Value As String = currentAttri.name
                            ' Two attributes with the same value make Add throw, and the swallowed
                            ' exception returns only the entries collected before that point.
                            Result.Add(key, Value)
                        Next
                    End If
                End If

            Next

        Catch ex As Exception

        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Attributes of every direct root child with this name are merged by attribute name. If two
    ''' such elements share an attribute name, Add throws and the dictionary built so far is
    ''' returned.
    ''' </summary>
    Shared Function XMLgetDicOfEntriesByElementName(xmlFile As String, elementName As String) As Dictionary(Of String, String)

        Dim Result As New Dictionary(Of String, String)

        Try
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(xmlFile)
            Dim xmlElement As XmlElement

            For Each xmlElement In xmlDoc.DocumentElement
                If xmlElement.Name = elementName Then
                    For Each currentAttri In xmlElement.Attributes
                        Dim key As String = currentAttri.name
                        Dim Value As String = currentAttri.value
                        Result.Add(key, Value)
                    Next
                End If
            Next

        Catch ex As Exception

        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Replaces each of seven characters with Ersetzer, so "a.b-c d" becomes "a_b_c_d" with the
    ''' default. A replacement that itself contains one of those characters is rejected, and the
    ''' string is returned unchanged.
    ''' </summary>
    Shared Function CheckIfStringIsValid(_string As String, Optional Ersetzer As String = "_") As logging.OperationalResult(Of String)
        Dim RSLT As New logging.OperationalResult(Of String)
        Try
            If Not (Ersetzer.Contains(".") Or Ersetzer.Contains(",") Or Ersetzer.Contains("'") Or Ersetzer.Contains("`") Or Ersetzer.Contains("-") Or Ersetzer.Contains(" ") Or Ersetzer.Contains("ü")) Then
                _string = _string.Replace(".", Ersetzer).Replace(",", Ersetzer).Replace("'", Ersetzer).Replace("`", Ersetzer).Replace("-", Ersetzer).Replace(" ", Ersetzer).Replace("ü", Ersetzer)
                RSLT.Result = _string
                RSLT.Success = True
            Else
                RSLT.Success = False
                RSLT.HasError = True
                RSLT.ResultMessage = "Invalid Arguments 'Ersetzer'"
                Return RSLT
            End If
        Catch ex As Exception
            ' A Nothing string or replacement fails with an exception and ends here, with no
            ' Result set.
            RSLT.Success = False
            RSLT.HasException = True
            RSLT.HasError = True
            RSLT.ExceptionMessage = ex.Message
            Return RSLT
        End Try
        Return RSLT
    End Function
End Class
