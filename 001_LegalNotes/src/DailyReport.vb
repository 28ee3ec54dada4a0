''' <summary>
''' The daily report of the alarms: a scheduler report whose adapter takes the scheduler control
''' that cmdPreview hands it.
''' </summary>
Public Class DailyReport
    Inherits DevExpress.XtraScheduler.Reporting.XtraSchedulerReport

    Public Sub New()
        Me.SchedulerAdapter = New DevExpress.XtraScheduler.Reporting.SchedulerControlPrintAdapter
    End Sub
End Class
