Public Class oath_enc
    ' The password as the forms credentials in web.config keep it.
    Public Shared Function strEncrypt(str As String) As String
        Return FormsAuthentication.HashPasswordForStoringInConfigFile(str, "SHA1")
    End Function
End Class
