' Reads the barcode value for one of seven configured barcode slots from a multipage TIFF in the
' temp folder and returns it as text. The slot number `bc` decides two things: whether the search
' runs at all, and which symbology is scanned (1D, DataMatrix, QR, PDF417 or Aztec). The image is
' loaded through the shared `oGdPictureImaging` instance and can be reduced to 1 bpp first. The
' pages are then scanned until the first page where the chosen reader finds a barcode. From that
' point a fuller search picks the value: from one page named by an `[INDEX=...]` tag, by barcode
' position per page, or as the last value that matches the pattern. Every step depends on settings
' held outside the method (`TempPath`, the `BCn`/`BCntyp` pairs, `BarcodereadSensitivity`,
' `BCOrdering`, `BarcodeSplitting`), and on the reader rule that `SelectPage` and a `DoScan` call
' must come before any `GetBarcodeCount` or `GetBarcodeValue` call.
Imports IPA_Server.itsc_modulesupport
Imports IPA_Server.modulesupport
Imports GdPicture14
Imports ipa_api
Imports System.Net.Http
Imports System.Security.Cryptography
Imports LicenseSpring
Imports Microsoft.SharePoint.Client
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions
Imports System.Text

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Returns the decoded value, or an empty string in these cases: the slot is disabled or
    ''' outside 1 to 7, the file is not a TIFF, no page holds a barcode of the slot's type, the
    ''' marker file is missing, nothing matches the pattern, or an exception occurs. Because no
    ''' return type is declared, callers receive the string typed as Object. `regex` is the pattern
    ''' a value must match. It may also carry an `[INDEX=...]` tag that limits the search to one
    ''' page.
    ''' </summary>
    Public Function BC_Sub_v6(ImportfileName As String, bc As Integer, Optional regex As String = "")

        ' Only the search blocks below assign `Barcode`, so it keeps its empty start value on
        ' every path that finds nothing. It is also the value returned after an exception.
        Dim Barcode As String = ""

        Try

            Dim BC_Search As Boolean = False

            ' Slot 1 takes its enabled flag from `KeepSourceFile`, while slots 2 to 7 take theirs
            ' from `BC2` to `BC7`. For any `bc` outside 1 to 7 no case matches, `BC_Search` stays
            ' False, and the method returns an empty string without opening the image.
            Select Case bc
                Case 1
                    BC_Search = KeepSourceFile
                Case 2
                    BC_Search = BC2
                Case 3
                    BC_Search = BC3
                Case 4
                    BC_Search = BC4
                Case 5
                    BC_Search = BC5
                Case 6
                    BC_Search = BC6
                Case 7
                    BC_Search = BC7
            End Select

            If BC_Search = True Then

                ' The extension check is case-insensitive because of `ToLower`. For example,
                ' "SCAN01.TIF" and "a.tiff" are processed, while "a.pdf" falls through to the log
                ' line at the end of this block.
                If System.IO.Path.GetExtension(ImportfileName).ToLower = ".tif" Or System.IO.Path.GetExtension(ImportfileName).ToLower = ".tiff" Then

                    Logging("BC_Sub method called for BC: " & bc & " - " & ImportfileName, ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

                    'Bildobjekt erstellen
                    oGdPictureImaging.TiffOpenMultiPageForWrite(False)

                    'Bilddatei öffnen
                    Logging("Read image: " & TempPath & ImportfileName, ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                    ' The path is `TempPath` followed directly by the file name. The marker-file
                    ' lookups further down put a backslash between the two instead. The returned
                    ' `imageID` is the handle that every later page selection, scan, close and
                    ' release call uses.
                    Dim imageID As Integer = oGdPictureImaging.CreateGdPictureImageFromFile(TempPath & ImportfileName)

                    'Conversion to 1 bpp if set in settings
                    If HelperBCConvert1bppTreshold <> 100 Then
                        ' The setting is a percentage that is divided by 100 before the call. For
                        ' example, 60 passes 0.6 to `ConvertTo1BppAT`. The value 100 skips the
                        ' conversion and leaves the image at the bit depth it was loaded with.
                        oGdPictureImaging.ConvertTo1BppAT(imageID, HelperBCConvert1bppTreshold / 100)
                    End If

                    Logging("Read image save: " & TempPath & ImportfileName, ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

                    'status des Bildobjektes überprüfen
                    If oGdPictureImaging.GetStat = GdPictureStatus.OK Then

                        'Barcode vorab entsprechend seiner Seitenzahl festlegen
                        Dim BC_Type As String = "EANUPCCODE"
                        ' This code runs only when `GetStat` reports OK for the preceding imaging
                        ' calls. Since `BC_Search` can only be True for slots 1 to 7, one of these
                        ' cases always replaces the default with that slot's configured type name.
                        Select Case bc
                            Case 1
                                BC_Type = BC1typ
                            Case 2
                                BC_Type = BC2typ
                            Case 3
                                BC_Type = BC3typ
                            Case 4
                                BC_Type = BC4typ
                            Case 5
                                BC_Type = BC5typ
                            Case 6
                                BC_Type = BC6typ
                            Case 7
                                BC_Type = BC7typ
                        End Select

                        ' The five scan modes are set once and reused for the first scan of each
                        ' page and for every rescan in the search blocks. This keeps speed or
                        ' quality the same for the whole file.
                        Dim Barcode1dTyp As Barcode1DReaderScanMode
                        Dim BarcodeMaTrixTyp As BarcodeDataMatrixReaderScanMode
                        Dim BarcodeQRTyp As BarcodeQRReaderScanMode
                        Dim BarcodePDF41Typ As BarcodePDF417ReaderScanMode
                        Dim BarcodeAztecTyp As BarcodeAztecReaderScanMode

                        'Falls ReadSensitivity auf ONE steht für alle BCs so setzen
                        If BarcodereadSensitivity = "ONE" Then

                            ' Only the exact text "ONE" switches all five readers to `BestSpeed`.
                            ' Any other value, including an empty one, selects `BestQuality` for
                            ' all of them.
                            Barcode1dTyp = Barcode1DReaderScanMode.BestSpeed
                            BarcodeMaTrixTyp = BarcodeDataMatrixReaderScanMode.BestSpeed
                            BarcodeQRTyp = BarcodeQRReaderScanMode.BestSpeed
                            BarcodePDF41Typ = BarcodePDF417ReaderScanMode.BestSpeed
                            BarcodeAztecTyp = BarcodeAztecReaderScanMode.BestSpeed

                        Else

                            Barcode1dTyp = Barcode1DReaderScanMode.BestQuality
                            BarcodeMaTrixTyp = BarcodeDataMatrixReaderScanMode.BestQuality
                            BarcodeQRTyp = BarcodeQRReaderScanMode.BestQuality
                            BarcodePDF41Typ = BarcodePDF417ReaderScanMode.BestQuality
                            BarcodeAztecTyp = BarcodeAztecReaderScanMode.BestQuality

                        End If


                        ' The outer loop walks the pages in order, selecting each one and scanning
                        ' it with the reader that `BC_Type` selects. Each symbology block below
                        ' ends with `Exit For` as soon as that reader reports at least one
                        ' barcode. As a result, only the first page that has a barcode starts the
                        ' detailed search, and a file without any barcode of this type returns an
                        ' empty string.
                        For page = 1 To oGdPictureImaging.GetPageCount(imageID)

                            oGdPictureImaging.SelectPage(imageID, page)
                            Logging("processing page: " & BC_Type, ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

                            ' "EANUPCCODE" scans with `Barcode1DReaderNone`. The four 2D names get
                            ' their own readers. Any other name is treated as a single 1D type and
                            ' translated by `FindBCType`.
                            If BC_Type = "EANUPCCODE" Then

                                Logging("BC_Search - EANUPCCODE ", ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

                                'Barcode Reader initialisieen mit allen Barcodes
                                'Standard 1D
                                oGdPictureImaging.Barcode1DReaderDoScan(imageID, Barcode1dTyp, Barcode1DReaderType.Barcode1DReaderNone, False, 0)

                            ElseIf BC_Type = "DataMatrix" Then
                                Logging("BC_Search - DataMatrix ", ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                'DataMatrix
                                oGdPictureImaging.BarcodeDataMatrixReaderDoScan(imageID, BarcodeMaTrixTyp, 0)
                            ElseIf BC_Type = "QRCODE" Then
                                Logging("BC_Search - QRCODE ", ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                'QR Code
                                oGdPictureImaging.BarcodeQRReaderDoScan(imageID, BarcodeQRTyp, 0)
                            ElseIf BC_Type = "PDF417" Then
                                Logging("BC_Search - PDF417 ", ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                'PDF417 Code
                                oGdPictureImaging.BarcodePDF417ReaderDoScan(imageID, BarcodePDF41Typ, 0)
                            ElseIf BC_Type = "Aztec" Then
                                Logging("BC_Search - Aztec ", ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                'Aztec Code
                                oGdPictureImaging.BarcodeAztecReaderDoScan(imageID, BarcodeAztecTyp, 0)
                            Else
                                'Einzelbarcode über BC_Typ
                                Logging("BC_Search - EANUPCCODE " & FindBCType("", "", BC_Type), ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                ' `FindBCType` is called with two empty strings and the configured
                                ' type name. Its result is passed directly as the
                                ' `Barcode1DReaderType` for this page's scan.
                                oGdPictureImaging.Barcode1DReaderDoScan(imageID, Barcode1dTyp, FindBCType("", "", BC_Type), False, 0)
                            End If

                            ' The result branch must use the same reader that scanned the page
                            ' above. Only that reader holds a barcode count and values for the
                            ' page just scanned.
                            If BC_Type = "DataMatrix" Then
                                ' ---------------------------------------------------------------------------
                                ' ------------------------- DataMatrix-Code Search --------------------------
                                ' ---------------------------------------------------------------------------

                                'DataMatrix_
                                If oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeCount > 0 Then

                                    Logging("BC check = true", ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

                                    ' Values are read only if a marker file exists in `TempPath`
                                    ' with the image's base name and the extension ".datamatrix".
                                    ' For example, "scan01.tif" needs
                                    ' "TempPath\scan01.datamatrix". Without it, nothing is
                                    ' assigned and the `Exit For` below still ends the search, so
                                    ' the result is empty.
                                    If IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".datamatrix") = True Then

                                        'Lesen des erzeugten Textfiles
                                        Dim sFileContents As String = My.Computer.FileSystem.ReadAllText(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".datamatrix")

                                        'auf Index prüfen
                                        Dim getMyIndex As String = ""
                                        ' `RegexMatch` receives the configured pattern itself as
                                        ' input here. It tests whether that pattern carries an
                                        ' `[INDEX=...]` tag, which limits the search to a single
                                        ' page.
                                        If RegexMatch(regex, "\[INDEX=.+\]", True) = True Then

                                            Dim objRegex As New Regex("\[(\d+)\]")
                                            ' `POS` takes the digits of the first bracket in the
                                            ' pattern that holds only digits. For the pattern
                                            ' `^AB\d+$[INDEX=x][2]`, `POS` is "2`. The greedy `.+`
                                            ' in the removal on the next line deletes everything
                                            ' from `[INDEX=` to the last `]`, which leaves
                                            ' `^AB\d+$`. A `POS` larger than the page count is
                                            ' lowered to the page count, so with 1 page the value
                                            ' 2 becomes 1.
                                            Dim POS As String = objRegex.Match(regex).Groups(1).Value

                                            'entfernen Regex für Page order
                                            regex = System.Text.RegularExpressions.Regex.Replace(regex, "\[INDEX=.+\]", "")

                                            '* wenn die Sortierreihenfolge größer ist als die Seitenanzahl dann max. Seitenanzahl setzen
                                            If POS > oGdPictureImaging.GetPageCount(imageID) Then POS = oGdPictureImaging.GetPageCount(imageID)
                                            'Seitenindex anwählen
                                            oGdPictureImaging.SelectPage(imageID, POS)

                                            ' The page named by `POS` is selected and scanned
                                            ' again, because the reader results still belong to
                                            ' the page from the outer loop. Every barcode on it is
                                            ' tested, and each match overwrites `getMyIndex`, so
                                            ' the last matching value on that page wins.
                                            oGdPictureImaging.BarcodeDataMatrixReaderDoScan(imageID, BarcodeMaTrixTyp, 0)
                                            For i As Integer = 1 To oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeCount

                                                Dim _temp = oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeValue(i).ToString

                                                If RegexMatch(_temp, regex, True) = True Then
                                                    getMyIndex = _temp
                                                End If

                                            Next
                                            ' Stays empty when no barcode on the indexed page
                                            ' matches the remaining pattern.
                                            Barcode = getMyIndex

                                        Else

                                            'end Sortierung

                                            For pageNo = 1 To oGdPictureImaging.GetPageCount(imageID)

                                                'Oberste Seite anwählen
                                                oGdPictureImaging.SelectPage(imageID, pageNo)

                                                'einzelne Barcodes auswerten
                                                oGdPictureImaging.BarcodeDataMatrixReaderDoScan(imageID, BarcodeMaTrixTyp, 0)

                                                ' With `BCOrdering`, the slot number also serves as
                                                ' the barcode's position on each page. For example,
                                                ' `bc` = 3 reads the third barcode the reader
                                                ' reports on every page and keeps it only if it
                                                ' matches the pattern.
                                                If BCOrdering = True Then

                                                    'Seitenerkennung abarbeiten
                                                    'Seite = Integer
                                                    Dim temp = oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeValue(bc).ToString
                                                    If RegexMatch(temp, regex, True) = True Then
                                                        getMyIndex = oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeValue(bc).ToString
                                                    End If

                                                Else

                                                    ' Without `BCOrdering`, every barcode on the page is
                                                    ' tested against the pattern in reader order. A
                                                    ' later match replaces an earlier one.
                                                    For i As Integer = 1 To oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeCount
                                                        'Seitenerkennung abarbeiten
                                                        'Seite = Regex
                                                        Dim _temp = oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeValue(i).ToString
                                                        If RegexMatch(_temp, regex, True) = True Then
                                                            getMyIndex = _temp
                                                        End If
                                                    Next

                                                End If
                                                ' `getMyIndex` is declared outside the page loop and
                                                ' is never reset. A page without a match therefore
                                                ' keeps the value found on an earlier page, and the
                                                ' final `Barcode` is the last match across all
                                                ' pages.
                                                Barcode = getMyIndex

                                            Next

                                        End If
                                        ' Logs the chosen value. The line is empty when no barcode
                                        ' matched.
                                        Logging("" & Barcode, ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    End If
                                    ' Leaves the outer page loop after the first page with
                                    ' DataMatrix results, because the nested search has already
                                    ' visited the pages it needs. This happens even when the
                                    ' marker file was missing.
                                    Exit For
                                End If

                            ElseIf BC_Type = "QRCODE" Then
                                ' ---------------------------------------------------------------------------
                                ' ---------------------- QR-Code Search ----------------------
                                ' ---------------------------------------------------------------------------

                                'QR_ Code
                                If oGdPictureImaging.BarcodeQRReaderGetBarcodeCount > 0 Then

                                    ' The QR block repeats the DataMatrix logic with the QR
                                    ' reader. Its marker file also uses the ".datamatrix"
                                    ' extension.
                                    Logging("BC check = true", ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

                                    If IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".datamatrix") = True Then

                                        'Lesen des erzeugten Textfiles
                                        Dim sFileContents As String = My.Computer.FileSystem.ReadAllText(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".datamatrix")

                                        'auf Index prüfen
                                        Dim getMyIndex As String = ""
                                        ' An `[INDEX=...]` tag in the pattern again limits the
                                        ' search to the one page that `POS` names, after the same
                                        ' removal and clamping to the page count.
                                        If RegexMatch(regex, "\[INDEX=.+\]", True) = True Then

                                            Dim objRegex As New Regex("\[(\d+)\]")
                                            Dim POS As String = objRegex.Match(regex).Groups(1).Value

                                            'entfernen Regex für Page order
                                            regex = System.Text.RegularExpressions.Regex.Replace(regex, "\[INDEX=.+\]", "")

                                            '* wenn die Sortierreihenfolge größer ist als die Seitenanzahl dann max. Seitenanzahl setzen
                                            If POS > oGdPictureImaging.GetPageCount(imageID) Then POS = oGdPictureImaging.GetPageCount(imageID)
                                            'Seitenindex anwählen
                                            oGdPictureImaging.SelectPage(imageID, POS)

                                            ' The indexed page is rescanned with the QR reader
                                            ' before its count is read. The last QR value that
                                            ' matches the pattern becomes the result.
                                            oGdPictureImaging.BarcodeQRReaderDoScan(imageID, BarcodeQRTyp, 0)
                                            For i As Integer = 1 To oGdPictureImaging.BarcodeQRReaderGetBarcodeCount

                                                Dim _temp = oGdPictureImaging.BarcodeQRReaderGetBarcodeValue(i).ToString

                                                If RegexMatch(_temp, regex, True) = True Then
                                                    getMyIndex = _temp
                                                End If

                                            Next
                                            Barcode = getMyIndex
                                        Else

                                            'end Sortierung

                                            For pageNo = 1 To oGdPictureImaging.GetPageCount(imageID)

                                                'Oberste Seite anwählen
                                                oGdPictureImaging.SelectPage(imageID, pageNo)

                                                'einzelne Barcodes auswerten
                                                oGdPictureImaging.BarcodeQRReaderDoScan(imageID, BarcodeQRTyp, 0)

                                                ' With `BCOrdering`, only the QR code at position
                                                ' `bc` on each page is considered. For example, slot
                                                ' 2 reads the second QR code the reader reports.
                                                If BCOrdering = True Then
                                                    'Seite = Integer

                                                    'Seitenerkennung abarbeiten
                                                    'Seite = Integer
                                                    Dim temp = oGdPictureImaging.BarcodeQRReaderGetBarcodeValue(bc).ToString
                                                    If RegexMatch(temp, regex, True) = True Then
                                                        getMyIndex = oGdPictureImaging.BarcodeQRReaderGetBarcodeValue(bc).ToString
                                                    End If

                                                Else

                                                    ' Otherwise every QR value on the page is tested.
                                                    ' The last match replaces any earlier one, including
                                                    ' matches from earlier pages.
                                                    For i As Integer = 1 To oGdPictureImaging.BarcodeQRReaderGetBarcodeCount
                                                        'Seitenerkennung abarbeiten
                                                        'Seite = Regex
                                                        Dim _temp = oGdPictureImaging.BarcodeQRReaderGetBarcodeValue(i).ToString
                                                        If RegexMatch(_temp, regex, True) = True Then
                                                            getMyIndex = _temp
                                                        End If
                                                    Next

                                                End If
                                                ' Because `getMyIndex` carries over between pages, a
                                                ' later page with no matching QR value does not
                                                ' clear a value found earlier.
                                                Barcode = getMyIndex

                                            Next

                                        End If
                                        Logging("" & Barcode, ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    End If
                                    ' Stops the outer page walk once the first page with QR
                                    ' results has been handled.
                                    Exit For
                                End If

                            ElseIf BC_Type = "PDF417" Then
                                ' ---------------------------------------------------------------------------
                                ' ---------------------- PDF417 Search ----------------------
                                ' ---------------------------------------------------------------------------

                                If oGdPictureImaging.BarcodePDF417ReaderGetBarcodeCount > 0 Then

                                    ' The PDF417 path follows the same steps. The marker file,
                                    ' index tag, ordering and last-match rules are the same as for
                                    ' DataMatrix and QR.
                                    Logging("BC check = true", ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

                                    If IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".datamatrix") = True Then

                                        'Lesen des erzeugten Textfiles
                                        Dim sFileContents As String = My.Computer.FileSystem.ReadAllText(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".datamatrix")

                                        'auf Index prüfen
                                        Dim getMyIndex As String = ""
                                        ' With an index tag, only the clamped page named by `POS`
                                        ' is searched.
                                        If RegexMatch(regex, "\[INDEX=.+\]", True) = True Then

                                            Dim objRegex As New Regex("\[(\d+)\]")
                                            Dim POS As String = objRegex.Match(regex).Groups(1).Value

                                            'entfernen Regex für Page order
                                            regex = System.Text.RegularExpressions.Regex.Replace(regex, "\[INDEX=.+\]", "")

                                            '* wenn die Sortierreihenfolge größer ist als die Seitenanzahl dann max. Seitenanzahl setzen
                                            If POS > oGdPictureImaging.GetPageCount(imageID) Then POS = oGdPictureImaging.GetPageCount(imageID)
                                            'Seitenindex anwählen
                                            oGdPictureImaging.SelectPage(imageID, POS)

                                            ' The page just selected is rescanned with the PDF417
                                            ' reader, so the count and values below refer to that
                                            ' page.
                                            oGdPictureImaging.BarcodePDF417ReaderDoScan(imageID, BarcodePDF41Typ, 0)
                                            For i As Integer = 1 To oGdPictureImaging.BarcodePDF417ReaderGetBarcodeCount

                                                Dim _temp = oGdPictureImaging.BarcodePDF417ReaderGetBarcodeValue(i).ToString

                                                If RegexMatch(_temp, regex, True) = True Then
                                                    getMyIndex = _temp
                                                End If

                                            Next
                                            Barcode = getMyIndex
                                        Else

                                            'end Sortierung

                                            For pageNo = 1 To oGdPictureImaging.GetPageCount(imageID)

                                                'Oberste Seite anwählen
                                                oGdPictureImaging.SelectPage(imageID, pageNo)

                                                'einzelne Barcodes auswerten
                                                oGdPictureImaging.BarcodePDF417ReaderDoScan(imageID, BarcodePDF41Typ, 0)

                                                ' `BCOrdering` reads the PDF417 code at position
                                                ' `bc` on each page, and it must also match the
                                                ' pattern to be kept.
                                                If BCOrdering = True Then
                                                    'Seite = Integer

                                                    'Seitenerkennung abarbeiten
                                                    'Seite = Integer
                                                    Dim temp = oGdPictureImaging.BarcodePDF417ReaderGetBarcodeValue(bc).ToString
                                                    If RegexMatch(temp, regex, True) = True Then

                                                        getMyIndex = oGdPictureImaging.BarcodePDF417ReaderGetBarcodeValue(bc).ToString
                                                    End If

                                                Else

                                                    ' Without ordering, each PDF417 value on the page is
                                                    ' checked, and the last match wins.
                                                    For i As Integer = 1 To oGdPictureImaging.BarcodePDF417ReaderGetBarcodeCount
                                                        'Seitenerkennung abarbeiten
                                                        'Seite = Regex
                                                        Dim _temp = oGdPictureImaging.BarcodePDF417ReaderGetBarcodeValue(i).ToString
                                                        If RegexMatch(_temp, regex, True) = True Then

                                                            getMyIndex = _temp
                                                        End If
                                                    Next

                                                End If
                                                ' Holds the most recent match over all pages
                                                ' searched so far, or an empty string if none
                                                ' matched.
                                                Barcode = getMyIndex
                                            Next

                                        End If
                                        Logging("" & Barcode, ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    End If
                                    ' Ends the outer page loop after the first page that has
                                    ' PDF417 results.
                                    Exit For
                                End If

                            ElseIf BC_Type = "Aztec" Then
                                ' ---------------------------------------------------------------------------
                                ' ---------------------- Aztec-Code Search ----------------------
                                ' ---------------------------------------------------------------------------

                                If oGdPictureImaging.BarcodeAztecReaderGetBarcodeCount > 0 Then

                                    ' The Aztec branch mirrors the other 2D readers and needs the
                                    ' same ".datamatrix" marker file before it reads any value.
                                    Logging("BC check = true", ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

                                    If IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".datamatrix") = True Then

                                        'Lesen des erzeugten Textfiles
                                        Dim sFileContents As String = My.Computer.FileSystem.ReadAllText(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".datamatrix")

                                        'auf Index prüfen
                                        Dim getMyIndex As String = ""
                                        ' An index tag limits the search to one page. Its number
                                        ' comes from the first all-digit bracket in the pattern
                                        ' and is clamped to the page count.
                                        If RegexMatch(regex, "\[INDEX=.+\]", True) = True Then

                                            Dim objRegex As New Regex("\[(\d+)\]")
                                            Dim POS As String = objRegex.Match(regex).Groups(1).Value

                                            'entfernen Regex für Page order
                                            regex = System.Text.RegularExpressions.Regex.Replace(regex, "\[INDEX=.+\]", "")

                                            '* wenn die Sortierreihenfolge größer ist als die Seitenanzahl dann max. Seitenanzahl setzen
                                            If POS > oGdPictureImaging.GetPageCount(imageID) Then POS = oGdPictureImaging.GetPageCount(imageID)
                                            'Seitenindex anwählen
                                            oGdPictureImaging.SelectPage(imageID, POS)

                                            'einzelne Barcodes auswerten
                                            oGdPictureImaging.BarcodeAztecReaderDoScan(imageID, BarcodeAztecTyp, 0)

                                            ' Tests each Aztec value on the indexed page. A later
                                            ' match overwrites an earlier one.
                                            For i As Integer = 1 To oGdPictureImaging.BarcodeAztecReaderGetBarcodeCount

                                                Dim _temp = oGdPictureImaging.BarcodeAztecReaderGetBarcodeValue(i).ToString

                                                If RegexMatch(_temp, regex, True) = True Then
                                                    getMyIndex = _temp
                                                End If

                                            Next
                                            Barcode = getMyIndex

                                        Else

                                            'end Sortierung

                                            For pageNo = 1 To oGdPictureImaging.GetPageCount(imageID)

                                                'Oberste Seite anwählen
                                                oGdPictureImaging.SelectPage(imageID, pageNo)
                                                oGdPictureImaging.BarcodeAztecReaderDoScan(imageID, BarcodeAztecTyp, 0)

                                                ' `BCOrdering` uses the slot number as the Aztec
                                                ' code's position on each page, for example the
                                                ' first code for slot 1.
                                                If BCOrdering = True Then
                                                    'Seite = Integer

                                                    'einzelne Barcodes auswerten
                                                    Dim temp = oGdPictureImaging.BarcodeAztecReaderGetBarcodeValue(bc).ToString
                                                    If RegexMatch(temp, regex, True) = True Then

                                                        'Seitenerkennung abarbeiten
                                                        getMyIndex = oGdPictureImaging.BarcodeAztecReaderGetBarcodeValue(bc).ToString
                                                    End If

                                                Else

                                                    ' Without ordering, every Aztec value on the page is
                                                    ' compared with the pattern, and the last match is
                                                    ' kept.
                                                    For i As Integer = 1 To oGdPictureImaging.BarcodeAztecReaderGetBarcodeCount
                                                        'Seitenerkennung abarbeiten
                                                        'Seite = Regex
                                                        Dim _temp = oGdPictureImaging.BarcodeAztecReaderGetBarcodeValue(i).ToString
                                                        If RegexMatch(_temp, regex, True) = True Then
                                                            getMyIndex = _temp

                                                        End If
                                                    Next

                                                End If
                                                ' Assigned after each page, so the result reflects
                                                ' the last match found on any page.
                                                Barcode = getMyIndex
                                            Next

                                        End If
                                        Logging("" & Barcode, ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    End If
                                    ' Leaves the outer page loop after the first page where Aztec
                                    ' codes were found.
                                    Exit For
                                End If
                            Else
                                ' ---------------------------------------------------------------------------
                                ' ---------------------- 1D-Standard Search ----------------------
                                ' ---------------------------------------------------------------------------
                                If oGdPictureImaging.Barcode1DReaderGetBarcodeCount > 0 Then
                                    ' The 1D branch handles "EANUPCCODE" and every single 1D type
                                    ' name. Value reading again depends on the ".datamatrix"
                                    ' marker file.
                                    Logging("BC check = true", ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

                                    If IO.File.Exists(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".datamatrix") = True Then
                                        'Lesen des erzeugten Textfiles
                                        Dim sFileContents As String = My.Computer.FileSystem.ReadAllText(TempPath & "\" & System.IO.Path.GetFileNameWithoutExtension(ImportfileName) & ".datamatrix")

                                        'auf Index prüfen
                                        Dim getMyIndex As String = ""

                                        ' With an index tag, only the page named by the first
                                        ' all-digit bracket is searched. A page number above the
                                        ' page count is lowered to it.
                                        If RegexMatch(regex, "\[INDEX=.+\]", True) = True Then

                                            Dim objRegex As New Regex("\[(\d+)\]")
                                            Dim POS As String = objRegex.Match(regex).Groups(1).Value

                                            'entfernen Regex für Page order
                                            regex = System.Text.RegularExpressions.Regex.Replace(regex, "\[INDEX=.+\]", "")

                                            '* wenn die Sortierreihenfolge größer ist als die Seitenanzahl dann max. Seitenanzahl setzen
                                            If POS > oGdPictureImaging.GetPageCount(imageID) Then POS = oGdPictureImaging.GetPageCount(imageID)
                                            'Seitenindex anwählen
                                            oGdPictureImaging.SelectPage(imageID, POS)

                                            'einzelne Barcodes auswerten

                                            oGdPictureImaging.Barcode1DReaderDoScan(imageID, Barcode1dTyp, FindBCType("", "", BC_Type), False, 0)
                                            ' This rescan always passes `FindBCType`'s result for
                                            ' `BC_Type`, even when `BC_Type` is "EANUPCCODE". The
                                            ' first scan of the page in the outer loop used
                                            ' `Barcode1DReaderNone` for that name.
                                            For i = 1 To oGdPictureImaging.Barcode1DReaderGetBarcodeCount
                                                Dim _temp = oGdPictureImaging.Barcode1DReaderGetBarcodeValue(i).ToString
                                                If RegexMatch(_temp, regex, True) = True Then

                                                    getMyIndex = _temp
                                                End If

                                            Next
                                            Barcode = getMyIndex
                                        Else

                                            'end Sortierung

                                            For pageNo = 1 To oGdPictureImaging.GetPageCount(imageID)
                                                'Oberste Seite anwählen
                                                oGdPictureImaging.SelectPage(imageID, pageNo)

                                                'einzelne Barcodes auswerten
                                                oGdPictureImaging.Barcode1DReaderDoScan(imageID, Barcode1dTyp, FindBCType("", "", BC_Type), False, 0)


                                                ' With `BCOrdering`, the 1D barcode at position `bc`
                                                ' on each page is read and kept only if it matches
                                                ' the pattern.
                                                If BCOrdering = True Then
                                                    'Seite = Integer

                                                    'Seitenerkennung abarbeiten
                                                    'Seite = Integer
                                                    Dim temp = oGdPictureImaging.Barcode1DReaderGetBarcodeValue(bc).ToString
                                                    If RegexMatch(temp, regex, True) = True Then
                                                        getMyIndex = oGdPictureImaging.Barcode1DReaderGetBarcodeValue(bc).ToString
                                                    End If
                                                Else

                                                    ' Without ordering, each 1D value on the page is
                                                    ' read in reader order, and the last one that
                                                    ' matches is kept.
                                                    For i As Integer = 1 To oGdPictureImaging.Barcode1DReaderGetBarcodeCount
                                                        'Seitenerkennung abarbeiten
                                                        'Seite = Regex

                                                        Dim _temp = oGdPictureImaging.Barcode1DReaderGetBarcodeValue(i).ToString
                                                        If RegexMatch(_temp, regex, True) = True Then
                                                            getMyIndex = oGdPictureImaging.Barcode1DReaderGetBarcodeValue(i).ToString
                                                        End If

                                                    Next


                                                End If
                                                ' Since `getMyIndex` spans all pages, `Barcode` ends
                                                ' up as the last matching 1D value found on any
                                                ' page.
                                                Barcode = getMyIndex

                                            Next

                                        End If
                                        Logging("" & Barcode, ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                                    End If
                                    ' Ends the outer page loop after the first page that has 1D
                                    ' results.
                                    Exit For
                                End If

                            End If
                        Next
                    Else

                        ' Reached when `GetStat` does not report OK. With `BarcodeSplitting`, a
                        ' message goes to the event log only for file names containing
                        ' ".ServicePassSEP". Without splitting, every such file is logged.
                        ' `Barcode` stays empty in both cases.
                        If BarcodeSplitting = True Then
                            'spezielles Prozedere

                            If ImportfileName.Contains(".ServicePassSEP") Then
                                Logging("Losetrennung, File: " & TempPath & ImportfileName, ToLogEventLog, System.Reflection.MethodBase.GetCurrentMethod().Name)
                            End If
                        Else
                            Logging("Separation page - BC-file: " & TempPath & ImportfileName, ToLogEventLog, System.Reflection.MethodBase.GetCurrentMethod().Name)
                        End If
                    End If

                    'Bildobjekt schließen
                    oGdPictureImaging.TiffCloseMultiPageFile(imageID)
                    'Bildobjekt entfernen
                    oGdPictureImaging.ReleaseGdPictureImage(imageID)
                    ' Closing and releasing run after both status branches, so each TIFF handled
                    ' without an exception gives up its `imageID` before the method returns.
                    Logging("Read image release", ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)
                Else

                    ' Non-TIFF files are only logged. No image is opened and the method returns an
                    ' empty string.
                    Logging("Separation of page - BC type not TIF, file type is: " & System.IO.Path.GetExtension(ImportfileName), ToLogFile, System.Reflection.MethodBase.GetCurrentMethod().Name)

                End If
            End If


        Catch ex As Exception

            ' Errors follow the same split as the status branch above: with `BarcodeSplitting`,
            ' only ".ServicePassSEP" files are logged, and without it every error message goes to
            ' the event log.
            If BarcodeSplitting = True Then
                'spezielles Prozedere
                If ImportfileName.Contains(".ServicePassSEP") Then

                    Logging("Losetrennung, Error: " & ex.Message, ToLogEventLog, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
            Else
                Logging("Error: " & ex.Message, ToLogEventLog, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End If

        End Try
        ' Exceptions are not rethrown. Callers therefore get an empty string, or any value
        ' assigned before the failure, and cannot tell an error apart from a search that found
        ' nothing.
        Return Barcode
    End Function

End Class
