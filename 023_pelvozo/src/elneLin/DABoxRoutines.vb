' Keeps a list of boxes in an XML settings file, one element per box with boxname, boxactive and
' boxtype attributes, and lists, reads, adds, renames and deletes them. Every method loads the
' file anew, works on that in-memory copy and, for changes, saves it back, so no state is shared
' between calls. XMLWriterNewBoxesFile creates the starting file with an empty settings root. The
' readers swallow errors and return whatever they collected, while the editors report through
' OperationalResult flags. XPath lookups go through /settings/allboxes/box, but AddBox appends new
' box elements directly under the root and XMLBoxdetailsByBoxname scans only the root's direct
' children.
Imports System.Xml
Imports System.Text
Imports pelvozo.logging

Namespace elneLin
Public Class DABoxRoutines
#Region "functions/subs"

    Public Shared Function GetAllBoxes(_xmlFile As String) As List(Of String)
        Dim myXMLdocument As New XmlDocument
        Dim _BoxesList As New List(Of String)
        Try
            myXMLdocument.Load(_xmlFile)
            Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(myXMLdocument.NameTable)
            ' Maps the default prefix to no namespace, so the unprefixed names in the XPath match
            ' elements that have no namespace.
            nsmgr.AddNamespace(String.Empty, String.Empty)
            Dim _xpath = "/settings/allboxes/box"
            Dim _nodelist As XmlNodeList = myXMLdocument.DocumentElement.SelectNodes(_xpath, nsmgr)
            For Each n In _nodelist
                If Not IsNothing(n) Then
                    ' A box without a boxname attribute yields Nothing here, and the next line
                    ' then throws; the catch below returns the names gathered up to that point.
                    Dim attr As XmlAttribute = n.Attributes("boxname")
                    _BoxesList.Add(attr.InnerXml)
                End If
            Next

        Catch ex As Exception

        End Try

        Return _BoxesList
    End Function

    Public Shared Function XMLBoxdetailsByBoxname(ByVal xmlFile As String, ByVal BoxnameToFind As String) As Dictionary(Of String, String)
        Dim _dictionary As New Dictionary(Of String, String)
        Try
            Dim xdoc As New XmlDocument()
            xdoc.Load(xmlFile)

            ' Walks only the root's direct children. The As XmlElement cast throws on a comment or
            ' text child, which ends the scan with whatever has been collected so far.
            For Each element As XmlElement In xdoc.DocumentElement
                If element.HasAttribute("boxname") Then
                    ' If a second element has the same boxname, adding its attributes throws a
                    ' duplicate-key error, so the result keeps only the first match.
                    If element.GetAttribute("boxname") = BoxnameToFind Then
                        For Each attribute In element.Attributes
                            Dim _key As String = attribute.Name
                            Dim _value As String = attribute.Value
                            _dictionary.Add(_key, _value)
                        Next
                    End If

                End If
            Next

        Catch ex As Exception
        End Try

        Return _dictionary
    End Function
    ''' <summary>
    ''' BoxDetails is read by position: 0 = name, 1 = active flag, 2 = type. A list shorter than
    ''' three raises an index error, which is reported as HasException.
    ''' </summary>
    Public Shared Function AddBox(_xmlFile As String, BoxDetails As List(Of String)) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        Dim xmlDoc As New XmlDocument
        Try
            xmlDoc.Load(_xmlFile)

            Dim nsmgr As New XmlNamespaceManager(xmlDoc.NameTable)
            nsmgr.AddNamespace(String.Empty, String.Empty)

            ' The name is put inside double quotes without escaping, so a name that contains a
            ' double quote makes the XPath invalid, and the catch reports it.
            Dim _xpath As String = "/settings/allboxes/box[" & "@boxname=""" & BoxDetails(0) & """" & "]"
            If IsNothing(xmlDoc.DocumentElement.SelectSingleNode(_xpath, nsmgr)) Then
                Dim _node As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, "box", Nothing)
                Dim _attrBoxName As XmlAttribute = xmlDoc.CreateAttribute("boxname")
                _attrBoxName.InnerText = BoxDetails(0)
                _node.Attributes.Append(_attrBoxName)
                Dim _attrBoxPassive As XmlAttribute = xmlDoc.CreateAttribute("boxactive")
                _attrBoxPassive.InnerText = BoxDetails(1)
                _node.Attributes.Append(_attrBoxPassive)
                Dim _attrBoxtype As XmlAttribute = xmlDoc.CreateAttribute("boxtype")
                _attrBoxtype.InnerText = BoxDetails(2)
                _node.Attributes.Append(_attrBoxtype)
                xmlDoc.DocumentElement.AppendChild(_node)
                result.Success = True
                result.ResultMessage = "newbox added"
                ' Saved only after the node is built, so a rejected duplicate leaves the file
                ' untouched.
                xmlDoc.Save(_xmlFile)
            Else
                result.Success = False
                result.HasError = True
                result.ResultMessage = "box already exists"
            End If
        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try
        Return result
    End Function
    Public Shared Function DeleteBox(_xmlFile As String, Boxname As String) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        Dim xmlDoc As New XmlDocument
        Try
            xmlDoc.Load(_xmlFile)

            Dim nsmgr As New XmlNamespaceManager(xmlDoc.NameTable)
            nsmgr.AddNamespace(String.Empty, String.Empty)

            Dim _xpath As String = "/settings/allboxes/box[" & "@boxname=""" & Boxname & """" & "]"
            ' SelectSingleNode returns the first match only, so if several boxes share a name, one
            ' call deletes just one of them.
            Dim _curNode As XmlNode = xmlDoc.DocumentElement.SelectSingleNode(_xpath, nsmgr)

            If Not IsNothing(_curNode) Then
                _curNode.ParentNode.RemoveChild(_curNode)
                xmlDoc.Save(_xmlFile)
                result.Success = True
                result.ResultMessage = "boxupdatet"
            Else
                result.Success = False
                result.HasError = True
                result.ResultMessage = "box does not exists"
            End If
        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Boxname is the current name and Boxdetails(0) is the new one. First the new name is looked
    ''' up, to refuse a rename onto a box that already exists.
    ''' </summary>
    Public Shared Function UpdateBox(_xmlFile As String, Boxname As String, Boxdetails As List(Of String)) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        Dim xmlDoc As New XmlDocument
        Try
            xmlDoc.Load(_xmlFile)

            Dim nsmgr As New XmlNamespaceManager(xmlDoc.NameTable)
            nsmgr.AddNamespace(String.Empty, String.Empty)

            Dim _xpath As String
            _xpath = "/settings/allboxes/box[" & "@boxname=""" & Boxdetails(0) & """" & "]"
            'namenswechsel erfolgt
            Dim _curNode As XmlNode = xmlDoc.DocumentElement.SelectSingleNode(_xpath, nsmgr)
            ' Goes ahead if no box has the new name or the name is unchanged. For example,
            ' renaming "A" to "B" is refused when "B" exists, while "A" to "A" just rewrites the
            ' other attributes. The non-short-circuit Or evaluates both sides, which is harmless
            ' here.
            If IsNothing(_curNode) Or (Boxname = Boxdetails(0)) Then
                _xpath = "/settings/allboxes/box[" & "@boxname=""" & Boxname & """" & "]"
                _curNode = xmlDoc.DocumentElement.SelectSingleNode(_xpath, nsmgr)
                If Not IsNothing(_curNode) Then
                    ' GetNamedItem returns Nothing if the attribute is missing, so a box lacking
                    ' any of the three attributes ends in the catch as HasException.
                    CType(_curNode.Attributes.GetNamedItem("boxname"), XmlAttribute).InnerXml = Boxdetails(0)

                    CType(_curNode.Attributes.GetNamedItem("boxactive"), XmlAttribute).InnerXml = Boxdetails(1)

                    CType(_curNode.Attributes.GetNamedItem("boxtype"), XmlAttribute).InnerXml = Boxdetails(2)

                    result.Success = True
                    result.ResultMessage = "boxupdatet"
                    xmlDoc.Save(_xmlFile)
                Else
                    result.Success = False
                    result.HasError = True
                    result.ResultMessage = "existierende box not found"
                End If
            Else
                result.Success = False
                result.HasError = True
                result.ResultMessage = "box name schon vergeben"
            End If

        Catch ex As Exception
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try
        Return result
    End Function
    Public Shared Sub XMLWriterNewBoxesFile(ByVal xmlFile As String)
        Try
            ' UnicodeEncoding writes UTF-16. The writer creates or overwrites the file and
            ' produces only the declaration and an empty settings root with no allboxes element,
            ' so GetAllBoxes on a fresh file returns an empty list.
            Dim myUnicodeEncoding As UnicodeEncoding = New UnicodeEncoding()
            Dim xmlTextWriter As XmlTextWriter = New XmlTextWriter(xmlFile, myUnicodeEncoding) With {
                .Formatting = Formatting.Indented,
                .Indentation = 4
            }
            xmlTextWriter.WriteStartDocument()
            xmlTextWriter.WriteStartElement("settings")
            xmlTextWriter.WriteEndElement()
            xmlTextWriter.Close()
        Catch ex As Exception

        End Try

    End Sub

#End Region
End Class
End Namespace
