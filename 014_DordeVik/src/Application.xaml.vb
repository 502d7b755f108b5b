Imports System.Windows
Imports MaterialDesignColors
Imports MaterialDesignThemes.Wpf

Class Application
End Class
