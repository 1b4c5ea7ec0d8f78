Option Strict On
Option Explicit On


Partial Public Class UserAuthentication_login

    '''<summary>
    '''showtext 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents showtext As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''user_name 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents user_name As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''user_password 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents user_password As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btn_submit 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents btn_submit As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''regForm 控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''修改它需要将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents regForm As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Profile 属性。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''</remarks>
    Protected Shadows ReadOnly Property [Profile]() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance 属性。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''</remarks>
    Protected Shadows ReadOnly Property [ApplicationInstance]() As Global.System.Web.HttpApplication
        Get
            Return CType(Me.Context.ApplicationInstance, Global.System.Web.HttpApplication)
        End Get
    End Property
End Class
