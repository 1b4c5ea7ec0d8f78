Public Class oath_user
    ' The users are the forms credentials in web.config.
    Public Shared Function checkUser(username As String, password As String) As Boolean
        Return FormsAuthentication.Authenticate(username, password)
    End Function
End Class
