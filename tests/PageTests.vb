' Drives the page served by ./start over HTTP as a browser does; the tests' bills come from bills.sql.
Public Class PageTests
    ''' <summary>
    ''' Targets the local server on the port given in PORT, or on 8080 when that variable is unset.
    ''' </summary>
    Private Shared ReadOnly Site As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("PORT"), "8080") & "/"
    ''' <summary>
    ''' The cookie container keeps the session cookie between requests, so a test stays signed in
    ''' after SignIn.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    Private html As String

    Public Sub New()
        ' Resolves the repository root as four directories above the test output folder.
        Dim root As String = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "../../../.."))
        ' Reloads the seed bills into the site's database and waits for sqlite3 to finish, so each
        ' test sees the same rows.
        Diagnostics.Process.Start("sqlite3", {root & "/src/App_Data/cas.db", ".read '" & root & "/tests/bills.sql'"}).WaitForExit()
    End Sub

    Private Sub SignIn(Optional ByVal query As String = "")
        ' HttpClient follows the login redirect to the ReturnUrl, so html ends up as the
        ' reimbursement page itself, with any query such as ?Type=R passed on.
        html = client.GetStringAsync(Site & "Login.aspx?user=tester&ReturnUrl=" & Uri.EscapeDataString("/insurance_reimbursment.aspx" & query)).Result
    End Sub

    ' The form's fields as the browser would post them.
    Private Function FormInputs() As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(html, "<input [^>]*>")
            Dim name As Match = Regex.Match(input.Value, " name=""([^""]*)""")
            ' Submit buttons are left out so that only the button the caller names is posted as
            ' clicked.
            If name.Success AndAlso Not input.Value.Contains("type=""submit""") Then
                form(name.Groups(1).Value) = WebUtility.HtmlDecode(Regex.Match(input.Value, " value=""([^""]*)""").Groups(1).Value)
            End If
        Next
        ' The bill type is a select rather than an input, so its value comes from the selected
        ' option. When no option is selected, the failed match gives an empty string.
        form("txtBilltype") = Regex.Match(html, "<option selected=""selected"" value=""([^""]*)""").Groups(1).Value
        Return form
    End Function

    Private Sub Post(ByVal query As String, ByVal ParamArray fields() As String)
        Dim form As Dictionary(Of String, String) = FormInputs()
        For Each field As String In fields
            ' Each field is written as "name=value". A value must not contain '=', because only
            ' the text before a second '=' is kept.
            form(field.Split("="c)(0)) = field.Split("="c)(1)
        Next
        ' Posting every field, including the hidden view state, makes the server treat this as a
        ' postback of the page just fetched.
        html = client.PostAsync(Site & "insurance_reimbursment.aspx" & query, New FormUrlEncodedContent(form)).Result.Content.ReadAsStringAsync().Result
    End Sub

    Private Sub Search(ByVal ParamArray fields() As String)
        ' Adding the button's name is what makes the server run the search click.
        Post("", fields.Append("btnPatientSearch=Search").ToArray())
    End Sub

    Private Function BillNumbers() As String()
        ' A result row starts with a numeric cell followed by a six-digit bill number. The numbers
        ' are returned in page order, so the tests check sorting too.
        Return Regex.Matches(html, "<td>\d+</td><td>(\d{6})</td>").Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub OpeningThePageWithoutSignInEndsAtTheSignIn()
        Dim response As HttpResponseMessage = client.GetAsync(Site & "insurance_reimbursment.aspx").Result
        Assert.Equal("/Login.aspx", response.RequestMessage.RequestUri.AbsolutePath)
        ' The return address is URL-encoded with a lowercase %2f.
        Assert.Equal("?ReturnUrl=%2finsurance_reimbursment.aspx", response.RequestMessage.RequestUri.Query)
    End Sub

    <Theory>
    <InlineData("advance", "advance", "H01")>
    <InlineData("elsewhere", "", "")>
    Public Sub OpeningThePageKeepsAKnownFromAndItsHoCode(ByVal from As String, ByVal keptFrom As String, ByVal keptHoCode As String)
        SignIn("?from=" & from & "&HoCode=H01")
        ' Only "advance" is kept, together with its HoCode. Any other value leaves both hidden
        ' fields empty.
        Assert.Equal(keptFrom, FormInputs()("hdnfrom"))
        Assert.Equal(keptHoCode, FormInputs()("hdnhocode"))
    End Sub

    <Fact>
    Public Sub SearchListsTheBillsToRequestOfThoseDays()
        SignIn()
        Search("txtBilldatefrom=01/01/2001", "txtBilldateTo=31/01/2001")
        Assert.Equal({"000007", "000008", "000009"}, BillNumbers())
        Assert.Contains("<td>01/01/2001</td><td>P000012</td><td>RAHUL KUMAR</td><td>Star Health</td><td>Billing</td><td>1500.00</td>", html)
        Assert.Contains("<td>Pharmacy</td><td>250.50</td>", html)
        Assert.Contains("<td>OP Consolidate</td>", html)
        Assert.Contains("<td>U1001</td>", html)
    End Sub

    <Fact>
    Public Sub SearchOfTypeRListsBillsWhateverTheirStatus()
        SignIn("?Type=R")
        Post("?Type=R", "txtBilldatefrom=01/01/2001", "txtBilldateTo=31/01/2001", "btnPatientSearch=Search")
        ' Type=R adds bill 000010, which the plain search leaves out.
        Assert.Equal({"000007", "000008", "000010", "000009"}, BillNumbers())
    End Sub

    <Theory>
    <InlineData("txtPatientID", "12", "P000012", "000007")>
    <InlineData("txtbillno", "7", "000007", "000007")>
    <InlineData("txtBilltype", "PBL", "PBL", "000008")>
    <InlineData("txtPatientName", "menon", "menon", "000008,000009")>
    Public Sub EachCriterionNarrowsTheSearch(ByVal field As String, ByVal typed As String, ByVal shown As String, ByVal bills As String)
        SignIn()
        Search("txtBilldatefrom=01/01/2001", "txtBilldateTo=31/01/2001", field & "=" & typed)
        Assert.Equal(bills.Split(","c), BillNumbers())
        ' Typed values come back in stored form, for example patient 12 as P000012 and bill 7 as
        ' 000007.
        Assert.Equal(shown, FormInputs()(field))
    End Sub

    <Theory>
    <InlineData("", "31/01/2001", "Please enter bill from date")>
    <InlineData("01/01/2001", "", "Please enter bill to date")>
    <InlineData("31/01/2001", "01/01/2001", "From date should not be greater than to date")>
    <InlineData("01/01/1990", "31/01/1990", "No patient found in given criteria")>
    Public Sub ASearchThatCannotBeMadeWarns(ByVal fromDate As String, ByVal toDate As String, ByVal warning As String)
        SignIn()
        Search("txtBilldatefrom=" & fromDate, "txtBilldateTo=" & toDate)
        Assert.Contains("ShowError('Warning','" & warning, html)
        Assert.Empty(BillNumbers())
    End Sub

    <Fact>
    Public Sub PagingShowsTheNextPage()
        SignIn()
        ' hidHeight=2 gives pages of two rows, so the three January bills span two pages.
        Search("txtBilldatefrom=01/01/2001", "txtBilldateTo=31/01/2001", "hidHeight=2")
        Assert.Equal({"000007", "000008"}, BillNumbers())
        ' Sets the event target and argument as the grid's pager link would, asking for page 2.
        Post("", "__EVENTTARGET=grdPatients", "__EVENTARGUMENT=Page$2")
        Assert.Equal({"000009"}, BillNumbers())
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheSearch()
        SignIn()
        Search("txtBilldatefrom=01/01/2001", "txtBilldateTo=31/01/2001", "txtPatientID=12", "txtPatientName=kumar", "txtbillno=7", "txtBilltype=BIL")
        Assert.Equal({"000007"}, BillNumbers())
        Post("", "__EVENTTARGET=btnClear")
        For Each field As String In {"txtBilldatefrom", "txtBilldateTo", "txtPatientID", "txtPatientName", "txtbillno"}
            Assert.Equal("", FormInputs()(field))
        Next
        Assert.Contains("<option selected=""selected"" value="""">--Select--</option>", html)
        Assert.Empty(BillNumbers())
    End Sub
End Class
