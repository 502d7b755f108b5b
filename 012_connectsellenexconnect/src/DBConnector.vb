' Connects to a MySQL server and runs SQL against it, with optional diagnostic logging to a local
' text file. DBConnector decrypts a connect token with one Cryptography instance to get the user,
' password and database, and builds a connection string that every later call reuses. Each query
' or command opens its own connection, passes the SQL text through the second Cryptography
' instance, and closes the connection in a Finally block. Logging in both classes is off unless
' the constructor's date check turns it on. The two classes then append to the same relative file
' name in the current directory.
Imports System.IO
Imports System.Security.Cryptography
Imports pelvozo.logging
Imports Devart.Data.MySql

''' <summary>
''' Errors never leave these methods. Each method turns them into a False, a "notfound", a partial
''' list, an OperationalResult or nothing, and logs the message only when loggin is set.
''' </summary>
Public Class DBConnector
    ''' <summary>
    ''' Built once in the constructor and read by every method. TestConnectionTCP changes its
    ''' Protocol, so calls made after it also use TCP.
    ''' </summary>
    Private _mb As Devart.Data.MySql.MySqlConnectionStringBuilder
    ''' <summary>
    ''' The "1" leaves Cryptography's own logging off. The constructor may replace both instances
    ''' with ones that take their flag from a resource string.
    ''' </summary>
    Private mcryptocore As New Cryptography("CORE_KEY_PLACEHOLDER", "1")
    Private mcryptoconnecttoken As New Cryptography("CONNECT_TOKEN_KEY_PLACEHOLDER", "1")
    ''' <summary>
    ''' Relative path, so the file lands in the process's current directory. It is the same name
    ''' that Cryptography writes to.
    ''' </summary>
    Private _logpath As String = "enc.log"
    ''' <summary>
    ''' Set only by the date check in the constructor. Every log write in this class depends on it.
    ''' </summary>
    Private loggin As Boolean = False

    ''' <summary>
    ''' The order of steps matters: the logging check must run first, because it can replace the
    ''' Cryptography instances that then decrypt the token.
    ''' </summary>
    Sub New(servername As String, port As Integer, connecttoken As String)
        Try
            ' A missing file, a wrong prefix, bad digits or an unparsable date all land in the
            ' empty Catch, so logging simply stays off.
            If File.Exists("trc_a") Then
                Dim logdate As String = File.ReadAllText("trc_a")
                If logdate.StartsWith("trcb_") Then
                    ' Cuts fixed-position digit groups from the text after a fixed offset, divides
                    ' each by a constant, and joins the results into a year-day-month string. That
                    ' string is then converted to a Date using the current culture.
                    logdate = logdate.Substring(11)
                    Dim logday As String = Convert.ToInt32(logdate.Substring(0, 2)) / 5
                    Dim logmonth As String = Convert.ToInt32(logdate.Substring(2, 4)) / 2
                    Dim logyear As String = Convert.ToInt32(logdate.Substring(6)) / 3
                    Dim deadlinelogdate As Date = logyear & "-" & logday & "-" & logmonth
                    Dim todaydate As Date = Date.Now
                    ' Only the calendar day is compared, so logging is enabled only when the
                    ' decoded date equals today's local date.
                    If deadlinelogdate.Date.Day = todaydate.Day AndAlso deadlinelogdate.Month = todaydate.Month AndAlso deadlinelogdate.Year = todaydate.Year Then
                        loggin = True
                        mcryptocore = New Cryptography("CORE_KEY_PLACEHOLDER", ResourceStrings.GetString(14988))
                        mcryptoconnecttoken = New Cryptography("CONNECT_TOKEN_KEY_PLACEHOLDER", ResourceStrings.GetString(14988))
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

        ' These start empty so the connection string can still be built when the token cannot be
        ' decrypted or split.
        Dim userId As String = ""
        Dim pass As String = ""
        Dim dbname As String = ""
        Try
            ' Expects three parts joined by "_". For "u_p_d", userId is "u", pass is "p" and
            ' dbname is "d". A failed decryption returns "", and Split then gives a single empty
            ' element. userId stays "" and the index 1 throws, which leaves pass and dbname empty.
            ' A user name containing "_" shifts the later fields, and any parts after the third
            ' are ignored.
            Dim allresults = Split(mcryptoconnecttoken.DecryptDataConnectToken(connecttoken), "_")
            userId = allresults(0).ToString
            pass = allresults(1).ToString
            dbname = allresults(2).ToString
        Catch ex As Exception
            If loggin Then
                File.AppendAllText(_logpath, ex.Message)
            End If
        End Try


        ' Each check is wrapped on its own, so a failed file write for one field still lets the
        ' next one be logged.
        If loggin Then
            Try
                If userId = "" Then
                    File.AppendAllText(_logpath, "path empty" & vbNewLine)
                Else
                    File.AppendAllText(_logpath, "path pass:" & userId & vbNewLine)
                End If
            Catch ex As Exception

            End Try

            Try
                If pass = "" Then
                    File.AppendAllText(_logpath, "password empty" & vbNewLine)
                Else
                    ' Only the presence of a password is recorded, never its value.
                    File.AppendAllText(_logpath, "password pass:" & "***" & vbNewLine)
                End If
            Catch ex As Exception

            End Try

            Try
                If dbname = "" Then
                    File.AppendAllText(_logpath, "dbname empty" & vbNewLine)
                Else
                    File.AppendAllText(_logpath, "dbname pass:" & dbname & vbNewLine)
                End If
            Catch ex As Exception

            End Try
        End If


        ' No connection is opened here. Bad credentials only show up at the first Open in a later
        ' call.
        _mb = New Devart.Data.MySql.MySqlConnectionStringBuilder

        _mb.Port = port
        _mb.Host = servername
        _mb.UserId = userId
        _mb.Password = pass
        ' Direct mode with Compress, a pool capped at 150 and a 30-second timeout. The protocol
        ' starts as SSL until TestConnectionTCP changes it.
        _mb.Direct = True
        _mb.Compress = True
        _mb.Database = dbname
        _mb.MaxPoolSize = 150
        _mb.ConnectionTimeout = 30
        _mb.Protocol = Devart.Data.MySql.MySqlProtocol.Ssl

    End Sub

    ''' <summary>
    ''' Opens and closes one connection with the current settings. A timeout, refused login or SSL
    ''' failure returns False instead of throwing.
    ''' </summary>
    Public Function TestConnectionSSL() As Boolean
        Try
            Dim test As New Devart.Data.MySql.MySqlConnection(_mb.ConnectionString)

            test.Open()

            test.Close()
            Return True
        Catch ex As Exception
            If loggin Then
                Try
                    File.AppendAllText(_logpath, "connection error:" & ex.Message & vbNewLine)
                Catch ex3 As Exception

                End Try
            End If
            Return False

        End Try

    End Function

    Public Function TestConnectionTCP() As Boolean
        Try
            ' This assignment stays on the shared builder. After this call, even a failed one,
            ' every query runs over TCP and TestConnectionSSL no longer tests SSL.
            _mb.Protocol = Devart.Data.MySql.MySqlProtocol.Tcp

            Dim test As New Devart.Data.MySql.MySqlConnection(_mb.ConnectionString)

            test.Open()

            test.Close()
            Return True
        Catch ex As Exception
            If loggin Then
                Try
                    File.AppendAllText(_logpath, "TCP connection error:" & ex.Message & vbNewLine)
                Catch ex3 As Exception

                End Try

            End If
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Returns the first value of the flattened result, or "notfound". The connection created here
    ''' is never opened; the query runs through GetAllFields.
    ''' </summary>
    Public Function ReadField(ByVal sql As String) As String
        Dim resultlist As String = "notfound"
        Try

            Dim connection As New Devart.Data.MySql.MySqlConnection(_mb.ConnectionString)
            connection.Unicode = True

            ' An empty result makes the index 0 throw, which is caught, so "notfound" is returned.
            ' An error inside GetAllFields also gives an empty list and ends the same way.
            resultlist = GetAllFields(sql)(0)

        Catch ex As Exception
            If loggin Then
                Try
                    File.AppendAllText(_logpath, "Readfield error:" & ex.Message & vbNewLine)
                Catch ex2 As Exception

                End Try

            End If
        End Try

        Return resultlist
    End Function

    ''' <summary>
    ''' Flattens the result row by row with no row boundaries. Two rows of three columns give six
    ''' strings in the order r1c1, r1c2, r1c3, r2c1 and so on. A NULL column becomes "" through
    ''' DBNull.ToString.
    ''' </summary>
    Public Function GetAllFields(ByVal sql As String) As List(Of String)
        Dim _mysql_con As Devart.Data.MySql.MySqlConnection
        Dim resultlist As New List(Of String)
        Try
            _mysql_con = New Devart.Data.MySql.MySqlConnection(_mb.ConnectionString)
            _mysql_con.Unicode = True
            _mysql_con.Open()

            Dim cmd As Devart.Data.MySql.MySqlCommand = _mysql_con.CreateCommand
            ' DecryptData returns its input unchanged, so the caller's text runs as the SQL
            ' itself. With logging on, that text is also written to the log file.
            cmd.CommandText = mcryptocore.DecryptData(sql)

            Using reader As Devart.Data.MySql.MySqlDataReader = cmd.ExecuteReader
                While reader.Read
                    For j As Integer = 0 To reader.FieldCount - 1
                        resultlist.Add(reader.GetValue(j).ToString)
                    Next j

                End While
            End Using

            Return resultlist
        Catch ex As Exception
            If loggin Then
                Try
                    File.AppendAllText(_logpath, "GetAllFields error:" & ex.Message & vbNewLine)
                Catch ex2 As Exception

                End Try

            End If
        Finally
            _mysql_con.Close()
        End Try
        ' Reached only after an exception. The rows read before the failure are still returned, so
        ' a partial list looks the same as a short success.
        Return resultlist
    End Function

    ''' <summary>
    ''' Same query and flattening as GetAllFields, but failures are reported through the result
    ''' object instead of only being logged.
    ''' </summary>
    Public Function GetAllFieldsLogging(ByVal sql As String) As OperationalResult(Of String)
        Dim newOperationalResult As New OperationalResult(Of String)
        Dim _mysql_con As Devart.Data.MySql.MySqlConnection
        Dim resultlist As New List(Of String)
        Try
            _mysql_con = New Devart.Data.MySql.MySqlConnection(_mb.ConnectionString)
            _mysql_con.Unicode = True
            _mysql_con.Open()

            Dim cmd As Devart.Data.MySql.MySqlCommand = _mysql_con.CreateCommand
            cmd.CommandText = mcryptocore.DecryptData(sql)

            Using reader As Devart.Data.MySql.MySqlDataReader = cmd.ExecuteReader
                While reader.Read
                    For j As Integer = 0 To reader.FieldCount - 1
                        resultlist.Add(reader.GetValue(j).ToString)
                    Next j

                End While
            End Using
            ' ResultList is set only on success. After an error the caller gets whatever default
            ' the OperationalResult constructor sets.
            newOperationalResult.ResultList = resultlist
            newOperationalResult.Success = True
            Return newOperationalResult
        Catch ex As Exception
            ' HasError, HasException and Success are always set together here. Callers can test
            ' any of them, and ExceptionMessage carries the driver's text.
            newOperationalResult.HasError = True
            newOperationalResult.Success = False
            newOperationalResult.HasException = True
            newOperationalResult.ExceptionMessage = ex.Message
            If loggin Then
                Try
                    File.AppendAllText(_logpath, "GetAllFields error:" & ex.Message & "|" & vbNewLine)
                Catch ex2 As Exception

                End Try

            End If
        Finally
            _mysql_con.Close()
        End Try
        Return newOperationalResult
    End Function


    ''' <summary>
    ''' Runs a statement that returns no rows, such as INSERT, UPDATE or DELETE. Failures are
    ''' swallowed, so the caller cannot tell whether it worked.
    ''' </summary>
    Public Sub Execute(ByVal sql As String)
        Dim _mysql_con As Devart.Data.MySql.MySqlConnection
        Dim cmd As New Devart.Data.MySql.MySqlCommand
        Try
            _mysql_con = New Devart.Data.MySql.MySqlConnection(_mb.ConnectionString)
            _mysql_con.Unicode = True
            ' The command is bound before the connection is opened. Open and ExecuteNonQuery run
            ' inside the Try, so connection failures are handled like SQL failures.
            cmd.CommandText = mcryptocore.DecryptData(sql)
            cmd.Connection = _mysql_con

            _mysql_con.Open()
            cmd.ExecuteNonQuery()

            ' Leaving early still runs the Finally block, so the connection is closed and the
            ' command disposed on success as well.
            Exit Sub

        Catch ex As Exception
            If loggin Then
                Try
                    File.AppendAllText(_logpath, "Execute error:" & ex.Message & " :" & vbNewLine)
                Catch ex2 As Exception

                End Try

            End If
        Finally
            _mysql_con.Close()
            cmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Same as Execute, but returns Success = True on completion or the error flags and message on
    ''' failure.
    ''' </summary>
    Public Function ExecuteLogging(ByVal sql As String) As OperationalResult(Of String)
        Dim newOperationalResult As New OperationalResult(Of String)
        Dim _mysql_con As Devart.Data.MySql.MySqlConnection
        Dim cmd As New Devart.Data.MySql.MySqlCommand
        Try
            _mysql_con = New Devart.Data.MySql.MySqlConnection(_mb.ConnectionString)
            _mysql_con.Unicode = True
            cmd.CommandText = mcryptocore.DecryptData(sql)
            cmd.Connection = _mysql_con

            _mysql_con.Open()
            cmd.ExecuteNonQuery()
            newOperationalResult.Success = True
            Return newOperationalResult

        Catch ex As Exception
            newOperationalResult.HasError = True
            newOperationalResult.Success = False
            newOperationalResult.HasException = True
            newOperationalResult.ExceptionMessage = ex.Message
            If loggin Then
                Try
                    File.AppendAllText(_logpath, "ExecuteLogging error:" & ex.Message & " :" & vbNewLine)
                Catch ex2 As Exception

                End Try

            End If
        Finally
            _mysql_con.Close()
            cmd.Dispose()
        End Try
        Return newOperationalResult
    End Function

