' Shows one customer's details, loans, repayment schedule, payments and referrers, and offers a
' paged search to pick a customer. GetCust is the hub: CheckLoanID turns the typed key into a
' customer ID, then the customer, loan and referrer rows are filled into the shared myDataSet and
' shown one row at a time by 1-based position. Because a new page instance serves each request,
' positions and counts are kept in the ItmNo/LoanRec and RefItmNo/RefRec boxes, and the navigation
' handlers re-query before indexing. The search panel works in two steps: GetAllRecord counts
' matches and builds the page list, then GetRecord binds the rows between txtPageControlFrom and
' txtPageControlTo.
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web.UI.WebControls

Public Class customers
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Read once per page instance from the ConnectionString app setting; ToString throws if that
    ''' key is absent.
    ''' </summary>
    Dim cString As String = System.Configuration.ConfigurationSettings.AppSettings("ConnectionString").ToString
    Private myConnection As SqlConnection
    Private mySqlDataAdapter As SqlDataAdapter
    Private mySqlDataAdapter2 As SqlDataAdapter
    Private mySqlDataAdapter3 As SqlDataAdapter
    Private SelectCmdString As String
    ''' <summary>
    ''' Shared by every retrieval method in one request. Each Fill adds a named table (CustMast,
    ''' LoanMast, SchMast, PaymentMast, RefererMast, TempLoanID) that the display methods then index
    ''' by row.
    ''' </summary>
    Private myDataSet As New DataSet
    ''' <summary>
    ''' Itm is the 1-based loan position shown; RItm is the referrer position used by the referrer
    ''' buttons.
    ''' </summary>
    Dim Itm As Integer
    Dim RItm As Integer
    ''' <summary>
    ''' Set to an old loan code that GetCust must seek among the customer's loans;
    ''' RetrieveLoanRecord empties it once the matching loan is displayed.
    ''' </summary>
    Dim TmpOldLoanCode As String = ""

    Protected WithEvents txtSearch As System.Web.UI.WebControls.TextBox
    Protected WithEvents BtnSearch As System.Web.UI.WebControls.Button
    Protected WithEvents txtMaxRecord As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddPage As System.Web.UI.WebControls.DropDownList
    Protected WithEvents PageControl As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtPageControlFrom As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPageControlTo As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtCurrPage As System.Web.UI.WebControls.TextBox
    Protected WithEvents GV1 As System.Web.UI.WebControls.GridView
    Protected WithEvents lblNoResult As System.Web.UI.WebControls.Label
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    Protected WithEvents CustID As System.Web.UI.WebControls.TextBox
    Protected WithEvents Button4 As System.Web.UI.WebControls.Button
    Protected WithEvents BtnCustSearch As System.Web.UI.WebControls.Button
    Protected WithEvents CustName As System.Web.UI.WebControls.TextBox
    Protected WithEvents CustNickName As System.Web.UI.WebControls.TextBox
    Protected WithEvents CustAdd1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents CustTel1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents CustTel2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents CustHP1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents CustHP2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents errTxt As System.Web.UI.WebControls.Label
    Protected WithEvents ItmNo As System.Web.UI.WebControls.TextBox
    Protected WithEvents LoanRec As System.Web.UI.WebControls.TextBox
    Protected WithEvents Button2 As System.Web.UI.WebControls.Button
    Protected WithEvents Button3 As System.Web.UI.WebControls.Button
    Protected WithEvents LoanAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents CompCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents PayOutAmt As System.Web.UI.WebControls.TextBox
    Protected WithEvents TrxDate As System.Web.UI.WebControls.TextBox
    Protected WithEvents LoanTerm As System.Web.UI.WebControls.TextBox
    Protected WithEvents LoanTypeID As System.Web.UI.WebControls.TextBox
    Protected WithEvents OldLoanCode As System.Web.UI.WebControls.TextBox
    Protected WithEvents LoanBal As System.Web.UI.WebControls.TextBox
    Protected WithEvents LoanGroupID As System.Web.UI.WebControls.TextBox
    Protected WithEvents LoanID As System.Web.UI.WebControls.TextBox
    Protected WithEvents Remarks As System.Web.UI.WebControls.TextBox
    Protected WithEvents LoanImg As System.Web.UI.WebControls.Image
    Protected WithEvents ViewImg As System.Web.UI.WebControls.HyperLink
    Protected WithEvents SchDG As System.Web.UI.WebControls.DataGrid
    Protected WithEvents PaymentRecordDG As System.Web.UI.WebControls.DataGrid
    Protected WithEvents Panel2 As System.Web.UI.WebControls.Panel
    Protected WithEvents RefItmNo As System.Web.UI.WebControls.TextBox
    Protected WithEvents RefRec As System.Web.UI.WebControls.TextBox
    Protected WithEvents RefBackBtn As System.Web.UI.WebControls.Button
    Protected WithEvents RefForwBtn As System.Web.UI.WebControls.Button
    Protected WithEvents Button6 As System.Web.UI.WebControls.Button
    Protected WithEvents RefererName As System.Web.UI.WebControls.TextBox
    Protected WithEvents RefererNIC As System.Web.UI.WebControls.TextBox
    Protected WithEvents RefererOIC As System.Web.UI.WebControls.TextBox
    Protected WithEvents RefererRelationship As System.Web.UI.WebControls.TextBox
    Protected WithEvents RefererComp As System.Web.UI.WebControls.TextBox
    Protected WithEvents RefererCompBiz As System.Web.UI.WebControls.TextBox
    Protected WithEvents RefererCompPos As System.Web.UI.WebControls.TextBox
    Protected WithEvents RefererCompIncome As System.Web.UI.WebControls.TextBox
    Protected WithEvents RefererCompAdd1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents RefererCompTel1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents RefererCompFax1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents RefererHP1 As System.Web.UI.WebControls.TextBox

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A missing session value compares equal to "" in VB, so both an absent and an empty
        ' UserID send the user to the login page.
        If Session("UserID") = "" Then
            Response.Redirect("login.aspx")
        Else
            ' Only created, not opened; each SqlDataAdapter.Fill opens and closes a closed
            ' connection itself.
            myConnection = New SqlConnection(cString)
            ' A key handed over through the session is loaded automatically; GetCust empties it in
            ' its Finally block, so it drives only one load.
            If Session("TmpOldLoanCode") <> "" Then
                CustID.Text = Session("TmpOldLoanCode")
                GetCust()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads the customer in CustID, their first referrer and a loan (the first one, or the one
    ''' matching a sought old loan code), then that loan's schedule and payments.
    ''' </summary>
    Private Sub GetCust()
        CustID.Text = UCase(CustID.Text)
        ' May replace CustID.Text with the owning customer ID and set TmpOldLoanCode, so it must
        ' run before the queries below.
        CheckLoanID()
        Try
            SelectCmdString = "Select CustName,CustNickName, CustAdd1,CustAdd2,CustAdd3, CustTel1, CustTel2, CustHP1, CustHP2,Pic1 from CustMast where CustID=" & RepStr(CustID.Text)
            mySqlDataAdapter = New SqlDataAdapter(SelectCmdString, myConnection)
            ' No matching customer leaves the table empty; RetrieveCustRecord then fails on
            ' Rows(0) and control drops to the Catch that reports "Customer not found".
            mySqlDataAdapter.Fill(myDataSet, "CustMast")
            RetrieveCustRecord()
            ' RetrieveReferrer handles its own errors, so a customer without referrers still gets
            ' their loans shown.
            RetrieveReferrer(1)
            Itm = 1
            SelectCmdString = "Select CompCode,convert(char(10),TrxDate,105) 'TrxDate',LoanID,LoanAmt,ProcessFee,DepositAmt,PayOutAmt,LoanAmt2,InstallmentAmt,LoanBal,LoanTerm,LoanTypeID,Memo1,Memo2,Memo3,Memo4,Memo5,LoanGroupID, OldLoanCode from LoanMast where CustID=" & RepStr(CustID.Text) & " order by LoanID"
            mySqlDataAdapter = New SqlDataAdapter(SelectCmdString, myConnection)
            ' Ordered by LoanID; Button2 and Button3 run the same query so their positions match
            ' this one.
            mySqlDataAdapter.Fill(myDataSet, "LoanMast")
            RetrieveLoanRecord(Itm) 'display first record
            ' RetrieveLoanRecord clears errTxt on success and sets it on failure, so text here
            ' means there was no loan at position 1.
            If errTxt.Text <> "" Then Exit Sub
            ' A session code takes precedence over the one CheckLoanID found.
            If Session("TmpOldLoanCode") <> "" Then TmpOldLoanCode = Session("TmpOldLoanCode")
            ' Steps forward one loan at a time until the sought code is found (RetrieveLoanRecord
            ' empties TmpOldLoanCode) or the last loan is reached. Example: three loans, code on
            ' the second: Itm 1 gives no match, Itm 2 matches and empties the code, and loan 2
            ' stays displayed. With no match the loop stops at Itm 3 = LoanRec.
            While Not (TmpOldLoanCode.Equals("") Or Itm = LoanRec.Text)
                Itm = Integer.Parse(ItmNo.Text) + 1     'display which record matches the selected old loan code
                RetrieveLoanRecord(Itm)
            End While
            ' Uses the LoanID box, so the grids follow whichever loan the loop left displayed.
            RetrieveSchPayment()
            ' Entry stays locked until Button4 runs ClearCustRecord.
            CustID.Enabled = False
            BtnCustSearch.Enabled = False
        Catch ex As Exception
            errTxt.Text = "Customer not found"
            errTxt.ToolTip = ex.ToString
            ' Clears every section so no data from the previous customer remains beside the error.
            ClearCustRecord()
            ClearLoanRecord()
            ClearReferer()
            ' Rebinds the grids from the cleared LoanID box, so the previous loan's schedule is
            ' not left showing.
            RetrieveSchPayment()
        Finally
            ' Runs on success, failure and the early Exit Sub alike.
            Session("PaymentLoanID") = ""
            Session("TmpOldLoanCode") = ""
        End Try

    End Sub
    ''' <summary>
    ''' Assumes GetCust has filled CustMast; with no row, Rows(0) throws to GetCust's handler.
    ''' </summary>
    Private Sub RetrieveCustRecord()
        CustName.Text = NoNullStr(myDataSet.Tables("CustMast").Rows(0).Item("CustName"))
        CustNickName.Text = NoNullStr(myDataSet.Tables("CustMast").Rows(0).Item("CustNickName"))
        ' The three address columns are joined with line feeds into one multi-line box.
        CustAdd1.Text = NoNullStr(myDataSet.Tables("CustMast").Rows(0).Item("CustAdd1")) & Chr(10)
        CustAdd1.Text = CustAdd1.Text & NoNullStr(myDataSet.Tables("CustMast").Rows(0).Item("CustAdd2")) & Chr(10)
        CustAdd1.Text = CustAdd1.Text & NoNullStr(myDataSet.Tables("CustMast").Rows(0).Item("CustAdd3"))
        CustTel1.Text = NoNullStr(myDataSet.Tables("CustMast").Rows(0).Item("CustTel1"))
        CustTel2.Text = NoNullStr(myDataSet.Tables("CustMast").Rows(0).Item("CustTel2"))
        CustHP1.Text = NoNullStr(myDataSet.Tables("CustMast").Rows(0).Item("CustHp1"))
        CustHP2.Text = NoNullStr(myDataSet.Tables("CustMast").Rows(0).Item("CustHP2"))
        'Check whether the customer has photo or not
        If NoNullStr(myDataSet.Tables("CustMast").Rows(0).Item("Pic1")) <> "" Then
            ' Keeps the text after the last "Photo" and one more character. Example:
            ' "D:\Data\Photo\abc.jpg" has length 21, and "Photo" starts at 9, so Right keeps 21 -
            ' 14 = 7 characters and the URL is "/photo/abc.jpg".
            LoanImg.ImageUrl = "/photo/" & Right(NoNullStr(myDataSet.Tables("CustMast").Rows(0).Item("Pic1")), Len(NoNullStr(myDataSet.Tables("CustMast").Rows(0).Item("Pic1"))) - (InStrRev(NoNullStr(myDataSet.Tables("CustMast").Rows(0).Item("Pic1")), "Photo") + (5)))
            LoanImg.Height = 100
            ViewImg.NavigateUrl = LoanImg.ImageUrl
            ViewImg.Visible = True
        Else
            LoanImg.ImageUrl = ""
            ' A height of 1 collapses the empty image instead of leaving a 100-pixel gap.
            LoanImg.Height = 1
            ViewImg.NavigateUrl = ""
            ViewImg.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Also re-enables ID entry and the search button, and resets the search paging.
    ''' </summary>
    Private Sub ClearCustRecord()
        CustID.Text = ""
        CustID.Enabled = True
        BtnCustSearch.Enabled = True
        CustName.Text = ""
        CustNickName.Text = ""
        CustAdd1.Text = ""
        CustTel1.Text = ""
        CustTel2.Text = ""
        CustHP1.Text = ""
        CustHP2.Text = ""
        LoanImg.Height = 1
        LoanImg.ImageUrl = ""
        ViewImg.NavigateUrl = ""
        ViewImg.Visible = False
        ResetSearch()
    End Sub
    ''' <summary>
    ''' Binds the schedule grid and the payment grid for the loan in LoanID. The nested Try lets the
    ''' schedule stay bound when only the payment query fails.
    ''' </summary>
    Private Sub RetrieveSchPayment()
        Try
            ' Column aliases become the grid headers; SQL Server style 105 formats dates as
            ' dd-mm-yyyy.
            SelectCmdString = "Select SchID 'Sch',convert(char(10),DueDate,105) 'Pay Date',PayableAmt 'Payment',Payment 'Paid' from SchMast where LoanID =" & RepStr(LoanID.Text) & " order by DueDate"
            mySqlDataAdapter = New SqlDataAdapter(SelectCmdString, myConnection)
            mySqlDataAdapter.Fill(myDataSet, "SchMast")
            SchDG.DataSource = myDataSet.Tables("SchMast")
            SchDG.DataBind()
            Try
                SelectCmdString = "Select PayID 'Pay ID',SchID 'Sch',convert(char(10),PayDate,105) 'Pay Date',PayAmt 'Pay Amt'from PaymentMast where LoanID =" & RepStr(LoanID.Text) & " order by CustID"
                mySqlDataAdapter = New SqlDataAdapter(SelectCmdString, myConnection)
                mySqlDataAdapter.Fill(myDataSet, "PaymentMast")
                PaymentRecordDG.DataSource = myDataSet.Tables("PaymentMast")
                PaymentRecordDG.DataBind()
            Catch ex As Exception
                errTxt.Text = "an error occur during retrieving schedule payment"
                errTxt.ToolTip = ex.ToString
            End Try
        Catch ex As Exception
            errTxt.Text = "an error occur during retrieving schedule payment"
            errTxt.ToolTip = ex.ToString
        End Try
    End Sub
    ''' <summary>
    ''' First treats the typed text as an old loan code, then as a customer NIC, and rewrites
    ''' CustID.Text to the customer ID found. For a plain customer ID both lookups find no row:
    ''' errTxt gets the check-loan message, and a later successful RetrieveLoanRecord clears it.
    ''' </summary>
    Private Sub CheckLoanID()
        Try
            TmpOldLoanCode = ""
            'for convert manual keyinfour key into new four key
            SelectCmdString = "Select CustID from LoanMast where OldLoanCode=" & RepStr(CustID.Text)
            mySqlDataAdapter = New SqlDataAdapter(SelectCmdString, myConnection)
            mySqlDataAdapter.Fill(myDataSet, "TempLoanID")
            ' An empty result throws on Rows(0), and control moves to the NIC lookup in the Catch.
            If myDataSet.Tables("TempLoanID").Rows(0).Item("CustID") <> "" Then
                TmpOldLoanCode = CustID.Text
                CustID.Text = myDataSet.Tables("TempLoanID").Rows(0).Item("CustID")
            End If
        Catch ex As Exception
            'for convert cust's nic that have no loan
            Try
                ' The left outer join matches customers who have no loans; distinct collapses the
                ' repeated rows the join gives for customers with several loans.
                SelectCmdString = "Select distinct(CustMast.CustID) from CustMast left outer join LoanMast on CustMast.CustID = LoanMast.CustID where CustMast.CustNIC=" & RepStr(CustID.Text)
                mySqlDataAdapter = New SqlDataAdapter(SelectCmdString, myConnection)
                mySqlDataAdapter.Fill(myDataSet, "TempLoanID")
                If myDataSet.Tables("TempLoanID").Rows(0).Item(0) <> "" Then
                    CustID.Text = myDataSet.Tables("TempLoanID").Rows(0).Item(0)
                End If
            Catch ex2 As Exception
                errTxt.Text = "an error occur during check loan ID"
                errTxt.ToolTip = ex2.ToString
            End Try
        End Try
    End Sub
    ''' <summary>
    ''' TItm is 1-based; a position outside the LoanMast rows throws, and the Catch treats that as
    ''' the customer having no loan.
    ''' </summary>
    Private Sub RetrieveLoanRecord(ByVal TItm As Integer)
        Dim TmpRemarks As String
        Dim i As Integer = TItm - 1
        Try
            CompCode.Text = NoNullStr(myDataSet.Tables("LoanMast").Rows(i).Item("CompCode"))
            TrxDate.Text = NoNullDate(myDataSet.Tables("LoanMast").Rows(i).Item("TrxDate"))
            LoanID.Text = NoNullStr(myDataSet.Tables("LoanMast").Rows(i).Item("LoanID"))
            ' A session Special value of 1 shows LoanAmt2 in place of LoanAmt.
            If Session("Special") = 1 Then
                LoanAmt.Text = NoNullCur(myDataSet.Tables("LoanMast").Rows(i).Item("LoanAmt2"))
            Else
                LoanAmt.Text = NoNullCur(myDataSet.Tables("LoanMast").Rows(i).Item("LoanAmt"))
            End If
            PayOutAmt.Text = NoNullCur(myDataSet.Tables("LoanMast").Rows(i).Item("PayOutAmt"))
            LoanBal.Text = NoNullCur(myDataSet.Tables("LoanMast").Rows(i).Item("LoanBal"))
            LoanTerm.Text = NoNullStr(myDataSet.Tables("LoanMast").Rows(i).Item("LoanTerm"))
            LoanTypeID.Text = NoNullStr(myDataSet.Tables("LoanMast").Rows(i).Item("LoanTypeID"))
            ' The five memo columns are joined with CR/LF into the Remarks box.
            TmpRemarks = NoNullStr(myDataSet.Tables("LoanMast").Rows(i).Item("Memo1")) & Chr(13) & Chr(10)
            TmpRemarks = TmpRemarks & NoNullStr(myDataSet.Tables("LoanMast").Rows(i).Item("Memo2")) & Chr(13) & Chr(10)
            TmpRemarks = TmpRemarks & NoNullStr(myDataSet.Tables("LoanMast").Rows(i).Item("Memo3")) & Chr(13) & Chr(10)
            TmpRemarks = TmpRemarks & NoNullStr(myDataSet.Tables("LoanMast").Rows(i).Item("Memo4")) & Chr(13) & Chr(10)
            TmpRemarks = TmpRemarks & NoNullStr(myDataSet.Tables("LoanMast").Rows(i).Item("Memo5"))
            Remarks.Text = TmpRemarks
            LoanGroupID.Text = NoNullStr(myDataSet.Tables("LoanMast").Rows(i).Item("LoanGroupID"))
            OldLoanCode.Text = NoNullStr(myDataSet.Tables("LoanMast").Rows(i).Item("OldLoanCode"))
            ' Emptying the sought code here is what ends GetCust's search loop.
            If Not TmpOldLoanCode.Equals("") Then
                If OldLoanCode.Text = TmpOldLoanCode Then TmpOldLoanCode = ""
            End If
            ItmNo.Text = TItm
            ' The previous and next buttons are enabled from the position and count kept in the
            ' page. Example: loan 3 of 3 enables Button2 and disables Button3.
            If CInt(ItmNo.Text) <= 1 Then Button2.Enabled = False Else Button2.Enabled = True
            LoanRec.Text = myDataSet.Tables("LoanMast").Rows.Count
            If CInt(ItmNo.Text) >= CInt(LoanRec.Text) Then Button3.Enabled = False Else Button3.Enabled = True
            ' GetCust reads this cleared text as the success signal.
            errTxt.Text = ""
        Catch ex As Exception
            errTxt.Text = "Customer have no loan"
            errTxt.ToolTip = ex.ToString
            ' Clearing the referrer and schedule too keeps the page from mixing data from
            ' different customers.
            ClearLoanRecord()
            ClearReferer()
            RetrieveSchPayment()
        End Try
    End Sub
    Private Sub ClearLoanRecord()
        LoanRec.Text = ""
        CompCode.Text = ""
        TrxDate.Text = ""
        LoanID.Text = ""
        LoanAmt.Text = ""
        PayOutAmt.Text = ""
        LoanBal.Text = ""
        LoanTerm.Text = ""
        LoanTypeID.Text = ""
        Remarks.Text = ""
        ItmNo.Text = ""
        LoanGroupID.Text = ""
        OldLoanCode.Text = ""
        ' With both buttons disabled, their handlers cannot run CInt on the now blank ItmNo.
        Button2.Enabled = False
        Button3.Enabled = False
    End Sub
    ''' <summary>
    ''' Shows the next loan. myDataSet starts empty on every request, so LoanMast is re-filled, in
    ''' the same order as GetCust, before it is indexed.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Itm = CInt(ItmNo.Text) + 1
        SelectCmdString = "Select CompCode,convert(char(10),TrxDate,105) 'TrxDate',LoanID,LoanAmt,ProcessFee,DepositAmt,PayOutAmt,LoanAmt2,InstallmentAmt,LoanBal,LoanTerm,LoanTypeID,Memo1,Memo2,Memo3,Memo4,Memo5, LoanGroupID, OldLoanCode from LoanMast where CustID=" & RepStr(CustID.Text) & " order by LoanID"
        mySqlDataAdapter = New SqlDataAdapter(SelectCmdString, myConnection)
        mySqlDataAdapter.Fill(myDataSet, "LoanMast")
        RetrieveLoanRecord(Itm)
        ' Refreshes the grids for the loan just displayed.
        RetrieveSchPayment()

    End Sub
    ''' <summary>
    ''' Shows the previous loan; same re-fill as Button3_Click, one position back.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Itm = CInt(ItmNo.Text) - 1
        SelectCmdString = "Select CompCode,convert(char(10),TrxDate,105) 'TrxDate',LoanID,LoanAmt,ProcessFee,DepositAmt,PayOutAmt,LoanAmt2,InstallmentAmt,LoanBal,LoanTerm,LoanTypeID,Memo1,Memo2,Memo3,Memo4,Memo5, LoanGroupID, OldLoanCode from LoanMast where CustID=" & RepStr(CustID.Text) & " order by LoanID"
        mySqlDataAdapter = New SqlDataAdapter(SelectCmdString, myConnection)
        mySqlDataAdapter.Fill(myDataSet, "LoanMast")
        RetrieveLoanRecord(Itm)
        RetrieveSchPayment()
    End Sub
    ''' <summary>
    ''' Resets the page to an empty form and unlocks customer entry.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ClearCustRecord()
        ClearLoanRecord()
        RetrieveSchPayment()
        ClearReferer()
        errTxt.Text = ""
    End Sub
    ''' <summary>
    ''' The parameter hides the RItm field. The table is queried again on every call, so the back
    ''' and forward buttons need no earlier state except the position kept in RefItmNo.
    ''' </summary>
    Private Sub RetrieveReferrer(ByVal RItm As Integer)
        Dim i As Integer = RItm - 1
        Try
            SelectCmdString = "Select * from RefererMast where CustID=" & RepStr(CustID.Text) & " order by RefererName"
            mySqlDataAdapter = New SqlDataAdapter(SelectCmdString, myConnection)
            mySqlDataAdapter.Fill(myDataSet, "RefererMast")
            ' Columns are read by position from Select *, skipping column 0, so the mapping
            ' depends on RefererMast's column order.
            RefererName.Text = NoNullStr(myDataSet.Tables("RefererMast").Rows(i).Item(1))
            RefererNIC.Text = NoNullStr(myDataSet.Tables("RefererMast").Rows(i).Item(2))
            RefererOIC.Text = NoNullStr(myDataSet.Tables("RefererMast").Rows(i).Item(3))
            RefererRelationship.Text = NoNullStr(myDataSet.Tables("RefererMast").Rows(i).Item(4))
            RefererComp.Text = NoNullStr(myDataSet.Tables("RefererMast").Rows(i).Item(5))
            RefererCompBiz.Text = NoNullStr(myDataSet.Tables("RefererMast").Rows(i).Item(6))
            RefererCompPos.Text = NoNullStr(myDataSet.Tables("RefererMast").Rows(i).Item(7))
            RefererCompIncome.Text = NoNullCur(myDataSet.Tables("RefererMast").Rows(i).Item(8))
            ' The three address columns are joined with CR/LF before NoNullStr is applied to the
            ' whole text.
            RefererCompAdd1.Text = NoNullStr(myDataSet.Tables("RefererMast").Rows(i).Item(9) & Chr(13) & Chr(10) & myDataSet.Tables("RefererMast").Rows(i).Item(10) & Chr(13) & Chr(10) & myDataSet.Tables("RefererMast").Rows(i).Item(11))
            RefererCompTel1.Text = NoNullStr(myDataSet.Tables("RefererMast").Rows(i).Item(12))
            RefererCompFax1.Text = NoNullStr(myDataSet.Tables("RefererMast").Rows(i).Item(13))
            RefererHP1.Text = NoNullStr(myDataSet.Tables("RefererMast").Rows(i).Item(14))
            RefItmNo.Text = RItm
            ' Same rule as the loan buttons. Example: referrer 1 of 2 disables back and enables
            ' forward.
            If RefItmNo.Text <= 1 Then RefBackBtn.Enabled = False Else RefBackBtn.Enabled = True
            RefRec.Text = myDataSet.Tables("RefererMast").Rows.Count
            If CInt(RefItmNo.Text) >= CInt(RefRec.Text) Then RefForwBtn.Enabled = False Else RefForwBtn.Enabled = True
        Catch ex As Exception
            errTxt.Text = "an error occur during retrieving referrer"
            errTxt.ToolTip = ex.ToString
            ClearReferer()
        End Try
    End Sub
    Private Sub ClearReferer()
        RefItmNo.Text = ""
        RefRec.Text = ""
        RefererName.Text = ""
        RefererNIC.Text = ""
        RefererOIC.Text = ""
        RefererRelationship.Text = ""
        RefererComp.Text = ""
        RefererCompBiz.Text = ""
        RefererCompPos.Text = ""
        RefererCompIncome.Text = ""
        RefererCompAdd1.Text = ""
        RefererCompTel1.Text = ""
        RefererCompFax1.Text = ""
        RefererHP1.Text = ""
        RefBackBtn.Enabled = False
        RefForwBtn.Enabled = False
    End Sub
    ''' <summary>
    ''' Moves one referrer forward from the position shown.
    ''' </summary>
    Private Sub RefForwBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefForwBtn.Click
        RItm = CInt(RefItmNo.Text) + 1
        RetrieveReferrer(RItm)
    End Sub
    ''' <summary>
    ''' Moves one referrer back from the position shown.
    ''' </summary>
    Private Sub RefBackBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefBackBtn.Click
        RItm = CInt(RefItmNo.Text) - 1
        RetrieveReferrer(RItm)
    End Sub
    ''' <summary>
    ''' Opens or closes the search panel, resetting paging either way.
    ''' </summary>
    Protected Sub BtnCustSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCustSearch.Click
        ResetSearch()
        If Panel1.Visible = False Then
            Panel1.Visible = True
        Else
            Panel1.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' An empty search does nothing. Otherwise the window is set to the first page (rows 1 to page
    ''' size), GetAllRecord rebuilds the page list and count, and GetRecord binds the rows.
    ''' </summary>
    Protected Sub BtnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSearch.Click
        If txtSearch.Text = "" Then
            Exit Sub
        End If
        txtCurrPage.Text = 0
        txtPageControlFrom.Text = 0
        txtPageControlTo.Text = PageControl.SelectedValue
        txtMaxRecord.Text = GetAllRecord()
        If GetRecord() = True Then
            GV1.Visible = True
            lblNoResult.Text = ""
        Else
            GV1.Visible = False
            lblNoResult.Text = "no result for (" & txtSearch.Text & ")"
        End If
    End Sub

    ''' <summary>
    ''' The command argument is parsed as the clicked row's index, and the customer ID is taken from
    ''' that row's third cell. The search is then cleared and the panel hidden before the customer
    ''' loads.
    ''' </summary>
    Protected Sub GV1_RowCommand(ByVal sender As Object, ByVal e As GridViewCommandEventArgs) Handles GV1.RowCommand
        Dim row As Integer = Integer.Parse(e.CommandArgument.ToString)
        CustID.Text = GV1.Rows(row).Cells(2).Text
        txtSearch.Text = ""
        GV1.DataSource = Nothing
        GV1.DataBind()
        ResetSearch()
        Panel1.Visible = False
        If Trim(CustID.Text) = "" Then
            Exit Sub
        Else
            GetCust()
        End If
    End Sub

    ''' <summary>
    ''' Returns the paging to its starting state: one "Page 1" entry, the first page size, and a
    ''' window from 0 to that size.
    ''' </summary>
    Private Sub ResetSearch()
        txtMaxRecord.Text = ""
        ddPage.Items.Clear()
        ddPage.Items.Add(New ListItem("Page 1", 1))
        PageControl.SelectedIndex = 0
        lblNoResult.Text = ""
        txtCurrPage.Text = 0
        txtPageControlFrom.Text = 0
        txtPageControlTo.Text = PageControl.SelectedValue
    End Sub

    ''' <summary>
    ''' A blank ID is ignored; any other change loads that customer.
    ''' </summary>
    Protected Sub CustID_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CustID.TextChanged
        If Trim(CustID.Text) = "" Then
            Exit Sub
        Else
            GetCust()
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the current page window has rows, and binds them to GV1 either way.
    ''' </summary>
    Private Function GetRecord() As Boolean
        Dim SelectStmt = ""
        Dim cn As New SqlConnection(cString)
        Dim ds As New DataSet
        Dim da As SqlDataAdapter

        SelectStmt = "SELECT * FROM ("
        ' Matches are numbered by CustName, and the outer WHERE keeps one page. Example: page size
        ' 10 on the third page gives From 20 and To 30, which keeps rows 21 to 30.
        SelectStmt &= "SELECT row_number() over (ORDER BY CustName) as [#],CustID as [Customer ID],CustName as [Name],"
        SelectStmt &= "CustNIC as [New IC],convert(char(10),TrxDate,105) as [Date],"
        SelectStmt &= "CONVERT(varchar(18), CONVERT(money, TotLoan), 1) AS [Total Loan],"
        SelectStmt &= "CONVERT(varchar(18), CONVERT(money, TotLoanBal), 1) AS [Balance] "
        SelectStmt &= "FROM CustMast "
        ' The text is matched anywhere within the customer ID, name or NIC; GetAllRecord counts
        ' with this same filter.
        SelectStmt &= "WHERE (CustID LIKE '%" & RepStrS(txtSearch.Text) & "%') OR (CustName LIKE '%" & RepStrS(txtSearch.Text) & "%') OR (CustNIC LIKE '%" & RepStrS(txtSearch.Text) & "%')"
        SelectStmt &= ") as CustomerMast1 "
        SelectStmt &= "WHERE [#] > @PageFrom AND [#] <= @PageTo"
        Try
            cn.Open()
            da = New SqlDataAdapter(SelectStmt, cn)
            ' The window bounds come from the text boxes that the paging handlers maintain.
            da.SelectCommand.Parameters.Add("@PageFrom", SqlDbType.Int).Value = CInt(txtPageControlFrom.Text)
            da.SelectCommand.Parameters.Add("@PageTo", SqlDbType.Int).Value = CInt(txtPageControlTo.Text)
            da.Fill(ds)

            GV1.DataSource = ds
            GV1.DataBind()
            If ds.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            errTxt.ForeColor = Color.Red
            errTxt.Text = "an error occur during reading setting record"
            errTxt.ToolTip = ex.ToString
            ' On failure the grid keeps its last binding and the caller sees no result.
            Return False
        Finally
            cn.Close()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Counts the search matches, rebuilds the page list and re-selects the stored page. Returns
    ''' the count, or 0 on error.
    ''' </summary>
    Private Function GetAllRecord() As Integer
        Dim cn As New SqlConnection(cString)
        Dim dr As SqlDataReader
        Dim iRecCount As Integer
        Dim PageCount As Integer
        Dim cm As SqlCommand
        Dim i As Integer

        cm = cn.CreateCommand
        ddPage.Items.Clear()
        ddPage.Items.Add(New ListItem("Page 1", 1))

        Try
            cn.Open()
            cm.Connection = cn
            cm.CommandText = "SELECT COUNT(CustID) FROM CustMast WHERE (CustID LIKE '%" & RepStrS(txtSearch.Text) & "%') OR (CustName LIKE '%" & RepStrS(txtSearch.Text) & "%') OR (CustNIC LIKE '%" & RepStrS(txtSearch.Text) & "%')"
            dr = cm.ExecuteReader()

            ' A COUNT query always returns one row, so a zero count takes this branch. PageCount
            ' is then 0, the loop adds nothing, and only "Page 1" remains.
            If dr.HasRows Then
                dr.Read()
                iRecCount = dr.Item(0)
                ' Pages are the count divided by the page size, rounded up. Example: 25 matches at
                ' 10 per page gives 3 pages.
                PageCount = Math.Ceiling(CInt(dr.Item(0)) / PageControl.Text)
                Me.Page.Header.Title = iRecCount & " search result for (" & txtSearch.Text & ") " & iRecCount
            Else
                iRecCount = 0
                PageCount = 1
                Me.Page.Header.Title = "no result for (" & txtSearch.Text & ")"
            End If

            For i = 2 To PageCount
                ddPage.Items.Add(New ListItem("Page " & i, i))
            Next
            ' The stored page index is kept while it still exists; otherwise the last page is
            ' selected. This happens when a larger page size leaves fewer pages.
            If CInt(txtCurrPage.Text) <= ddPage.Items.Count - 1 Then
                ddPage.SelectedIndex = txtCurrPage.Text
            Else
                ddPage.SelectedIndex = ddPage.Items.Count - 1
            End If

        Catch ex As Exception
            iRecCount = 0
            errTxt.ForeColor = Color.Red
            errTxt.Text = "an error occur during getting all records count"
            errTxt.ToolTip = ex.ToString
        Finally
            cn.Close()
            cn.Dispose()
        End Try
        Return iRecCount
    End Function

    ''' <summary>
    ''' Stores the chosen page and recounts, which also rebuilds the list. It then sets the window
    ''' to index × size through (index + 1) × size and binds that page. Example: Page 2 at size 10
    ''' gives rows 11 to 20.
    ''' </summary>
    Protected Sub ddPage_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddPage.SelectedIndexChanged
        txtCurrPage.Text = ddPage.SelectedIndex
        txtMaxRecord.Text = GetAllRecord()
        txtPageControlFrom.Text = ddPage.SelectedIndex * CInt(PageControl.Text)
        If ddPage.SelectedIndex = ddPage.Items.Count Then
        Else
            txtPageControlTo.Text = (ddPage.SelectedIndex + 1) * CInt(PageControl.Text)
        End If
        GetRecord()
    End Sub

    ''' <summary>
    ''' A new page size restarts at the first page and recounts before binding; it does nothing when
    ''' the search box is empty.
    ''' </summary>
    Protected Sub PageControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PageControl.SelectedIndexChanged
        If txtSearch.Text = "" Then
            Exit Sub
        Else
            txtCurrPage.Text = 0
            txtPageControlFrom.Text = 0
            txtPageControlTo.Text = PageControl.SelectedValue
            txtMaxRecord.Text = GetAllRecord()
            PageControlFunct(txtPageControlFrom, txtPageControlTo, PageControl.SelectedValue, txtMaxRecord.Text, "1")
            GetRecord()
        End If
    End Sub


End Class
