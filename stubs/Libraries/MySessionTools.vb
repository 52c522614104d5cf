' Stand-in for the maker's library MySessionTools, which can't be had: only what the controls use.
Imports System.Web

Namespace MySessionTools

    ''' <summary> Values of the login, kept in the ASP.NET session </summary>
    Public Class SessionManager

        ''' <summary> 預設年度 </summary>
        Public Shared Property Default_Year() As String
            Get
                Return CStr(HttpContext.Current.Session("Default_Year"))
            End Get
            Set(ByVal value As String)
                HttpContext.Current.Session("Default_Year") = value
            End Set
        End Property

        ''' <summary> 登入使用者名稱 </summary>
        Public Shared Property Login_UserName() As String
            Get
                Return CStr(HttpContext.Current.Session("Login_UserName"))
            End Get
            Set(ByVal value As String)
                HttpContext.Current.Session("Login_UserName") = value
            End Set
        End Property

    End Class

End Namespace
