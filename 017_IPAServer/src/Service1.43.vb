Imports System.ServiceProcess

Partial Public Class Service1
    Inherits ServiceBase

#Region "General Functions"
    Public Function MyConvertDateTime(Optional addon As Integer = 0)
        Dim MyTime As DateTime
        Try
            If addon > 0 Then
                MyTime = Now.AddMinutes(addon)
            Else
                MyTime = Now
            End If
        Catch ex As Exception
            Logging(StringDecoder.DecodeString("", 61042) & ex.Message.ToString, StringDecoder.DecodeString("", 62342), System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return MyTime.ToString(StringDecoder.DecodeString("", 61901), invC)
    End Function
    Public Function MyConvertDateTimeSeconds(Optional addon As Integer = 0)
        Dim MyTime As DateTime
        Try
            If addon > 0 Then
                MyTime = Now.AddSeconds(addon)
            Else
                MyTime = Now
            End If
        Catch ex As Exception
            Logging(StringDecoder.DecodeString("", 62773) & ex.Message.ToString, StringDecoder.DecodeString("", 59781), System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
        Return MyTime.ToString(StringDecoder.DecodeString("", 57859), invC)
    End Function
#End Region

End Class
