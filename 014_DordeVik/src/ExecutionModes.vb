''' <summary>
''' Names the execution mode strings as constants, presumably so callers compare against one shared
''' spelling.
''' </summary>
Public Module ExecutionModes
    Public Const Faelligkeit As String = "Faelligkeit"
    Public Const Heute As String = "Heute"
    Public Const NaechsterBanktag As String = "NaechsterBanktag"
    Public Const FixesDatum As String = "FixesDatum"
    Public Const SpaetesteFaelligkeit As String = "SpaetesteFaelligkeit"
End Module
