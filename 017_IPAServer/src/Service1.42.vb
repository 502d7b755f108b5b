Imports System.IO
Imports System.Threading
Imports sellenex
Imports sellenex.Logging
Imports sellenex.Mail
Imports sellenex.Configuration
Imports sellenex.Cloud
Imports sellenex.Cloud.Amazon
Imports sellenex.ErrorHandling
Imports sellenex.Datasets
Imports System.Drawing.Imaging
Imports GdPicture14
Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.Threading.Thread
Imports Newtonsoft.Json
Imports PdfMetamorphosis
Imports HiQPdf


Partial Public Class Service1
	Inherits System.ServiceProcess.ServiceBase

#Region "TIFF Splitter"
    ''' <summary>
    ''' c arrives as a file name relative to TempPath; the extension and marker checks run on that
    ''' bare name, and only afterwards is TempPath put in front of it.
    ''' </summary>
    Private Sub SplitTiffByBarcode(c As String)
        ' ImageID is the main multi-page handle used for every page select, scan and copy;
        ' ImageID2 is a short-lived probe handle used only while waiting for the page count to
        ' settle.
        Dim ImageID, ImageID2 As Integer, iCount As Integer
        ' SplitImageID starts at 0, so the release calls at the end of the method receive 0 on any
        ' path that never creates a segment image.
        Dim SplitImageID As Integer = 0
        Dim i As Integer
        ' A single imaging object is used throughout because each barcode reader keeps the results
        ' of its last DoScan on this object, and the GetBarcodeCount and GetBarcodeValue calls
        ' that follow read those results; a scan of another page replaces them.
        Dim oGdPictureImaging As New GdPictureImaging

		Try
			' The wait is sleeptime multiplied by 10 milliseconds, so a sleeptime of 100 gives a
			' pause of 1000 ms before the file is touched.
			Threading.Thread.Sleep(sleeptime * 10)
			' The extension is lowercased and compared with two accepted values; a file with any
			' other extension skips all work and only the extension is logged in the Else branch
			' at the end.
			If Path.GetExtension(c).ToLower = StringDecoder.DecodeString("", 57567) Or Path.GetExtension(c).ToLower = StringDecoder.DecodeString("", 58429) Then
				' Names containing this marker are left alone; the segment files written further
				' down put the same marker in their names, so a segment passed back in is not
				' split again.
				If c.Contains(StringDecoder.DecodeString("", 63733)) Then
					Exit Sub
				End If
				Dim AttachedIDs As ArrayList
				Dim HelperBC As Integer
				Dim CountPages As Integer
				Dim TiffPageCount As Integer
				Dim tiffCheckImageId As Integer
				Dim intCurrentCount As Integer

				' The full path is built by plain concatenation, so TempPath must already end with
				' a directory separator for the path to point inside it.
				c = TempPath + c

				Logging(StringDecoder.DecodeString("", 59004) + c, StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
				' This handle stays open for the whole split; every later TiffSelectPage,
				' SelectPage, scan and clone works on it.
				ImageID = oGdPictureImaging.TiffCreateMultiPageFromFile(c)
				CountPages = oGdPictureImaging.GetPageCount(ImageID)

				Threading.Thread.Sleep(sleeptime * 10)
				' A second, independent read after another sleep gives a page count to compare
				' with the first; the handle is closed and released at once because only the count
				' is needed.
				tiffCheckImageId = oGdPictureImaging.TiffCreateMultiPageFromFile(c)
				TiffPageCount = oGdPictureImaging.GetPageCount(tiffCheckImageId)
				oGdPictureImaging.TiffCloseMultiPageFile(tiffCheckImageId)
				oGdPictureImaging.ReleaseGdPictureImage(tiffCheckImageId)

				' The file is treated as settled only when both reads agree and the count is not
				' zero; otherwise the method polls until that holds or the wait budget runs out.
				If (CountPages <> TiffPageCount) Or (CountPages = 0) Then
					Logging(StringDecoder.DecodeString("", 58860), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)

					Threading.Thread.Sleep(sleeptime * 10)
					' The budget is counted in the same units that i is advanced by each round,
					' namely sleeptime times 10 per round.
					intCurrentCount = 10000 '10 Sekunden
					i = 0
					' The loop ends either when i reaches the budget or when a settled count sets
					' i past it at the match below.
					Do Until i >= intCurrentCount
						' Each round opens the file twice with the extra False argument, a sleep
						' apart, and closes and releases both handles straight away, so only the
						' two page counts survive the round.
						ImageID2 = oGdPictureImaging.TiffCreateMultiPageFromFile(c, False)
						CountPages = oGdPictureImaging.GetPageCount(ImageID2)
						oGdPictureImaging.TiffCloseMultiPageFile(ImageID2)
						oGdPictureImaging.ReleaseGdPictureImage(ImageID2)

						Threading.Thread.Sleep(sleeptime * 10)
						tiffCheckImageId = oGdPictureImaging.TiffCreateMultiPageFromFile(c, False)
						TiffPageCount = oGdPictureImaging.GetPageCount(tiffCheckImageId)
						oGdPictureImaging.TiffCloseMultiPageFile(tiffCheckImageId)
						oGdPictureImaging.ReleaseGdPictureImage(tiffCheckImageId)

						' The loop bound relies on sleeptime times 10 being positive; with
						' sleeptime 100 each round adds 1000, so at most 10 rounds run before i
						' reaches 10000.
						i += sleeptime * 10
						' A zero count never ends the wait, even when both reads agree on zero.
						If CountPages <> 0 Then
							If CountPages = TiffPageCount Then
								' The logged figure is ((i / 10) + sleeptime * 10) * 1.5; with
								' sleeptime 100 and a match in the second round, i is 2000 and the
								' figure is (200 + 1000) * 1.5 = 1800.
								Logging(StringDecoder.DecodeString("", 59697) + CStr(((i / 10) + (sleeptime * 10)) * 1.5), StringDecoder.DecodeString("", 59148), System.Reflection.MethodBase.GetCurrentMethod.Name)
								' Setting i one past the budget is what ends the Do Until loop
								' after a match.
								i = intCurrentCount + 1

								' The main handle opened before the wait is closed and reopened,
								' so the pages scanned and copied below come from the file as it
								' was when the counts agreed.
								oGdPictureImaging.TiffCloseMultiPageFile(ImageID)
								ImageID = oGdPictureImaging.TiffCreateMultiPageFromFile(c)
							End If
						End If
					Loop

					' If the budget runs out without a match, CountPages keeps the last probe
					' count, which may be 0; then both page loops below run no rounds, HelperBC
					' stays 0 and the no-split branch is taken.
					oGdPictureImaging.TiffCloseMultiPageFile(ImageID2)
					oGdPictureImaging.ReleaseGdPictureImage(ImageID2)

					oGdPictureImaging.TiffCloseMultiPageFile(tiffCheckImageId)
					oGdPictureImaging.ReleaseGdPictureImage(tiffCheckImageId)
				End If
				' CountPages is the number of pages used by both page loops and as the last page
				' of the final segment.
				Logging(StringDecoder.DecodeString("", 62204) + CStr(CountPages) + StringDecoder.DecodeString("", 57987), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
				Logging(StringDecoder.DecodeString("", 63002), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
				' HelperBC counts matching barcode reads over the whole file during the first
				' pass; only whether it ends at zero or above zero matters.
				HelperBC = 0
				' First pass: pages are numbered from 1, and each page is scanned with the
				' configured barcode type to see whether any value matches BarcodeValue.
				For i = 1 To CountPages
					Try
						' Selecting the page on the main handle makes the following DoScan read
						' that page.
						oGdPictureImaging.TiffSelectPage(ImageID, i)
						' The sensitivity setting only chooses BestQuality against BestSpeed; the
						' chain of barcode types is the same in both halves.
						If BarcodereadSensitivity = StringDecoder.DecodeString("", 59829) Then
							If BarcodetypForSplitting = StringDecoder.DecodeString("", 57694) Then
								'Barcode 1D'
								Logging(StringDecoder.DecodeString("", 62199), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								' The 1D scan in this branch passes Barcode1DReaderNone as the
								' reader type argument and ignores the returned status, as do all
								' scans of the first pass.
								oGdPictureImaging.Barcode1DReaderDoScan(ImageID, Barcode1DReaderScanMode.BestQuality, Barcode1DReaderType.Barcode1DReaderNone, False, 0)
							ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 57501) Then
								'Barcode DataMatrix'
								Logging(StringDecoder.DecodeString("", 62459), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								oGdPictureImaging.BarcodeDataMatrixReaderDoScan(ImageID, BarcodeDataMatrixReaderScanMode.BestQuality, 0)
							ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 57804) Then
								'Barcode QR'
								Logging(StringDecoder.DecodeString("", 60367), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								oGdPictureImaging.BarcodeQRReaderDoScan(ImageID, BarcodeQRReaderScanMode.BestQuality, 0)
							ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 58403) Then
								'Barcode Pdf417'
								Logging(StringDecoder.DecodeString("", 61386), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								oGdPictureImaging.BarcodePDF417ReaderDoScan(ImageID, BarcodePDF417ReaderScanMode.BestQuality, 0)
							ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 60691) Then
								'Barcode Aztec'
								Logging(StringDecoder.DecodeString("", 62617), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								oGdPictureImaging.BarcodeAztecReaderDoScan(ImageID, BarcodeAztecReaderScanMode.BestQuality, 0)
							Else
								' Any type string not matched above is treated as 1D, with the
								' reader type taken from FindBCType and converted with CInt.
								Logging(CStr(StringDecoder.DecodeString("", 59889) & FindBCType(StringDecoder.DecodeString("", 61602), StringDecoder.DecodeString("", 57704), "")), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								' If FindBCType does not return a numeric string, CInt throws, the
								' page-level Catch below logs it and the page adds nothing to
								' HelperBC.
								oGdPictureImaging.Barcode1DReaderDoScan(ImageID, Barcode1DReaderScanMode.BestQuality, CInt(FindBCType(StringDecoder.DecodeString("", 61602), StringDecoder.DecodeString("", 57704), "")), False, 0)
							End If
						Else
							' Same type chain as above, but every scan uses the BestSpeed mode.
							If BarcodetypForSplitting = StringDecoder.DecodeString("", 57694) Then
								'Barcode 1D'
								Logging(StringDecoder.DecodeString("", 59616), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								oGdPictureImaging.Barcode1DReaderDoScan(ImageID, Barcode1DReaderScanMode.BestSpeed, Barcode1DReaderType.Barcode1DReaderNone, False, 0)
							ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 57501) Then
								'Barcode DataMatrix'
								Logging(StringDecoder.DecodeString("", 57410), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								oGdPictureImaging.BarcodeDataMatrixReaderDoScan(ImageID, BarcodeDataMatrixReaderScanMode.BestSpeed, 0)
							ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 57804) Then
								'Barcode QR'
								Logging(StringDecoder.DecodeString("", 61245), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								oGdPictureImaging.BarcodeQRReaderDoScan(ImageID, BarcodeQRReaderScanMode.BestSpeed, 0)
							ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 58403) Then
								'Barcode Pdf417'
								Logging(StringDecoder.DecodeString("", 61352), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								oGdPictureImaging.BarcodePDF417ReaderDoScan(ImageID, BarcodePDF417ReaderScanMode.BestSpeed, 0)
							ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 60691) Then
								'Barcode Aztec'
								Logging(StringDecoder.DecodeString("", 62800), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								oGdPictureImaging.BarcodeAztecReaderDoScan(ImageID, BarcodeAztecReaderScanMode.BestSpeed, 0)
							Else
								' Same FindBCType fallback as the BestQuality half, again passed
								' through CInt as the 1D reader type.
								Logging(CStr(StringDecoder.DecodeString("", 61658) & FindBCType(StringDecoder.DecodeString("", 61602), StringDecoder.DecodeString("", 57704), "")), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								oGdPictureImaging.Barcode1DReaderDoScan(ImageID, Barcode1DReaderScanMode.BestSpeed, CInt(FindBCType(StringDecoder.DecodeString("", 61602), StringDecoder.DecodeString("", 57704), "")), False, 0)
							End If
						End If

						' Reading the results repeats the type chain so that the count and values
						' come from the same reader that just scanned this page; any unknown type
						' falls to the 1D reader in the final Else.
						If BarcodetypForSplitting = StringDecoder.DecodeString("", 57501) Then
							Logging(StringDecoder.DecodeString("", 60302) + CStr(oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeCount) + StringDecoder.DecodeString("", 60677) + CStr(i), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							' Barcode indexes for the reader calls run from 1 to the count; a
							' count of 0 makes the loop do nothing.
							For k3 = 1 To oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeCount
								Try
									' Each value is tested with RegexMatch against BarcodeValue;
									' the third argument is True in every call in this method.
									Dim strBarcodevalueTES As String = oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeValue(k3)
									If RegexMatch(strBarcodevalueTES, BarcodeValue, True) = True Then
										' The whole barcode count of the page is added once per
										' matching value, so a page with two barcodes that both
										' match adds 2 + 2 = 4; this is harmless because HelperBC
										' is only tested for being at least 1.
										HelperBC = HelperBC + oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeCount
									Else
										If oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeCount > 0 Then
											Logging(StringDecoder.DecodeString("", 58069) & CStr(i) & StringDecoder.DecodeString("", 58599) & BarcodeValue, StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
										End If
									End If
								Catch ex As Exception
									' The Try around each barcode lets one failing value read be
									' logged without stopping the remaining barcodes of the page.
									Logging(StringDecoder.DecodeString("", 58248), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								End Try
							Next
						ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 57804) Then
							' Same counting as the DataMatrix case, using the QR reader's results
							' for this page.
							Logging(StringDecoder.DecodeString("", 61402) + CStr(oGdPictureImaging.BarcodeQRReaderGetBarcodeCount) + StringDecoder.DecodeString("", 60952) + CStr(i), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							For k3 = 1 To oGdPictureImaging.BarcodeQRReaderGetBarcodeCount
								Try
									If RegexMatch(oGdPictureImaging.BarcodeQRReaderGetBarcodeValue(k3), BarcodeValue, True) = True Then
										HelperBC = HelperBC + oGdPictureImaging.BarcodeQRReaderGetBarcodeCount
									Else
										If oGdPictureImaging.BarcodeQRReaderGetBarcodeCount > 0 Then
											Logging(StringDecoder.DecodeString("", 58069) & CStr(i) & StringDecoder.DecodeString("", 58599) & BarcodeValue, StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
										End If
									End If
								Catch ex4 As Exception
									Logging(StringDecoder.DecodeString("", 59146), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								End Try
							Next
						ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 58403) Then
							' Same counting, using the PDF417 reader's results.
							Logging(StringDecoder.DecodeString("", 58807) + CStr(oGdPictureImaging.BarcodePDF417ReaderGetBarcodeCount) + StringDecoder.DecodeString("", 59088) + CStr(i), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							For k3 = 1 To oGdPictureImaging.BarcodePDF417ReaderGetBarcodeCount
								Try
									If RegexMatch(oGdPictureImaging.BarcodePDF417ReaderGetBarcodeValue(k3), BarcodeValue, True) = True Then
										HelperBC = HelperBC + oGdPictureImaging.BarcodePDF417ReaderGetBarcodeCount
									Else
										If oGdPictureImaging.BarcodePDF417ReaderGetBarcodeCount > 0 Then
											Logging(StringDecoder.DecodeString("", 58069) & CStr(i) & StringDecoder.DecodeString("", 58599) & BarcodeValue, StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
										End If
									End If
								Catch ex5 As Exception
									Logging(StringDecoder.DecodeString("", 61068), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								End Try
							Next
						ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 60691) Then
							' Same counting, using the Aztec reader's results.
							Logging(StringDecoder.DecodeString("", 62152) + CStr(oGdPictureImaging.BarcodeAztecReaderGetBarcodeCount) + StringDecoder.DecodeString("", 57648) + CStr(i), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							For k3 = 1 To oGdPictureImaging.BarcodeAztecReaderGetBarcodeCount
								Try
									If RegexMatch(oGdPictureImaging.BarcodeAztecReaderGetBarcodeValue(k3), BarcodeValue, True) = True Then
										HelperBC = HelperBC + oGdPictureImaging.BarcodeAztecReaderGetBarcodeCount
									Else
										If oGdPictureImaging.BarcodeAztecReaderGetBarcodeCount > 0 Then
											Logging(StringDecoder.DecodeString("", 58069) & CStr(i) & StringDecoder.DecodeString("", 58599) & BarcodeValue, StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
										End If
									End If
								Catch ex4 As Exception
									Logging(StringDecoder.DecodeString("", 59134), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								End Try
							Next
						Else
							' This final branch covers both the 1D type and the FindBCType
							' fallback, since both scanned with the 1D reader.
							Logging(StringDecoder.DecodeString("", 58280) + CStr(oGdPictureImaging.Barcode1DReaderGetBarcodeCount) + StringDecoder.DecodeString("", 60770) + CStr(i), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							For k3 = 1 To oGdPictureImaging.Barcode1DReaderGetBarcodeCount
								Try
									If RegexMatch(oGdPictureImaging.Barcode1DReaderGetBarcodeValue(k3), BarcodeValue, True) = True Then
										HelperBC = HelperBC + oGdPictureImaging.Barcode1DReaderGetBarcodeCount
									Else
										If oGdPictureImaging.Barcode1DReaderGetBarcodeCount > 0 Then
											Logging(StringDecoder.DecodeString("", 58069) & CStr(i) & StringDecoder.DecodeString("", 58599) & BarcodeValue, StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
										End If
									End If
								Catch ex4 As Exception
									Logging(StringDecoder.DecodeString("", 62463), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								End Try
							Next
						End If
					Catch ex As Exception
						' A failure anywhere on one page is logged and the loop moves on to the
						' next page, so a bad page counts as having no match.
						Logging(StringDecoder.DecodeString("", 60647) & ex.Message, StringDecoder.DecodeString("", 59148), System.Reflection.MethodBase.GetCurrentMethod.Name)
					End Try
				Next i
				Logging(StringDecoder.DecodeString("", 61589) + CStr(HelperBC) + StringDecoder.DecodeString("", 62275), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
				' Without any match the file is not split; the Else branch only closes and
				' releases the handles and leaves the temp file and its sidecars in place.
				If HelperBC >= 1 Then
					' AttachedIDs collects the 1-based numbers of pages on which a new segment
					' starts; pages are visited in order and added once, so the list is ascending
					' and has no duplicates, which the backward split relies on.
					AttachedIDs = New ArrayList
					For i = 1 To CountPages
						Try
							' The select status is kept so that the page is only scanned when the
							' select succeeded.
							Dim gpsPageSelect As GdPictureStatus = oGdPictureImaging.TiffSelectPage(ImageID, i)
							' A threshold of 100 leaves the page as it is; any other value
							' converts the currently selected image to 1 bpp with the threshold
							' divided by 100, so 60 passes 0.6, and the conversion stays on the
							' main handle's page that is later copied.
							If HelperBCConvert1bppTreshold <> 100 Then
								oGdPictureImaging.ConvertTo1BppAT(ImageID, HelperBCConvert1bppTreshold / 100)
							End If
							If gpsPageSelect = GdPictureStatus.OK Then
								Logging(StringDecoder.DecodeString("", 61530) + CStr(i) + StringDecoder.DecodeString("", 59628), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								' Second pass: the same sensitivity and type choice as the first
								' pass, but this time only scans that return OK are read.
								If BarcodereadSensitivity = StringDecoder.DecodeString("", 59829) Then
									If BarcodetypForSplitting = StringDecoder.DecodeString("", 57501) Then
										'Barcode DataMatrix
										If oGdPictureImaging.BarcodeDataMatrixReaderDoScan(ImageID, BarcodeDataMatrixReaderScanMode.BestQuality, 0) = GdPictureStatus.OK Then
											iCount = oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeCount
											If iCount > 0 Then
												For k4 = 1 To iCount
													Try
														Dim strBarcodevalueTES As String = oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeValue(k4)
														If RegexMatch(strBarcodevalueTES, BarcodeValue, True) = True Then
															' The Contains check keeps one entry per page even
															' when several barcodes on it match, e.g. two
															' matching codes on page 4 still add 4 only once.
															If AttachedIDs.Contains(i) = False Then
																AttachedIDs.Add(i)
															End If
														End If
													Catch ex4 As Exception
														' A failing value read is logged and the remaining
														' barcodes of this page are still checked.
														Logging(StringDecoder.DecodeString("", 59083), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
													End Try
												Next
											End If
										End If
									ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 57804) Then
										'Barcode QR
										If oGdPictureImaging.BarcodeQRReaderDoScan(ImageID, BarcodeQRReaderScanMode.BestQuality, 0) = GdPictureStatus.OK Then
											iCount = oGdPictureImaging.BarcodeQRReaderGetBarcodeCount
											If iCount > 0 Then
												For k4 = 1 To iCount
													Try
														Dim strBarcodevalueTES As String = oGdPictureImaging.BarcodeQRReaderGetBarcodeValue(k4)
														If RegexMatch(strBarcodevalueTES, BarcodeValue, True) = True Then
															If AttachedIDs.Contains(i) = False Then
																AttachedIDs.Add(i)
															End If
														End If
													Catch ex4 As Exception
														Logging(StringDecoder.DecodeString("", 58332), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
													End Try
												Next
											End If
										End If
									ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 58403) Then
										'Barcode PDF417
										If oGdPictureImaging.BarcodePDF417ReaderDoScan(ImageID, BarcodePDF417ReaderScanMode.BestQuality, 0) = GdPictureStatus.OK Then
											iCount = oGdPictureImaging.BarcodePDF417ReaderGetBarcodeCount
											If iCount > 0 Then
												For k4 = 1 To iCount
													Try
														Dim strBarcodevalueTES As String = oGdPictureImaging.BarcodePDF417ReaderGetBarcodeValue(k4)
														If RegexMatch(strBarcodevalueTES, BarcodeValue, True) = True Then
															If AttachedIDs.Contains(i) = False Then
																AttachedIDs.Add(i)
															End If
														End If
													Catch ex4 As Exception
														Logging(StringDecoder.DecodeString("", 58505), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
													End Try
												Next
											End If
										End If
									ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 60691) Then
										'Barcode Aztec
										If oGdPictureImaging.BarcodeAztecReaderDoScan(ImageID, BarcodeAztecReaderScanMode.BestQuality, 0) = GdPictureStatus.OK Then
											iCount = oGdPictureImaging.BarcodeAztecReaderGetBarcodeCount
											If iCount > 0 Then
												For k4 = 1 To iCount
													Try
														Dim strBarcodevalueTES As String = oGdPictureImaging.BarcodeAztecReaderGetBarcodeValue(k4)
														If RegexMatch(strBarcodevalueTES, BarcodeValue, True) = True Then
															If AttachedIDs.Contains(i) = False Then
																AttachedIDs.Add(i)
															End If
														End If
													Catch ex4 As Exception
														Logging(StringDecoder.DecodeString("", 59909), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
													End Try
												Next
											End If
										End If
									ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 57694) Then
										'Barcode 1D
										If oGdPictureImaging.Barcode1DReaderDoScan(ImageID, Barcode1DReaderScanMode.BestQuality, Barcode1DReaderType.Barcode1DReaderNone, False, 0) = GdPictureStatus.OK Then
											iCount = oGdPictureImaging.Barcode1DReaderGetBarcodeCount
											If iCount > 0 Then
												For k4 = 1 To iCount
													Try
														Dim strBarcodevalueTES As String = oGdPictureImaging.Barcode1DReaderGetBarcodeValue(k4)
														If RegexMatch(strBarcodevalueTES, BarcodeValue, True) = True Then
															If AttachedIDs.Contains(i) = False Then
																AttachedIDs.Add(i)
															End If
														End If
													Catch ex4 As Exception
														Logging(StringDecoder.DecodeString("", 59324), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
													End Try
												Next
											End If
										End If
									Else
										' Fallback for any other type string: the 1D reader type
										' again comes from FindBCType through CInt, and a
										' non-numeric result throws into the page-level Catch.
										Logging(CStr(StringDecoder.DecodeString("", 57531) & FindBCType(StringDecoder.DecodeString("", 61602), StringDecoder.DecodeString("", 57704), "")), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
										If oGdPictureImaging.Barcode1DReaderDoScan(ImageID, Barcode1DReaderScanMode.BestQuality, CInt(FindBCType(StringDecoder.DecodeString("", 61602), StringDecoder.DecodeString("", 57704), "")), False, 0) = GdPictureStatus.OK Then
											iCount = oGdPictureImaging.Barcode1DReaderGetBarcodeCount
											If iCount > 0 Then
												For k4 = 1 To iCount
													Try
														Dim strBarcodevalueTES As String = oGdPictureImaging.Barcode1DReaderGetBarcodeValue(k4)
														If RegexMatch(strBarcodevalueTES, BarcodeValue, True) = True Then
															If AttachedIDs.Contains(i) = False Then
																AttachedIDs.Add(i)
															End If
														End If
													Catch ex4 As Exception
														Logging(StringDecoder.DecodeString("", 58411), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
													End Try
												Next
											End If
										End If
									End If
								Else
									' Same chain with BestSpeed scans; the results are collected
									' exactly as in the BestQuality half.
									If BarcodetypForSplitting = StringDecoder.DecodeString("", 57501) Then
										'Barcode DataMatrix
										If oGdPictureImaging.BarcodeDataMatrixReaderDoScan(ImageID, BarcodeDataMatrixReaderScanMode.BestSpeed, 0) = GdPictureStatus.OK Then
											iCount = oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeCount
											If iCount > 0 Then
												For k4 = 1 To iCount
													Try
														Dim strBarcodevalueTES As String = oGdPictureImaging.BarcodeDataMatrixReaderGetBarcodeValue(k4)
														If RegexMatch(strBarcodevalueTES, BarcodeValue, True) = True Then
															If AttachedIDs.Contains(i) = False Then
																AttachedIDs.Add(i)
															End If
														End If
													Catch ex4 As Exception
														Logging(StringDecoder.DecodeString("", 59051), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
													End Try
												Next
											End If
										End If
									ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 57804) Then
										'Barcode QR
										If oGdPictureImaging.BarcodeQRReaderDoScan(ImageID, BarcodeQRReaderScanMode.BestSpeed, 0) = GdPictureStatus.OK Then
											iCount = oGdPictureImaging.BarcodeQRReaderGetBarcodeCount
											If iCount > 0 Then
												For k4 = 1 To iCount
													Try
														Dim strBarcodevalueTES As String = oGdPictureImaging.BarcodeQRReaderGetBarcodeValue(k4)
														If RegexMatch(strBarcodevalueTES, BarcodeValue, True) = True Then
															If AttachedIDs.Contains(i) = False Then
																AttachedIDs.Add(i)
															End If
														End If
													Catch ex4 As Exception
														Logging(StringDecoder.DecodeString("", 58246), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
													End Try
												Next
											End If
										End If
									ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 58403) Then
										'Barcode PDF417
										If oGdPictureImaging.BarcodePDF417ReaderDoScan(ImageID, BarcodePDF417ReaderScanMode.BestSpeed, 0) = GdPictureStatus.OK Then
											iCount = oGdPictureImaging.BarcodePDF417ReaderGetBarcodeCount
											If iCount > 0 Then
												For k4 = 1 To iCount
													Try
														Dim strBarcodevalueTES As String = oGdPictureImaging.BarcodePDF417ReaderGetBarcodeValue(k4)
														If RegexMatch(strBarcodevalueTES, BarcodeValue, True) = True Then
															If AttachedIDs.Contains(i) = False Then
																AttachedIDs.Add(i)
															End If
														End If
													Catch ex4 As Exception
														Logging(StringDecoder.DecodeString("", 60742), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
													End Try
												Next
											End If
										End If
									ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 60691) Then
										'Barcode Aztec
										If oGdPictureImaging.BarcodeAztecReaderDoScan(ImageID, BarcodeAztecReaderScanMode.BestSpeed, 0) = GdPictureStatus.OK Then
											iCount = oGdPictureImaging.BarcodeAztecReaderGetBarcodeCount
											If iCount > 0 Then
												For k4 = 1 To iCount
													Try
														Dim strBarcodevalueTES As String = oGdPictureImaging.BarcodeAztecReaderGetBarcodeValue(k4)
														If RegexMatch(strBarcodevalueTES, BarcodeValue, True) = True Then
															If AttachedIDs.Contains(i) = False Then
																AttachedIDs.Add(i)
															End If
														End If
													Catch ex4 As Exception
														Logging(StringDecoder.DecodeString("", 63547), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
													End Try
												Next
											End If
										End If
									ElseIf BarcodetypForSplitting = StringDecoder.DecodeString("", 57694) Then
										'Barcode 1D
										If oGdPictureImaging.Barcode1DReaderDoScan(ImageID, Barcode1DReaderScanMode.BestSpeed, Barcode1DReaderType.Barcode1DReaderNone, False, 0) = GdPictureStatus.OK Then
											iCount = oGdPictureImaging.Barcode1DReaderGetBarcodeCount
											If iCount > 0 Then
												For k4 = 1 To iCount
													Try
														Dim strBarcodevalueTES As String = oGdPictureImaging.Barcode1DReaderGetBarcodeValue(k4)
														If RegexMatch(strBarcodevalueTES, BarcodeValue, True) = True Then
															If AttachedIDs.Contains(i) = False Then
																AttachedIDs.Add(i)
															End If
														End If
													Catch ex4 As Exception
														Logging(StringDecoder.DecodeString("", 60418), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
													End Try
												Next
											End If
										End If
									Else
										Logging(CStr(StringDecoder.DecodeString("", 61667) & FindBCType(StringDecoder.DecodeString("", 61602), StringDecoder.DecodeString("", 57704), "")), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
										' As in the other fallbacks, a non-numeric FindBCType
										' result makes CInt throw and leaves this page out of
										' AttachedIDs.
										If oGdPictureImaging.Barcode1DReaderDoScan(ImageID, Barcode1DReaderScanMode.BestSpeed, CInt(FindBCType(StringDecoder.DecodeString("", 61602), StringDecoder.DecodeString("", 57704), "")), False, 0) = GdPictureStatus.OK Then
											iCount = oGdPictureImaging.Barcode1DReaderGetBarcodeCount
											If iCount > 0 Then
												For k4 = 1 To iCount
													Try
														Dim strBarcodevalueTES As String = oGdPictureImaging.Barcode1DReaderGetBarcodeValue(k4)
														If RegexMatch(strBarcodevalueTES, BarcodeValue, True) = True Then
															If AttachedIDs.Contains(i) = False Then
																AttachedIDs.Add(i)
															End If
														End If
													Catch ex4 As Exception
														Logging(StringDecoder.DecodeString("", 58857), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
													End Try
												Next
											End If
										End If
									End If
								End If
							End If
						Catch ex4 As Exception
							' A failure on one page, including a failing select or 1 bpp
							' conversion, is logged and that page is left out of AttachedIDs.
							Logging(StringDecoder.DecodeString("", 59395) & ex4.Message, StringDecoder.DecodeString("", 59148), System.Reflection.MethodBase.GetCurrentMethod.Name)
						End Try
					Next i

					' The logged count can be zero even though HelperBC was above zero, for
					' example when the 1 bpp conversion or a non-OK scan status hides the match in
					' this pass.
					Logging(StringDecoder.DecodeString("", 62910) + CStr(AttachedIDs.Count), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
					Try
						' The entries are logged with their zero-based list position and their
						' page number, the same position that later becomes the five-digit suffix
						' of the segment file.
						For k3 = 0 To AttachedIDs.Count - 1
							Logging(StringDecoder.DecodeString("", 62406) + CStr(k3) + StringDecoder.DecodeString("", 57732) + CStr(AttachedIDs(k3)), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
						Next
					Catch ex5 As Exception
						Logging(StringDecoder.DecodeString("", 61427) & ex5.Message, StringDecoder.DecodeString("", 59148), System.Reflection.MethodBase.GetCurrentMethod.Name)
					End Try

					' alStart is the last page of the segment being written; it starts at the
					' file's last page and moves down as segments are written from the back.
					Dim alStart As Integer = CountPages
					' Walking the start pages from last to first means that each segment ends on
					' the page just before the start page written in the previous round.
					For k3 = AttachedIDs.Count - 1 To 0 Step -1
						Try
							Logging(StringDecoder.DecodeString("", 58547), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							Logging(CStr(StringDecoder.DecodeString("", 62024) & AttachedIDs(k3) & StringDecoder.DecodeString("", 61312) & alStart), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							Logging(CStr(StringDecoder.DecodeString("", 60913) & AttachedIDs(k3)), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							' blnFirst stays True only if the page range is empty; then no pages
							' were written and the sidecar copying below is skipped.
							Dim blnFirst As Boolean = True
							' With 10 pages and start pages 3 and 7, the first round writes pages
							' 7 to 10 and the second round writes pages 3 to 6.
							For iAddToTiff = CInt(AttachedIDs(k3)) To alStart
								Logging(StringDecoder.DecodeString("", 58956) + CStr(iAddToTiff), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								' The page is selected on the main handle and its EXIF rotation
								' applied there, before it is cloned or appended.
								oGdPictureImaging.SelectPage(ImageID, iAddToTiff)
								oGdPictureImaging.ApplyExifRotation(ImageID)
								' The segment's start page creates the new file; every later page
								' of the range is appended to it.
								If iAddToTiff = AttachedIDs(k3) Then
									Logging(StringDecoder.DecodeString("", 61056) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 63733) + k3.ToString.PadLeft(5, "0"c) + StringDecoder.DecodeString("", 57567), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
									' The clone holds the start page and becomes the multi-page
									' file that the rest of the segment is appended to.
									SplitImageID = oGdPictureImaging.CreateClonedGdPictureImage(ImageID)
									' The file is written beside c, named with the source name,
									' the marker, the zero-based list position padded to five
									' digits and the first accepted extension, so the position 1
									' gives 00001.
									oGdPictureImaging.TiffSaveAsMultiPageFile(SplitImageID, Path.GetDirectoryName(c) + StringDecoder.DecodeString("", 59152) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 63733) + k3.ToString.PadLeft(5, "0"c) + StringDecoder.DecodeString("", 57567), TiffCompression.TiffCompressionCCITT4)
								Else
									Logging(StringDecoder.DecodeString("", 58621) + CStr(iAddToTiff) + StringDecoder.DecodeString("", 59965), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
									' TiffAddToMultiPageFile appends the page currently selected
									' on the main handle to the open segment file.
									oGdPictureImaging.TiffAddToMultiPageFile(SplitImageID, ImageID)
								End If
								blnFirst = False
							Next iAddToTiff
							' The segment file is closed and its image released before the next
							' round clones a new one.
							oGdPictureImaging.TiffCloseMultiPageFile(SplitImageID)
							oGdPictureImaging.ReleaseGdPictureImage(SplitImageID)
							Logging(StringDecoder.DecodeString("", 59763) & Path.GetDirectoryName(c) + StringDecoder.DecodeString("", 59152) & Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 63733) & k3.ToString.PadLeft(5, "0"c) & StringDecoder.DecodeString("", 57567), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							' Copying happens only after at least one page was written to this
							' segment.
							If blnFirst = False Then
								' The text sidecar of the source is copied to a name carrying the
								' same marker and five-digit suffix, overwriting any existing
								' copy.
								My.Computer.FileSystem.CopyFile(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 58718), TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 63733) & k3.ToString.PadLeft(5, "0"c) & StringDecoder.DecodeString("", 58718), True)
								Logging(StringDecoder.DecodeString("", 61449) + TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 61378) + TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 63733) & k3.ToString.PadLeft(5, "0"c) & StringDecoder.DecodeString("", 58718), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								' The sidecar's content is read as a file path and rebuilt with
								' the marker and suffix placed between its base name and
								' extension.
								Dim strTempFile As String = My.Computer.FileSystem.ReadAllText(TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 63733) & k3.ToString.PadLeft(5, "0"c) & StringDecoder.DecodeString("", 58718))
								' For stored content with directory D, base name scan and
								' extension .tif and list position 1, the result is D, the
								' separator string, scan, the marker, 00001 and .tif in that
								' order.
								strTempFile = Path.GetDirectoryName(strTempFile) + StringDecoder.DecodeString("", 59152) + Path.GetFileNameWithoutExtension(strTempFile) + StringDecoder.DecodeString("", 63733) + k3.ToString.PadLeft(5, "0"c) + Path.GetExtension(strTempFile)
								Logging(StringDecoder.DecodeString("", 60437) + strTempFile, StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								' The rewritten path replaces the copied sidecar's content,
								' because the False argument overwrites rather than appends.
								My.Computer.FileSystem.WriteAllText(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 63733) + k3.ToString.PadLeft(5, "0"c) + StringDecoder.DecodeString("", 58718), strTempFile, False)
								' The three further sidecars are optional; each one is copied to
								' the suffixed name only when it exists.
								If System.IO.File.Exists(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 60883)) Then
									My.Computer.FileSystem.CopyFile(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 60883), TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 63733) & k3.ToString.PadLeft(5, "0"c) & StringDecoder.DecodeString("", 60883), True)
									Logging(StringDecoder.DecodeString("", 59444) + TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 57365) + TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 63733) & k3.ToString.PadLeft(5, "0"c) & StringDecoder.DecodeString("", 60883), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								End If
								If System.IO.File.Exists(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 62178)) Then
									My.Computer.FileSystem.CopyFile(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 62178), TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 63733) & k3.ToString.PadLeft(5, "0"c) & StringDecoder.DecodeString("", 62178), True)
									Logging(StringDecoder.DecodeString("", 57674) + TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 58519) + TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 63733) & k3.ToString.PadLeft(5, "0"c) & StringDecoder.DecodeString("", 62178), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								End If
								If System.IO.File.Exists(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 59421)) Then
									My.Computer.FileSystem.CopyFile(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 59421), TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 63733) & k3.ToString.PadLeft(5, "0"c) & StringDecoder.DecodeString("", 59421), True)
									Logging(StringDecoder.DecodeString("", 58693) + TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 61018) + TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 63733) & k3.ToString.PadLeft(5, "0"c) & StringDecoder.DecodeString("", 59421), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								End If
							End If
							' The next segment ends one page before this start page; because this
							' line sits inside the Try, a round that throws leaves alStart
							' unchanged and the next earlier segment then runs up to the old end
							' page.
							alStart = CInt(AttachedIDs(k3) - 1)
						Catch ex As Exception
							' A failing segment is logged and the loop carries on with the earlier
							' start pages.
							Logging(StringDecoder.DecodeString("", 61557) & ex.Message, StringDecoder.DecodeString("", 59148), System.Reflection.MethodBase.GetCurrentMethod.Name)
						End Try
					Next k3

					Try
						' Pages before the first start page are written to a file of their own;
						' when the first match is on page 1 there are no leading pages and nothing
						' is written here.
						If AttachedIDs(0) > 1 Then
							Logging(StringDecoder.DecodeString("", 58547), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							Logging(CStr(StringDecoder.DecodeString("", 63708) & AttachedIDs(0)), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							Logging(StringDecoder.DecodeString("", 57683), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							' Page 1 always opens the leading file, selected on the main handle
							' with its EXIF rotation applied.
							oGdPictureImaging.SelectPage(ImageID, 1)
							oGdPictureImaging.ApplyExifRotation(ImageID)

							SplitImageID = oGdPictureImaging.CreateClonedGdPictureImage(ImageID)
							' The leading file uses its own suffix in place of the marker and
							' position, so its name differs from every segment name.
							oGdPictureImaging.TiffSaveAsMultiPageFile(SplitImageID, Path.GetDirectoryName(c) + StringDecoder.DecodeString("", 59152) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 57534), TiffCompression.TiffCompressionCCITT4)
							' With the first start page at 3, pages 2 to 2 are appended; with the
							' first start page at 2 the range is empty and the file holds only
							' page 1.
							For i = 2 To AttachedIDs(0) - 1
								Logging(StringDecoder.DecodeString("", 60101) + CStr(i), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								Logging(StringDecoder.DecodeString("", 57666) & CStr(i), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								oGdPictureImaging.SelectPage(ImageID, i)
								oGdPictureImaging.TiffAddToMultiPageFile(SplitImageID, ImageID)
							Next i
							oGdPictureImaging.TiffCloseMultiPageFile(SplitImageID)
							oGdPictureImaging.ReleaseGdPictureImage(SplitImageID)
							Logging(StringDecoder.DecodeString("", 57991) & Path.GetDirectoryName(c) + StringDecoder.DecodeString("", 59152) & Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 57534), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)

							' The leading file gets its own copy of the text sidecar under the
							' leading suffix, overwriting any earlier copy.
							My.Computer.FileSystem.CopyFile(TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 58718), TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 59449), True)
							Logging(StringDecoder.DecodeString("", 63277) + TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 61378) + TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 59449), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							Dim strTempFile As String = My.Computer.FileSystem.ReadAllText(TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 59449))
							' The stored path is rebuilt with the leading file's own suffix
							' between its base name and extension, matching the leading TIFF's
							' name rather than a numbered segment.
							strTempFile = Path.GetDirectoryName(strTempFile) + StringDecoder.DecodeString("", 59152) + Path.GetFileNameWithoutExtension(strTempFile) + StringDecoder.DecodeString("", 63450) + Path.GetExtension(strTempFile)
							Logging(StringDecoder.DecodeString("", 63064) + strTempFile, StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							My.Computer.FileSystem.WriteAllText(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 59449), strTempFile, False)
							' Each optional sidecar that exists is copied to a name with the
							' leading file's suffix.
							If System.IO.File.Exists(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 60883)) Then
								My.Computer.FileSystem.CopyFile(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 60883), TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 58216), True)
								Logging(StringDecoder.DecodeString("", 61397) + TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 57365) + TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 58216), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							End If
							If System.IO.File.Exists(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 62178)) Then
								My.Computer.FileSystem.CopyFile(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 62178), TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 60957), True)
								Logging(StringDecoder.DecodeString("", 57877) + TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 58519) + TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 60957), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							End If
							If System.IO.File.Exists(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 59421)) Then
								My.Computer.FileSystem.CopyFile(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 59421), TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 58942), True)
								Logging(StringDecoder.DecodeString("", 57488) + TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 61018) + TempPath + StringDecoder.DecodeString("", 60290) & Path.GetFileNameWithoutExtension(c) & StringDecoder.DecodeString("", 58942), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							End If
						End If
					Catch ex6 As Exception
						' When AttachedIDs is empty, reading its first entry throws and ends up
						' here, so no leading file is written and the method still goes on to the
						' deletion step.
						Logging(StringDecoder.DecodeString("", 60161) & ex6.Message, StringDecoder.DecodeString("", 59148), System.Reflection.MethodBase.GetCurrentMethod.Name)
					End Try

					' The main image is released once every segment and the leading file have been
					' written from it.
					oGdPictureImaging.ReleaseGdPictureImage(SplitImageID)
					oGdPictureImaging.ReleaseGdPictureImage(ImageID)
					Try
						' The original file named by SourceFileWhenProcessStarts is deleted only
						' when DeleteSource is set; if it is still present after the first delete,
						' the method waits 5000 ms and tries once more, logging the outcome either
						' way.
						If DeleteSource = True Then
							Logging(StringDecoder.DecodeString("", 58499) & SourceFileWhenProcessStarts, StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							If System.IO.File.Exists(SourceFileWhenProcessStarts) Then System.IO.File.Delete(SourceFileWhenProcessStarts)
							If System.IO.File.Exists(SourceFileWhenProcessStarts) = False Then
								Logging(StringDecoder.DecodeString("", 59251) & SourceFileWhenProcessStarts, StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
							Else
								Threading.Thread.Sleep(5000)
								If System.IO.File.Exists(SourceFileWhenProcessStarts) Then System.IO.File.Delete(SourceFileWhenProcessStarts)
								If System.IO.File.Exists(SourceFileWhenProcessStarts) = False Then
									Logging(StringDecoder.DecodeString("", 58368) & SourceFileWhenProcessStarts, StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								Else
									Logging(StringDecoder.DecodeString("", 61430) & SourceFileWhenProcessStarts, StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
								End If
							End If
						End If

						' The temp copy and its four sidecars are removed once their split copies
						' exist; each delete is guarded by an existence check, so missing optional
						' sidecars are skipped.
						If File.Exists(c) Then File.Delete(c)
						If File.Exists(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 58718)) Then File.Delete(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 58718))
						If File.Exists(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 60883)) Then File.Delete(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 60883))
						If File.Exists(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 62178)) Then File.Delete(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 62178))
						If File.Exists(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 59421)) Then File.Delete(TempPath + StringDecoder.DecodeString("", 60290) + Path.GetFileNameWithoutExtension(c) + StringDecoder.DecodeString("", 59421))
						Logging(StringDecoder.DecodeString("", 63208) + c, StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
					Catch ex As Exception
						' A failing delete is logged; files not yet deleted at that point are left
						' in place.
						Logging(StringDecoder.DecodeString("", 62583) & ex.Message, StringDecoder.DecodeString("", 59148), System.Reflection.MethodBase.GetCurrentMethod.Name)
					End Try
				Else
					' No-split path: nothing is written or deleted, so the temp file and its
					' sidecars stay for whatever handles them next.
					oGdPictureImaging.TiffCloseMultiPageFile(ImageID)
					oGdPictureImaging.ReleaseGdPictureImage(ImageID)

					oGdPictureImaging.TiffCloseMultiPageFile(SplitImageID)
					oGdPictureImaging.ReleaseGdPictureImage(SplitImageID)
				End If
				' These close and release calls run after either branch and act on whatever
				' handles the variables hold at that point.
				oGdPictureImaging.TiffCloseMultiPageFile(ImageID)
				oGdPictureImaging.TiffCloseMultiPageFile(SplitImageID)
				oGdPictureImaging.ReleaseGdPictureImage(ImageID)
				oGdPictureImaging.ReleaseGdPictureImage(SplitImageID)
				Logging(StringDecoder.DecodeString("", 63142), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
			Else
				' Files with an extension other than the two accepted values end up here, and only
				' their extension is logged.
				Logging(StringDecoder.DecodeString("", 62776) & Path.GetExtension(c), StringDecoder.DecodeString("", 60064), System.Reflection.MethodBase.GetCurrentMethod.Name)
			End If

		Catch ex As Exception
			' Any failure not caught closer to its source, such as an error while opening the
			' file, is logged here with the message of the exception.
			Logging(StringDecoder.DecodeString("", 58733) + ex.Message, StringDecoder.DecodeString("", 59148), System.Reflection.MethodBase.GetCurrentMethod.Name)
		End Try
		' These releases sit after the Try, so they also run when an exception was caught above,
		' freeing the main and segment images on every path.
		oGdPictureImaging.ReleaseGdPictureImage(ImageID)
		oGdPictureImaging.ReleaseGdPictureImage(SplitImageID)
	End Sub

#End Region

End Class
