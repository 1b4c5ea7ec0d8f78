<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="login.aspx.vb" Inherits="UserAuthentication_login" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>登录</title></head>
<body>
    <form id="regForm" runat="server">
        <p id="showtext" runat="server"></p>
        <p>账号：<asp:TextBox ID="user_name" runat="server" /></p>
        <p>密码：<asp:TextBox ID="user_password" runat="server" TextMode="Password" /></p>
        <button id="btn_submit" runat="server" type="submit">登录</button>
    </form>
</body>
</html>
