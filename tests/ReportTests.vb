''' <summary>
''' Reports signs in and opens reportmain.aspx, then tests pick report and combo values, move codes
''' between source lists and their get lists, and click buttons. Printing moves to report.aspx,
''' whose flattened text lets name, title, formula and parameters be matched as substrings. Refused
''' prints stay on reportmain.aspx with a message in lblErrmsg.
''' </summary>
Public Class ReportTests
    ''' <summary>
    ''' Defaults to BOSS1, which the visibility test expects to see all company codes like ADMIN.
    ''' </summary>
    Private Shared Function Reports(Optional ByVal user As String = "BOSS1", Optional ByVal password As String = "boss") As Browser
        Dim b As Browser = Browser.SignIn(user, password)
        b.Open("reportmain.aspx")
        Return b
    End Function

    ''' <summary>
    ''' Selects one code and moves it with BtnIn, so it leaves the source list and appears in its
    ''' get list.
    ''' </summary>
    Private Shared Sub MoveIn(ByVal b As Browser, ByVal list As String, ByVal code As String)
        b.Fields(list) = code
        b.Click("BtnIn")
    End Sub

    ' The page's text with tags dropped and white space folded.
    Private Shared Function Text(ByVal b As Browser) As String
        ' Tags become a space rather than nothing so adjacent texts stay apart, and every
        ' whitespace run folds to one space, which is why expected strings end in a space.
        Return Regex.Replace(WebUtility.HtmlDecode(Regex.Replace(b.Html, "<[^>]*>", " ")), "\s+", " ")
    End Function

    <Fact>
    Public Sub AdminLevelSeesEveryCompanyAndClerkOnlyHisOwn()
        For Each user As String() In {New String() {"BOSS1", "boss"}, New String() {"ADMIN", "adminpassword"}}
            Dim admin As Browser = Reports(user(0), user(1))
            Assert.Equal({"JB", "KL", "PG"}, admin.Options("List1"))
            Assert.True(admin.Enabled("BtnIn"))
        Next
        ' The clerk sees only KL with all four move buttons disabled, but BtnIn is enabled again
        ' once the combo switches to loan types.
        Dim b As Browser = Reports("CLERK1", "secret")
        Assert.Equal("Customers", b.Value("LblReport"))
        Assert.Equal({"KL"}, b.Options("List1"))
        Assert.False(b.Enabled("BtnIn") Or b.Enabled("BtnInAll") Or b.Enabled("BtnOut") Or b.Enabled("BtnOutAll"))
        b.Change("ListCombo", "{LoanMast.LoanTypeID}")
        Assert.Equal({"HP", "PL"}, b.Options("List2"))
        Assert.True(b.Enabled("BtnIn"))
    End Sub

    <Fact>
    Public Sub AnotherReportReloadsListsAndClearsChoicesAndDueDateHasOneBox()
        Dim b As Browser = Reports()
        MoveIn(b, "List1", "KL")
        b.Fields("DateFrom") = "01-11-2026"
        ' Switching to Loan.rpt reloads List1 in full, empties getList1 and clears DateFrom, so
        ' choices do not carry between reports.
        b.Change("CRReport", "Loan.rpt")
        Assert.Equal("Loans", b.Value("LblReport"))
        Assert.Equal({"JB", "KL", "PG"}, b.Options("List1"))
        Assert.Empty(b.Options("getList1"))
        Assert.Equal("", b.Value("DateFrom"))
        b.Change("CRReport", "DueDate.rpt")
        Assert.Equal("Due Date", b.Value("lblFromDate"))
        ' For DueDate.rpt the To box and label are not rendered at all.
        Assert.DoesNotContain("DateTo", b.Html)
        Assert.DoesNotContain("lblToDate", b.Html)
    End Sub

    <Fact>
    Public Sub CategoryShowsItsViewAndCodesMoveBetweenLists()
        Dim b As Browser = Reports()
        b.Change("ListCombo", "{LoanMast.LoanTypeID}")
        ' Only the list for the current combo choice is rendered.
        Assert.DoesNotContain("List1", b.Html)
        MoveIn(b, "List2", "HP")
        Assert.Equal({"PL"}, b.Options("List2"))
        Assert.Equal({"HP"}, b.Options("getList2"))
        b.Click("BtnInAll")
        Assert.Empty(b.Options("List2"))
        Assert.Equal({"HP", "PL"}, b.Options("getList2"))
        b.Fields("getList2") = "HP"
        b.Click("BtnOut")
        Assert.Equal({"HP"}, b.Options("List2"))
        b.Click("BtnOutAll")
        Assert.Equal({"HP", "PL"}, b.Options("List2"))
        Assert.Empty(b.Options("getList2"))
    End Sub

    <Fact>
    Public Sub PrintShowsReportWithTitleAndFormula()
        Dim b As Browser = Reports()
        b.Click("BtnInAll")
        b.Change("ListCombo", "{LoanMast.LoanTypeID}")
        MoveIn(b, "List2", "PL")
        b.Fields("IDFrom") = "C001"
        b.Fields("IDTo") = "C100"
        b.Fields("DateFrom") = "1-11-2026"
        b.Fields("DateTo") = "30-11-2026"
        b.Click("BtnPrint")
        Assert.Equal("/report.aspx", b.Url.AbsolutePath)
        Dim page As String = Text(b)
        Assert.Contains("Report: Customer.rpt ", page)
        ' DateFrom 1-11-2026 appears padded as 01-11-2026; in the formula it starts at 00, 00, 00
        ' while DateTo ends at 23, 59, 59, covering the whole last day. Company codes chosen
        ' before switching views still count.
        Assert.Contains("Title: From 01-11-2026 to 30-11-2026 From C001 - C100 (Company Code - JB,KL,PG) (Loan Type - PL) ", page)
        Assert.Contains("Selection formula: {CustMast.TrxDate} >= DateTime (2026, 11, 01, 00, 00, 00) and {CustMast.TrxDate} <= DateTime (2026, 11, 30, 23, 59, 59) and {CustMast.CustID} >= 'C001' and {CustMast.CustID} <= 'C100' and ({LoanMast.CompCode} = 'JB' or {LoanMast.CompCode} = 'KL' or {LoanMast.CompCode} = 'PG' ) and ({LoanMast.LoanTypeID} = 'PL' ) ", page)
        Assert.DoesNotContain("Parameter", page)
    End Sub

    <Fact>
    Public Sub PrintWithRaceAndAreaCodePutsTheirGroupsInTheFormula()
        Dim b As Browser = Reports()
        b.Change("ListCombo", "{CustMast.CustRaceID}")
        MoveIn(b, "List6", "MAL")
        b.Change("ListCombo", "{CustMast.AreaCode}")
        b.Click("BtnInAll")
        b.Click("BtnPrint")
        Dim page As String = Text(b)
        ' Codes inside one group are joined with or, and the groups with and.
        Assert.Contains("Title: (Race - MAL) (Area Code - A01,A02) ", page)
        Assert.Contains("Selection formula: ({CustMast.CustRaceID} = 'MAL' ) and ({CustMast.AreaCode} = 'A01' or {CustMast.AreaCode} = 'A02' ) ", page)
    End Sub

    <Fact>
    Public Sub DueDateReportPassesTheDueDateParameter()
        Dim b As Browser = Reports()
        b.Change("CRReport", "DueDate.rpt")
        b.Fields("DateFrom") = "01-12-2026"
        b.Click("BtnPrint")
        Dim page As String = Text(b)
        Assert.Contains("Report: DueDate.rpt ", page)
        ' The due date goes out as a parameter in day/month/year form, and no DateTime clause
        ' appears in the formula.
        Assert.Contains("Parameter DueDate: 01/12/2026 ", page)
        Assert.Contains("Selection formula: ", page)
        Assert.DoesNotContain("DateTime", page)
    End Sub

    <Fact>
    Public Sub PrintRefusesBadDateMissingDueDateAndForgedField()
        Dim b As Browser = Reports()
        ' 31-02-2026 is not a real day, so the print stops with Invalid From Date.
        b.Fields("DateFrom") = "31-02-2026"
        b.Click("BtnPrint")
        Assert.Equal("Invalid From Date", b.Value("lblErrmsg"))
        b.Fields("DateFrom") = ""
        b.Fields("IDFrom") = "C001"
        ' DataID gets a field name followed by extra text, and the page answers Invalid report
        ' field.
        b.Fields("DataID") = "{CustMast.CustID} or 1=1"
        b.Click("BtnPrint")
        Assert.Equal("Invalid report field", b.Value("lblErrmsg"))
        b.Change("CRReport", "DueDate.rpt")
        b.Click("BtnPrint")
        Assert.Equal("Due Date is require", b.Value("lblErrmsg"))
        Assert.Equal("/reportmain.aspx", b.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub WithoutSignInReportPagesSendToLogin()
        ' A fresh Browser has no sign-in, so both report pages redirect to login.aspx.
        Dim b As New Browser
        b.Open("reportmain.aspx")
        Assert.Equal("/login.aspx", b.Url.AbsolutePath)
        b.Open("report.aspx")
        Assert.Equal("/login.aspx", b.Url.AbsolutePath)
    End Sub
End Class