End Class

''' <summary>
''' TripleDES helper with a key derived from a string. Only the File and ConnectToken methods really
''' transform data; DecryptData and EncryptData return their input as it is.
''' </summary>
Public NotInheritable Class Cryptography

    Private keyfilepath As String = "enc.log"
    Private mDESProvider As New TripleDESCryptoServiceProvider
    ''' <summary>
    ''' True only when the constructor receives "2". It controls every write to keyfilepath.
    ''' </summary>
    Private _defaultcpt As Boolean = False

    Public Sub New(key As String, Optional defaultcpt As String = "1")
        If defaultcpt = "2" Then
            _defaultcpt = True
        End If
        ' TripleDES KeySize defaults to 192 bits, so 24 bytes are requested from GetValidKey.
        mDESProvider.Key = GetValidKey(key, mDESProvider.KeySize \ 8)

        ' The IV is derived the same way from a fixed input, so every instance shares it. Equal
        ' plaintexts under the same key give equal ciphertexts.
        mDESProvider.IV = GetValidKey("", mDESProvider.BlockSize \ 8)
    End Sub


    ''' <summary>
    ''' SHA-1 of the string's UTF-16 bytes, resized to ln bytes.
    ''' </summary>
    Private Function GetValidKey(source As String, ln As Integer) As Byte()
        Dim sha1 As New SHA1CryptoServiceProvider
        Dim keyBytes As Byte() = Text.Encoding.Unicode.GetBytes(source)
        Dim hash As Byte() = sha1.ComputeHash(keyBytes)
        ' SHA-1 yields 20 bytes. For the 24-byte key, Preserve keeps all 20 and adds 4 zero bytes.
        ' For the 8-byte IV, only the first 8 bytes are kept.
        ReDim Preserve hash(ln - 1)
        Return hash
    End Function

    ''' <summary>
    ''' Returns the text unchanged and, when logging is on, appends it to the log first.
    ''' </summary>
    Public Function EncryptData(plaintext As String) As String
        If _defaultcpt Then
            Try
                File.AppendAllText(keyfilepath, "EncryptData:" & plaintext & vbNewLine)
            Catch ex1 As Exception

            End Try
        End If
        Return plaintext
    End Function
    ''' <summary>
    ''' UTF-16 bytes are encrypted with the provider's default CBC mode and PKCS7 padding, then
    ''' Base64 encoded. Five characters give 10 bytes, which pad to 16 bytes and 24 Base64
    ''' characters.
    ''' </summary>
    Public Function EncryptFile(plaintext As String) As String
        ' convert to plain text to byte array
        Dim plainbytes As Byte() = Text.Encoding.Unicode.GetBytes(plaintext)

        Dim message = New MemoryStream
        Dim encryptor = New CryptoStream(message, mDESProvider.CreateEncryptor, CryptoStreamMode.Write)
        encryptor.Write(plainbytes, 0, plainbytes.Length)
        ' FlushFinalBlock writes the padded last block. Without it, message would lack the final
        ' bytes and decryption would fail.
        encryptor.FlushFinalBlock()

        Return Convert.ToBase64String(message.ToArray)

    End Function

    Public Function DecryptData(encryptedtext As String) As String
        If _defaultcpt Then

            Try
                File.AppendAllText(keyfilepath, "DecryptData:" & encryptedtext & vbNewLine)
            Catch ex1 As Exception

            End Try
        End If

        Return encryptedtext

    End Function

    ''' <summary>
    ''' The reverse of EncryptFile with the same key and IV. Bad Base64, a wrong key or bad padding
    ''' throw to the caller; nothing is caught here.
    ''' </summary>
    Public Function DecryptFile(encryptedtext As String) As String
        ' convert from Base64 ASCII string to cyphertext bytes
        Dim cyphertextbytes = Convert.FromBase64String(encryptedtext)
        Dim message = New MemoryStream
        ' write bytes to cryptostream
        Dim decryptor = New CryptoStream(message, mDESProvider.CreateDecryptor, CryptoStreamMode.Write)
        decryptor.Write(cyphertextbytes, 0, cyphertextbytes.Length)
        decryptor.FlushFinalBlock()
        ' convert to plaintext bytes
        Dim plainbytes = message.ToArray
        ' get plaintext string from bytes
        Return Text.Encoding.Unicode.GetString(plainbytes)
    End Function

    ''' <summary>
    ''' Same decryption as DecryptFile, but every failure is caught and returns "". The constructor
    ''' then ends up with empty credentials.
    ''' </summary>
    Public Function DecryptDataConnectToken(encryptedtext As String) As String
        ' convert from Base64 ASCII string to cyphertext bytes
        Dim message As MemoryStream
        Dim cyphertextbytes As Byte()
        Dim retstring As String
        Try
            cyphertextbytes = Convert.FromBase64String(encryptedtext)
            message = New MemoryStream
            ' write bytes to cryptostream
            Dim decryptor = New CryptoStream(message, mDESProvider.CreateDecryptor, CryptoStreamMode.Write)
            decryptor.Write(cyphertextbytes, 0, cyphertextbytes.Length)
            decryptor.FlushFinalBlock()
            ' Only a fixed marker is logged here, never the decrypted token.
            If _defaultcpt Then
                Try
                    File.AppendAllText(keyfilepath, "DecryptDataConnectToken:1" & vbNewLine)
                Catch ex1 As Exception

                End Try
            End If

            ' convert to plaintext bytes
            Dim plainbytes = message.ToArray

            ' get plaintext string from bytes
            retstring = Text.Encoding.Unicode.GetString(plainbytes)

        Catch ex As Exception
            If _defaultcpt Then
                Try
                    File.AppendAllText(keyfilepath, "DecryptData1:" & ex.Message & vbNewLine)
                Catch ex1 As Exception

                End Try
            End If

            ' An empty string signals failure. Callers cannot tell it apart from a token that
            ' decrypts to "".
            retstring = ""
        End Try

        Return retstring

    End Function


End Class
