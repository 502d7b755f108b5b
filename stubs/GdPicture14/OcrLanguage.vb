' Stand-in for the imaging SDK's OCR language list. Numbers cast by the callers follow 018's kvp.vb list (19 English,
' 21 German, 22 French, ...); 018's OCR_routines.2.vb comments name 22 English and 19 German, which this list does not follow.
Public Enum OCRLanguage
    Afrikaans = 100
    Albanian = 72
    Amharic = 101
    AncientGreek = 102
    Arabic = 103
    Armenian = 104
    Azerbaijani = 105
    Bangla = 106
    Basque = 107
    Belarusian = 108
    Bengali = 109
    Bihari = 110
    Bodo = 111
    Bosnian_Latin = 112
    Breton = 113
    Bulgarian = 4
    Burmese = 114
    Canadianaboriginal = 115
    Catalan = 116
    Cherokee = 117
    Chinese = 118
    ChinesePRC = 119
    ChineseSimplified = 83
    ChineseTraditional = 120
    Chinese_PRC = 121
    Chinese_Taiwan = 122
    Corsican = 123
    Croatian = 10
    Czech = 11
    Danish = 13
    Divehi = 124
    Dogri = 125
    Dutch = 2
    Dzongkha = 126
    English = 19
    English_UK = 127
    Esperanto = 128
    Estonian = 16
    Faroese = 129
    Finnish = 18
    French = 22
    Frisian = 130
    Galician = 131
    Georgian = 132
    German = 21
    Greek = 79
    GreekModern = 133
    Gujarati = 134
    Gurmukhi = 135
    Haitian = 136
    Haitian_Creole = 137
    Hebrew = 138
    Hindi = 139
    Hungarian = 23
    Icelandic = 140
    Indonesian = 141
    Inuktitut = 142
    Irish = 75
    IrishDefective = 143
    Italian = 24
    Japanese = 85
    Javanese = 144
    Kannada = 145
    Kashmiri = 146
    Kazakh = 147
    Kirghiz = 148
    Konkani = 149
    Korean = 64
    Kurdish = 150
    Lao = 151
    Latin = 152
    Latvian = 27
    Lithuanian = 28
    Macedonian = 68
    Maithili = 153
    Malagasy = 154
    Malay = 155
    Malayalam = 156
    Maltese = 157
    Manipuri = 158
    Maori = 159
    Marathi = 160
    MiddleEnglish = 161
    MiddleFrench = 162
    Mongolian = 163
    Nepali = 164
    Norwegian = 165
    Oriya = 166
    Persian = 167
    Polish = 77
    Polytonic_Greek = 168
    PortuguesBrazilian = 169
    Portuguese = 65
    Portuguese_Brazilian = 170
    Punjabi = 171
    Pushto = 172
    Quechua = 173
    Romanian = 31
    Russian = 86
    Sanskrit = 174
    Serbian = 34
    SerbianCyrilic = 175
    SerbianCyrillic = 176
    SerbianLatin = 177
    Serbian_Latin = 178
    Serbian_SC = 179
    Serbian_TC = 180
    Sindhi = 181
    Sinhala = 182
    Slovak = 36
    Slovenian = 37
    Spanish = 41
    Swahili = 183
    Swedish = 44
    Syriac = 184
    Tagalog = 185
    Tajik = 186
    Tamil = 187
    Tatar = 188
    Telugu = 189
    Thai = 190
    Tibetan = 69
    Tigre = 191
    Tigrinya = 192
    Tonga = 193
    Turkish = 71
    Turkmen = 194
    Uighur = 195
    Ukrainian = 88
    Urdu = 196
    Uzbek = 197
    Uzbek_Cyrillic = 198
    Vietnamese = 80
    Welsh = 199
    Yiddish = 200
    Luxembourgish = 76
    Language14 = 14
    Language15 = 15
    Language55 = 55
    Language56 = 56
    Language91 = 91
    Language93 = 93
    Language97 = 97
End Enum

