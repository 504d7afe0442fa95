' Stand-in for the Crystal Reports engine's ReportDocument, which can't be had here: it keeps the
' report file's name, the record selection formula, the title and the parameter values that the
' page sets, for the stand-in CrystalReportViewer to show. It reads no report file.
Namespace CrystalDecisions.CrystalReports.Engine
    Public Class ReportDocument
        Public Property FileName As String
        Public Property RecordSelectionFormula As String = ""
        Public ReadOnly Property SummaryInfo As New SummaryInfo
        Public ReadOnly Property ParameterValues As New Dictionary(Of String, Object)

        Public Sub Load(ByVal filename As String)
            Me.FileName = filename
        End Sub

        Public Sub SetParameterValue(ByVal name As String, ByVal val As Object)
            ParameterValues(name) = val
        End Sub
    End Class

    Public Class SummaryInfo
        Public Property ReportTitle As String = ""
    End Class
End Namespace
