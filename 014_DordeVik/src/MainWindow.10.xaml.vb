Imports System.Windows
Imports System.Windows.Controls
Imports MaterialDesignThemes.Wpf

Partial Public Class MainWindow

    Inherits Window

End Class
