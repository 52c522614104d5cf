' Stand-in for the maker's library MyWebTools, which can't be had: only what the controls use.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace MyWebTools

    Public Class ObjCtrlTool

        ''' <summary> The control of that ID inside the container, letter case aside; Nothing when there is none </summary>
        Friend Shared Function FindCtrl(ByVal parContainer As Control, ByVal parID As String) As Control
            For Each objCtrl As Control In parContainer.Controls
                If String.Equals(objCtrl.ID, parID, StringComparison.OrdinalIgnoreCase) Then Return objCtrl
                If Not TypeOf objCtrl Is INamingContainer Then
                    Dim objFound As Control = FindCtrl(objCtrl, parID)
                    If objFound IsNot Nothing Then Return objFound
                End If
            Next
            Return Nothing
        End Function

        ''' <summary> The value of the control of that ID: a text, a hidden value or a check; Nothing when there is none </summary>
        Public Shared Function GetCtrlVal(ByVal parContainer As Control, ByVal parID As String) As Object
            Dim objCtrl As Control = FindCtrl(parContainer, parID)
            If TypeOf objCtrl Is CheckBox Then Return DirectCast(objCtrl, CheckBox).Checked
            If TypeOf objCtrl Is HtmlInputCheckBox Then Return DirectCast(objCtrl, HtmlInputCheckBox).Checked
            If TypeOf objCtrl Is ITextControl Then Return DirectCast(objCtrl, ITextControl).Text
            If TypeOf objCtrl Is HtmlInputControl Then Return DirectCast(objCtrl, HtmlInputControl).Value
            Return Nothing
        End Function

        ''' <summary> Puts the value as text into the control of that ID, if there is one </summary>
        Public Shared Sub SetCtrlVal(ByVal parContainer As Control, ByVal parID As String, ByVal parValue As Object)
            Dim objCtrl As Control = FindCtrl(parContainer, parID)
            Dim strValue As String = Convert.ToString(parValue)
            If TypeOf objCtrl Is ITextControl Then
                DirectCast(objCtrl, ITextControl).Text = strValue
            ElseIf TypeOf objCtrl Is HtmlInputControl Then
                DirectCast(objCtrl, HtmlInputControl).Value = strValue
            End If
        End Sub

        ''' <summary> Enables or locks a control that can be locked; hidden inputs and literals are left alone </summary>
        Public Shared Sub SetCtrlEnabled(ByVal parCtrl As Control, ByVal parEnabled As Boolean)
            If TypeOf parCtrl Is WebControl Then DirectCast(parCtrl, WebControl).Enabled = parEnabled
        End Sub

        Public Shared Sub SetCtrlEnabled(ByVal parContainer As Control, ByVal parID As String, ByVal parEnabled As Boolean)
            SetCtrlEnabled(FindCtrl(parContainer, parID), parEnabled)
        End Sub

    End Class

    Public Class WebMsgBox

        ''' <summary> Shows the message as a browser alert on the page being answered </summary>
        Public Shared Sub Show(ByVal parMessage As String)
            Dim objPage As Page = DirectCast(HttpContext.Current.Handler, Page)
            objPage.ClientScript.RegisterStartupScript(GetType(WebMsgBox), "WebMsgBox" & parMessage,
                "alert(" & HttpUtility.JavaScriptStringEncode(parMessage, True) & ");", True)
        End Sub

    End Class

    Public Class GridViewTool

        ''' <summary> A grid with no rows still shows its header </summary>
        Public Shared Sub EmptyGridShowHeader(ByVal parGrid As GridView)
            If parGrid.Rows.Count = 0 AndAlso Not parGrid.ShowHeaderWhenEmpty Then
                parGrid.ShowHeaderWhenEmpty = True
                parGrid.DataBind()
            End If
        End Sub

    End Class

End Namespace
