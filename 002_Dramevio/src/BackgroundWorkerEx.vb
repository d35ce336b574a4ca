Namespace ISpySQL.Threading
    ''' <summary>
    ''' BackgroundWorker used by the monitor tabs. DelayAfterReportProgressMillisec is the pause the
    ''' Activity Monitors tab asks for after a progress report; the tabs report none.
    ''' </summary>
    Public Class BackgroundWorkerEx
        Inherits System.ComponentModel.BackgroundWorker

        Public Property DelayAfterReportProgressMillisec As Integer
    End Class
End Namespace
