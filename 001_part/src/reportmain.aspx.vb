Imports System
Imports System.Configuration
Imports System.Web
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class reportmain
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Lets a signed-in user pick a report in CRReport and a filter category in ListCombo, move
    ''' codes from each source list (List1 to List7) into its matching chosen list (getList1 to
    ''' getList7), and enter optional ID and date ranges. GetData fills the source lists from lookup
    ''' tables, ChangeReportList sets the filter captions and report field names, and ShowMV shows
    ''' the MultiView page for the chosen category. ChangeReportList must run before ShowMV, because
    ''' ShowMV reads ListCombo's selected item. BtnPrint_Click turns the chosen codes and ranges
    ''' into a report selection formula and a readable title, and passes both on through session
    ''' keys. The connection string is read from the ConnectionString app setting each time the page
    ''' object is created.
    ''' </summary>
    Dim cString As String = ConfigurationSettings.AppSettings("ConnectionString").ToString()

    ''' <summary>
    ''' Runs on every request, including postbacks, and runs before control change events such as
    ''' CRReport_SelectedIndexChanged, so that handler's title and session values override what is
    ''' set here.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session returns Object, so a missing UserID (Nothing) also compares equal to "" and is
        ' sent to login. Response.Redirect ends the response there, so the rest of the method
        ' never runs for such a user.
        If Session("UserID") = "" Then
            Response.Redirect("login.aspx")
        End If

        ' Loads the lists only on the first request. On later postbacks the controls are expected
        ' to keep their items, and GetData appends, so calling it again without ClearData would
        ' duplicate entries. The order matters: GetData fills the lists, ChangeReportList fills
        ' ListCombo, and ShowMV then reads ListCombo.
        If Not IsPostBack = True Then
            Call GetData()
            Call ChangeReportList()
            Call ShowMV()
        End If
        ' Assumes CRReport always has a selected item; with an empty dropdown SelectedItem is
        ' Nothing and this line throws.
        LblReport.Text = CRReport.SelectedItem.Text
        Page.Title = "Report -  " + CRReport.SelectedItem.Text

        ' The due date report takes a single date, so the From box is relabelled and the To label
        ' and Panel1 are hidden. BtnPrint_Click matches the same "DueDate.rpt" value to store that
        ' date in session instead of building a date clause.
        If CRReport.SelectedValue = "DueDate.rpt" Then
            lblFromDate.Text = "Due Date"
            lblToDate.Visible = False
            Panel1.Visible = False
        Else
            lblFromDate.Text = "Date From"
            Panel1.Visible = True
            lblToDate.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Picks the field names for the report at CRReport's position. All four cases give the same
    ''' seven captions and filter fields, and differ only in the ID field (DataID) and the date field
    ''' (DataDate). For example, position 2 filters IDs on {PaymentMast.PayID} and dates on
    ''' {PaymentMast.PayDate}. For any other position ListCombo and the hidden fields keep their
    ''' previous contents.
    ''' </summary>
    Private Sub ChangeReportList()
        Select Case CRReport.SelectedIndex
            Case 0
                ListCombo.Items.Clear()
                ListCombo.Items.Add("Company Code")
                ListCombo.Items.Add("Loan Type")
                ListCombo.Items.Add("Get Know")
                ListCombo.Items.Add("Loan Status")
                ListCombo.Items.Add("Company Category")
                ListCombo.Items.Add("Race")
                ListCombo.Items.Add("Area Code")

                ' Item order is a contract. BtnPrint_Click pairs getList1 with Items(0), getList2
                ' with Items(1) and so on, and ShowMV picks the view from the caption text.
                ' Reordering captions or values here without matching the lists would filter the
                ' wrong field.
                ListCombo.Items(0).Value = "{LoanMast.CompCode}"
                ListCombo.Items(1).Value = "{LoanMast.LoanTypeID}"
                ListCombo.Items(2).Value = "{LoanMast.AdvertiseID}"
                ListCombo.Items(3).Value = "{LoanMast.LoanGroupID}"
                ListCombo.Items(4).Value = "{CustMast.CompCatCode}"
                ListCombo.Items(5).Value = "{CustMast.CustRaceID}"
                ListCombo.Items(6).Value = "{CustMast.AreaCode}"
                ' The field names are kept in TextBox controls, so they travel with the page and
                ' come back from the browser on postback. That is why BtnPrint_Click checks them
                ' with IsFieldName before building the formula.
                DataID.Text = "{CustMast.CustID}"
                DataDate.Text = "{CustMast.TrxDate}"
            Case 1
                ListCombo.Items.Clear()
                ListCombo.Items.Add("Company Code")
                ListCombo.Items.Add("Loan Type")
                ListCombo.Items.Add("Get Know")
                ListCombo.Items.Add("Loan Status")
                ListCombo.Items.Add("Company Category")
                ListCombo.Items.Add("Race")
                ListCombo.Items.Add("Area Code")

                ListCombo.Items(0).Value = "{LoanMast.CompCode}"
                ListCombo.Items(1).Value = "{LoanMast.LoanTypeID}"
                ListCombo.Items(2).Value = "{LoanMast.AdvertiseID}"
                ListCombo.Items(3).Value = "{LoanMast.LoanGroupID}"
                ListCombo.Items(4).Value = "{CustMast.CompCatCode}"
                ListCombo.Items(5).Value = "{CustMast.CustRaceID}"
                ListCombo.Items(6).Value = "{CustMast.AreaCode}"
                DataID.Text = "{LoanMast.LoanID}"
                DataDate.Text = "{LoanMast.TrxDate}"
            Case 2
                ListCombo.Items.Clear()
                ListCombo.Items.Add("Company Code")
                ListCombo.Items.Add("Loan Type")
                ListCombo.Items.Add("Get Know")
                ListCombo.Items.Add("Loan Status")
                ListCombo.Items.Add("Company Category")
                ListCombo.Items.Add("Race")
                ListCombo.Items.Add("Area Code")

                ListCombo.Items(0).Value = "{LoanMast.CompCode}"
                ListCombo.Items(1).Value = "{LoanMast.LoanTypeID}"
                ListCombo.Items(2).Value = "{LoanMast.AdvertiseID}"
                ListCombo.Items(3).Value = "{LoanMast.LoanGroupID}"
                ListCombo.Items(4).Value = "{CustMast.CompCatCode}"
                ListCombo.Items(5).Value = "{CustMast.CustRaceID}"
                ListCombo.Items(6).Value = "{CustMast.AreaCode}"
                DataID.Text = "{PaymentMast.PayID}"
                DataDate.Text = "{PaymentMast.PayDate}"
            Case 3
                ListCombo.Items.Clear()
                ListCombo.Items.Add("Company Code")
                ListCombo.Items.Add("Loan Type")
                ListCombo.Items.Add("Get Know")
                ListCombo.Items.Add("Loan Status")
                ListCombo.Items.Add("Company Category")
                ListCombo.Items.Add("Race")
                ListCombo.Items.Add("Area Code")

                ListCombo.Items(0).Value = "{LoanMast.CompCode}"
                ListCombo.Items(1).Value = "{LoanMast.LoanTypeID}"
                ListCombo.Items(2).Value = "{LoanMast.AdvertiseID}"
                ListCombo.Items(3).Value = "{LoanMast.LoanGroupID}"
                ListCombo.Items(4).Value = "{CustMast.CompCatCode}"
                ListCombo.Items(5).Value = "{CustMast.CustRaceID}"
                ListCombo.Items(6).Value = "{CustMast.AreaCode}"
                DataID.Text = "{LoanMast.LoanID}"
                DataDate.Text = "{LoanMast.NextDueDate}"
        End Select
    End Sub

    ''' <summary>
    ''' Appends lookup codes to List1 through List7 without clearing them first, so callers that
    ''' reload must call ClearData first. One open connection runs seven queries in turn. Each
    ''' reader is disposed before the next ExecuteReader, because the connection can have only one
    ''' open reader at a time.
    ''' </summary>
    Private Sub GetData()
        Dim cn As New SqlConnection(cString)
        Dim dr As SqlDataReader
        Dim cmd As SqlCommand
        cmd = cn.CreateCommand()

        cn.Open()
        ' Users with ActUserLevel below 4 get only the single company code held in Session("gcc")
        ' instead of the full CompMast list. ShowMV also disables the move buttons for them on the
        ' company view.
        If Session("ActUserLevel") < 4 Then
            List1.Items.Add(Session("gcc"))
        Else
            cmd.CommandText = "SELECT CompCode FROM CompMast ORDER BY CompCode"
            dr = cmd.ExecuteReader()
            Do While dr.Read
                List1.Items.Add(dr("CompCode"))
            Loop
            dr.Dispose()
        End If

        cmd.CommandText = "SELECT LoanTypeID FROM LoanTypeMast ORDER BY LoanTypeID"
        dr = cmd.ExecuteReader()
        Do While dr.Read
            List2.Items.Add(dr("LoanTypeID"))
        Loop
        dr.Dispose()

        cmd.CommandText = "SELECT AdvertiseID FROM AdvertiseMast ORDER BY AdvertiseID"
        dr = cmd.ExecuteReader()
        Do While dr.Read
            List3.Items.Add(dr("AdvertiseID"))
        Loop
        dr.Dispose()

        cmd.CommandText = "SELECT LoanGroupID FROM LoanGroupMast ORDER BY LoanGroupID"
        dr = cmd.ExecuteReader()
        Do While dr.Read
            List4.Items.Add(dr("LoanGroupID"))
        Loop
        dr.Dispose()

        cmd.CommandText = "SELECT CompCatCode FROM CampanyCategory ORDER BY CompCatCode"
        dr = cmd.ExecuteReader()
        Do While dr.Read
            List5.Items.Add(dr("CompCatCode"))
        Loop
        dr.Dispose()

        cmd.CommandText = "SELECT CustRaceID FROM CustRaceMast ORDER BY CustRaceID"
        dr = cmd.ExecuteReader()
        Do While dr.Read
            List6.Items.Add(dr("CustRaceID"))
        Loop
        dr.Dispose()

        cmd.CommandText = "SELECT AreaCode FROM AreaMast ORDER BY AreaCode"
        dr = cmd.ExecuteReader()
        Do While dr.Read
            List7.Items.Add(dr("AreaCode"))
        Loop
        dr.Dispose()

        cn.Close()
        cn.Dispose()
    End Sub

    ''' <summary>
    ''' Empties the range boxes, the error label and both sides of every picker. A report change
    ''' reloads the lists from scratch, and earlier selections must not carry over into the new
    ''' report's formula.
    ''' </summary>
    Private Sub ClearData()
        DateFrom.Text = ""
        DateTo.Text = ""
        IDFrom.Text = ""
        IDTo.Text = ""
        lblErrmsg.Text = ""
        List1.Items.Clear()
        List2.Items.Clear()
        List3.Items.Clear()
        List4.Items.Clear()
        List5.Items.Clear()
        List6.Items.Clear()
        List7.Items.Clear()
        getList1.Items.Clear()
        getList2.Items.Clear()
        getList3.Items.Clear()
        getList4.Items.Clear()
        getList5.Items.Clear()
        getList6.Items.Clear()
        getList7.Items.Clear()

    End Sub

    ''' <summary>
    ''' Clears first, because GetData only appends. It then rebuilds the field mapping and the
    ''' visible view, in the same order Page_Load uses on the first request. ReportName is stored
    ''' from the selected item's display text, while the title here uses its value.
    ''' </summary>
    Protected Sub CRReport_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CRReport.SelectedIndexChanged
        Call ClearData()
        Call GetData()
        Call ChangeReportList()
        Call ShowMV()
        Me.Page.Title = "Master Report - " + CRReport.SelectedValue
        Session("ReportName") = CRReport.SelectedItem.ToString()
    End Sub

    ''' <summary>
    ''' Enables all four move buttons up front, so a restriction applied for the company view does
    ''' not stay in place after switching categories. The "Race" and "Area Code" captions map to
    ''' views 5 and 6.
    ''' </summary>
    Private Sub ShowMV()
        BtnIn.Enabled = True
        BtnInAll.Enabled = True
        BtnOut.Enabled = True
        BtnOutAll.Enabled = True
        ' Throws if ListCombo has no selected item, which is why ChangeReportList must run before
        ' this method.
        Dim cValue As String = ListCombo.SelectedItem.Text
        Select Case cValue
            Case "Company Code"
                MV1.ActiveViewIndex = 0
                If Session("ActUserLevel") < 4 Then
                    BtnIn.Enabled = False
                    BtnInAll.Enabled = False
                    BtnOut.Enabled = False
                    BtnOutAll.Enabled = False
                End If

            Case "Loan Type"
                MV1.ActiveViewIndex = 1
            Case "Get Know"
                MV1.ActiveViewIndex = 2
            Case "Loan Status"
                MV1.ActiveViewIndex = 3
            Case "Company Category"
                MV1.ActiveViewIndex = 4
            Case "Race"
                MV1.ActiveViewIndex = 5
            Case "Area Code"
                MV1.ActiveViewIndex = 6
        End Select
    End Sub

    ''' <summary>
    ''' Doubles each single quote so a value stays inside the quoted literal in the selection
    ''' formula; for example A'B becomes A''B.
    ''' </summary>
    Private Function FormulaText(ByVal cText As String) As String
        Return cText.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Accepts only one {word.word} token, with letters, digits or underscores on each side of the
    ''' dot. {LoanMast.LoanID} passes, while anything with spaces, quotes or extra text around it
    ''' fails.
    ''' </summary>
    Private Function IsFieldName(ByVal cField As String) As Boolean
        Return Regex.IsMatch(cField, "^\{\w+\.\w+\}$")
    End Function

    Protected Sub ListCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListCombo.SelectedIndexChanged
        Call ShowMV()

    End Sub

    Protected Sub List1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles List1.SelectedIndexChanged
    End Sub


    ''' <summary>
    ''' Moves the highlighted entry of the source list shown in the active view into its chosen
    ''' list. The SelectedIndex guard skips the click when nothing is highlighted (index -1). Only
    ''' the item text is copied, so the new item's value equals its text.
    ''' </summary>
    Protected Sub BtnIn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnIn.Click
        Select Case MV1.ActiveViewIndex
            Case 0
                If List1.SelectedIndex >= 0 Then
                    getList1.Items.Add(List1.SelectedItem.Text)
                    List1.Items.RemoveAt(List1.SelectedIndex)
                End If
            Case 1
                If List2.SelectedIndex >= 0 Then
                    getList2.Items.Add(List2.SelectedItem.Text)
                    List2.Items.RemoveAt(List2.SelectedIndex)
                End If
            Case 2
                If List3.SelectedIndex >= 0 Then
                    getList3.Items.Add(List3.SelectedItem.Text)
                    List3.Items.RemoveAt(List3.SelectedIndex)
                End If
            Case 3
                If List4.SelectedIndex >= 0 Then
                    getList4.Items.Add(List4.SelectedItem.Text)
                    List4.Items.RemoveAt(List4.SelectedIndex)
                End If
            Case 4
                If List5.SelectedIndex >= 0 Then
                    getList5.Items.Add(List5.SelectedItem.Text)
                    List5.Items.RemoveAt(List5.SelectedIndex)
                End If
            Case 5
                If List6.SelectedIndex >= 0 Then
                    getList6.Items.Add(List6.SelectedItem.Text)
                    List6.Items.RemoveAt(List6.SelectedIndex)
                End If
            Case 6
                If List7.SelectedIndex >= 0 Then
                    getList7.Items.Add(List7.SelectedItem.Text)
                    List7.Items.RemoveAt(List7.SelectedIndex)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Reverse of BtnIn_Click: returns the highlighted chosen entry to the end of its source list,
    ''' so the source list's original sort order is not restored.
    ''' </summary>
    Protected Sub BtnOut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOut.Click
        Select Case MV1.ActiveViewIndex
            Case 0
                If getList1.SelectedIndex >= 0 Then
                    List1.Items.Add(getList1.SelectedItem.Text)
                    getList1.Items.RemoveAt(getList1.SelectedIndex)
                End If
            Case 1
                If getList2.SelectedIndex >= 0 Then
                    List2.Items.Add(getList2.SelectedItem.Text)
                    getList2.Items.RemoveAt(getList2.SelectedIndex)
                End If
            Case 2
                If getList3.SelectedIndex >= 0 Then
                    List3.Items.Add(getList3.SelectedItem.Text)
                    getList3.Items.RemoveAt(getList3.SelectedIndex)
                End If
            Case 3
                If getList4.SelectedIndex >= 0 Then
                    List4.Items.Add(getList4.SelectedItem.Text)
                    getList4.Items.RemoveAt(getList4.SelectedIndex)
                End If
            Case 4
                If getList5.SelectedIndex >= 0 Then
                    List5.Items.Add(getList5.SelectedItem.Text)
                    getList5.Items.RemoveAt(getList5.SelectedIndex)
                End If
            Case 5
                If getList6.SelectedIndex >= 0 Then
                    List6.Items.Add(getList6.SelectedItem.Text)
                    getList6.Items.RemoveAt(getList6.SelectedIndex)
                End If
            Case 6
                If getList7.SelectedIndex >= 0 Then
                    List7.Items.Add(getList7.SelectedItem.Text)
                    getList7.Items.RemoveAt(getList7.SelectedIndex)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Copies every item first and clears the source afterwards. Removing items inside the loop
    ''' would shift the indices and skip entries.
    ''' </summary>
    Protected Sub BtnInAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnInAll.Click
        Dim i As Integer
        Select Case MV1.ActiveViewIndex
            Case 0
                For i = 0 To List1.Items.Count - 1
                    getList1.Items.Add(List1.Items(i).Text)
                Next
                List1.Items.Clear()
            Case 1
                For i = 0 To List2.Items.Count - 1
                    getList2.Items.Add(List2.Items(i).Text)
                Next
                List2.Items.Clear()
            Case 2
                For i = 0 To List3.Items.Count - 1
                    getList3.Items.Add(List3.Items(i).Text)
                Next
                List3.Items.Clear()
            Case 3
                For i = 0 To List4.Items.Count - 1
                    getList4.Items.Add(List4.Items(i).Text)
                Next
                List4.Items.Clear()
            Case 4
                For i = 0 To List5.Items.Count - 1
                    getList5.Items.Add(List5.Items(i).Text)
                Next
                List5.Items.Clear()
            Case 5
                For i = 0 To List6.Items.Count - 1
                    getList6.Items.Add(List6.Items(i).Text)
                Next
                List6.Items.Clear()
            Case 6
                For i = 0 To List7.Items.Count - 1
                    getList7.Items.Add(List7.Items(i).Text)
                Next
                List7.Items.Clear()
        End Select
    End Sub

    ''' <summary>
    ''' Returns all chosen items to the source list of the active view, appending them after
    ''' whatever is still there.
    ''' </summary>
    Protected Sub BtnOutAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOutAll.Click
        Dim i As Integer
        Select Case MV1.ActiveViewIndex
            Case 0
                For i = 0 To getList1.Items.Count - 1
                    List1.Items.Add(getList1.Items(i).Text)
                Next
                getList1.Items.Clear()
            Case 1
                For i = 0 To getList2.Items.Count - 1
                    List2.Items.Add(getList2.Items(i).Text)
                Next
                getList2.Items.Clear()
            Case 2
                For i = 0 To getList3.Items.Count - 1
                    List3.Items.Add(getList3.Items(i).Text)
                Next
                getList3.Items.Clear()
            Case 3
                For i = 0 To getList4.Items.Count - 1
                    List4.Items.Add(getList4.Items(i).Text)
                Next
                getList4.Items.Clear()
            Case 4
                For i = 0 To getList5.Items.Count - 1
                    List5.Items.Add(getList5.Items(i).Text)
                Next
                getList5.Items.Clear()
            Case 5
                For i = 0 To getList6.Items.Count - 1
                    List6.Items.Add(getList6.Items(i).Text)
                Next
                getList6.Items.Clear()
            Case 6
                For i = 0 To getList7.Items.Count - 1
                    List7.Items.Add(getList7.Items(i).Text)
                Next
                getList7.Items.Clear()
        End Select
    End Sub

    ''' <summary>
    ''' Validates the dates, the due date rule and the field names, then builds two parallel
    ''' strings: cSele1 is the selection formula and cSelty1 is the human-readable title. Any
    ''' validation failure sets lblErrmsg and leaves without touching the session.
    ''' </summary>
    Protected Sub BtnPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPrint.Click
        Dim i As Integer
        Dim cSelty1 As String = ""
        Dim cIDsele As String = ""
        Dim cDatesele As String = ""
        Dim cSelty As String
        Dim cSele1 As String = ""
        Dim cSQL As String = ""
        Dim cSQL1 As String = ""
        Dim cFrom As String
        Dim cTo As String

        If DateFrom.Text <> "" Then
            If Not IsDate(DateFrom.Text) Then
                lblErrmsg.Text = "Invalid From Date"
                Exit Sub
            End If
            ' Rewrites each valid date back into its box as dd-MM-yyyy. The date clause later
            ' reads the day from characters 1-2 and the month from characters 4-5, so this
            ' normalising step must come first.
            DateFrom.Text = Format(CDate(DateFrom.Text), "dd-MM-yyyy")
        End If

        If DateTo.Text <> "" Then
            If Not IsDate(DateTo.Text) Then
                lblErrmsg.Text = "Invalid To Date"
                Exit Sub
            End If
            DateTo.Text = Format(CDate(DateTo.Text), "dd-MM-yyyy")
        End If

        ' The due date report cannot run without a date, and its date goes to Session("DueDate")
        ' rather than into the formula.
        If CRReport.SelectedValue = "DueDate.rpt" And DateFrom.Text = "" Then
            lblErrmsg.Text = "Due Date is require"
            Exit Sub
        End If

        ' The ID field name is checked only when an ID range will actually be used, and the date
        ' field only when a date clause will be built, that is for reports other than the due date
        ' one.
        If IDFrom.Text <> "" AndAlso Not IsFieldName(DataID.Text) Then
            lblErrmsg.Text = "Invalid report field"
            Exit Sub
        End If

        If CRReport.SelectedValue <> "DueDate.rpt" AndAlso DateFrom.Text <> "" AndAlso Not IsFieldName(DataDate.Text) Then
            lblErrmsg.Text = "Invalid report field"
            Exit Sub
        End If


        ' Single space used to join title parts, in the same places where the formula gets " and
        ' ".
        cSelty = " "
        ' Each chosen list becomes one bracketed OR group, and groups are joined by " and ". For
        ' example, with getList1 holding A and B and getList2 holding X, cSele1 becomes "
        ' ({LoanMast.CompCode} = 'A'  or {LoanMast.CompCode} = 'B' ) and  ({LoanMast.LoanTypeID} =
        ' 'X' ) ". The title becomes " (Company Code - A,B)  (Loan Type - X) ".
        For i = 0 To getList1.Items.Count - 1
            If i = 0 Then
                If cSele1 <> "" Then
                    cSele1 += " and "
                    cSelty1 += cSelty
                End If
            End If
            If i = 0 Then
                cSele1 += " (" + ListCombo.Items(0).Value + " = '" + FormulaText(getList1.Items(i).Text) + "' "
                cSelty1 += " (" + ListCombo.Items(0).Text + " - " + getList1.Items(i).Text
            Else
                cSele1 += " or " + ListCombo.Items(0).Value + " = '" + FormulaText(getList1.Items(i).Text) + "' "
                cSelty1 += "," + getList1.Items(i).Text
            End If
        Next i
        ' The closing bracket is added only when the group was opened, so an empty chosen list
        ' adds nothing to either string.
        If getList1.Items.Count > 0 Then
            cSele1 += ") "
            cSelty1 += ") "
        End If
        For i = 0 To getList2.Items.Count - 1
            If i = 0 Then
                If cSele1 <> "" Then
                    cSele1 += " and "
                    cSelty1 += cSelty
                End If
            End If
            If i = 0 Then
                cSele1 += " (" + ListCombo.Items(1).Value + " = '" + FormulaText(getList2.Items(i).Text) + "' "
                cSelty1 += " (" + ListCombo.Items(1).Text + " - " + getList2.Items(i).Text
            Else
                cSele1 += " or " + ListCombo.Items(1).Value + " = '" + FormulaText(getList2.Items(i).Text) + "' "
                cSelty1 += "," + getList2.Items(i).Text
            End If
        Next i
        If getList2.Items.Count > 0 Then
            cSele1 += ") "
            cSelty1 += ") "
        End If
        For i = 0 To getList3.Items.Count - 1
            If i = 0 Then
                If cSele1 <> "" Then
                    cSele1 += " and "
                    cSelty1 += cSelty
                End If
            End If
            If i = 0 Then
                cSele1 += " (" + ListCombo.Items(2).Value + " = '" + FormulaText(getList3.Items(i).Text) + "' "
                cSelty1 += " (" + ListCombo.Items(2).Text + " - " + getList3.Items(i).Text
            Else
                cSele1 += " or " + ListCombo.Items(2).Value + " = '" + FormulaText(getList3.Items(i).Text) + "' "
                cSelty1 += "," + getList3.Items(i).Text
            End If
        Next i
        If getList3.Items.Count > 0 Then
            cSele1 += ") "
            cSelty1 += ") "
        End If
        For i = 0 To getList4.Items.Count - 1
            If i = 0 Then
                If cSele1 <> "" Then
                    cSele1 += " and "
                    cSelty1 += cSelty
                End If
            End If
            If i = 0 Then
                cSele1 += " (" + ListCombo.Items(3).Value + " = '" + FormulaText(getList4.Items(i).Text) + "' "
                cSelty1 += " (" + ListCombo.Items(3).Text + " - " + getList4.Items(i).Text
            Else
                cSele1 += " or " + ListCombo.Items(3).Value + " = '" + FormulaText(getList4.Items(i).Text) + "' "
                cSelty1 += "," + getList4.Items(i).Text
            End If
        Next i
        If getList4.Items.Count > 0 Then
            cSele1 += ") "
            cSelty1 += ") "
        End If
        For i = 0 To getList5.Items.Count - 1
            If i = 0 Then
                If cSele1 <> "" Then
                    cSele1 += " and "
                    cSelty1 += cSelty
                End If
            End If
            If i = 0 Then
                cSele1 += " (" + ListCombo.Items(4).Value + " = '" + FormulaText(getList5.Items(i).Text) + "' "
                cSelty1 += " (" + ListCombo.Items(4).Text + " - " + getList5.Items(i).Text
            Else
                cSele1 += " or " + ListCombo.Items(4).Value + " = '" + FormulaText(getList5.Items(i).Text) + "' "
                cSelty1 += "," + getList5.Items(i).Text
            End If
        Next i
        If getList5.Items.Count > 0 Then
            cSele1 += ") "
            cSelty1 += ") "
        End If
        ' Reads ListCombo.Items(5) for the sixth chosen list, pairing it by position like the
        ' earlier groups.
        For i = 0 To getList6.Items.Count - 1
            If i = 0 Then
                If cSele1 <> "" Then
                    cSele1 += " and "
                    cSelty1 += cSelty
                End If
            End If
            If i = 0 Then
                cSele1 += " (" + ListCombo.Items(5).Value + " = '" + FormulaText(getList6.Items(i).Text) + "' "
                cSelty1 += " (" + ListCombo.Items(5).Text + " - " + getList6.Items(i).Text
            Else
                cSele1 += " or " + ListCombo.Items(5).Value + " = '" + FormulaText(getList6.Items(i).Text) + "' "
                cSelty1 += "," + getList6.Items(i).Text
            End If
        Next i
        If getList6.Items.Count > 0 Then
            cSele1 += ") "
            cSelty1 += ") "
        End If

        ' Reads ListCombo.Items(6) for the seventh chosen list, pairing it by position like the
        ' earlier groups.
        For i = 0 To getList7.Items.Count - 1
            If i = 0 Then
                If cSele1 <> "" Then
                    cSele1 += " and "
                    cSelty1 += cSelty
                End If
            End If
            If i = 0 Then
                cSele1 += " (" + ListCombo.Items(6).Value + " = '" + FormulaText(getList7.Items(i).Text) + "' "
                cSelty1 += " (" + ListCombo.Items(6).Text + " - " + getList7.Items(i).Text
            Else
                cSele1 += " or " + ListCombo.Items(6).Value + " = '" + FormulaText(getList7.Items(i).Text) + "' "
                cSelty1 += "," + getList7.Items(i).Text
            End If
        Next i
        If getList7.Items.Count > 0 Then
            cSele1 += ") "
            cSelty1 += ") "
        End If

        ' A blank upper bound turns the range into a single ID. For example, IDFrom 100 alone
        ' gives ">= '100' and <= '100'" on the report's ID field.
        If IDTo.Text = "" Then
            IDTo.Text = IDFrom.Text
        End If
        If IDFrom.Text <> "" Then
            ' Both bounds are quoted literals passed through FormulaText. The ID clause is placed
            ' in front of any list groups, and "From x - y" goes at the front of the title.
            cSQL = DataID.Text & " >= '" & FormulaText(IDFrom.Text) & "' and " & DataID.Text & " <= '" & FormulaText(IDTo.Text) & "' "
            cIDsele = "From " & IDFrom.Text & " - " & IDTo.Text
            If cSele1 <> "" Then
                cSele1 = cSQL & " and " & cSele1
                cSelty1 = cIDsele & cSelty & cSelty1
            Else
                cSelty1 = cIDsele
                cSele1 = cSQL
            End If
        End If

        ' The due date report gets only the session date and no date clause. Other reports clear
        ' DueDate so a value from an earlier due date run is not reused.
        If CRReport.SelectedValue = "DueDate.rpt" Then
            Session("DueDate") = DateFrom.Text
        Else
            Session("DueDate") = ""
            ' A blank To date makes a one-day range. The From bound starts at 00:00:00 and the To
            ' bound ends at 23:59:59, so every time on the last day is included.
            If DateTo.Text = "" Then
                DateTo.Text = DateFrom.Text
            End If
            If DateFrom.Text <> "" Then
                ' Builds a DateTime(year, month, day, h, m, s) literal. The year comes from CDate,
                ' and the month and day are cut from the dd-MM-yyyy text, so day 07 of month 11
                ' gives "DateTime (year, 11, 07, 00, 00, 00)".
                cFrom = "DateTime (" & Year(CDate(DateFrom.Text)) & ", " & Mid(DateFrom.Text, 4, 2) & ", " & Mid(DateFrom.Text, 1, 2) & ", 00, 00, 00)"
                cTo = "DateTime (" & Year(CDate(DateTo.Text)) & ", " & Mid(DateTo.Text, 4, 2) & ", " & Mid(DateTo.Text, 1, 2) & ", 23, 59, 59)"
                cSQL1 = DataDate.Text & " >= " & cFrom & " and " & DataDate.Text & " <= " & cTo & " "
                cDatesele = "From " & DateFrom.Text & " to " & DateTo.Text
                ' The date clause is put in front last, so the final formula order is date range,
                ' ID range, then the list groups. The title follows the same order.
                If cSele1 <> "" Then
                    cSele1 = cSQL1 & " and " & cSele1
                    cSelty1 = cDatesele & cSelty & cSelty1
                Else
                    cSele1 = cSQL1
                    cSelty1 = cDatesele
                End If
            End If
        End If


        ' The report file name, formula and title reach the next page only through these three
        ' session keys. The redirect then ends this request.
        Session("CRReport") = CRReport.SelectedValue
        Session("Selection") = cSele1
        Session("ReportTitle") = cSelty1
        Response.Redirect("report.aspx")

    End Sub

End Class