Friend Module OcrLanguageCodes
    ' Tesseract language code for each OCRLanguage value (Nothing where tesseract has none).
    Friend Function TesseractCode(l As OCRLanguage) As String
        Select Case l
            Case OCRLanguage.Afrikaans : Return "afr"
            Case OCRLanguage.Albanian : Return "sqi"
            Case OCRLanguage.Amharic : Return "amh"
            Case OCRLanguage.AncientGreek : Return "grc"
            Case OCRLanguage.Arabic : Return "ara"
            Case OCRLanguage.Armenian : Return "hye"
            Case OCRLanguage.Azerbaijani : Return "aze"
            Case OCRLanguage.Bangla : Return "ben"
            Case OCRLanguage.Basque : Return "eus"
            Case OCRLanguage.Belarusian : Return "bel"
            Case OCRLanguage.Bengali : Return "ben"
            Case OCRLanguage.Bosnian_Latin : Return "bos"
            Case OCRLanguage.Breton : Return "bre"
            Case OCRLanguage.Bulgarian : Return "bul"
            Case OCRLanguage.Burmese : Return "mya"
            Case OCRLanguage.Catalan : Return "cat"
            Case OCRLanguage.Cherokee : Return "chr"
            Case OCRLanguage.Chinese : Return "chi_sim"
            Case OCRLanguage.ChinesePRC : Return "chi_sim"
            Case OCRLanguage.ChineseSimplified : Return "chi_sim"
            Case OCRLanguage.ChineseTraditional : Return "chi_tra"
            Case OCRLanguage.Chinese_PRC : Return "chi_sim"
            Case OCRLanguage.Chinese_Taiwan : Return "chi_tra"
            Case OCRLanguage.Corsican : Return "cos"
            Case OCRLanguage.Croatian : Return "hrv"
            Case OCRLanguage.Czech : Return "ces"
            Case OCRLanguage.Danish : Return "dan"
            Case OCRLanguage.Divehi : Return "div"
            Case OCRLanguage.Dutch : Return "nld"
            Case OCRLanguage.Dzongkha : Return "dzo"
            Case OCRLanguage.English : Return "eng"
            Case OCRLanguage.English_UK : Return "eng"
            Case OCRLanguage.Esperanto : Return "epo"
            Case OCRLanguage.Estonian : Return "est"
            Case OCRLanguage.Faroese : Return "fao"
            Case OCRLanguage.Finnish : Return "fin"
            Case OCRLanguage.French : Return "fra"
            Case OCRLanguage.Frisian : Return "fry"
            Case OCRLanguage.Galician : Return "glg"
            Case OCRLanguage.Georgian : Return "kat"
            Case OCRLanguage.German : Return "deu"
            Case OCRLanguage.Greek : Return "ell"
            Case OCRLanguage.GreekModern : Return "ell"
            Case OCRLanguage.Gujarati : Return "guj"
            Case OCRLanguage.Gurmukhi : Return "pan"
            Case OCRLanguage.Haitian : Return "hat"
            Case OCRLanguage.Haitian_Creole : Return "hat"
            Case OCRLanguage.Hebrew : Return "heb"
            Case OCRLanguage.Hindi : Return "hin"
            Case OCRLanguage.Hungarian : Return "hun"
            Case OCRLanguage.Icelandic : Return "isl"
            Case OCRLanguage.Indonesian : Return "ind"
            Case OCRLanguage.Inuktitut : Return "iku"
            Case OCRLanguage.Irish : Return "gle"
            Case OCRLanguage.IrishDefective : Return "gle"
            Case OCRLanguage.Italian : Return "ita"
            Case OCRLanguage.Japanese : Return "jpn"
            Case OCRLanguage.Javanese : Return "jav"
            Case OCRLanguage.Kannada : Return "kan"
            Case OCRLanguage.Kazakh : Return "kaz"
            Case OCRLanguage.Kirghiz : Return "kir"
            Case OCRLanguage.Korean : Return "kor"
            Case OCRLanguage.Kurdish : Return "kmr"
            Case OCRLanguage.Lao : Return "lao"
            Case OCRLanguage.Latin : Return "lat"
            Case OCRLanguage.Latvian : Return "lav"
            Case OCRLanguage.Lithuanian : Return "lit"
            Case OCRLanguage.Macedonian : Return "mkd"
            Case OCRLanguage.Malagasy : Return "mlg"
            Case OCRLanguage.Malay : Return "msa"
            Case OCRLanguage.Malayalam : Return "mal"
            Case OCRLanguage.Maltese : Return "mlt"
            Case OCRLanguage.Maori : Return "mri"
            Case OCRLanguage.Marathi : Return "mar"
            Case OCRLanguage.MiddleEnglish : Return "enm"
            Case OCRLanguage.MiddleFrench : Return "frm"
            Case OCRLanguage.Mongolian : Return "mon"
            Case OCRLanguage.Nepali : Return "nep"
            Case OCRLanguage.Norwegian : Return "nor"
            Case OCRLanguage.Oriya : Return "ori"
            Case OCRLanguage.Persian : Return "fas"
            Case OCRLanguage.Polish : Return "pol"
            Case OCRLanguage.Polytonic_Greek : Return "grc"
            Case OCRLanguage.PortuguesBrazilian : Return "por"
            Case OCRLanguage.Portuguese : Return "por"
            Case OCRLanguage.Portuguese_Brazilian : Return "por"
            Case OCRLanguage.Punjabi : Return "pan"
            Case OCRLanguage.Pushto : Return "pus"
            Case OCRLanguage.Quechua : Return "que"
            Case OCRLanguage.Romanian : Return "ron"
            Case OCRLanguage.Russian : Return "rus"
            Case OCRLanguage.Sanskrit : Return "san"
            Case OCRLanguage.Serbian : Return "srp"
            Case OCRLanguage.SerbianCyrilic : Return "srp"
            Case OCRLanguage.SerbianCyrillic : Return "srp"
            Case OCRLanguage.SerbianLatin : Return "srp_latn"
            Case OCRLanguage.Serbian_Latin : Return "srp_latn"
            Case OCRLanguage.Serbian_SC : Return "srp"
            Case OCRLanguage.Serbian_TC : Return "srp"
            Case OCRLanguage.Sindhi : Return "snd"
            Case OCRLanguage.Sinhala : Return "sin"
            Case OCRLanguage.Slovak : Return "slk"
            Case OCRLanguage.Slovenian : Return "slv"
            Case OCRLanguage.Spanish : Return "spa"
            Case OCRLanguage.Swahili : Return "swa"
            Case OCRLanguage.Swedish : Return "swe"
            Case OCRLanguage.Syriac : Return "syr"
            Case OCRLanguage.Tagalog : Return "tgl"
            Case OCRLanguage.Tajik : Return "tgk"
            Case OCRLanguage.Tamil : Return "tam"
            Case OCRLanguage.Tatar : Return "tat"
            Case OCRLanguage.Telugu : Return "tel"
            Case OCRLanguage.Thai : Return "tha"
            Case OCRLanguage.Tibetan : Return "bod"
            Case OCRLanguage.Tigrinya : Return "tir"
            Case OCRLanguage.Tonga : Return "ton"
            Case OCRLanguage.Turkish : Return "tur"
            Case OCRLanguage.Turkmen : Return "tuk"
            Case OCRLanguage.Uighur : Return "uig"
            Case OCRLanguage.Ukrainian : Return "ukr"
            Case OCRLanguage.Urdu : Return "urd"
            Case OCRLanguage.Uzbek : Return "uzb"
            Case OCRLanguage.Uzbek_Cyrillic : Return "uzb_cyrl"
            Case OCRLanguage.Vietnamese : Return "vie"
            Case OCRLanguage.Welsh : Return "cym"
            Case OCRLanguage.Yiddish : Return "yid"
            Case OCRLanguage.Luxembourgish : Return "ltz"
            Case Else : Return Nothing
        End Select
    End Function
End Module
