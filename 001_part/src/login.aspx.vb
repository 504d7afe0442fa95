' Handles a login page's button click by checking the entered ID and password against an admin
' pair read from application settings, and otherwise against one row of the UserMast table. On
' success it fills the session with the user's identity, company code and a numeric access level.
' It then blanks the loan and payment keys and sends the browser to customers.aspx. On failure it
' shows a message in errTxt. The settings, connection and dataset are page fields used by the
' click handler.
Imports System.Data.SqlClient
Imports System.data
Partial Public Class login

    Inherits System.Web.UI.Page
    ''' <summary>
    ''' These settings are read when the page object is created, so a missing key throws on ToString
    ''' before any handler runs.
    ''' </summary>
    Dim cString As String = System.Configuration.ConfigurationSettings.AppSettings("ConnectionString").ToString
    Dim AdminUserID As String = System.Configuration.ConfigurationSettings.AppSettings("AdminUserID").ToString
    Dim AdminPassword As String = System.Configuration.ConfigurationSettings.AppSettings("AdminPassword").ToString
    Dim myConnection As SqlConnection
    Dim mySqlDataAdapter As SqlDataAdapter
    Dim SelectCmdString As String
    Dim myDataSet As New DataSet
    Dim myDataRow As DataRow
    Dim ServerName As String

    Protected Sub PassTxt_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles PassTxt.Load

    End Sub

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' The admin path needs no database. Both fields must equal the configured values.
        If UserIDTxt.Text = AdminUserID And PassTxt.Text = AdminPassword Then

            ' Admin gets level "5", one above the highest level a UserMast row can map to, and
            ' company code "HQ".
            Session("ActUserLevel") = "5"
            Session("LoanID") = ""
            Session("gcc") = "HQ"
            Session("UserID") = AdminUserID
            Session("UserName") = "Admin"
            Session("Special") = "0"
            Session("LoanID") = ""
            Session("PaymentLoanID") = ""
            Session("PaymentCustID") = ""
            Session("PaymentOldLoanCode") = ""
            Session("PaymentCustName") = ""
            Session("PaymentCustNickName") = ""
            Session("TmpOldLoanCode") = ""
            Session("PaymentCompCode") = ""


            ' On a fresh page request the connection field is still Nothing here, so this check
            ' only guards the Close.
            If myConnection IsNot Nothing Then
                myConnection.Close()
                myConnection.Dispose()
            End If
            Response.Redirect("customers.aspx")


        Else
            Try
                Dim mypass As String

                ' The typed password is passed through GlobalFunction.getPassword, and that
                ' result, not the raw text, is matched against the USERDEPT column.
                mypass = GlobalFunction.getPassword(PassTxt.Text)

                SelectCmdString = "Select * from UserMast where USERID=@UserID and USERDEPT=@UserDept"

                myConnection = New SqlConnection(cString)
                mySqlDataAdapter = New SqlDataAdapter(SelectCmdString, myConnection)
                mySqlDataAdapter.SelectCommand.Parameters.AddWithValue("@UserID", UserIDTxt.Text)
                mySqlDataAdapter.SelectCommand.Parameters.AddWithValue("@UserDept", mypass)
                mySqlDataAdapter.Fill(myDataSet, "UserMast")

                ' Only exactly one matching row counts as a login. Zero or several rows give the
                ' error message.
                If myDataSet.Tables("UserMast").Rows.Count = 1 Then
                    Session("UserID") = myDataSet.Tables("UserMast").Rows(0)("UserID")
                    Session("UserName") = myDataSet.Tables("UserMast").Rows(0)("UserName")
                    Session("Special") = myDataSet.Tables("UserMast").Rows(0)("Special")
                    Session("gcc") = myDataSet.Tables("UserMast").Rows(0)("CompCode")

                    Dim myUStr = myDataSet.Tables("UserMast").Rows(0)("UserLevel").ToString
                    ' Maps the stored level name to a number, for example "Supervisor" to "2". Any
                    ' other name leaves ActUserLevel unchanged.
                    Select Case myUStr
                        Case "Clerk"
                            Session("ActUserLevel") = "1"
                        Case "Supervisor"
                            Session("ActUserLevel") = "2"
                        Case "Manager"
                            Session("ActUserLevel") = "3"
                        Case "Admin"
                            Session("ActUserLevel") = "4"
                    End Select

                    ' Clears loan and payment selections that may remain from earlier use of the
                    ' session.
                    Session("LoanID") = ""
                    Session("PaymentLoanID") = ""
                    Session("PaymentCustID") = ""
                    Session("PaymentOldLoanCode") = ""
                    Session("PaymentCustName") = ""
                    Session("PaymentCustNickName") = ""
                    Session("TmpOldLoanCode") = ""
                    Session("PaymentCompCode") = ""

                    myConnection.Close()
                    myConnection.Dispose()
                    Response.Redirect("customers.aspx")
                Else
                    errTxt.Text = "Invalid User ID or Password"
                End If

            Catch ex As Exception
                ' Every exception gets the same generic message. Session values set before the
                ' failure are not undone.
                errTxt.Text = "An error occurred during login"
            Finally

            End Try
        End If
    End Sub

End Class
