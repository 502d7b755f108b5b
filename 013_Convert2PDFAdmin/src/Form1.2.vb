' Exposes a shared path built from the executable's directory.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Evaluated once, on first use of Form1's shared members.
    ''' </summary>
    Public Shared appPath As String = IO.Path.GetDirectoryName(Application.ExecutablePath) & EmbeddedTextLoader.DecodeText("", 57869)
End Class
