' Recognizes the text inside one rectangular zone of one page of an image file with the GdPicture
' OCR engine, and returns it wrapped in an OperationalResult. The shared function loads the file
' into a GdPictureImaging handle and selects the page. It then configures a GdPictureOCR object
' with languages, context, character set, mode and region, attaches the image and runs
' recognition. Zone coordinates are multiplied by the page's horizontal resolution to get pixels.
' Outcomes are reported through the flags and messages of the returned result, and the function
' does not rethrow.
Imports System.Drawing
Imports GdPicture14
Imports pelvozo.logging
Imports System.IO
Imports NativeSDK.Common.Model.Settings
Imports Newtonsoft.Json
Imports pelvozo

Partial Public Class OCR_routines

#Region " OCR "

    ''' <summary>
    ''' Runs the OCR engine on a zone of a page of the given image file and returns the recognized text.
    ''' </summary>
    ''' <param name="FileToProcess">GdPicture compatible file to process.</param>
    ''' <param name="ResourceFolder">Path to the directory containing the OCR language resources.</param>
    ''' <param name="language">Name of an additional language to use for the character recognition.</param>
    ''' <param name="context">Provides a context to improve characters recognition, for example "None - Rectangle" (default), "Date - Rectangle" or "Number - Rectangle".</param>
    ''' <param name="characterSet">Sets the character set. This parameter only affects the OCR text contained inside the result of the function.</param>
    ''' <param name="page">Page of the image that contains the zone of interest.</param>
    ''' <param name="left">Left coordinate of the rectangle defining the zone of interest.</param>
    ''' <param name="top">Top coordinate of the rectangle defining the zone of interest.</param>
    ''' <param name="width">Width of the rectangle defining the zone of interest.</param>
    ''' <param name="height">Height of the rectangle defining the zone of interest.</param>
    Public Shared Function OCR_Zone_Tif(FileToProcess, ResourceFolder, language, context, characterSet, page, left, top, width, height, ocr_quality) As OperationalResult(Of String)

        ' Success is set only when the engine reports OK after RunOCR; the failure branches set
        ' HasError and a message instead, and leave Result unassigned.
        Dim myRes As New OperationalResult(Of String)
        ' Prefixes every error and exception message, so a caller reading ResultMessage or
        ' ExceptionMessage can tell which routine produced it.
        Dim mehtodName As String = NameOf(OCR_Zone_Tif)

        ' Any exception raised below, including ones from late-bound use of the untyped Object
        ' parameters, ends up in HasException plus a message; nothing propagates to the caller.
        Try
            'image file to OCRize

            Dim myOCR As New GdPicture14.GdPictureOCR
            ' The imaging object owns the loaded bitmap, and its handle myID is what the OCR
            ' engine later reads through SetImage.
            Dim myImaging As New GdPicture14.GdPictureImaging
            ' The returned handle is not tested itself; success of the load is judged by GetStat
            ' on the following check.
            Dim myID As Integer = myImaging.CreateGdPictureImageFromFile(FileToProcess, False)
            'If there was an Error in loading the File - return Error, but don't return the whole file 
            Dim resultID As String = ""

            ' Only a load status of OK reaches page selection and OCR; any other status goes
            ' straight to the final Else branch.
            If myImaging.GetStat = GdPicture14.GdPictureStatus.OK Then

                'select the corresponding page for this zone
                myImaging.TiffSelectPage(myID, CInt(page))

                'get the resolution and calculate the absolute zone in pixels
                Dim res As Single = myImaging.GetHorizontalResolution(myID)

                ' Language data is looked up in this folder, so it is set before any language is
                ' added. The resolution read just above is in dots per inch and is applied later
                ' to all four zone values, vertical ones included.
                myOCR.ResourceFolder = ResourceFolder

                ' AddLanguage lang 
                myOCR.AddLanguage(GdPicture14.OCRLanguage.Japanese)
                ' Japanese and English are added on every call, whatever language is passed; the
                ' Select Case below can only add one more language on top of them.
                myOCR.AddLanguage(GdPicture14.OCRLanguage.English)
                'alternate, to set the language to the image language.
                Select Case True
                    ' Select Case True runs the first Case whose comparison is true, so at most
                    ' one extra language is added. A value that matches none, including empty or
                    ' Nothing, leaves just Japanese and English. Matching follows the project's
                    ' Option Compare setting, because the parameter is compared as a string.
                    Case language = "German"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.German)
                    Case language = "Italian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Italian)
                    Case language = "French"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.French)
                    Case language = "Spanish"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Spanish)
                    Case language = "Portuguese"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Portuguese)
                    Case language = "Dutch"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Dutch)
                    Case language = "Norwegian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Norwegian)
                    Case language = "Polish"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Polish)
                    Case language = "Czech"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Czech)
                    Case language = "Hungarian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Hungarian)
                    Case language = "Russian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Russian)
                    Case language = "Turkish"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Turkish)
                    ' The caller-side names "Chinese_SIM" and "Chinese_TRA" differ from the enum
                    ' member names they map to, so callers must send these exact labels.
                    Case language = "Chinese_SIM"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.ChineseSimplified)
                    Case language = "Chinese_TRA"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.ChineseTraditional)
                    Case language = "Korean"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Korean)
                    Case language = "Finnish"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Finnish)
                    Case language = "Swedish"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Swedish)
                    Case language = "Slovak"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Slovak)
                    Case language = "Croatian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Croatian)
                    ' The caller must use this exact spelling, which mirrors the enum member name.
                    Case language = "PortuguesBrazilian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.PortuguesBrazilian)
                    Case language = "Afrikaans"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Afrikaans)
                    Case language = "Basque"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Basque)
                    Case language = "Breton"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Breton)
                    Case language = "Catalan"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Catalan)
                    Case language = "Danish"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Danish)
                    ' Adds UK English data alongside the English already loaded above.
                    Case language = "English_UK"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.English_UK)
                    Case language = "Latin"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Latin)
                    Case language = "Maltese"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Maltese)
                    Case language = "Romanian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Romanian)
                    Case language = "Serbian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Serbian)
                    Case language = "Slovenian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Slovenian)
                    Case language = "Swahili"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Swahili)
                    Case language = "Tagalog"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Tagalog)
                    Case language = "Welsh"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Welsh)
                    Case language = "Icelandic"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Icelandic)
                    Case language = "Belarusian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Belarusian)
                    Case language = "Indonesian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Indonesian)
                    Case language = "Amharic"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Amharic)
                    Case language = "Arabic"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Arabic)
                    Case language = "Armenian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Armenian)
                    Case language = "Bengali"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Bengali)
                    Case language = "Bihari"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Bihari)
                    Case language = "Bodo"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Bodo)
                    Case language = "Bulgarian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Bulgarian)
                    Case language = "Burmese"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Burmese)
                    Case language = "Canadianaboriginal"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Canadianaboriginal)
                    Case language = "Cherokee"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Cherokee)
                    Case language = "Corsican"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Corsican)
                    Case language = "Divehi"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Divehi)
                    Case language = "Dogri"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Dogri)
                    Case language = "Dzongkha"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Dzongkha)
                    Case language = "Esperanto"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Esperanto)
                    Case language = "Estonian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Estonian)
                    Case language = "Frisian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Frisian)
                    Case language = "Galician"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Galician)
                    Case language = "Georgian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Georgian)
                    Case language = "Greek"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Greek)
                    Case language = "Gujarati"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Gujarati)
                    Case language = "Gurmukhi"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Gurmukhi)
                    Case language = "Haitian_Creole"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Haitian_Creole)
                    Case language = "Hebrew"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Hebrew)
                    Case language = "Hindi"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Hindi)
                    Case language = "Inuktitut"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Inuktitut)
                    Case language = "Irish"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Irish)
                    Case language = "IrishDefective"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.IrishDefective)
                    Case language = "Kannada"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Kannada)
                    Case language = "Kashmiri"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Kashmiri)
                    Case language = "Kazakh"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Kazakh)
                    Case language = "Kirghiz"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Kirghiz)
                    Case language = "Konkani"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Konkani)
                    Case language = "Kurdish"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Kurdish)
                    Case language = "Lao"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Lao)
                    Case language = "Latvian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Latvian)
                    Case language = "Lithuanian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Lithuanian)
                    Case language = "Macedonian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Macedonian)
                    Case language = "Maithili"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Maithili)
                    Case language = "Malagasy"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Malagasy)
                    Case language = "Malay"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Malay)
                    Case language = "Malayalam"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Malayalam)
                    Case language = "Maori"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Maori)
                    Case language = "Marathi"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Marathi)
                    Case language = "Manipuri"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Manipuri)
                    Case language = "Mongolian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Mongolian)
                    Case language = "Nepali"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Nepali)
                    Case language = "Oriya"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Oriya)
                    Case language = "Persian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Persian)
                    Case language = "Polytonic_Greek"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Polytonic_Greek)
                    Case language = "Pushto"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Pushto)
                    Case language = "Quechua"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Quechua)
                    Case language = "Sanskrit"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Sanskrit)
                    Case language = "Serbian_Latin"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Serbian_Latin)
                    Case language = "Sinhala"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Sinhala)
                    Case language = "Sindhi"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Sindhi)
                    Case language = "Syriac"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Syriac)
                    Case language = "Tajik"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Tajik)
                    Case language = "Tamil"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Tamil)
                    Case language = "Tatar"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Tatar)
                    Case language = "Telugu"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Telugu)
                    Case language = "Tibetan"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Tibetan)
                    Case language = "Tigre"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Tigre)
                    Case language = "Tigrinya"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Tigrinya)
                    Case language = "Tonga"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Tonga)
                    Case language = "Turkmen"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Turkmen)
                    Case language = "Uighur"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Uighur)
                    Case language = "Ukrainian"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Ukrainian)
                    Case language = "Urdu"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Urdu)
                    Case language = "Uzbek"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Uzbek)
                    Case language = "Uzbek_Cyrillic"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Uzbek_Cyrillic)
                    Case language = "Vietnamese"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Vietnamese)
                    Case language = "Yiddish"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Yiddish)
                    Case language = "Thai"
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.Thai)
                    ' No dedicated enum member is used for this label; it loads the Traditional
                    ' Chinese data. As a result, "ChineseMixed" and "Chinese_TRA" configure the
                    ' engine identically.
                    Case language = "ChineseMixed"                                    'non standard               
                        myOCR.AddLanguage(GdPicture14.OCRLanguage.ChineseTraditional)
                End Select

                ' select the proper OCR context                                
                Select Case context
                    ' An empty context and "None - Rectangle" both select no recognition context.
                    ' Any unlisted string assigns nothing, so the engine keeps its own Context
                    ' value.
                    Case "", "None - Rectangle"
                        myOCR.Context = GdPicture14.OCRContext.None
                    Case "Date - Rectangle"
                        myOCR.Context = GdPicture14.OCRContext.Date
                    Case "Number - Rectangle"
                        myOCR.Context = GdPicture14.OCRContext.Number
                    Case "Currency - Rectangle"
                        myOCR.Context = GdPicture14.OCRContext.Currency
                    Case "Free text - Rectangle"
                        myOCR.Context = GdPicture14.OCRContext.FreeText
                    ' The last two labels lack the " - Rectangle" suffix, so callers must pass
                    ' them verbatim or no context is set.
                    Case "Table with ruling lines"
                        myOCR.Context = GdPicture14.OCRContext.Table
                    Case "Auto-detection over blocks of text"
                        myOCR.Context = GdPicture14.OCRContext.MixedTextBlocks
                    Case "Money - Rectangle"
                        myOCR.Context = GdPicture14.OCRContext.Money
                End Select


                ' Passed through from the caller unchanged; per the parameter description, it
                ' shapes only the returned text.
                myOCR.CharacterSet = characterSet

                'set the OCR mode
                If ocr_quality = "Best quality, slow" Then
                    ' Only this exact label selects best quality.
                    myOCR.OCRMode = GdPicture14.OCRMode.BestQuality
                Else
                    ' Every other value of ocr_quality, including empty or Nothing, falls to fast
                    ' mode.
                    myOCR.OCRMode = GdPicture14.OCRMode.FastQuality
                End If

                'set the zone of interest for the OCR, using the image's resolution to convert the coordinates from inches to pixels
                myOCR.SetROI(CInt(left * res), CInt(top * res), CInt(width * res), CInt(height * res))


                ' associate the image to the OCR
                If myOCR.SetImage(myID) = GdPicture14.GdPictureStatus.OK Then
                    ' By now the zone has been set in pixels. For example, left 1.25, top 2, width
                    ' 3 and height 0.5 at 300 dpi gives 375, 600, 900, 150. CInt rounds halves to
                    ' even, so 0.125 in at 100 dpi (12.5) becomes 12. RunOCR gets resultID, still
                    ' the empty string assigned before loading. That same variable is then used to
                    ' read and release the result, so the three calls must keep sharing it.
                    myOCR.RunOCR(resultID)

                    ' Success is judged from the engine status after RunOCR, not from any value
                    ' RunOCR hands back.
                    If myOCR.GetStat = GdPicture14.GdPictureStatus.OK Then
                        'IT WORKED!
                        myRes.Success = True
                        ' Reads the recognized text for the same resultID passed to RunOCR; the
                        ' trailing line feed is trimmed after cleanup below.
                        myRes.Result = myOCR.GetOCRResultText(resultID)

                    Else
                        ' The engine ran but reported a non-OK status. Its name is appended to the
                        ' method name, and Success stays False.
                        myRes.HasError = True
                        ' Example of the resulting message: the method name, a dash, then the
                        ' GdPictureStatus member name.
                        myRes.ResultMessage = mehtodName & " - " & myOCR.GetStat.ToString
                    End If

                Else
                    ' SetImage did not return OK, so recognition is never attempted for this zone.
                    myRes.HasError = True
                    ' The message uses the OCR object's status, which reflects the failed SetImage
                    ' call.
                    myRes.ResultMessage = mehtodName & " - " & myOCR.GetStat.ToString
                End If
            Else
                ' Reached when the file could not be loaded. The OCR object has only been
                ' constructed at this point.
                myRes.HasError = True
                ' Both statuses are joined with a comma, imaging first, so the load failure is
                ' always the first status name in the message.
                myRes.ResultMessage = mehtodName & " - " & myImaging.GetStat.ToString & ", " & myOCR.GetStat.ToString
            End If

            ' Cleanup runs after each of the three status branches, in this order: image handle,
            ' imaging object, OCR result, OCR object. It sits inside Try rather than a Finally
            ' block, so if an earlier call throws, control jumps to Catch and these lines do not
            ' run.
            myImaging.ReleaseGdPictureImage(myID)
            myImaging.Dispose()
            ' Releases the result stored under resultID before the OCR object itself is disposed,
            ' since the result belongs to that object.
            myOCR.ReleaseOCRResult(resultID)
            myOCR.Dispose()

            ' Strips one trailing line feed: "1234" & vbLf becomes "1234". Text ending in two line
            ' feeds keeps one, and a carriage return before the final line feed is kept.
            If myRes.Result.EndsWith(vbLf) Then
                ' Because the text ends with vbLf, LastIndexOf finds its final character, and
                ' Remove drops everything from there to the end.
                myRes.Result = myRes.Result.Remove(myRes.Result.LastIndexOf(vbLf))
            End If

        Catch ex As Exception
            ' Sets HasException and its message, but does not reset Success or HasError if an
            ' earlier step had already set them.
            myRes.HasException = True
            ' Only the exception's Message is kept, prefixed with the method name; the exception
            ' object and its stack trace are not stored.
            myRes.ExceptionMessage = mehtodName & " - " & ex.Message
        End Try

        ' Returned on every path. The caller must check Success, HasError and HasException to know
        ' whether Result holds recognized text.
        Return myRes

    End Function


#End Region

End Class
