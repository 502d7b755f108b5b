' The constants of GlobalValues that MainWindow reads and no file held (none stands under another name in the
' other parts): the registry place of the database address, where IpaDbService keeps it, with its defaults;
' the first status digits that restore (1, data available) and delete (8, in the bin) set; the window's texts.
Partial Public Class GlobalValues
    Public Const RegKey As String = "HKEY_CURRENT_USER\Software\ExampleVendor\IPA-DocSTore-Analyser"
    Public Const RegKeyDB_IP As String = "IPADSADB_IP"
    Public Const RegKeyDB_Port As String = "IPADSADB_Port"
    Public Const DB_IP_Def As String = "127.0.0.1"
    Public Const DB_Port_Def As Integer = 3308

    Public Const RestoreStatus As String = "1"
    Public Const DeleteStatus As String = "8"

    Public Const LoadData As String = "Loading documents..."
    Public Const ErrorMsgCaption As String = "Error: "
    Public Const ErrMsgLoadedEvent As String = "Loaded - 1"
    Public Const ErrMsgLogin As String = "Login - 1"
    Public Const ErrMsgSelectAll As String = "Select all - 1"
    Public Const ErrMsgDeselectAll As String = "Deselect all - 1"
    Public Const ErrMsgRestore As String = "Restore - 1"
    Public Const ErrMsgRestoreAllToNone As String = "Reset status - 1"
    Public Const ErrMsgDelete As String = "Delete - 1"

    Public Const RestoreDeleteMsgPart1 As String = "Reset the status of "
    Public Const RestoreStatusMsgCaption As String = "Reset status"
    Public Const RestoreMsgPart1 As String = "Restore "
    Public Const RestoreMsgPart2 As String = " docs?"
    Public Const RestoreMsgCaption As String = "Restore"
    Public Const RestoreMsgResult1 As String = "All docs changed: "
    Public Const DeleteMsgPart1 As String = "Move "
    Public Const DeleteMsgPart2 As String = " docs to the bin?"
    Public Const DeleteMsgCaption As String = "Delete"
    Public Const DeleteMsgResult1 As String = "All docs changed: "

    Public Const SpecificStatusMsgCaption As String = "Filter"
    Public Const SpecificStatusMsgChangeDispaly As String = "Show only the matching docs?"
    Public Const SpecificStatusMsgNoInputText As String = "Please enter a doc status."
    Public Const SpecificFilenameMsgNoInputText As String = "Please enter a file name."
End Class
