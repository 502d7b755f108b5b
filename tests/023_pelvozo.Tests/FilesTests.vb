' Tests pelvozo's FilesystemFunctions on real files: zipping a folder and unzipping it again,
' comparing two files by content, and hashing one. Each test instance works in its own random
' folder under the temp path; the constructor creates it and Dispose deletes it with all its
' contents.
Imports System.Text
Imports pelvozo

Public Class FilesTests
    Implements IDisposable

    ''' <summary>
    ''' A new Guid per instance, and xUnit creates one instance per test, so tests never share
    ''' files.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "t023_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub ZipAndUnzip_RoundTripsAFolder()
        Dim src = Directory.CreateDirectory(Path.Combine(dir, "src")).FullName
        File.WriteAllText(Path.Combine(src, "a.txt"), "erste Datei")
        Dim zip = Path.Combine(dir, "a.zip"), out = Path.Combine(dir, "out")

        ' For zip the archive path is the third argument and the folder argument is empty; unzip
        ' takes the archive first and the target folder last.
        Dim zipped = FilesystemFunctions.ZipAndUnzip(src, "zip", zip, "")
        Assert.True(zipped.Success)
        Dim unzipped = FilesystemFunctions.ZipAndUnzip(zip, "unzip", "", out)
        Assert.True(unzipped.Success)
        Assert.True(FilesystemFunctions.Compare2Files(Path.Combine(src, "a.txt"), Path.Combine(out, "a.txt")))
    End Sub

    <Fact>
    Public Sub ZipAndUnzip_MissingArchive_ReportsTheException()
        ' A missing archive comes back as a result with Success False and the exception's message,
        ' not as a thrown exception.
        Dim result = FilesystemFunctions.ZipAndUnzip(Path.Combine(dir, "none.zip"), "unzip", "", Path.Combine(dir, "out"))
        Assert.False(result.Success)
        Assert.True(result.HasError AndAlso result.HasException)
        Assert.False(String.IsNullOrEmpty(result.ExceptionMessage))
    End Sub

    <Fact>
    Public Sub Compare2Files_TellsEqualFromDifferentContent()
        Dim a = Path.Combine(dir, "a"), b = Path.Combine(dir, "b"), c = Path.Combine(dir, "c"), d = Path.Combine(dir, "d")
        ' c differs only in its last byte and d is shorter, so both a content difference and a
        ' length difference must be caught.
        File.WriteAllText(a, "12345") : File.WriteAllText(b, "12345") : File.WriteAllText(c, "12346") : File.WriteAllText(d, "123")
        Assert.True(FilesystemFunctions.Compare2Files(a, b))
        Assert.False(FilesystemFunctions.Compare2Files(a, c))
        Assert.False(FilesystemFunctions.Compare2Files(a, d))
    End Sub

    <Fact>
    Public Sub MD5FileHash_IsTheUpperHexDigest()
        Dim f = Path.Combine(dir, "abc.txt")
        File.WriteAllBytes(f, Encoding.ASCII.GetBytes("abc"))
        ' The MD5 of "abc" is a standard test vector, and the helper returns it in upper-case hex.
        Assert.Equal("900150983CD24FB0D6963F7D28E17F72", FilesystemFunctions.MD5FileHash(f))
    End Sub

End Class
