' Supplies a fixed, hard-coded catalogue of standard variables with their descriptions, plus a
' names-only view of the same catalogue. Each call to GetAlle builds a new list, so a caller can
' change the returned list without affecting what later calls return.
Namespace FendeTro
    Public NotInheritable Class StandardVariablen

        ''' <summary>
        ''' A private constructor stops instances from being created, so the Shared members are the
        ''' only way in.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns eleven entries in the order written, starting with "USERID".
        ''' </summary>
        Public Shared Function GetAlle() As List(Of StandardVariableInfo)
            Return New List(Of StandardVariableInfo) From {
                New StandardVariableInfo("USERID", "Benutzerkennung des angemeldeten Benutzers."),
                New StandardVariableInfo("USERNAM", "Benutzername des angemeldeten Benutzers."),
                New StandardVariableInfo("USERINITIALS", "Benutzerinitialen des angemeldeten Benutzers."),
                New StandardVariableInfo("ErrMsg", "Systemmeldung."),
                New StandardVariableInfo("REPDESTNAME", "Das ist der vollständige Name des Berichts."),
                New StandardVariableInfo("IMPSPECCLASSNAME", "Standard-Autostart-Reportspezifikation."),
                New StandardVariableInfo("IMPSPECNAME", "Name der Autostart-Reportspezifikation."),
                New StandardVariableInfo("IMPRACLASSNAME", "Standard-Report der Autostart-Reportspezifikation."),
                New StandardVariableInfo("IMPRANAME", "Report der Autostart-Reportspezifikation."),
                New StandardVariableInfo("IMPRASPOOLID", "SPOOLID des Reports, welcher beim Start des Systems automatisch im Druckdialog angezeigt, und ggf. gedruckt wird. Um diese Funktion abzuschalten, lassen Sie diesen Eintrag leer. Um den Druckdialog anzuzeigen, ohne den Report auszudrucken, setzen Sie diesen Wert hier auf 'MICPRINTDIALOG'. (Siehe INI-Variable: PRINTER)."),
                New StandardVariableInfo(": ", "Beschreibung der Standardvariablen.")
            }
        End Function

        ''' <summary>
        ''' Calls GetAlle and keeps only each Name, so the names keep the same order and count; for
        ''' example, index 0 is "USERID".
        ''' </summary>
        Public Shared Function GetNamen() As List(Of String)
            Return GetAlle().Select(Function(x) x.Name).ToList()
        End Function

    End Class
End Namespace
