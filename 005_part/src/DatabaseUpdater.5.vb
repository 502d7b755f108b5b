' Reads the installed MySQL data-access version from the 64-bit registry, keeping a default string
' if that fails, and appends timestamped log entries to _logPath with their details encrypted by
' _cryptography; both methods swallow every exception.
Partial Module DatabaseUpdater

	Private Function ReadInstalledVersion() As String
		Dim version As String = "MySQL Server 8.0"
		Try
			Dim baseKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)

			' A matching subkey found later overwrites an earlier one, so the last one enumerated
			' wins; if the parent key is absent the call throws and the default stays.
			For Each subKeyName As String In baseKey.OpenSubKey("SOFTWARE\MySQL Data Access for .NET").GetSubKeyNames()
				If subKeyName.StartsWith("MySQL Data Access for .NET ") Then
					Dim subKey As Microsoft.Win32.RegistryKey = baseKey.OpenSubKey("SOFTWARE\MySQL Data Access for .NET\" + subKeyName)
					If subKey IsNot Nothing Then version = CStr(subKey.GetValue("Last Version"))
				End If
			Next
		Catch ex As Exception

		End Try
		Return version
	End Function
	Private Sub WriteLog(message As String, details As String)
		Try
			Using writer = New IO.StreamWriter(IO.File.Open(_logPath, IO.FileMode.Append))
				' CRLF pairs are stripped from the message so it stays on one line; the entry's
				' three fields are separated by LF.
				writer.WriteLine(Date.Now & vbLf & message.Replace(vbCrLf, "") & vbLf & _cryptography.EncryptData(details))
			End Using
		Catch ex As Exception

		End Try
	End Sub
	Public Enum LogMode
		DontSkip = 0
		SkipConvert = 1
		SkipCreate = 2
		SkipAll = 3
	End Enum
End Module
