' Drives the started example as a browser would: GET the page, then POST its form back with the
' enabled fields, the ticked boxes and the clicked button, and read the page that comes back.
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

Public Class Browser

    Private Shared ReadOnly strUrl As String = If(Environment.GetEnvironmentVariable("EXAMPLE_URL"), "http://127.0.0.1:8080/Default.aspx")
    Private ReadOnly objClient As New HttpClient()
    Private ReadOnly lstKeys As New List(Of String)
    Public Property Page As String

    ''' <summary> Opens the page; the first click sends the keys of voucher acmNo in the test year </summary>
    Public Sub New(ByVal parAcmNo As Integer)
        Page = Answer(objClient.GetAsync(strUrl).Result)
        lstKeys.AddRange({"TxtAcmYear", CStr(TestYear), "TxtAcmNo", CStr(parAcmNo), "TxtAcmNo1", "0",
                          "TxtAcpPayYear", CStr(TestYear), "TxtAcpPayNoPrv", "7", "TxtAcpPayNoNew", "8"})
    End Sub

    Public Const TestYear As Integer = 2099

    ''' <summary> Name of column parCol's control in grid row parRow (1 is the first) </summary>
    Public Shared Function Row(ByVal parRow As Integer, ByVal parCol As String) As String
        Return "UCDtl$GV_actPayDtlTrl$ctl" & (parRow + 1).ToString("00") & "$ctl_" & parCol
    End Function

    Private Shared Function Answer(ByVal parResponse As HttpResponseMessage) As String
        Dim strPage As String = parResponse.Content.ReadAsStringAsync().Result
        If Not parResponse.IsSuccessStatusCode Then Throw New Exception(strPage)
        Return strPage
    End Function

    Private Iterator Function Inputs() As IEnumerable(Of Dictionary(Of String, String))
        For Each objTag As Match In Regex.Matches(Page, "<input\b[^>]*>")
            Dim dicAttr As New Dictionary(Of String, String)
            For Each objAttr As Match In Regex.Matches(objTag.Value, "(\w+)=""([^""]*)""")
                dicAttr(objAttr.Groups(1).Value.ToLowerInvariant()) = WebUtility.HtmlDecode(objAttr.Groups(2).Value)
            Next
            If dicAttr.ContainsKey("name") Then Yield dicAttr
        Next
    End Function

    ''' <summary> Clicks the button after the changes, given as name, value, ...; a check box is ticked by "on" and cleared by Nothing </summary>
    Public Function Click(ByVal parButton As String, ParamArray parChanges As String()) As Browser
        Dim dicForm As New Dictionary(Of String, String)
        For Each dicInput In Inputs()
            Dim strType As String = If(dicInput.GetValueOrDefault("type"), "text")
            If dicInput.ContainsKey("disabled") OrElse strType = "submit" OrElse (strType = "checkbox" AndAlso Not dicInput.ContainsKey("checked")) Then Continue For
            dicForm(dicInput("name")) = If(dicInput.GetValueOrDefault("value"), If(strType = "checkbox", "on", ""))
        Next
        Dim lstChanges As List(Of String) = lstKeys.Concat(parChanges).ToList()
        lstKeys.Clear()
        For intChange As Integer = 0 To lstChanges.Count - 1 Step 2
            dicForm.Remove(lstChanges(intChange))
            If lstChanges(intChange + 1) IsNot Nothing Then dicForm(lstChanges(intChange)) = lstChanges(intChange + 1)
        Next
        dicForm(parButton) = "x"
        Page = Answer(objClient.PostAsync(strUrl, New FormUrlEncodedContent(dicForm)).Result)
        Return Me
    End Function

    ''' <summary> The value that the page shows in the field </summary>
    Public Function Value(ByVal parName As String) As String
        Return Inputs().Single(Function(dicInput) dicInput("name") = parName).GetValueOrDefault("value", "")
    End Function

    Public Function IsLocked(ByVal parName As String) As Boolean
        Return Inputs().Single(Function(dicInput) dicInput("name") = parName).ContainsKey("disabled")
    End Function

    Public Function RowCount() As Integer
        Return Inputs().Count(Function(dicInput) dicInput("name").EndsWith("$ctl_acdNo"))
    End Function

    Public Function Alerts() As String()
        Return (From objAlert As Match In Regex.Matches(Page, "alert\(""(.*?)""\);") Select objAlert.Groups(1).Value).ToArray()
    End Function

End Class
