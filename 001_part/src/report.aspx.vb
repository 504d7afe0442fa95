''' <summary>
''' Shows the report that reportmain chose: loads the Session "CRReport" file into a
''' ReportDocument, gives it the selection formula, the title and, for the due date report, the
''' DueDate parameter, and hands it to the viewer.
''' </summary>
Public Class report
    Inherits System.Web.UI.Page

    Protected WithEvents CrystalReportViewer1 As CrystalDecisions.Web.CrystalReportViewer

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("UserID") = "" Then
            Response.Redirect("login.aspx")
        End If

        Dim rpt As New ReportDocument
        rpt.Load(Server.MapPath(Session("CRReport")))
        rpt.RecordSelectionFormula = Session("Selection")
        rpt.SummaryInfo.ReportTitle = Session("ReportTitle")
        If Session("DueDate") <> "" Then
            rpt.SetParameterValue("DueDate", CDate(Session("DueDate")))
        End If
        CrystalReportViewer1.ReportSource = rpt
    End Sub

End Class
