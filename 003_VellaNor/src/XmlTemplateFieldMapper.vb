' Fills an existing XML template in place with values from a SerializedDocumentData object.
' MapToXml checks its arguments and the root element. For each field it builds an absolute XPath
' to a Property element under the root, chosen by its name attribute, and hands it to SetNodeText,
' which overwrites that element's text. Properties missing from the template are skipped silently,
' and no elements are added. The writes run in a fixed order on the same document, so a later
' write to the same Property replaces an earlier one.
Imports System.Xml
''' <summary>
''' Holds no state; each call works only on the document and data passed in, so one instance can map
''' any number of documents in turn.
''' </summary>
Public Class XmlTemplateFieldMapper

    ''' <summary>
    ''' Changes doc directly and returns nothing, so a caller that needs the untouched template must
    ''' pass a copy.
    ''' </summary>
    Public Sub MapToXml(ByVal doc As XmlDocument, ByVal data As SerializedDocumentData)
        If doc Is Nothing Then Throw New ArgumentNullException(NameOf(doc))
        If data Is Nothing Then Throw New ArgumentNullException(NameOf(data))

        ' A document with no root element has nothing to map into, so the method stops with a
        ' general Exception before any node is changed.
        If doc.DocumentElement Is Nothing Then
            Throw New Exception("DocumentElement is null.")
        End If


        ' Root-Element-Namen dynamisch ermitteln
        Dim rootName As String = doc.DocumentElement.Name

        ' Properties setzen
        SetNodeText(doc, "/" & rootName & "/Property[@name='Fullpath']", data.sFullpath)
        ' For a root named Template, the Akte path becomes /Template/Property[@name='Akte'], which
        ' matches only Property elements that are direct children of the root.
        SetNodeText(doc, "/" & rootName & "/Property[@name='Akte']", data.sAkte)
        SetNodeText(doc, "/" & rootName & "/Property[@name='Absender']", data.sAbsender)
        SetNodeText(doc, "/" & rootName & "/Property[@name='AbsenderTyp']", data.EmpfaengerArt)
        SetNodeText(doc, "/" & rootName & "/Property[@name='Notiz']", data.sBemerkung)
        SetNodeText(doc, "/" & rootName & "/Property[@name='Posteingangsdatum']", data.dtDatum)
        SetNodeText(doc, "/" & rootName & "/Property[@name='Zugangsdatum']", data.dtZugangsdatum)
        SetNodeText(doc, "/" & rootName & "/Property[@name='Schlagwort']", data.sSchlagW)
        SetNodeText(doc, "/" & rootName & "/Property[@name='Rubrik']", data.sRubrik)
        SetNodeText(doc, "/" & rootName & "/Property[@name='Posteingang']", data.sPosteing)
        SetNodeText(doc, "/" & rootName & "/Property[@name='RAEPost_Empfaenger']", data.sRAEPost_AbSAkte)
        SetNodeText(doc, "/" & rootName & "/Property[@name='RAEPost_AbsName']", data.sRAEPost_AbsName)
        SetNodeText(doc, "/" & rootName & "/Property[@name='RAEPost_AbsSB']", data.sRAEPost_AbsSB)
        SetNodeText(doc, "/" & rootName & "/Property[@name='RAEPost_AbsAdresse']", data.sRAEPost_AbsAdresse)
        SetNodeText(doc, "/" & rootName & "/Property[@name='RAEPost_EmpfName']", data.sRAEPost_EmpfName)
        SetNodeText(doc, "/" & rootName & "/Property[@name='RAEPost_EmpfSB']", data.sRAEPost_EmpfSB)
        SetNodeText(doc, "/" & rootName & "/Property[@name='RAEPost_EmpfAdresse']", data.sRAEPost_EmpfAdresse)
        SetNodeText(doc, "/" & rootName & "/Property[@name='Stamp']", data.sStamp)
        ' Quelle is written here from QuelleIntValue and again further down from data.Quelle; both
        ' target the same node, so the template ends up holding the later value.
        SetNodeText(doc, "/" & rootName & "/Property[@name='Quelle']", data.QuelleIntValue)
        SetNodeText(doc, "/" & rootName & "/Property[@name='Crypto']", data.Crypto)
        SetNodeText(doc, "/" & rootName & "/Property[@name='Unterordner']", data.sUnterordner)
        SetNodeText(doc, "/" & rootName & "/Property[@name='RADatPoolName']", data.sPoolName)
        SetNodeText(doc, "/" & rootName & "/Property[@name='RADatPathUsed']", data.sRADatPathUsed)
        SetNodeText(doc, "/" & rootName & "/Property[@name='ExternalPoolPath']", data.sExternalPoolPath)
        SetNodeText(doc, "/" & rootName & "/Property[@name='DKSWeg']", data.sDKSWeg)
        SetNodeText(doc, "/" & rootName & "/Property[@name='DKSRichtung']", data.sDKSRichtung)
        SetNodeText(doc, "/" & rootName & "/Property[@name='DKSKuerzel']", data.sDKSKuerzel)
        SetNodeText(doc, "/" & rootName & "/Property[@name='Sofortnachricht']", data.bSofortnachricht)
        SetNodeText(doc, "/" & rootName & "/Property[@name='ReceiptStamp']", data.ReceiptStamp)
        SetNodeText(doc, "/" & rootName & "/Property[@name='Frist1']", data.dtFrist1)
        SetNodeText(doc, "/" & rootName & "/Property[@name='WV1']", data.dtWV1)
        SetNodeText(doc, "/" & rootName & "/Property[@name='Drucken']", data.bDrucken)
        SetNodeText(doc, "/" & rootName & "/Property[@name='Loeschung']", data.bLoeschen)
        SetNodeText(doc, "/" & rootName & "/Property[@name='lOnlineRechnung']", data.lOnlineRechnung)
        SetNodeText(doc, "/" & rootName & "/Property[@name='AktePoolPreset']", data.bAktePoolPreset)
        SetNodeText(doc, "/" & rootName & "/Property[@name='Dokumentendatum']", data.DocumentDate)
        SetNodeText(doc, "/" & rootName & "/Property[@name='selectedForVerfuegung']", data.selectedForVerfuegung)
        SetNodeText(doc, "/" & rootName & "/Property[@name='TheRecordID']", data.TheRecordID)
        SetNodeText(doc, "/" & rootName & "/Property[@name='TheParentRecordID']", data.TheParentRecordID)
        SetNodeText(doc, "/" & rootName & "/Property[@name='DMSArchDateiname']", data.DMSArchDateiname)
        SetNodeText(doc, "/" & rootName & "/Property[@name='IsMessageConfidential']", data.IsMessageConfidential)
        SetNodeText(doc, "/" & rootName & "/Property[@name='iDMSDokStatus']", data.iDMSDokStatus)
        SetNodeText(doc, "/" & rootName & "/Property[@name='iDMSDokBearbeiter']", data.iDMSDokBearbeiter)
        SetNodeText(doc, "/" & rootName & "/Property[@name='NeedsValidation']", data.NeedsValidation)
        SetNodeText(doc, "/" & rootName & "/Property[@name='UserAllowsItToSave']", data.UserAllowsItToSave)
        SetNodeText(doc, "/" & rootName & "/Property[@name='uniqueID']", data.uniqueID)
        SetNodeText(doc, "/" & rootName & "/Property[@name='Quelle']", data.Quelle)
        SetNodeText(doc, "/" & rootName & "/Property[@name='TheLastChangeDate']", data.TheLastChangeDate)
        SetNodeText(doc, "/" & rootName & "/Property[@name='beAStructureType']", data.beAStructureType)
        SetNodeText(doc, "/" & rootName & "/Property[@name='TheMessageID']", data.TheMessageID)
        SetNodeText(doc, "/" & rootName & "/Property[@name='TheEEBStatus']", data.TheEEBStatus)
        SetNodeText(doc, "/" & rootName & "/Property[@name='VisitenKartenInfo']", data.VisitenKartenInfo)
        SetNodeText(doc, "/" & rootName & "/Property[@name='BeaIsStructuredDatasetValid']", data.BeaIsStructuredDatasetValid)

        ' A null DocumentType is logged as an empty string so the message is still built.
        WorkingLogger.LogDebug("i.Debug: ==> 1612, Templatefielder: mapped all properties, " & rootName & " - " & If(data.DocumentType, String.Empty) & ".doc.")
    End Sub

    ''' <summary>
    ''' Writes one value into the first node the XPath selects; when several Property elements share
    ''' a name, only the first in document order is changed.
    ''' </summary>
    Private Sub SetNodeText(ByVal doc As XmlDocument, ByVal xpath As String, ByVal value As String)
        Dim node As XmlNode = doc.SelectSingleNode(xpath)
        ' A template without the Property is left as it is, with no error, so a field can be
        ' dropped from the output by removing its element from the template.
        If node IsNot Nothing Then
            ' Nothing becomes an empty string, so the element ends up empty instead of keeping its
            ' old text; setting InnerText replaces all child nodes with a single text node.
            node.InnerText = If(value, String.Empty)
        End If
    End Sub


End Class
