Imports System

Partial Class UserAuthentication_login
    Inherits System.Web.UI.Page

    Protected Sub btn_submit_ServerClick(sender As Object, e As EventArgs) Handles btn_submit.ServerClick
        If user_name.Text = "" Or user_password.Text = "" Then
            showtext.InnerText = "请输入账号或者密码"
            showtext.Style.Clear()
        Else
            ' A failed check exits without setting any cookie, so a wrong password leaves the
            ' visitor logged out.
            If oath_user.checkUser(user_name.Text, user_password.Text) = False Then
                showtext.InnerText = "账号或密码错误"
                showtext.Style.Add("color", "red")
                Exit Sub
            Else
                Response.Cookies("dorvono_userinfo_username").Value = user_name.Text
                Response.Cookies("dorvono_userinfo_username").Expires = DateTime.Now.AddDays(3)
                ' The cookie holds the output of strEncrypt, not the plain password, and only this
                ' cookie is marked HttpOnly; both cookies last three days.
                Response.Cookies("dorvono_userinfo_userpass").Value = oath_enc.strEncrypt(user_password.Text)
                Response.Cookies("dorvono_userinfo_userpass").Expires = DateTime.Now.AddDays(3)
                Response.Cookies("dorvono_userinfo_userpass").HttpOnly = True
                ' A redir value the page does not accept, or none at all, sends the user to the
                ' parent folder instead.
                If Request.QueryString("redir") IsNot Nothing AndAlso IsLocalUrl(Request.QueryString("redir")) Then
                    Response.Redirect(Request.QueryString("redir"))
                Else
                    Response.Redirect("../")
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Accepts either an absolute http or https URL on the current request's host, or a relative
    ''' path.
    ''' </summary>
    Private Function IsLocalUrl(ByVal url As String) As Boolean
        If String.IsNullOrEmpty(url) Then Return False
        For Each c As Char In url
            If Char.IsControl(c) OrElse Char.IsWhiteSpace(c) Then Return False
        Next
        Dim u As Uri = Nothing
        ' Rooted paths such as "/account" skip this branch and are judged by the relative-path
        ' checks below.
        If Not url.StartsWith("/") AndAlso Uri.TryCreate(url, UriKind.Absolute, u) Then
            Return (u.Scheme = Uri.UriSchemeHttp OrElse u.Scheme = Uri.UriSchemeHttps) AndAlso
                String.Equals(u.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase)
        End If
        ' Protocol-relative forms like "//host" or backslash variants are rejected even though
        ' they begin like local paths.
        If url.StartsWith("//") OrElse url.StartsWith("/\") OrElse url.StartsWith("\") Then Return False
        Return Uri.TryCreate(url, UriKind.Relative, u)
    End Function

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Request.QueryString("action") IsNot Nothing Then
            If Request.QueryString("action") = "logout" Then
                ' Logout moves both cookies' expiry into the past so the browser discards them.
                Response.Cookies("dorvono_userinfo_username").Expires = DateTime.Now.AddDays(-1)
                Response.Cookies("dorvono_userinfo_userpass").Expires = DateTime.Now.AddDays(-1)
                Response.Redirect("../")
            End If
        End If


    End Sub

End Class
