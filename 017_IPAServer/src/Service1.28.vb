' Looks up directory data for a user by trying up to five LDAP servers in a fixed order, from
' LDAPserver/LDAProot through LDAPserver5/LDAProot5. Each step pings a server first, logs and
' skips it if the ping fails, and otherwise runs a lookup against the matching root. The first
' result that differs from a decoded marker string is returned at once, so later servers are only
' contacted when earlier ones fail or find nothing. GetUserHomedir picks the lookup helper by
' ActionType, while GetLDAPField fetches an arbitrary named property. Both depend on the
' class-level server and root fields and on the shared Logging routine.
Imports System
Imports System.ServiceProcess
Imports System.Net.Mail
Imports Microsoft.Win32
Imports System.Configuration.Install
Imports System.ServiceProcess.ServiceController
Imports System.Reflection

Imports Azure.Storage.Blobs
Imports System.Net.Http
Imports Newtonsoft.Json
Imports LicenseSpring
Imports Microsoft.Identity.Client
Imports System.Security.Cryptography
Imports Microsoft.SharePoint.Client

Partial Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' With no As clause the return type is Object, so callers get the string boxed and must
    ''' convert it themselves.
    ''' </summary>
    Public Function GetUserHomedir(ByVal usrName As String, ByVal ActionType As String)
        ' Starts empty, so the function returns an empty string when ActionType matches neither
        ' branch.
        Dim usrHomeDir As String = ""
        Try
            ' Select Case True runs the first Case whose condition is true, so ActionType is
            ' compared against two decoded values in order.
            Select Case True
                ' This branch resolves the home directory through FindHomeDirBySAM. The mail-based
                ' branch below repeats the same five-server chain.
                Case ActionType = StringDecoder.DecodeString("", 61708)
                    Logging(StringDecoder.DecodeString("", 57916) & usrName, StringDecoder.DecodeString("", 59213), MethodBase.GetCurrentMethod().Name)
                    ' The ping is a reachability gate: an unreachable server is logged and skipped
                    ' rather than waiting on a directory bind.
                    If My.Computer.Network.Ping(LDAPserver) Then
                        ' The third argument (1.0F here, up to 5.0F for the fifth server) tells
                        ' the helper which server in the chain it is querying.
                        usrHomeDir = FindHomeDirBySAM(usrName, LDAProot, 1.0F)
                        ' Equality with the marker means this server gave no usable answer. The
                        ' empty Then falls through to the next server, and any other value is
                        ' returned immediately.
                        If usrHomeDir = StringDecoder.DecodeString("", 59627) Then
                        Else
                            Return usrHomeDir
                        End If
                    Else
                        ' The log line embeds the server name between two decoded fragments, so it
                        ' records which host failed the ping.
                        Logging(StringDecoder.DecodeString("", 60167) & LDAPserver & StringDecoder.DecodeString("", 57842), StringDecoder.DecodeString("", 59213), MethodBase.GetCurrentMethod().Name)
                    End If
                    ' The fallback order is fixed. Server 2 is queried only when server 1 was
                    ' unreachable or returned the marker.
                    If My.Computer.Network.Ping(LDAPserver2) Then
                        usrHomeDir = FindHomeDirBySAM(usrName, LDAProot2, 2.0F)
                        If usrHomeDir = StringDecoder.DecodeString("", 59627) Then
                        Else
                            Return usrHomeDir
                        End If
                    Else
                        Logging(StringDecoder.DecodeString("", 60167) & LDAPserver2 & StringDecoder.DecodeString("", 57842), StringDecoder.DecodeString("", 59213), MethodBase.GetCurrentMethod().Name)
                    End If
                    If My.Computer.Network.Ping(LDAPserver3) Then
                        usrHomeDir = FindHomeDirBySAM(usrName, LDAProot3, 3.0F)
                        If usrHomeDir = StringDecoder.DecodeString("", 59627) Then
                        Else
                            Return usrHomeDir
                        End If
                    Else
                        Logging(StringDecoder.DecodeString("", 60167) & LDAPserver3 & StringDecoder.DecodeString("", 57842), StringDecoder.DecodeString("", 59213), MethodBase.GetCurrentMethod().Name)
                    End If
                    If My.Computer.Network.Ping(LDAPserver4) Then
                        usrHomeDir = FindHomeDirBySAM(usrName, LDAProot4, 4.0F)
                        If usrHomeDir = StringDecoder.DecodeString("", 59627) Then
                        Else
                            Return usrHomeDir
                        End If
                    Else
                        Logging(StringDecoder.DecodeString("", 60167) & LDAPserver4 & StringDecoder.DecodeString("", 57842), StringDecoder.DecodeString("", 59213), MethodBase.GetCurrentMethod().Name)
                    End If
                    ' This is the last fallback. If it fails too, control reaches the explicit
                    ' marker return below.
                    If My.Computer.Network.Ping(LDAPserver5) Then
                        usrHomeDir = FindHomeDirBySAM(usrName, LDAProot5, 5.0F)
                        If usrHomeDir = StringDecoder.DecodeString("", 59627) Then
                        Else
                            Return usrHomeDir
                        End If
                    Else
                        Logging(StringDecoder.DecodeString("", 60167) & LDAPserver5 & StringDecoder.DecodeString("", 57842), StringDecoder.DecodeString("", 59213), MethodBase.GetCurrentMethod().Name)
                    End If
                    ' Returns the marker itself when all five servers are exhausted, so callers
                    ' can test for it the same way this method does.
                    Return StringDecoder.DecodeString("", 59627)
                ' This branch uses FindHomeDirByMail, so usrName is passed as the value to match
                ' in that lookup. The server order and marker handling are the same as above.
                Case ActionType = StringDecoder.DecodeString("", 57703)
                    Logging(StringDecoder.DecodeString("", 59165) & usrName, StringDecoder.DecodeString("", 59213), MethodBase.GetCurrentMethod().Name)
                    If My.Computer.Network.Ping(LDAPserver) Then
                        ' Uses the same 1.0F-to-5.0F server index as the first branch.
                        usrHomeDir = FindHomeDirByMail(usrName, LDAProot, 1.0F)
                        If usrHomeDir = StringDecoder.DecodeString("", 59627) Then
                        Else
                            Return usrHomeDir
                        End If
                    Else
                        Logging(StringDecoder.DecodeString("", 60167) & LDAPserver & StringDecoder.DecodeString("", 57842), StringDecoder.DecodeString("", 59213), MethodBase.GetCurrentMethod().Name)
                    End If
                    If My.Computer.Network.Ping(LDAPserver2) Then
                        usrHomeDir = FindHomeDirByMail(usrName, LDAProot2, 2.0F)
                        If usrHomeDir = StringDecoder.DecodeString("", 59627) Then
                        Else
                            Return usrHomeDir
                        End If
                    Else
                        Logging(StringDecoder.DecodeString("", 60167) & LDAPserver2 & StringDecoder.DecodeString("", 57842), StringDecoder.DecodeString("", 59213), MethodBase.GetCurrentMethod().Name)
                    End If
                    If My.Computer.Network.Ping(LDAPserver3) Then
                        usrHomeDir = FindHomeDirByMail(usrName, LDAProot3, 3.0F)
                        If usrHomeDir = StringDecoder.DecodeString("", 59627) Then
                        Else
                            Return usrHomeDir
                        End If
                    Else
                        Logging(StringDecoder.DecodeString("", 60167) & LDAPserver3 & StringDecoder.DecodeString("", 57842), StringDecoder.DecodeString("", 59213), MethodBase.GetCurrentMethod().Name)
                    End If
                    If My.Computer.Network.Ping(LDAPserver4) Then
                        usrHomeDir = FindHomeDirByMail(usrName, LDAProot4, 4.0F)
                        If usrHomeDir = StringDecoder.DecodeString("", 59627) Then
                        Else
                            Return usrHomeDir
                        End If
                    Else
                        Logging(StringDecoder.DecodeString("", 60167) & LDAPserver4 & StringDecoder.DecodeString("", 57842), StringDecoder.DecodeString("", 59213), MethodBase.GetCurrentMethod().Name)
                    End If
                    If My.Computer.Network.Ping(LDAPserver5) Then
                        usrHomeDir = FindHomeDirByMail(usrName, LDAProot5, 5.0F)
                        If usrHomeDir = StringDecoder.DecodeString("", 59627) Then
                        Else
                            Return usrHomeDir
                        End If
                    Else
                        Logging(StringDecoder.DecodeString("", 60167) & LDAPserver5 & StringDecoder.DecodeString("", 57842), StringDecoder.DecodeString("", 59213), MethodBase.GetCurrentMethod().Name)
                    End If
                    ' Returns the marker when no server in the mail chain produced a result.
                    Return StringDecoder.DecodeString("", 59627)
            End Select
        Catch ex As Exception
            ' Any exception, from a ping or a lookup, abandons the remaining servers. It is logged
            ' with the method name.
            Logging(StringDecoder.DecodeString("", 60170) & ex.Message, StringDecoder.DecodeString("", 57517), MethodBase.GetCurrentMethod().Name)
        End Try
        ' Reached after an exception or an unmatched ActionType. The value is whatever usrHomeDir
        ' last held: either the empty initial string or the marker from the last server tried.
        Return usrHomeDir
    End Function
    ''' <summary>
    ''' Declared As Object, though every path returns a String. RequestType is passed through
    ''' unchanged to SearchDirectoryProperty.
    ''' </summary>
    Public Function GetLDAPField(ByVal usrName As String, ByVal RequestedLdapField As String, ByVal RequestType As String) As Object
        ' Holds the empty string returned by the two early-exit cases, and each server's lookup
        ' result after that.
        Dim ldaResponseField As String = ""
        Try
            Logging(StringDecoder.DecodeString("", 61909) & usrName, StringDecoder.DecodeString("", 58654), MethodBase.GetCurrentMethod().Name)
            ' The loop body runs at most once: the first two cases return, and Case Else always
            ' ends with Exit While, so there is never a second pass.
            While True
                Select Case True
                    ' A blank field name returns an empty string without logging or contacting any
                    ' server.
                    Case String.IsNullOrWhiteSpace(RequestedLdapField)
                        Return ldaResponseField
                    ' Only the primary server name is checked for blankness. An empty result here
                    ' is logged, and the method returns an empty string rather than the marker.
                    Case String.IsNullOrWhiteSpace(LDAPserver)
                        Logging(StringDecoder.DecodeString("", 58612), StringDecoder.DecodeString("", 60812), MethodBase.GetCurrentMethod().Name)
                        Return ldaResponseField
                    Case Else
                        ' The same field name is reused for every server in the chain.
                        Dim tmpstr As String = RequestedLdapField
                        ' Same gating as GetUserHomedir: ping first, then query, logging the host
                        ' name when the ping fails.
                        If My.Computer.Network.Ping(LDAPserver) Then
                            ldaResponseField = SearchDirectoryProperty(usrName, LDAProot, 1.0F, tmpstr, RequestType)
                            ' This method compares against its own decoded marker (62005), not the
                            ' one used by GetUserHomedir, so the two methods' results should not
                            ' be tested against each other's markers.
                            If ldaResponseField = StringDecoder.DecodeString("", 62005) Then
                            Else
                                Return ldaResponseField
                            End If
                        Else
                            Logging(StringDecoder.DecodeString("", 58765) & LDAPserver & StringDecoder.DecodeString("", 60980), StringDecoder.DecodeString("", 58654), MethodBase.GetCurrentMethod().Name)
                        End If
                        If My.Computer.Network.Ping(LDAPserver2) Then
                            ldaResponseField = SearchDirectoryProperty(usrName, LDAProot2, 2.0F, tmpstr, RequestType)
                            If ldaResponseField = StringDecoder.DecodeString("", 62005) Then
                            Else
                                Return ldaResponseField
                            End If
                        Else
                            Logging(StringDecoder.DecodeString("", 58765) & LDAPserver2 & StringDecoder.DecodeString("", 60980), StringDecoder.DecodeString("", 58654), MethodBase.GetCurrentMethod().Name)
                        End If
                        If My.Computer.Network.Ping(LDAPserver3) Then
                            ldaResponseField = SearchDirectoryProperty(usrName, LDAProot3, 3.0F, tmpstr, RequestType)
                            If ldaResponseField = StringDecoder.DecodeString("", 62005) Then
                            Else
                                Return ldaResponseField
                            End If
                        Else
                            Logging(StringDecoder.DecodeString("", 58765) & LDAPserver3 & StringDecoder.DecodeString("", 60980), StringDecoder.DecodeString("", 58654), MethodBase.GetCurrentMethod().Name)
                        End If
                        If My.Computer.Network.Ping(LDAPserver4) Then
                            ldaResponseField = SearchDirectoryProperty(usrName, LDAProot4, 4.0F, tmpstr, RequestType)
                            If ldaResponseField = StringDecoder.DecodeString("", 62005) Then
                            Else
                                Return ldaResponseField
                            End If
                        Else
                            Logging(StringDecoder.DecodeString("", 58765) & LDAPserver4 & StringDecoder.DecodeString("", 60980), StringDecoder.DecodeString("", 58654), MethodBase.GetCurrentMethod().Name)
                        End If
                        ' This is the final server. If it fails too, Exit While leads to the
                        ' marker return.
                        If My.Computer.Network.Ping(LDAPserver5) Then
                            ldaResponseField = SearchDirectoryProperty(usrName, LDAProot5, 5.0F, tmpstr, RequestType)
                            If ldaResponseField = StringDecoder.DecodeString("", 62005) Then
                            Else
                                Return ldaResponseField
                            End If
                        Else
                            Logging(StringDecoder.DecodeString("", 58765) & LDAPserver5 & StringDecoder.DecodeString("", 60980), StringDecoder.DecodeString("", 58654), MethodBase.GetCurrentMethod().Name)
                        End If
                        ' Leaves the single-pass loop once all five servers have been tried
                        ' without a usable result.
                        Exit While
                End Select
            End While
        Catch ex As Exception
            ' An exception skips any servers not yet tried and is logged under the same category
            ' as the blank-server case.
            Logging(StringDecoder.DecodeString("", 60578) & ex.Message, StringDecoder.DecodeString("", 60812), MethodBase.GetCurrentMethod().Name)
        End Try
        ' Both exhaustion and exceptions end here, so unlike GetUserHomedir this method returns
        ' the marker even when an exception interrupted the chain.
        Return StringDecoder.DecodeString("", 62005)
    End Function
End Class
