' Reads and edits an XML configuration file that holds Template elements under
' /xmlCfg/cfg/Templates and Doctype elements under /xmlCfg/cfg/Doctypes. Every routine is shared
' and keeps no state between calls. Each one loads the file fresh into an XmlDocument, finds its
' target element with an XPath built from the caller's key, then reads or changes that element.
' Routines that change data write the whole document back to the same path. Templates are keyed by
' their id attribute and Doctypes by their name attribute, and the add routines refuse a key that
' is already present. List and change routines report their outcome in an OperationalResult, while
' the two Get...Details routines put failure text into the name field of the object they return.
Imports System.Xml
Imports pelvozo.logging

Namespace TemplateMananger
Public Class TemplateManagerRoutines

    ''' <summary>
    ''' Collects the id of each Template element that has one into ResultMessages, in document
    ''' order. GetElementsByTagName searches the whole document, so Template elements outside
    ''' /xmlCfg/cfg/Templates are listed too.
    ''' </summary>
    Public Shared Function GetListOfTemplates(_xmlFile As String) As OperationalResult(Of String)

        Dim _result As New OperationalResult(Of String)

        Dim _xml As New Xml.XmlDocument
        Try
            ' A missing or malformed file throws here and ends in the Catch, so Success is not set
            ' to True and the list stays empty.
            _xml.Load(_xmlFile)

            Dim nodeList As XmlNodeList = _xml.GetElementsByTagName(("Template"))

            For j As Integer = 0 To nodeList.Count - 1

                Dim Attrs As Xml.XmlAttributeCollection = nodeList(j).Attributes

                For k As Integer = 0 To Attrs.Count - 1

                    If Attrs(k).Name = ("id") Then

                        _result.ResultMessages.Add(Attrs(k).InnerXml)

                    End If

                Next

            Next
            ' Success is set only after the full scan has finished.
            _result.Success = True

        Catch ex As Exception
            _result.HasException = True
            _result.ExceptionMessage = ex.Message
        End Try

        Return _result

    End Function

    ''' <summary>
    ''' Appends a new Template element built from TemplateDetails, unless one with the same id is
    ''' already found under /xmlCfg/cfg/Templates. Each scalar property becomes an attribute, and
    ''' each MetaDefinitions entry becomes a child element named by its key with the value as its
    ''' text. This is the same shape that UpdateTemplateDetails and GetTemplateDetails read back.
    ''' </summary>
    Public Shared Function AddTemplate(_xmlFile As String, TemplateDetails As TemplateDetails) As OperationalResult(Of String)

        Dim _result As New OperationalResult(Of String)

        Dim doc As New XmlDocument()
        Try

            doc.Load(_xmlFile)

            Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(doc.NameTable)

            ' Add the required namespace
            nsmgr.AddNamespace("ainfo", "")

            ' With TemplateID "A1" the query is /xmlCfg/cfg/Templates/Template[@id='A1'], so only
            ' the first element with that exact id is returned.
            Dim query As String = ("/xmlCfg/cfg/Templates/Template[@id='") & TemplateDetails.TemplateID & ("']")
            Dim node As XmlNode = doc.DocumentElement.SelectSingleNode(query, nsmgr)

            ' A new element is created only when nothing matched. A match falls through to the
            ' Else, which returns HasError and leaves the file untouched.
            If (IsNothing(node)) Then
                ' The element is created in no namespace, which matches the unprefixed names the
                ' queries look for.
                Dim xmlnode As XmlNode = doc.CreateNode(XmlNodeType.Element, "Template", Nothing)

                Dim _attr As XmlAttribute = doc.CreateAttribute("id")
                _attr.InnerText = TemplateDetails.TemplateID
                xmlnode.Attributes.Append(_attr)

                Dim _attr1 As XmlAttribute = doc.CreateAttribute("name")
                _attr1.InnerText = TemplateDetails.TemplateName
                xmlnode.Attributes.Append(_attr1)

                Dim _attr2 As XmlAttribute = doc.CreateAttribute("anker1")
                _attr2.InnerText = TemplateDetails.Anker1
                xmlnode.Attributes.Append(_attr2)

                Dim _attr3 As XmlAttribute = doc.CreateAttribute("anker2")
                _attr3.InnerText = TemplateDetails.Anker2
                xmlnode.Attributes.Append(_attr3)

                Dim _attr4 As XmlAttribute = doc.CreateAttribute("doctype")
                _attr4.InnerText = TemplateDetails.Doctype
                xmlnode.Attributes.Append(_attr4)

                Dim _attr5 As XmlAttribute = doc.CreateAttribute("templatefile")
                ' The file name is lower-cased here and again when read in GetTemplateDetails.
                ' Because the XPath comparison is exact, a lookup by templatefile must use the
                ' lower-case value.
                _attr5.InnerText = TemplateDetails.TemplateFile.ToLower
                xmlnode.Attributes.Append(_attr5)

                Dim _attr7 As XmlAttribute = doc.CreateAttribute("staticvalue")
                _attr7.InnerText = TemplateDetails.StaticValues
                xmlnode.Attributes.Append(_attr7)

                Dim _attr8 As XmlAttribute = doc.CreateAttribute("imagecoordinates")
                _attr8.InnerText = TemplateDetails.ImageCoordinates
                xmlnode.Attributes.Append(_attr8)

                Dim _attr9 As XmlAttribute = doc.CreateAttribute("headertext")
                _attr9.InnerText = TemplateDetails.HeaderText
                xmlnode.Attributes.Append(_attr9)


                ' Each key must be a valid XML element name. Otherwise CreateElement throws, and
                ' the whole add ends in the Catch without saving.
                If TemplateDetails.MetaDefinitions.Count > 0 Then
                    For Each metadaten As KeyValuePair(Of String, String) In TemplateDetails.MetaDefinitions
                        Dim _attr1AdditionalMeta As XmlElement = doc.CreateElement(metadaten.Key)
                        _attr1AdditionalMeta.InnerText = metadaten.Value
                        xmlnode.AppendChild(_attr1AdditionalMeta)

                    Next

                End If

                ' If returns the Templates container when it exists and otherwise the root
                ' element, so the new element is appended to one of the two.
                Call If(doc.SelectSingleNode("/xmlCfg/cfg/Templates"), doc.DocumentElement).AppendChild(xmlnode)

                _result.Success = True
                _result.ResultMessage = "Template ist angelegt."
                ' The document is written back only on this create path, and the write replaces
                ' the file's whole content.
                doc.Save(_xmlFile)

            Else
                _result.Success = False
                ' HasError marks a request that was refused, as opposed to HasException, which
                ' marks a thrown exception.
                _result.HasError = True
                _result.ResultMessage = "Template bereits vorhanden."
            End If

        Catch ex As Exception
            _result.HasException = True
            _result.ExceptionMessage = ex.Message
        End Try

        Return _result

    End Function

    ''' <summary>
    ''' Removes the Template with the given id and saves the file. An unknown id returns HasError
    ''' and leaves the file as it was.
    ''' </summary>
    Public Shared Function DeleteTemplate(_xmlFile As String, id As String) As OperationalResult(Of String)

        Dim _result As New OperationalResult(Of String)

        Dim doc As New XmlDocument()
        Try

            doc.Load(_xmlFile)

            Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(doc.NameTable)

            ' Add the required namespace
            nsmgr.AddNamespace("ainfo", "")

            Dim query As String = ("/xmlCfg/cfg/Templates/Template[@id='") & id & ("']")

            Dim node As XmlNode = doc.DocumentElement.SelectSingleNode(query, nsmgr)

            If Not IsNothing(node) Then

                ' Removing through ParentNode works wherever the match sits, and it takes the
                ' element's attributes and child meta elements with it.
                node.ParentNode.RemoveChild(node)

                doc.Save(_xmlFile)

                _result.Success = True
                _result.ResultMessage = "Template ist gelöscht."

            Else
                _result.Success = False
                _result.HasError = True
                _result.ResultMessage = "Template nicht vorhanden."

            End If


        Catch ex As Exception
            _result.HasException = True
            _result.ExceptionMessage = ex.Message
        End Try

        Return _result

    End Function

    ''' <summary>
    ''' Overwrites the attributes of the Template found by id and makes its child elements mirror
    ''' TemplateDetails.MetaDefinitions. Existing values are updated, missing keys are added and
    ''' keys no longer present are removed. The id is used only to find the element and is never
    ''' rewritten.
    ''' </summary>
    Public Shared Function UpdateTemplateDetails(_xmlFile As String, id As String, TemplateDetails As TemplateDetails) As OperationalResult(Of String)

        Dim _result As New OperationalResult(Of String)

        Dim doc As New XmlDocument()
        Try

            doc.Load(_xmlFile)

            Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(doc.NameTable)

            ' Add the required namespace
            nsmgr.AddNamespace("ccfg", "")

            Dim query As String = ("/xmlCfg/cfg/Templates/Template[@id='") & id & ("']")
            Dim node As XmlNode = doc.DocumentElement.SelectSingleNode(query, nsmgr)

            If Not IsNothing(node) Then

                ' Each attribute is overwritten if present, or created and appended if absent, so
                ' an element lacking one of these attributes gains it on update.
                Dim nodeName As XmlAttribute = CType(node.Attributes.GetNamedItem("name"), XmlAttribute)
                If Not IsNothing(nodeName) Then
                    nodeName.InnerXml = TemplateDetails.TemplateName
                Else
                    nodeName = doc.CreateAttribute("name")
                    nodeName.InnerXml = TemplateDetails.TemplateName
                    node.Attributes.Append(nodeName)
                End If

                Dim nodeAnker1 As XmlAttribute = CType(node.Attributes.GetNamedItem("anker1"), XmlAttribute)
                If Not IsNothing(nodeAnker1) Then
                    nodeAnker1.InnerXml = TemplateDetails.Anker1
                Else
                    nodeAnker1 = doc.CreateAttribute("anker1")
                    nodeAnker1.InnerXml = TemplateDetails.Anker1
                    node.Attributes.Append(nodeAnker1)
                End If

                Dim nodeAnker2 As XmlAttribute = CType(node.Attributes.GetNamedItem("anker2"), XmlAttribute)
                If Not IsNothing(nodeAnker2) Then
                    nodeAnker2.InnerXml = TemplateDetails.Anker2
                Else
                    nodeAnker2 = doc.CreateAttribute("anker2")
                    nodeAnker2.InnerXml = TemplateDetails.Anker2
                    node.Attributes.Append(nodeAnker2)
                End If

                Dim nodeDoctype As XmlAttribute = CType(node.Attributes.GetNamedItem("doctype"), XmlAttribute)
                If Not IsNothing(nodeDoctype) Then
                    nodeDoctype.InnerXml = TemplateDetails.Doctype
                Else
                    nodeDoctype = doc.CreateAttribute("doctype")
                    nodeDoctype.InnerXml = TemplateDetails.Doctype
                    node.Attributes.Append(nodeDoctype)
                End If

                Dim nodeTemplatefile As XmlAttribute = CType(node.Attributes.GetNamedItem("templatefile"), XmlAttribute)
                If Not IsNothing(nodeTemplatefile) Then
                    ' Lower-cased as in AddTemplate, so lookups by templatefile keep matching
                    ' after an update.
                    nodeTemplatefile.InnerXml = TemplateDetails.TemplateFile.ToLower
                Else
                    nodeTemplatefile = doc.CreateAttribute("templatefile")
                    nodeTemplatefile.InnerXml = TemplateDetails.TemplateFile.ToLower
                    node.Attributes.Append(nodeTemplatefile)
                End If

                Dim nodeStaticValue As XmlAttribute = CType(node.Attributes.GetNamedItem("staticvalue"), XmlAttribute)
                If Not IsNothing(nodeStaticValue) Then
                    nodeStaticValue.InnerXml = TemplateDetails.StaticValues
                Else
                    nodeStaticValue = doc.CreateAttribute("staticvalue")
                    nodeStaticValue.InnerXml = TemplateDetails.StaticValues
                    node.Attributes.Append(nodeStaticValue)
                End If

                Dim nodeImageCoordinates As XmlAttribute = CType(node.Attributes.GetNamedItem("imagecoordinates"), XmlAttribute)
                If Not IsNothing(nodeImageCoordinates) Then
                    nodeImageCoordinates.InnerXml = TemplateDetails.ImageCoordinates
                Else
                    nodeImageCoordinates = doc.CreateAttribute("imagecoordinates")
                    nodeImageCoordinates.InnerXml = TemplateDetails.ImageCoordinates
                    node.Attributes.Append(nodeImageCoordinates)
                End If


                Dim nodeHeaderText As XmlAttribute = CType(node.Attributes.GetNamedItem("headertext"), XmlAttribute)
                If Not IsNothing(nodeHeaderText) Then
                    nodeHeaderText.InnerXml = TemplateDetails.HeaderText
                Else
                    nodeHeaderText = doc.CreateAttribute("headertext")
                    nodeHeaderText.InnerXml = TemplateDetails.HeaderText
                    node.Attributes.Append(nodeHeaderText)
                End If

                'Bestehende Nodes übertragen
                Dim MetaDefinitions As New Dictionary(Of String, String)
                ' Takes a snapshot of the current child elements as name to text before anything
                ' changes; the next loop uses it to tell which keys are new. Two children with the
                ' same name make Add throw, which ends the update in the outer Catch without
                ' saving.
                If node.HasChildNodes Then
                    For n As Integer = 0 To node.ChildNodes.Count - 1
                        MetaDefinitions.Add(node.ChildNodes(n).Name, node.ChildNodes(n).InnerText)
                    Next
                End If

                ' Example: children <Kunde>A</Kunde><Alt>x</Alt> with incoming {Kunde: B, Neu: C}.
                ' Neu is appended, Kunde is set to B, and the later pass removes Alt, leaving
                ' <Kunde>B</Kunde><Neu>C</Neu>.
                If TemplateDetails.MetaDefinitions.Count > 0 Then
                    For Each metadaten As KeyValuePair(Of String, String) In TemplateDetails.MetaDefinitions
                        Dim value As String
                        'kommt noch nicht vor -> hinzufügen
                        If MetaDefinitions.TryGetValue(metadaten.Key, value) = False Then
                            Dim _nodeAdditionalMeta As XmlElement = doc.CreateElement(metadaten.Key)
                            _nodeAdditionalMeta.InnerText = metadaten.Value
                            ' Inserting after LastChild puts the element at the end. When the node
                            ' has no children, LastChild is Nothing and InsertAfter places the
                            ' element first, which is the same position.
                            node.InsertAfter(_nodeAdditionalMeta, node.LastChild)
                        End If
                        'kommt schon vor -> checken ob Value bereits belegt
                        If node.HasChildNodes Then
                            For n As Integer = 0 To node.ChildNodes.Count - 1
                                If node.ChildNodes(n).Name = metadaten.Key Then
                                    If node.ChildNodes(n).InnerText <> metadaten.Value Then
                                        node.ChildNodes(n).InnerText = metadaten.Value
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If

                'Bestehende Nodes übertragen
                If node.HasChildNodes Then
                    ' Removal pass: a child whose name is not a key of the incoming
                    ' MetaDefinitions is deleted. The For bound is fixed from the starting count,
                    ' so the index check skips positions past the shrinking list. After a removal,
                    ' n is stepped back so that the child which moved into slot n is examined
                    ' next.
                    For n As Integer = 0 To node.ChildNodes.Count - 1
                        Try
                            'Node zwischenzeitlich durch löschen verringert?
                            If n <= node.ChildNodes.Count - 1 Then
                                Dim value As String = ""
                                'Nodename noch in Liste enthalten -> ok, ansonsten löschen
                                If TemplateDetails.MetaDefinitions.TryGetValue(node.ChildNodes(n).Name, value) = False Then
                                    node.RemoveChild(node.ChildNodes.Item(n))
                                    n = n - 1
                                End If
                            End If
                        Catch ex As Exception
                            'zwischenzeitliche löschvorgänge
                        End Try
                    Next
                End If

                ' The save comes after all attribute and child changes, so an exception that
                ' reaches the outer Catch leaves the file unchanged.
                _result.Success = True
                _result.ResultMessage = "Template wurde gespeichert."
                doc.Save(_xmlFile)

            Else
                _result.Success = False
                _result.HasError = True
                _result.ResultMessage = "Template nicht vorhanden."
            End If


        Catch ex As Exception
            _result.HasException = True
            _result.ExceptionMessage = ex.Message
        End Try

        Return _result

    End Function

    Public Shared Function GetTemplateDetails(_xmlFile As String, _attributeName As String, _attributeValue As String) As TemplateDetails

        Dim Doc As New Xml.XmlDocument
        Dim _result As New TemplateDetails

        Try
            Doc.Load(_xmlFile)

            Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(Doc.NameTable)

            ' Add the required namespace
            nsmgr.AddNamespace("ccfg", "")

            Dim query As String = ("/xmlCfg/cfg/Templates/Template[@") & _attributeName & ("='") & _attributeValue & ("']")

            Dim node As XmlNode = Doc.DocumentElement.SelectSingleNode(query, nsmgr)

            If Not IsNothing(node) Then

                ' The id is read from the element itself, so a lookup by another attribute still
                ' returns the stored TemplateID.
                Dim nodeId As XmlAttribute = CType(node.Attributes.GetNamedItem("id"), XmlAttribute)
                If Not IsNothing(nodeId) Then
                    _result.TemplateID = nodeId.InnerXml
                End If

                Dim nodeName As XmlAttribute = CType(node.Attributes.GetNamedItem("name"), XmlAttribute)
                If Not IsNothing(nodeName) Then
                    _result.TemplateName = nodeName.InnerXml
                End If

                Dim nodeAnker1 As XmlAttribute = CType(node.Attributes.GetNamedItem("anker1"), XmlAttribute)
                If Not IsNothing(nodeAnker1) Then
                    _result.Anker1 = nodeAnker1.InnerXml
                End If

                Dim nodeAnker2 As XmlAttribute = CType(node.Attributes.GetNamedItem("anker2"), XmlAttribute)
                If Not IsNothing(nodeAnker2) Then
                    _result.Anker2 = nodeAnker2.InnerXml
                End If

                Dim nodeDoctype As XmlAttribute = CType(node.Attributes.GetNamedItem("doctype"), XmlAttribute)
                If Not IsNothing(nodeDoctype) Then
                    _result.Doctype = nodeDoctype.InnerXml
                End If

                Dim nodeTemplateFile As XmlAttribute = CType(node.Attributes.GetNamedItem("templatefile"), XmlAttribute)
                If Not IsNothing(nodeTemplateFile) Then
                    _result.TemplateFile = nodeTemplateFile.InnerXml.ToLower
                End If

                Dim nodeStaticvalue As XmlAttribute = CType(node.Attributes.GetNamedItem("staticvalue"), XmlAttribute)
                If Not IsNothing(nodeStaticvalue) Then
                    _result.StaticValues = nodeStaticvalue.InnerXml
                End If

                Dim nodeImageCoordinates As XmlAttribute = CType(node.Attributes.GetNamedItem("imagecoordinates"), XmlAttribute)
                If Not IsNothing(nodeImageCoordinates) Then
                    _result.ImageCoordinates = nodeImageCoordinates.InnerXml
                End If

                Dim nodeHeaderText As XmlAttribute = CType(node.Attributes.GetNamedItem("headertext"), XmlAttribute)
                If Not IsNothing(nodeHeaderText) Then
                    _result.HeaderText = nodeHeaderText.InnerXml
                End If

                ' Child elements become MetaDefinitions entries with the element name as key and
                ' its text as value, the reverse of what AddTemplate writes. Duplicate child names
                ' make Add throw, and the error text then lands in TemplateName.
                Dim MetaDefinitions As New Dictionary(Of String, String)
                If node.HasChildNodes Then
                    For n As Integer = 0 To node.ChildNodes.Count - 1
                        MetaDefinitions.Add(node.ChildNodes(n).Name, node.ChildNodes(n).InnerText)
                    Next
                End If
                _result.MetaDefinitions = MetaDefinitions

            Else
                _result.TemplateName = "Template nicht vorhanden!"
            End If


        Catch ex As Exception
            _result.TemplateName = "Fehler beim Laden der Daten aus Config File: " & ex.Message
        End Try

        Return _result

    End Function

    ''' <summary>
    ''' Reads one Doctype by name. Its metadaten and metatyp attributes hold lists joined with "|",
    ''' which are split back into Metadaten and Metatypen. For example, "Kunde|Datum" yields Kunde
    ''' and Datum, and an empty attribute yields a single empty entry. Failures come back as message
    ''' text in DoctypeName.
    ''' </summary>
    Public Shared Function GetDoctypeDetails(_xmlFile As String, name As String) As DoctypeDetails

        Dim Doc As New Xml.XmlDocument
        Dim _result As New DoctypeDetails

        Try
            Doc.Load(_xmlFile)

            Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(Doc.NameTable)

            ' Add the required namespace
            nsmgr.AddNamespace("ccfg", "")

            Dim query As String = ("/xmlCfg/cfg/Doctypes/Doctype[@name='") & name & ("']")

            Dim node As XmlNode = Doc.DocumentElement.SelectSingleNode(query, nsmgr)

            If Not IsNothing(node) Then

                ' DoctypeName is taken from the argument rather than from the stored attribute;
                ' the XPath match on @name makes the two equal.
                _result.DoctypeName = name

                'Metadaten laden
                Dim nodeMeta As XmlAttribute = CType(node.Attributes.GetNamedItem("metadaten"), XmlAttribute)
                Dim MetaDefinitions As String() = nodeMeta.InnerText.Split("|"c)
                For Each MetaDefinition In MetaDefinitions
                    _result.Metadaten.Add(MetaDefinition)
                Next

                'Metatypen laden
                Dim nodeType As XmlAttribute = CType(node.Attributes.GetNamedItem("metatyp"), XmlAttribute)
                Dim MetaTypes As String() = nodeType.InnerText.Split("|"c)
                For Each MetaType In MetaTypes
                    _result.Metatypen.Add(MetaType)
                Next

            Else
                _result.DoctypeName = "Doctype nicht vorhanden!"
            End If


        Catch ex As Exception
            _result.DoctypeName = "Fehler beim Laden der Daten aus Config File: " & ex.Message
        End Try

        Return _result

    End Function

    ''' <summary>
    ''' Creates a Doctype element with name, metadaten and metatyp attributes, unless one with the
    ''' same name is already found. Both lists are stored as "|"-joined strings, the form that
    ''' GetDoctypeDetails splits.
    ''' </summary>
    Public Shared Function AddDoctypeDetails(_xmlFile As String, DoctypeDetails As DoctypeDetails) As OperationalResult(Of String)

        Dim _result As New OperationalResult(Of String)

        Dim doc As New XmlDocument()
        Try
            doc.Load(_xmlFile)

            Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(doc.NameTable)

            ' Add the required namespace
            nsmgr.AddNamespace("ainfo", "")

            Dim query As String = ("/xmlCfg/cfg/Doctypes/Doctype[@name='") & DoctypeDetails.DoctypeName & ("']")
            Dim node As XmlNode = doc.DocumentElement.SelectSingleNode(query, nsmgr)

            If (IsNothing(node)) Then
                Dim xmlnode As XmlNode = doc.CreateNode(XmlNodeType.Element, "Doctype", Nothing)

                'connected metadaten zusammenstellen
                Dim _attr As XmlAttribute = doc.CreateAttribute("metadaten")
                Dim metadaten As String = String.Empty
                ' Join: {"Kunde","Datum"} becomes "Kunde|Datum", and an empty list gives an empty
                ' attribute. The empty-string test decides whether a separator goes before the
                ' next entry.
                For Each Metadata In DoctypeDetails.Metadaten
                    If metadaten = String.Empty Then
                        metadaten += Metadata
                    Else
                        metadaten += "|" & Metadata
                    End If
                Next
                _attr.InnerText = metadaten
                xmlnode.Attributes.Append(_attr)

                'connected metatypen zusammenstellen
                Dim _attr1 As XmlAttribute = doc.CreateAttribute("metatyp")
                Dim metatypen As String = String.Empty
                For Each Metatyp In DoctypeDetails.Metatypen
                    If metatypen = String.Empty Then
                        metatypen += Metatyp
                    Else
                        metatypen += "|" & Metatyp
                    End If
                Next
                _attr1.InnerText = metatypen
                xmlnode.Attributes.Append(_attr1)

                'name in attribut übertragen
                Dim _attr2 As XmlAttribute = doc.CreateAttribute("name")
                _attr2.InnerText = DoctypeDetails.DoctypeName
                xmlnode.Attributes.Append(_attr2)

                ' Uses the same container fallback as AddTemplate: the Doctypes element if
                ' present, otherwise the root element.
                Call If(doc.SelectSingleNode("/xmlCfg/cfg/Doctypes"), doc.DocumentElement).AppendChild(xmlnode)

                _result.Success = True
                _result.ResultMessage = "Doctype-Definition ist angelegt."

                doc.Save(_xmlFile)

            Else
                _result.Success = False
                _result.HasError = True
                _result.ResultMessage = "Doctype-Definition ist bereits vorhanden."
            End If

        Catch ex As Exception
            _result.HasException = True
            _result.ExceptionMessage = ex.Message
        End Try

        Return _result

    End Function

    ''' <summary>
    ''' Removes the Doctype with this name and saves the file. A missing name returns HasError and
    ''' leaves the file as it was. Template elements whose doctype attribute refers to it are not
    ''' changed.
    ''' </summary>
    Public Shared Function DeleteDoctype(_xmlFile As String, name As String) As OperationalResult(Of String)

        Dim _result As New OperationalResult(Of String)

        Dim doc As New XmlDocument()
        Try

            doc.Load(_xmlFile)

            Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(doc.NameTable)

            ' Add the required namespace
            nsmgr.AddNamespace("ainfo", "")

            Dim query As String = ("/xmlCfg/cfg/Doctypes/Doctype[@name='") & name & ("']")

            Dim node As XmlNode = doc.DocumentElement.SelectSingleNode(query, nsmgr)

            If Not IsNothing(node) Then

                node.ParentNode.RemoveChild(node)

                doc.Save(_xmlFile)

                _result.Success = True
                _result.ResultMessage = "Doctype ist gelöscht."

            Else
                _result.Success = False
                _result.HasError = True
                _result.ResultMessage = "Doctype nicht vorhanden."

            End If


        Catch ex As Exception
            _result.HasException = True
            _result.ExceptionMessage = ex.Message
        End Try

        Return _result

    End Function

    ''' <summary>
    ''' Updates the Doctype found by its current name. The name attribute is set to
    ''' DoctypeDetails.DoctypeName, so passing a different name renames the entry. Both lists are
    ''' rejoined with "|" and written, or set to empty text when the incoming list is empty.
    ''' </summary>
    Public Shared Function UpdateDoctype(_xmlFile As String, name As String, DoctypeDetails As DoctypeDetails) As OperationalResult(Of String)

        Dim _result As New OperationalResult(Of String)

        Dim doc As New XmlDocument()
        Try
            doc.Load(_xmlFile)

            Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(doc.NameTable)

            ' Add the required namespace
            nsmgr.AddNamespace("ccfg", "")

            Dim query As String = ("/xmlCfg/cfg/Doctypes/Doctype[@name='") & name & ("']")
            Dim node As XmlNode = doc.DocumentElement.SelectSingleNode(query, nsmgr)

            If Not IsNothing(node) Then
                ' The element was matched on @name, so this attribute is present here.
                Dim nodeName As XmlAttribute = CType(node.Attributes.GetNamedItem("name"), XmlAttribute)
                nodeName.InnerXml = DoctypeDetails.DoctypeName

                'connected metadaten zusammenstellen
                If DoctypeDetails.Metadaten.Count > 0 Then
                    Dim metadaten As String = String.Empty
                    For Each Metadata In DoctypeDetails.Metadaten
                        If metadaten = String.Empty Then
                            metadaten += Metadata
                        Else
                            metadaten += "|" & Metadata
                        End If
                    Next
                    Dim nodeMeta As XmlAttribute = CType(node.Attributes.GetNamedItem("metadaten"), XmlAttribute)
                    If Not IsNothing(nodeMeta) Then
                        nodeMeta.InnerXml = metadaten
                    Else
                        nodeMeta = doc.CreateAttribute("metadaten")
                        nodeMeta.InnerXml = metadaten
                        node.Attributes.Append(nodeMeta)
                    End If
                    'Metadaten vorhanden? Wenn nicht aus config löschen
                Else
                    Dim nodeMeta As XmlAttribute = CType(node.Attributes.GetNamedItem("metadaten"), XmlAttribute)
                    nodeMeta.InnerXml = ""
                End If

                'connected metatypen zusammenstellen
                If DoctypeDetails.Metatypen.Count > 0 Then
                    Dim metatypen As String = String.Empty
                    For Each Metatyp In DoctypeDetails.Metatypen
                        If metatypen = String.Empty Then
                            metatypen += Metatyp
                        Else
                            metatypen += "|" & Metatyp
                        End If
                    Next
                    Dim nodeType As XmlAttribute = CType(node.Attributes.GetNamedItem("metatyp"), XmlAttribute)
                    If Not IsNothing(nodeType) Then
                        nodeType.InnerXml = metatypen
                    Else
                        nodeType = doc.CreateAttribute("metatyp")
                        nodeType.InnerXml = metatypen
                        node.Attributes.Append(nodeType)
                    End If
                    'Metatypen vorhanden? Wenn nicht aus config löschen
                Else
                    Dim nodeType As XmlAttribute = CType(node.Attributes.GetNamedItem("metatyp"), XmlAttribute)
                    nodeType.InnerXml = ""
                End If

                _result.Success = True
                _result.ResultMessage = "Werte wurden gespeichert."

                ' The file is written only after both lists are applied, so an exception before
                ' this point leaves it unchanged.
                doc.Save(_xmlFile)

            Else
                _result.Success = False
                _result.HasError = True
                _result.ResultMessage = "Doctype nicht vorhanden."
            End If


        Catch ex As Exception
            _result.HasException = True
            _result.ExceptionMessage = ex.Message
        End Try

        Return _result

    End Function

    ''' <summary>
    ''' Lists the name of each Doctype element found anywhere in the document, in document order, in
    ''' the same way GetListOfTemplates lists template ids.
    ''' </summary>
    Public Shared Function GetListOfDoctypes(_xmlFile As String) As OperationalResult(Of String)

        Dim _result As New OperationalResult(Of String)

        Dim _xml As New Xml.XmlDocument
        Try
            _xml.Load(_xmlFile)

            Dim nodeList As XmlNodeList = _xml.GetElementsByTagName(("Doctype"))

            For j As Integer = 0 To nodeList.Count - 1

                Dim Attrs As Xml.XmlAttributeCollection = nodeList(j).Attributes

                For k As Integer = 0 To Attrs.Count - 1

                    If Attrs(k).Name = ("name") Then

                        _result.ResultMessages.Add(Attrs(k).InnerXml)

                    End If

                Next

            Next
            _result.Success = True

        Catch ex As Exception
            _result.HasException = True
            _result.ExceptionMessage = ex.Message
        End Try

        Return _result

    End Function


End Class
End Namespace
