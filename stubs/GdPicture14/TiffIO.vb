' Stand-in support: writes single and multipage TIFF files through BitMiracle.LibTiff.NET.
Imports BitMiracle.LibTiff.Classic

Friend Module TiffIO
    ''' <summary>Writes the pages to a TIFF file or stream; bitonal pages (depth 1 or a CCITT compression) as 1 bit.</summary>
    Public Sub Write(target As Object, pages As IList(Of Bitmap), depths As IList(Of Integer), comp As TiffCompression, Optional jpegQuality As Integer = 75)
        Write(target, pages, depths, comp, jpegQuality, False)
    End Sub

    Private Sub Write(target As Object, pages As IList(Of Bitmap), depths As IList(Of Integer), comp As TiffCompression, jpegQuality As Integer, toBuffer As Boolean)
        If toBuffer Then
            WritePages(Tiff.ClientOpen("stream", "w", CType(target, Stream), New TiffStream()), pages, depths, comp, jpegQuality)
            Return
        End If
        Dim t As Tiff
        Dim path = TryCast(target, String)
        If path Is Nothing Then
            ' LibTiff closes the stream it writes to: write to a buffer, hand the bytes on, rewind for the reader
            Dim outStream = CType(target, Stream)
            Using buffer As New MemoryStream
                Write(buffer, pages, depths, comp, jpegQuality, True)
                Dim data = buffer.ToArray()
                outStream.Write(data, 0, data.Length)
            End Using
            If outStream.CanSeek Then outStream.Position = 0
            Return
        End If
        t = Tiff.Open(path, "w")
        If t Is Nothing Then Throw New IOException("cannot write TIFF " & path)
        WritePages(t, pages, depths, comp, jpegQuality)
    End Sub

    Private Sub WritePages(t As Tiff, pages As IList(Of Bitmap), depths As IList(Of Integer), comp As TiffCompression, jpegQuality As Integer)
        If t Is Nothing Then Throw New IOException("cannot write TIFF")
        Using t
            For p = 0 To pages.Count - 1
                Dim b = pages(p)
                Dim pix = Px.GetPixels(b)
                Dim ccitt = comp = TiffCompression.TiffCompressionCCITT3 OrElse comp = TiffCompression.TiffCompressionCCITT4 OrElse
                            comp = TiffCompression.TiffCompressionCCITTRLE OrElse comp = TiffCompression.TiffCompressionCCITTRLEW
                Dim bitonal = ccitt OrElse (depths(p) = 1 AndAlso comp <> TiffCompression.TiffCompressionJPEG)
                Dim gray = Not bitonal AndAlso depths(p) <= 8 AndAlso Px.IsGrayMap(pix)
                t.SetField(TiffTag.IMAGEWIDTH, b.Width)
                t.SetField(TiffTag.IMAGELENGTH, b.Height)
                t.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG)
                t.SetField(TiffTag.XRESOLUTION, CDbl(b.HorizontalResolution))
                t.SetField(TiffTag.YRESOLUTION, CDbl(b.VerticalResolution))
                t.SetField(TiffTag.RESOLUTIONUNIT, ResUnit.INCH)
                If pages.Count > 1 Then
                    t.SetField(TiffTag.SUBFILETYPE, FileType.PAGE)
                    t.SetField(TiffTag.PAGENUMBER, p, pages.Count)
                End If
                Dim rowBytes As Integer
                If bitonal Then
                    t.SetField(TiffTag.BITSPERSAMPLE, 1)
                    t.SetField(TiffTag.SAMPLESPERPIXEL, 1)
                    t.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISWHITE)
                    Select Case comp
                        Case TiffCompression.TiffCompressionCCITT3 : t.SetField(TiffTag.COMPRESSION, Compression.CCITTFAX3)
                        Case TiffCompression.TiffCompressionCCITTRLE : t.SetField(TiffTag.COMPRESSION, Compression.CCITTRLE)
                        Case TiffCompression.TiffCompressionCCITTRLEW : t.SetField(TiffTag.COMPRESSION, Compression.CCITTRLEW)
                        Case TiffCompression.TiffCompressionNONE : t.SetField(TiffTag.COMPRESSION, Compression.NONE)
                        Case TiffCompression.TiffCompressionLZW : t.SetField(TiffTag.COMPRESSION, Compression.LZW)
                        Case TiffCompression.TiffCompressionPACKBITS : t.SetField(TiffTag.COMPRESSION, Compression.PACKBITS)
                        Case Else : t.SetField(TiffTag.COMPRESSION, Compression.CCITTFAX4)
                    End Select
                    rowBytes = (b.Width + 7) \ 8
                ElseIf gray Then
                    t.SetField(TiffTag.BITSPERSAMPLE, 8)
                    t.SetField(TiffTag.SAMPLESPERPIXEL, 1)
                    t.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISBLACK)
                    rowBytes = b.Width
                Else
                    t.SetField(TiffTag.BITSPERSAMPLE, 8)
                    t.SetField(TiffTag.SAMPLESPERPIXEL, 3)
                    t.SetField(TiffTag.PHOTOMETRIC, Photometric.RGB)
                    rowBytes = b.Width * 3
                End If
                If Not bitonal Then
                    Select Case comp
                        Case TiffCompression.TiffCompressionJPEG, TiffCompression.TiffCompressionOJPEG
                            t.SetField(TiffTag.COMPRESSION, Compression.JPEG)
                            t.SetField(TiffTag.JPEGQUALITY, jpegQuality)
                        Case TiffCompression.TiffCompressionNONE : t.SetField(TiffTag.COMPRESSION, Compression.NONE)
                        Case TiffCompression.TiffCompressionPACKBITS : t.SetField(TiffTag.COMPRESSION, Compression.PACKBITS)
                        Case TiffCompression.TiffCompressionDEFLATE, TiffCompression.TiffCompressionADOBEDEFLATE : t.SetField(TiffTag.COMPRESSION, Compression.ADOBE_DEFLATE)
                        Case Else : t.SetField(TiffTag.COMPRESSION, Compression.LZW)
                    End Select
                End If
                t.SetField(TiffTag.ROWSPERSTRIP, b.Height)
                Dim row(rowBytes - 1) As Byte
                For y = 0 To b.Height - 1
                    Array.Clear(row, 0, row.Length)
                    For x = 0 To b.Width - 1
                        Dim c = pix(y * b.Width + x)
                        If bitonal Then
                            If Px.Gray(c) < 128 Then row(x >> 3) = row(x >> 3) Or CByte(&H80 >> (x And 7))
                        ElseIf gray Then
                            row(x) = CByte(c And &HFF)
                        Else
                            row(x * 3) = CByte((c >> 16) And &HFF)
                            row(x * 3 + 1) = CByte((c >> 8) And &HFF)
                            row(x * 3 + 2) = CByte(c And &HFF)
                        End If
                    Next
                    If Not t.WriteScanline(row, y) Then Throw New IOException("TIFF scanline write failed")
                Next
                t.WriteDirectory()
            Next
            t.Flush()
        End Using
    End Sub
End Module
