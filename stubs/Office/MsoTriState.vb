' Stand-in for Microsoft Office's shared type library (office.dll, namespace Microsoft.Office.Core):
' only the tri-state value the add-ins pass to the hosts' export calls.
Namespace Microsoft.Office.Core
    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
    End Enum
End Namespace
