' Shared helpers that load an XML file and scan only the direct children of its root element,
' matching each child on an attribute value. Depending on the method, a match yields a dictionary
' of the element's attributes, a list of one attribute's values, an in-place attribute rewrite, or
' removal of the element. Every call reloads the file from the given path, and the methods that
' modify it save back to that same path, so no state is held between calls. Exceptions are caught
' inside each method, so callers receive whatever was gathered before a failure, and writers skip
' the save. Many attribute names come from StringResolver.ResolveString rather than from
' parameters.
Imports System.Xml

''' <summary>
''' All members are Shared, so callers use the class name directly and no instance is created.
''' </summary>
Public Class XMLfunctionsProgramSpecific

#Region "Get Dic"

    ''' <summary>
    ''' Collects every attribute of the root's child elements whose key attribute, named by
    ''' StringResolver, equals uuidToFind. The result maps each attribute name to its value.
    ''' </summary>
    Public Shared Function XMLgetDicOfEntriesByUUID(ByVal xmlFile As String, ByVal uuidToFind As String) As Dictionary(Of String, String)
        Dim DicOfEntrys As New Dictionary(Of String, String)
        Try
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(xmlFile)

            ' Iterating the root yields child nodes. A node that is not an XmlElement, such as a
            ' comment, fails the cast and ends the scan through the catch block.
            For Each el As XmlElement In xmlDoc.DocumentElement
                If (el.HasAttribute(StringResolver.ResolveString("", 57844))) Then
                    If (el.GetAttribute(StringResolver.ResolveString("", 57844)) = uuidToFind) Then
                        For Each oAttribute In el.Attributes
                            Dim oAttributeName As String = oAttribute.Name
                            Dim oAttributeValue As String = oAttribute.Value

                            ' Within one element, names are unique, so Add cannot collide. If a
                            ' second element also matches, its first attribute name repeats, Add
                            ' throws, and the dictionary keeps only the first element's entries.
                            DicOfEntrys.Add(oAttributeName, oAttributeValue)
                        Next
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        ' This is reached even after a caught exception, so a missing or malformed file returns an
        ' empty dictionary.
        XMLgetDicOfEntriesByUUID = DicOfEntrys
    End Function

    ''' <summary>
    ''' Same scan as the UUID lookup, but the caller picks the attribute and value to match. One
    ''' attribute name resolved from StringResolver acts as a filter on the matched element.
    ''' </summary>
    Public Shared Function XMLgetDicOfEntriesByAttributeAndValue(ByVal xmlFile As String, ByVal attributeToSearch As String, ByVal valueToFind As String) As Dictionary(Of String, String)
        Dim DicOfEntrys As New Dictionary(Of String, String)

        Try
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(xmlFile)
            For Each el As XmlElement In xmlDoc.DocumentElement
                If (el.HasAttribute(attributeToSearch)) Then
                    If (el.GetAttribute(attributeToSearch) = valueToFind) Then
                        For Each oAttribute In el.Attributes
                            Dim oAttributeName As String = oAttribute.Name
                            Dim oAttributeValue As String = oAttribute.Value

                            ' Every attribute other than the filter attribute is copied. The
                            ' filter attribute is copied only when its lowercased value equals the
                            ' second resolved string. Any other value clears the dictionary and
                            ' stops reading this element's attributes.
                            If Not (oAttributeName = StringResolver.ResolveString("", 57791)) Then
                                DicOfEntrys.Add(oAttributeName, oAttributeValue)
                            ElseIf oAttributeValue.ToLower = StringResolver.ResolveString("", 57379) Then
                                DicOfEntrys.Add(oAttributeName, oAttributeValue)
                            Else
                                ' Clear empties the entire dictionary, including entries taken
                                ' from earlier matching elements. The outer loop still continues,
                                ' so a later match can refill it.
                                DicOfEntrys.Clear()
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

        XMLgetDicOfEntriesByAttributeAndValue = DicOfEntrys
    End Function

    ''' <summary>
    ''' Overload that adds a substring option. When contains is True, the attribute value only needs
    ''' to include valueToFind. When it is False, the two must be equal. The filter rule on the
    ''' resolved attribute is the same in both branches.
    ''' </summary>
    Public Shared Function XMLgetDicOfEntriesByAttributeAndValue(ByVal xmlFile As String, ByVal attributeToSearch As String, ByVal valueToFind As String, ByVal contains As Boolean) As Dictionary(Of String, String)
        Dim DicOfEntrys As New Dictionary(Of String, String)
        Try
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(xmlFile)

            For Each el As XmlElement In xmlDoc.DocumentElement
                If (el.HasAttribute(attributeToSearch)) Then
                    Select Case contains
                        Case True
                            ' String.Contains is ordinal and case-sensitive here. An empty
                            ' valueToFind is contained in every string, so every element carrying
                            ' the attribute matches.
                            If (el.GetAttribute(attributeToSearch).Contains(valueToFind)) Then
                                For Each oAttribute In el.Attributes
                                    Dim oAttributeName As String = oAttribute.Name
                                    Dim oAttributeValue As String = oAttribute.Value

                                    If Not (oAttributeName = StringResolver.ResolveString("", 59142)) Then
                                        DicOfEntrys.Add(oAttributeName, oAttributeValue)
                                    ElseIf oAttributeValue.ToLower = StringResolver.ResolveString("", 63450) Then
                                        DicOfEntrys.Add(oAttributeName, oAttributeValue)
                                    Else
                                        ' As in the other overload, this discards everything
                                        ' gathered so far and leaves only this element's attribute
                                        ' loop.
                                        DicOfEntrys.Clear()
                                        Exit For
                                    End If
                                Next
                            End If
                        Case Else
                            If (el.GetAttribute(attributeToSearch) = valueToFind) Then
                                For Each oAttribute In el.Attributes
                                    Dim oAttributeName As String = oAttribute.Name
                                    Dim oAttributeValue As String = oAttribute.Value

                                    If Not (oAttributeName = StringResolver.ResolveString("", 59142)) Then
                                        DicOfEntrys.Add(oAttributeName, oAttributeValue)
                                    ElseIf oAttributeValue.ToLower = StringResolver.ResolveString("", 63450) Then
                                        DicOfEntrys.Add(oAttributeName, oAttributeValue)
                                    Else
                                        DicOfEntrys.Clear()
                                        Exit For
                                    End If
                                Next
                            End If
                    End Select
                End If
            Next
        Catch ex As Exception
        End Try
        XMLgetDicOfEntriesByAttributeAndValue = DicOfEntrys
    End Function

