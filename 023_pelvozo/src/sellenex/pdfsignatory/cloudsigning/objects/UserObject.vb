' Plain property bag pairing a user's numeric ID with an email address.
Namespace sellenex.pdfsignatory.cloudsigning.objects
    Public Class UserObject
        Public Property ID As Integer
        Public Property email As String
    End Class
End Namespace
