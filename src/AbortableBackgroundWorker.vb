Imports System.Threading
Imports System.ComponentModel


Public Class AbortableBackgroundWorker
    Inherits BackgroundWorker

    Private workerThread As Thread

    Protected Overrides Sub OnDoWork(ByVal e As DoWorkEventArgs)
        ' Saved so Abort can stop the thread running DoWork.
        workerThread = Thread.CurrentThread
        Try
            MyBase.OnDoWork(e)
        Catch exc As ThreadAbortException
            e.Cancel = True
            ' Cancels the abort; otherwise the exception rethrows at the end of this Catch.
            Thread.ResetAbort()
        Finally
            ' Once the work is done, the pool thread may run other work; Abort must not reach it.
            workerThread = Nothing
        End Try
    End Sub

    Public Sub Abort()
        If workerThread IsNot Nothing Then
            workerThread.Abort()
            workerThread = Nothing
        End If
    End Sub
End Class
