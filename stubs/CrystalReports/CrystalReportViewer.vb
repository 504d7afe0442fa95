' Stand-in for the Crystal Reports web viewer, which can't be had here: in place of the report it
' renders, as plain HTML, the report file's name, the title, the parameters and the record
' selection formula of the ReportDocument in ReportSource.
Namespace CrystalDecisions.Web
    Public Class CrystalReportViewer
        Inherits WebControl

        Public Property ReportSource As Object

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            Dim report As ReportDocument = TryCast(ReportSource, ReportDocument)
            If report Is Nothing Then Return
            Line(writer, "Report", IO.Path.GetFileName(report.FileName))
            Line(writer, "Title", report.SummaryInfo.ReportTitle)
            For Each p As KeyValuePair(Of String, Object) In report.ParameterValues
                Line(writer, "Parameter " & p.Key, If(TypeOf p.Value Is Date, CDate(p.Value).ToShortDateString(), Convert.ToString(p.Value)))
            Next
            Line(writer, "Selection formula", report.RecordSelectionFormula)
        End Sub

        Private Shared Sub Line(ByVal writer As HtmlTextWriter, ByVal caption As String, ByVal text As String)
            writer.Write("<p>" & HttpUtility.HtmlEncode(caption) & ": " & HttpUtility.HtmlEncode(text) & "</p>")
        End Sub
    End Class
End Namespace
