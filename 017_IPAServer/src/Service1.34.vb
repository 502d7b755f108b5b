' Turns barcode symbology names into GdPicture14 barcode type values for the Windows service.
' FindBCType has two modes. In the "read" mode it looks up a 1D reader type, taking the name
' either from the class field BarcodetypForSplitting or from the caller's MYBCTYPE argument. In
' the "add" mode it looks up a 1D writer type number from the AddBarcodeType field. Each step is
' logged through Logging. Any failure is caught and logged with CurrentClassError, so callers
' always get a value back rather than an exception.
Imports GdPicture14.Barcode1DReaderType
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports Mail
Imports System.Drawing.Text
Imports System.Globalization.CultureTypes
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Drawing.Imaging
Imports System.Management
Imports Newtonsoft.Json.Linq
Imports Microsoft.SharePoint.Client
Imports Microsoft.Identity.Client
Imports System.Data.Common
Imports GdPicture14




Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase
    ''' <summary>
    ''' The function declares no return type, so callers receive the enum boxed as Object and must
    ''' cast it. FindFor only matters when Feature is "read". Any Feature other than "read" or "add"
    ''' falls straight through to the default value.
    ''' </summary>
    Public Function FindBCType(ByVal FindFor As String, Optional ByVal Feature As String = "read", Optional ByVal MYBCTYPE As String = "")
        ' This is a local value-type enum, so it starts at its zero value. An unmatched name, an
        ' unknown FindFor or Feature, or a caught exception all return that zero value.
        Dim myBCTyp As GdPicture14.Barcode1DReaderType
        Try
            Logging("Running Code", CurrentClassLastUpdated, Reflection.MethodBase.GetCurrentMethod().Name)
            If Feature = "read" Then
                ' "SplitBarcodeType" reads the name from the shared class field
                ' BarcodetypForSplitting and ignores MYBCTYPE. That field must be set before the
                ' call.
                If FindFor = "SplitBarcodeType" Then
                    Logging("Barcodetype: " & AddBarcodeType & " measures on " & FindFor, CurrentClassLastUpdated, Reflection.MethodBase.GetCurrentMethod().Name)
                    ' Matching is exact and case-sensitive. For example, "code_128" or "Code 128"
                    ' matches no case, so the zero default is returned.
                    Select Case BarcodetypForSplitting
                        Case "Code_2_of_5"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderIndustrial2of5
                        Case "Inverted_2_of_5"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderInverted2of5
                        Case "ITF_2_Of_5"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderInterleaved2of5
                        Case "IATA_2_of_5"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderIata2of5
                        Case "Matrix_2_of_5"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderMatrix2of5
                        Case "Code_39"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderCode39
                        ' The extended variant uses the same reader type as plain Code 39, so both
                        ' names produce identical results.
                        Case "Code_39_Extended"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderCode39
                        Case "Codabar"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderCodabar
                        Case "BCD_Matrix"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderBcdMatrix
                        Case "DataLogic_2_of_5"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderDataLogic2of5
                        Case "Code_128"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderCode128
                        Case "Code_93"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderCODE93
                        Case "EAN_8"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderEAN8
                        Case "EAN_13"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderEAN13
                        Case "UPC_A"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderUPCA
                        Case "UPC_E"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderUPCE
                        Case "Add_On_2"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderADD2
                        Case "Add_On_5"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderADD5
                    End Select
                ElseIf FindFor = "CustomBarcodeType" Then
                    ' The log line prints the AddBarcodeType field, while the lookup below uses
                    ' the MYBCTYPE argument.
                    Logging("Barcodetype: " & AddBarcodeType & " measures on " & FindFor, CurrentClassLastUpdated, Reflection.MethodBase.GetCurrentMethod().Name)
                    ' "CustomBarcodeType" uses the same name table as the split branch, but it
                    ' reads the name from the optional MYBCTYPE parameter. If that argument is
                    ' omitted, it defaults to "" and matches nothing.
                    Select Case MYBCTYPE
                        Case "Code_2_of_5"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderIndustrial2of5
                        Case "Inverted_2_of_5"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderInverted2of5
                        Case "ITF_2_Of_5"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderInterleaved2of5
                        Case "IATA_2_of_5"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderIata2of5
                        Case "Matrix_2_of_5"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderMatrix2of5
                        Case "Code_39"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderCode39
                        Case "Code_39_Extended"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderCode39
                        Case "Codabar"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderCodabar
                        Case "BCD_Matrix"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderBcdMatrix
                        Case "DataLogic_2_of_5"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderDataLogic2of5
                        Case "Code_128"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderCode128
                        Case "Code_93"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderCODE93
                        Case "EAN_8"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderEAN8
                        Case "EAN_13"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderEAN13
                        Case "UPC_A"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderUPCA
                        Case "UPC_E"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderUPCE
                        Case "Add_On_2"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderADD2
                        Case "Add_On_5"
                            myBCTyp = GdPicture14.Barcode1DReaderType.Barcode1DReaderADD5
                    End Select
                End If

            ElseIf Feature = "add" Then
                ' The "add" mode ignores both FindFor and MYBCTYPE and reads only the class field
                ' AddBarcodeType.
                Logging("Add Type " & AddBarcodeType, CurrentClassLastUpdated, Reflection.MethodBase.GetCurrentMethod().Name)
                ' This table covers fewer names than the read tables. Names such as "Codabar" or
                ' "UPC_E" fall through and leave the zero default.
                Select Case AddBarcodeType
                    Case "Code_2_of_5"
                        ' The value is built as a Barcode1DWriterType from its number and then
                        ' stored in the reader-typed variable, so only the underlying integer is
                        ' kept. For example, "Code_128" returns a value whose integer is 26. A
                        ' caller that needs a writer type must convert that integer back to
                        ' Barcode1DWriterType.
                        myBCTyp = CType(8, GdPicture14.Barcode1DWriterType)
                    Case "ITF_2_Of_5"
                        myBCTyp = CType(6, GdPicture14.Barcode1DWriterType)
                    Case "Code_39"
                        myBCTyp = CType(9, GdPicture14.Barcode1DWriterType)
                    Case "Code_39_Extended"
                        ' As in the read tables, the extended name shares the plain Code 39 value,
                        ' 9.
                        myBCTyp = CType(9, GdPicture14.Barcode1DWriterType)
                    Case "Code_128"
                        myBCTyp = CType(26, GdPicture14.Barcode1DWriterType)
                    Case "Code_93"
                        myBCTyp = CType(31, GdPicture14.Barcode1DWriterType)
                    Case "EAN_8"
                        myBCTyp = CType(5, GdPicture14.Barcode1DWriterType)
                    Case "EAN_13"
                        myBCTyp = CType(4, GdPicture14.Barcode1DWriterType)
                    Case "UPC_A"
                End Select
            End If
        Catch ex As Exception
            ' The exception is swallowed after logging, so callers cannot tell an error apart from
            ' an unmatched name. Both return the zero default.
            Logging("Error finding BarCodeType: " & ex.Message, CurrentClassError, Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        ' Whatever was assigned before any exception is returned. Because each branch assigns only
        ' once, an exception leaves either the matched value or the zero default.
        Return myBCTyp
    End Function

End Class
