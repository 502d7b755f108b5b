' Compares two files byte by byte, zips a folder or unpacks an archive, builds an MD5 hex string
' for a file, and replaces characters in a file name. The methods do not share state or call one
' another. ZipAndUnzip and CheckIfFilenameIsValid report errors through the Success, HasError and
' HasException flags of an OperationalResult(Of String) instead of throwing. Compare2Files and
' MD5FileHash let I/O exceptions reach the caller.
Imports System.IO
Imports System.Security.Cryptography
Imports pelvozo.logging
Public Class FilesystemFunctions
    ''' <summary>
    ''' Prüft, ob zwei Dateien gleich sind, 
    ''' File-Attribute haben keinen Einfluss auf das Ergebnis
    ''' </summary>
    Public Shared Function Compare2Files(ByVal file1 As String, ByVal file2 As String) As Boolean
        ' Equal path strings return True without opening any file.
        If file1 = file2 Then
            Return True
        Else
            Dim fs1 As New System.IO.FileStream(file1, IO.FileMode.Open), fs2 As New System.IO.FileStream(file2, IO.FileMode.Open)
            ' Files of different length cannot be equal, so this returns before reading any bytes.
            If fs1.Length <> fs2.Length Then
                fs1.Close() : fs2.Close()
                Return False
            End If
            Dim byt1 As Integer
            Dim byt2 As Integer
            ' Reads one byte from each file until they differ or both reach end of file (-1);
            ' equal lengths make both hit -1 together. For "AB" and "AC" the loop stops at 66 vs
            ' 67.
            Do
                byt1 = fs1.ReadByte()
                byt2 = fs2.ReadByte()
            Loop While ((byt1 = byt2) And (byt1 <> -1))
            fs1.Close()
            fs2.Close()
            ' The difference is zero only when the loop ended on -1 from both streams, so 66 - 67
            ' gives False.
            Return (byt1 - byt2) = 0
        End If
    End Function

    Public Shared Function ZipAndUnzip(FileOrFolderToProcess As String, Routine As String, ZipPath As String, UnzipPath As String) As OperationalResult(Of String)
        Dim result As New OperationalResult(Of String)
        Try
            ' Routine is compared exactly and case-sensitively. A value other than "zip" or
            ' "unzip" runs neither branch and still reaches Success = True with no ResultMessage.
            If Routine = "zip" Then
                ' For "zip" the first argument is the source folder and UnzipPath is ignored. For
                ' "unzip" it is the archive and ZipPath is ignored.
                System.IO.Compression.ZipFile.CreateFromDirectory(FileOrFolderToProcess, ZipPath)
                result.ResultMessage = "Ordner wurde gezippt!"
            End If
            If Routine = "unzip" Then
                System.IO.Compression.ZipFile.ExtractToDirectory(FileOrFolderToProcess, UnzipPath)
                result.ResultMessage = "Ordner wurde entzippt!"
            End If
            result.Success = True
        Catch ex As Exception
            result.HasError = True
            result.HasException = True
            result.ExceptionMessage = ex.Message
        End Try
        Return result
    End Function

    'Berechne den HashTag / MD5 einer Datei 
    Public Shared Function MD5FileHash(ByVal sFile As String) As String
        Dim oMD5 As New MD5CryptoServiceProvider
        Dim fs As New FileStream(sFile, FileMode.Open, FileAccess.Read, FileShare.Read, 8192)
        oMD5.ComputeHash(fs)
        fs.Close()
        ' The 16 hash bytes become "AB-CD-..." in upper case, and removing the dashes leaves 32
        ' hex characters.
        Return Replace(BitConverter.ToString(oMD5.Hash), "-", "")
    End Function

    ''' <summary>
    ''' Prüft, ob ein Filename gültig ist und bearbeitet den Filename gegenbenenfalls
    ''' </summary>
    ''' <param name="_filename">Filename, der behandelt werden soll</param>
    ''' <param name="Ersetzer">Zeichen, durch das ungültige Zeichen ersetzt werden soll - Default ist der Unterstrich "_"</param>
    Public Shared Function CheckIfFilenameIsValid(_filename As String, Optional Ersetzer As String = "_") As OperationalResult(Of String)
        Dim opRes As New OperationalResult(Of String)

        Try
            'Ersetzen der ungültigen Zeichen, falls der Ersetzer selbst nicht ungültig ist. 
            If Not (Ersetzer.Contains("/") Or Ersetzer.Contains(":") Or Ersetzer.Contains("*") Or Ersetzer.Contains("?") Or Ersetzer.Contains("""") Or Ersetzer.Contains("<") Or Ersetzer.Contains(">") Or Ersetzer.Contains("|") Or Ersetzer.Contains(StringResolver.ResolveString("", 62327)) Or Ersetzer.Contains(StringResolver.ResolveString("", 61718))) Then
                ' Each match is replaced by the whole Ersetzer, so "a:b?c" with "_" becomes
                ' "a_b_c".
                _filename = _filename.Replace("/", Ersetzer).Replace(":", Ersetzer).Replace("*", Ersetzer).Replace("?", Ersetzer).Replace("""", Ersetzer).Replace(">", Ersetzer).Replace("<", Ersetzer).Replace("|", Ersetzer).Replace(StringResolver.ResolveString("", 62327), Ersetzer).Replace(StringResolver.ResolveString("", 61718), Ersetzer)

                opRes.Result = _filename
                opRes.Success = True
            Else
                ' A rejected replacer leaves Result unset.
                opRes.Success = False
                opRes.HasError = True
                opRes.ResultMessage = "Der Ersetzer /:*?""<>| ist ungültig für Dateien oder Verzeichnisse, also nicht erlaubt."
            End If

        Catch ex As Exception
            opRes.Success = False
            opRes.HasException = True
            opRes.HasError = True
            opRes.ExceptionMessage = ex.Message
        End Try
        Return opRes

    End Function
End Class
