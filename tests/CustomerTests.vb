''' <summary>
''' xUnit tests that sign in through Browser and drive the customers page as a user would: typing an
''' id, name, old loan code or NIC into CustID posts back, and the tests then read the shown values,
''' the enabled state of buttons and the rendered grids. Paging buttons step through a customer's
''' loans and referrers, and a search panel lists customers in a paged grid whose page count and
''' page size are chosen by postbacks. Each test starts a fresh session through SignIn, so none
''' depends on another's state. The expected values are fixed strings, so they hold only for the
''' seeded customers, loans and payments they name.
''' </summary>
Public Class CustomerTests
    ''' <summary>
    ''' Signs in as the given user, CLERK1 by default, then sets CustID and posts back as its
    ''' onchange does, so the page comes back with that customer loaded.
    ''' </summary>
    Private Shared Function Customer(ByVal id As String, Optional ByVal user As String = "CLERK1", Optional ByVal password As String = "secret") As Browser
        Dim b As Browser = Browser.SignIn(user, password)
        b.Change("CustID", id)
        Return b
    End Function

    <Fact>
    Public Sub CustomerIdInAnyCaseShowsCustomerFirstLoanReferrerScheduleAndPayments()
        ' The id is typed in lower case, yet the next asserts expect it back as C001.
        Dim b As Browser = Customer("c001")
        Assert.Equal("", b.Value("errTxt"))
        Assert.Equal("C001", b.Value("CustID"))
        Assert.Equal("Tan Ah Kow", b.Value("CustName"))
        Assert.Equal("Kow", b.Value("CustNickName"))
        ' Carriage returns are removed so the address lines compare the same whether the textarea
        ' breaks lines with CRLF or LF.
        Assert.Equal("1 Jalan Satu" & vbLf & "Taman Dua" & vbLf & "Kuala Lumpur", b.Value("CustAdd1").Replace(vbCr, ""))
        ' The trailing space comes from an empty CustHP2 joined as the fourth value.
        Assert.Equal("03-1111 03-2222 012-333 ", String.Join(" ", b.Value("CustTel1"), b.Value("CustTel2"), b.Value("CustHP1"), b.Value("CustHP2")))
        Assert.Contains("href=""/photo/c001.jpg""", b.Html)
        Assert.Equal("KL 02-11-2026 L001 10,000.00 9,500.00 8,345.50 12 PL ACTIVE OLD1", String.Join(" ", {"CompCode", "TrxDate", "LoanID", "LoanAmt", "PayOutAmt", "LoanBal", "LoanTerm", "LoanTypeID", "LoanGroupID", "OldLoanCode"}.Select(Function(id) b.Value(id))))
        Assert.Equal("first memo|m2|m3|m4|m5", Regex.Replace(b.Value("Remarks"), "\r?\n", "|"))
        Assert.Equal("1 of 2", b.Value("ItmNo") & " of " & b.Value("LoanRec"))
        Assert.Equal("Ahmad 700101-01-1111 2,500.00 1 of 2", String.Join(" ", b.Value("RefererName"), b.Value("RefererNIC"), b.Value("RefererCompIncome"), b.Value("RefItmNo"), "of", b.Value("RefRec")))
        ' (?s) lets .* span lines, and the order requires the schedule grid's dates to come before
        ' the payment grid's P001 row.
        Assert.Matches("(?s)id=""SchDG"".*02-12-2026.*02-01-2027.*id=""PaymentRecordDG"".*P001.*01-12-2026", b.Html)
    End Sub

    <Fact>
    Public Sub SpecialUserSeesLoanAmt2()
        ' For BOSS1 the same first loan shows 11,000.50, where CLERK1 sees 10,000.00.
        Assert.Equal("11,000.50", Customer("C001", "BOSS1", "boss").Value("LoanAmt"))
    End Sub

    <Fact>
    Public Sub OldLoanCodeShowsCustomerAtThatLoanAndNicShowsCustomer()
        ' An old loan code opens the customer at the loan carrying it: OLD2 lands on L002, the
        ' second loan.
        Dim b As Browser = Customer("OLD2")
        Assert.Equal("C001 L002 2", String.Join(" ", b.Value("CustID"), b.Value("LoanID"), b.Value("ItmNo")))
        b = Customer("800101-01-1234")
        Assert.Equal("C001 Tan Ah Kow L001", String.Join(" ", b.Value("CustID"), b.Value("CustName"), b.Value("LoanID")))
    End Sub

    <Fact>
    Public Sub NextAndPreviousLoanAndReferrerStopAtTheEnds()
        Dim b As Browser = Customer("C001")
        ' On the first loan the back button is disabled, and after Button3 moves to the second and
        ' last loan the forward button is disabled too.
        Assert.False(b.Enabled("Button2"))
        b.Click("Button3")
        Assert.Equal("L002 2 3,500.00", String.Join(" ", b.Value("LoanID"), b.Value("ItmNo"), b.Value("LoanAmt")))
        Assert.Matches("(?s)id=""SchDG"".*20-12-2026", b.Html)
        Assert.False(b.Enabled("Button3"))
        b.Click("Button2")
        Assert.Equal("L001", b.Value("LoanID"))
        Assert.False(b.Enabled("RefBackBtn"))
        b.Click("RefForwBtn")
        Assert.Equal("Bakar 2", b.Value("RefererName") & " " & b.Value("RefItmNo"))
        Assert.False(b.Enabled("RefForwBtn"))
        b.Click("RefBackBtn")
        Assert.Equal("Ahmad", b.Value("RefererName"))
    End Sub

    <Fact>
    Public Sub UnknownCustomerAndCustomerWithoutLoan()
        Dim b As Browser = Customer("C001")
        ' The page is cleared first so that the unknown id is entered from an empty form.
        b.Click("Button4")
        b.Change("CustID", "ZZZ")
        Assert.Equal("Customer not found", b.Value("errTxt"))
        Assert.Equal("||", b.Value("CustID") & "|" & b.Value("CustName") & "|" & b.Value("LoanID"))
        b = Customer("C002")
        Assert.Equal("Customer have no loan", b.Value("errTxt"))
        Assert.Equal("Lim Mei Ling|", b.Value("CustName") & "|" & b.Value("LoanID"))
        ' C101 has no nickname, so the join shows two bars with nothing between them.
        b = Customer("C101")
        Assert.Equal("Lee Ali||Customer have no loan", b.Value("CustName") & "|" & b.Value("CustNickName") & "|" & b.Value("errTxt"))
    End Sub

    <Fact>
    Public Sub ClearEmptiesCustomerLoanReferrerAndGrids()
        Dim b As Browser = Customer("C001")
        b.Click("Button4")
        ' Five empty values joined by bars give exactly four bars.
        Assert.Equal("||||", String.Join("|", {"CustID", "CustName", "LoanID", "RefererName", "errTxt"}.Select(Function(id) b.Value(id))))
        Assert.DoesNotContain("P001", b.Html)
        Assert.True(b.Enabled("CustID"))
    End Sub

    ''' <summary>
    ''' BtnCustSearch opens the search panel, and BtnSearch runs the search for the given text.
    ''' </summary>
    Private Shared Function Search(ByVal text As String) As Browser
        Dim b As Browser = Browser.SignIn("CLERK1", "secret")
        b.Click("BtnCustSearch")
        b.Fields("txtSearch") = text
        b.Click("BtnSearch")
        Return b
    End Function

    Private Shared Function Names(ByVal b As Browser) As String
        Return String.Join(",", Regex.Matches(b.Html, "<td>(Lee \w+)</td>").Select(Function(m) m.Groups(1).Value))
    End Function

    <Fact>
    Public Sub SearchFillsGridPagesAndTitle()
        Dim b As Browser = Search("Lee")
        Assert.Matches("(?s)<th[^>]*>#</th>.*Customer ID</th>.*Name</th>.*New IC</th>.*Date</th>.*Total Loan</th>.*Balance</th>", b.Html)
        ' Tabs and line breaks are stripped so that the row's cells compare as one string,
        ' whatever the markup's layout.
        Assert.Matches("<td>C101</td><td>Lee Ali</td><td>900101-01-0001</td><td>01-10-2026</td><td>1,000.00</td><td>500.00</td>", b.Html.Replace(vbCr, "").Replace(vbLf, "").Replace(vbTab, ""))
        ' 12 rows match Lee but only 10 are shown, which yields two pages in ddPage and the count
        ' 12 in the title.
        Assert.Equal(10, Regex.Matches(b.Html, "<td>Lee \w+</td>").Count)
        Assert.Equal({"1", "2"}, b.Options("ddPage"))
        Assert.Matches("<title>\s*12 search result for \(Lee\) 12\s*</title>", b.Html)
        b.Fields("txtSearch") = ""
        b.Click("BtnSearch")
        Assert.DoesNotContain("search result for ()", b.Html)
        ' The quote and percent sign in the search text must give the no-result message and an
        ' empty error, not a database error.
        b = Search("x'yz%")
        Assert.Equal("no result for (x'yz%)", b.Value("lblNoResult"))
        Assert.Equal("", b.Value("errTxt"))
    End Sub

    <Fact>
    Public Sub OtherPageAndPageSizeShowMatchingRows()
        Dim b As Browser = Search("Lee")
        b.Change("ddPage", "2")
        ' Page 2 holds the remaining 2 of the 12 rows: 12 − 10 = 2.
        Assert.Equal("Lee Kumar,Lee Lina", Names(b))
        b.Change("PageControl", "20")
        Assert.Equal(12, Regex.Matches(b.Html, "<td>Lee \w+</td>").Count)
        b = Search("Yap")
        b.Change("PageControl", "20")
        ' With 20 rows a page, three pages with exactly one row on the last mean 41 rows match
        ' Yap: 20 + 20 + 1.
        Assert.Equal({"1", "2", "3"}, b.Options("ddPage"))
        b.Change("ddPage", "3")
        Assert.Equal(1, Regex.Matches(b.Html, "<td>Yap \d+</td>").Count)
    End Sub

    <Fact>
    Public Sub SelectOnRowLoadsCustomerAndClosesPanel()
        Dim b As Browser = Search("Lee Bala")
        ' Select$0 is the GridView argument for the Select command on the first row.
        b.PostBack("GV1", "Select$0")
        Assert.Equal("C102 Lee Bala", b.Value("CustID") & " " & b.Value("CustName"))
        ' With the panel closed, the search box is no longer rendered.
        Assert.DoesNotContain("txtSearch", b.Html)
    End Sub

    <Fact>
    Public Sub WithoutSignInAndAfterLogoutCustomersSendsToLogin()
        Dim b As New Browser
        b.Open("customers.aspx")
        ' HttpClient follows the redirect, so Url is the login page rather than customers.aspx.
        Assert.Equal("/login.aspx", b.Url.AbsolutePath)
        b = Browser.SignIn("CLERK1", "secret")
        b.Open("logout.aspx")
        Assert.Contains("signed out", b.Html)
        b.Open("customers.aspx")
        Assert.Equal("/login.aspx", b.Url.AbsolutePath)
    End Sub
End Class
