Imports System.Windows

Partial Public Class MainWindow
    Inherits Window

End Class
