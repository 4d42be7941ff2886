Imports System.Collections.Generic
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

' The started site as a browser without scripts uses it: it opens pages and posts their forms back, fields and cookies kept.
Public Class Browser
    Private Shared ReadOnly Site As New Uri(If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/"))
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    Private url As Uri
    Public Html As String

    ' Opens the screen for a visit, signing in at the hospital through the sign-in page it is sent to.
    Public Sub New(ByVal query As String, Optional ByVal hospital As String = "H1")
        Open("InvestigationPackage.aspx?" & query)
        Post("txtHospital", hospital, "btnSignIn", "Sign in")
    End Sub

    Public Sub Open(ByVal path As String)
        Take(client.GetAsync(New Uri(Site, path)).Result)
    End Sub

    ' Posts the form with its fields as they stand, then the names and values given.
    Public Sub Post(ByVal ParamArray namesAndValues() As String)
        Dim fields As New Dictionary(Of String, String)
        For Each tag As Match In Regex.Matches(Html, "<input[^>]*>")
            Dim name As String = Attribute(tag.Value, "name")
            Dim type As String = Attribute(tag.Value, "type")
            If name = "" OrElse tag.Value.Contains("disabled=") OrElse {"submit", "image", "button"}.Contains(type) Then Continue For
            If type = "checkbox" Then
                If tag.Value.Contains("checked=") Then fields(name) = "on"
            Else
                fields(name) = Attribute(tag.Value, "value")
            End If
        Next
        For Each area As Match In Regex.Matches(Html, "<textarea[^>]*name=""([^""]*)""[^>]*>([^<]*)</textarea>")
            fields(area.Groups(1).Value) = WebUtility.HtmlDecode(area.Groups(2).Value).TrimStart(ChrW(13), ChrW(10))
        Next
        For Each list As Match In Regex.Matches(Html, "<select[^>]*name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim selected As Match = Regex.Match(list.Groups(2).Value, "<option selected=""selected""[^>]*>")
            fields(list.Groups(1).Value) = Attribute(If(selected.Success, selected, Regex.Match(list.Groups(2).Value, "<option[^>]*>")).Value, "value")
        Next
        For i As Integer = 0 To namesAndValues.Length - 1 Step 2
            fields(namesAndValues(i)) = namesAndValues(i + 1)
        Next
        Dim action As String = WebUtility.HtmlDecode(Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Take(client.PostAsync(New Uri(url, action), New FormUrlEncodedContent(fields)).Result)
    End Sub

    ' Clicks the image button of that name.
    Public Sub Click(ByVal button As String)
        Post(button & ".x", "5", button & ".y", "5")
    End Sub

    ' The name of the control in the grid row that holds the text.
    Public Function InRow(ByVal text As String, ByVal control As String) As String
        For Each row As String In Html.Split("<tr")
            Dim found As Match = Regex.Match(row, "name=""([^""]*\$" & control & ")""")
            If row.Contains(text) AndAlso found.Success Then Return found.Groups(1).Value
        Next
        Throw New Exception("No " & control & " in a row with " & text)
    End Function

    ' The rows of the item list that are shown, as "description status".
    Public Function Items() As List(Of String)
        Dim shown As New List(Of String)
        For Each row As String In Html.Split("<tr")
            Dim item As Match = Regex.Match(row, "id=""[^""]*divItem[^""]*""[^>]*>([^<]*)</div>")
            If row.Contains("hdnStatus") AndAlso item.Success Then shown.Add(item.Groups(1).Value & " " & Attribute(Regex.Match(row, "<input name=""[^""]*hdnStatus""[^>]*>").Value, "value"))
        Next
        Return shown
    End Function

    ' The text of the element with that id.
    Public Function Text(ByVal id As String) As String
        Return Regex.Match(Html, "id=""" & id & """[^>]*>([^<]*)<").Groups(1).Value.Trim()
    End Function

    Private Sub Take(ByVal response As HttpResponseMessage)
        url = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
        If Not response.IsSuccessStatusCode Then Throw New Exception(CInt(response.StatusCode) & " " & Html)
    End Sub

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(tag, "\s" & name & "=""([^""]*)""").Groups(1).Value)
    End Function
End Class
