''' <summary>
''' Typed DataSet frmReport binds: one table, "ReportHistory", with the columns frmReport fills for
''' each report of the member (statuses, trust level, block status and domains as display text).
''' </summary>
<System.ComponentModel.DesignerCategory("code")> _
Public Class dstReportHistory
    Inherits DataSet

    Private tableReportHistory As DataTable

    Public Sub New()
        MyBase.New()
        DataSetName = "dstReportHistory"
        tableReportHistory = Tables.Add("ReportHistory")
        With tableReportHistory.Columns
            .Add("SpamReportID", GetType(Integer))
            .Add("EmailAddress", GetType(String))
            .Add("SpamReportSendDate", GetType(Date))
            .Add("SpamSenderEmail", GetType(String))
            .Add("domain", GetType(String))
            .Add("UnsubscribeProcessed", GetType(String))
            .Add("UntrustedForUnubscribe", GetType(String))
            .Add("GlobalBlockStatus", GetType(String))
        End With
    End Sub

    Public ReadOnly Property ReportHistory() As DataTable
        Get
            Return tableReportHistory
        End Get
    End Property

End Class
