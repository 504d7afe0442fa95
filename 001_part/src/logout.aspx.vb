''' <summary>
''' Runs on every load of this page and blanks the user's identity, special-access, loan and payment
''' session values.
''' </summary>
Public Class logout
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Each key is overwritten with an empty string rather than removed, so it stays in the
        ' session with an empty value, and the session itself stays open.
        Session("UserID") = ""
        Session("UserName") = ""
        Session("Special") = ""
        Session("LoanID") = ""
        Session("PaymentLoanID") = ""
        Session("PaymentCustID") = ""
        Session("PaymentOldLoanCode") = ""
        Session("PaymentCustName") = ""
        Session("PaymentCustNickName") = ""
        Session("TmpOldLoanCode") = ""
        Session("PaymentCompCode") = ""

    End Sub

End Class