#End Region


#Region "Update Attributes"

    ''' <summary>
    ''' Sets one attribute, named by StringResolver, on every root child whose key attribute equals
    ''' valueToFind, then writes the file back.
    ''' </summary>
    Public Shared Sub XMLUpdateDeletedAttributeByUUID(ByVal xmlFile As String, ByVal valueToFind As String, ByVal newValue As String)
        Try
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(xmlFile)
            ' No Exit For is used, so every matching element is updated, not only the first one.
            For Each el As XmlElement In xmlDoc.DocumentElement
                If (el.HasAttribute(StringResolver.ResolveString("", 59086))) Then
                    If (el.GetAttribute(StringResolver.ResolveString("", 59086)) = valueToFind) Then
                        For Each oAttribute In el.Attributes
                            Select Case oAttribute.Name
                                Case StringResolver.ResolveString("", 63034)
                                    oAttribute.Value = newValue
                            End Select
                        Next
                    End If
                End If
            Next
            ' Save runs even when nothing matched. If load or iteration throws, the catch skips
            ' Save and the file on disk is left as it was.
            xmlDoc.Save(xmlFile)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the update method above, with a different pair of resolved attribute names
    ''' for the key and for the attribute being overwritten.
    ''' </summary>
    Public Shared Sub XMLUpdateWVAttributeByUUID(ByVal xmlFile As String, ByVal valueToFind As String, ByVal newValue As String)
        Try
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(xmlFile)
            For Each el As XmlElement In xmlDoc.DocumentElement
                If (el.HasAttribute(StringResolver.ResolveString("", 58102))) Then
                    If (el.GetAttribute(StringResolver.ResolveString("", 58102)) = valueToFind) Then
                        ' Only an attribute the element already has is changed. The Select Case
                        ' never creates the target attribute when it is absent.
                        For Each oAttribute In el.Attributes
                            Select Case oAttribute.Name
                                Case StringResolver.ResolveString("", 58015)
                                    oAttribute.Value = newValue
                            End Select
                        Next
                    End If
                End If
            Next
            xmlDoc.Save(xmlFile)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same load, match, overwrite and save sequence, again using its own pair of resolved
    ''' attribute names.
    ''' </summary>
    Public Shared Sub XMLUpdateTagsAttributeByUUID(ByVal xmlFile As String, ByVal valueToFind As String, ByVal newValue As String)
        Try
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(xmlFile)
            For Each el As XmlElement In xmlDoc.DocumentElement
                If (el.HasAttribute(StringResolver.ResolveString("", 61630))) Then
                    If (el.GetAttribute(StringResolver.ResolveString("", 61630)) = valueToFind) Then
                        For Each oAttribute In el.Attributes
                            Select Case oAttribute.Name
                                Case StringResolver.ResolveString("", 59956)
                                    oAttribute.Value = newValue
                            End Select
                        Next
                    End If
                End If
            Next
            xmlDoc.Save(xmlFile)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "XML Delete Functions"

    ''' <summary>
    ''' Removes the first root child whose given attribute equals valueToFind, then saves the file.
    ''' </summary>
    Public Shared Sub XMLDeleteElementByAttribute(ByVal xmlFile As String, ByVal attributeToCheck As String, ByVal valueToFind As String)
        Try
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(xmlFile)

            For Each el As XmlElement In xmlDoc.DocumentElement
                If (el.HasAttribute(attributeToCheck)) Then
                    If (el.GetAttribute(attributeToCheck) = valueToFind) Then
                        ' Removing the element changes the child list being enumerated. The
                        ' immediate Exit For keeps the enumeration from continuing, which is also
                        ' why only one element is removed per call.
                        el.ParentNode.RemoveChild(el)
                        Exit For
                    End If
                End If
            Next
            'at the end, save the changes to the file on disk
            xmlDoc.Save(xmlFile)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Get List"

    ''' <summary>
    ''' Returns, for each root child whose searched attribute matches, the value of a fixed
    ''' attribute resolved from StringResolver. The match is either equality or substring,
    ''' optionally case-insensitive.
    ''' </summary>
    Public Shared Function XMLGetAllFilesByAttributeAndValue(ByVal xmlFile As String, ByVal attributeToSearch As String, ByVal valueToFind As String, ByVal contains As Boolean, ByVal CaseSensitive As Boolean) As List(Of String)
        Dim retList As New List(Of String)
        Try

            If CaseSensitive = False Then
                ' The search value is lowercased once here, and each element's value is lowercased
                ' inside the loop, so both sides use the same case.
                valueToFind = valueToFind.ToLower
            End If

            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(xmlFile)

            For Each el As XmlElement In xmlDoc.DocumentElement
                If (el.HasAttribute(attributeToSearch)) Then
                    ' GetAttribute returns an empty string when the attribute is absent, so a
                    ' matching element without it adds "" to the list.
                    Dim cValue As String = el.GetAttribute(StringResolver.ResolveString("", 60128))
                    Dim bValue As String = el.GetAttribute(attributeToSearch)

                    If CaseSensitive = False Then
                        bValue = bValue.ToLower
                    End If

                    Select Case contains
                        Case True
                            If (bValue.Contains(valueToFind)) Then
                                retList.Add(cValue)
                            End If
                        Case Else
                            If (bValue = valueToFind) Then
                                retList.Add(cValue)
                            End If
                    End Select
                End If
            Next
        Catch ex As Exception
        End Try
        XMLGetAllFilesByAttributeAndValue = retList
    End Function

    ''' <summary>
    ''' Overload taking several search values. When AndSearch is True, an element qualifies only if
    ''' every value matches. When AndSearch is False, no branch runs and an empty list is returned.
    ''' </summary>
    Public Shared Function XMLGetAllFilesByAttributeAndValue(ByVal xmlFile As String, ByVal attributeToSearch As String, ByVal valueToFind() As String, ByVal contains As Boolean, ByVal CaseSensitive As Boolean, ByVal AndSearch As Boolean) As List(Of String)
        Dim retList As New List(Of String)

        Select Case AndSearch
            Case True
                Dim and_ok As Boolean = True
                Try
                    Dim xmlDoc As New XmlDocument()
                    xmlDoc.Load(xmlFile)

                    For Each el As XmlElement In xmlDoc.DocumentElement
                        If (el.HasAttribute(attributeToSearch)) Then
                            Dim cValue As String = el.GetAttribute(StringResolver.ResolveString("", 59189))
                            Dim bValue As String = el.GetAttribute(attributeToSearch)

                            If CaseSensitive = False Then
                                bValue = bValue.ToLower
                            End If

                            ' Reset for each element so that a failure on one element does not
                            ' carry over to the next.
                            and_ok = True
                            ' Once and_ok turns False, the remaining values are skipped. With an
                            ' empty array, and_ok stays True and every element with the attribute
                            ' is returned.
                            For Each values As String In valueToFind
                                If and_ok = True Then
                                    If CaseSensitive = False Then
                                        values = values.ToLower
                                    End If
                                    Select Case contains
                                        Case True
                                            ' Only the search value is trimmed, not the attribute
                                            ' value. For example, with values {"a ", "b"} and
                                            ' substring mode, "abc" passes both tests and is
                                            ' added, while "ac" fails on "b" and is skipped.
                                            If bValue.Contains(values.Trim) Then
                                                and_ok = True
                                            Else
                                                and_ok = False
                                            End If
                                        Case Else
                                            If bValue = values.Trim Then
                                                and_ok = True
                                            Else
                                                and_ok = False
                                            End If
                                    End Select
                                End If
                            Next
                            If and_ok = True Then
                                retList.Add(cValue)
                            End If

                        End If
                    Next
                Catch ex As Exception

                End Try
        End Select

        XMLGetAllFilesByAttributeAndValue = retList
    End Function

    ''' <summary>
    ''' Returns the resolved id attribute of each root child whose date attribute holds a date on or
    ''' before dateToFind and was written by the current Windows user.
    ''' </summary>
    Public Shared Function XMLGetAllFilesByAttributeAndDateOlder(ByVal xmlFile As String, ByVal DateAttributeToSearch As String, ByVal dateToFind As Date) As List(Of String)
        Dim retList As New List(Of String)

        Try
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(xmlFile)
            For Each el As XmlElement In xmlDoc.DocumentElement
                If el.HasAttribute(DateAttributeToSearch) Then
                    Dim idValue As String = el.GetAttribute(StringResolver.ResolveString("", 60356))
                    Dim SplittedValues As String() = Nothing
                    Dim AttributeDate As Date = Date.MinValue

                    ' Empty attribute values are skipped before splitting, so they never reach
                    ' CDate.
                    If el.GetAttribute(DateAttributeToSearch) <> String.Empty Then
                        ' The attribute value is expected in the form "date|user". Piece 0 goes to
                        ' CDate, and piece 1 is compared with Environment.UserName.
                        SplittedValues = el.GetAttribute(DateAttributeToSearch).Split("|"c)
                        ' VB's And evaluates both sides. A value with no "|" throws on index 1,
                        ' and an unparseable date throws in CDate. Either way the catch ends the
                        ' whole scan and returns only the ids collected before that element.
                        If CDate(SplittedValues(0)) <= dateToFind And SplittedValues(1) = Environment.UserName Then
                            retList.Add(idValue)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

        XMLGetAllFilesByAttributeAndDateOlder = retList
    End Function

    ''' <summary>
    ''' Same matching as the single-value list search, but the caller names the attribute whose
    ''' value is returned, through resAttribute.
    ''' </summary>
    Public Shared Function XMLGetResourceNamesByAttributeAndValue(ByVal xmlFile As String, ByVal resAttribute As String, ByVal attributeToSearchIn As String, ByVal valueToFind As String, ByVal contains As Boolean, ByVal CaseSensitive As Boolean) As List(Of String)
        Dim retList As New List(Of String)
        Try
            If CaseSensitive = False Then
                valueToFind = valueToFind.ToLower
            End If

            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(xmlFile)

            For Each el As XmlElement In xmlDoc.DocumentElement
                If (el.HasAttribute(attributeToSearchIn)) Then
                    ' A matching element that lacks resAttribute contributes an empty string.
                    Dim cValue As String = el.GetAttribute(resAttribute)
                    Dim bValue As String = el.GetAttribute(attributeToSearchIn)

                    If CaseSensitive = False Then
                        bValue = bValue.ToLower
                    End If

                    Select Case contains
                        Case True
                            If (bValue.Contains(valueToFind)) Then
                                retList.Add(cValue)
                            End If
                        Case Else
                            If (bValue = valueToFind) Then
                                retList.Add(cValue)
                            End If
                    End Select
                End If
            Next
        Catch ex As Exception
        End Try
        XMLGetResourceNamesByAttributeAndValue = retList
    End Function

    ''' <summary>
    ''' For each root child whose key attribute matches, inserts text into one resolved attribute
    ''' three characters before its end, then saves the file.
    ''' </summary>
    Public Shared Sub XMLUpdateTextAttributeByUUID(ByVal xmlFile As String, ByVal valueToFind As String, ByVal newValue As String)
        Try
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(xmlFile)
            For Each el As XmlElement In xmlDoc.DocumentElement
                If (el.HasAttribute(StringResolver.ResolveString("", 60117))) Then
                    If (el.GetAttribute(StringResolver.ResolveString("", 60117)) = valueToFind) Then
                        For Each oAttribute In el.Attributes
                            Select Case oAttribute.Name
                                Case StringResolver.ResolveString("", 63145)
                                    ' The value is split into everything except the last three
                                    ' characters and the last three characters. A value shorter
                                    ' than three characters makes Substring throw, which skips the
                                    ' save for the whole file.
                                    Dim substr1 As String = oAttribute.value.ToString.Substring(0, oAttribute.value.ToString.Length - 3)
                                    Dim substr2 As String = oAttribute.value.ToString.Substring(oAttribute.value.ToString.Length - 3)

                                    ' Worked example: "abcdefgh" splits into "abcde" and "fgh".
                                    ' The result is "abcde" followed by the resolved separator,
                                    ' then newValue, then "fgh".
                                    oAttribute.value = substr1 + StringResolver.ResolveString("", 59079) + newValue + substr2
                            End Select
                        Next
                    End If
                End If
            Next
            ' Reached only if every matching element was rewritten without error. All changes are
            ' written in this one save.
            xmlDoc.Save(xmlFile)
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
