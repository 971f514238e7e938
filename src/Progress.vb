''' <summary>
''' Shows the progress of work running on another thread. The worker reports through
''' IProgressCallback from its own thread; a timer copies the state to the controls and closes the
''' form once End is called. Cancel asks the worker to stop and makes the result Cancel.
''' </summary>
Public Class Progress
    Implements IProgressCallback

    Private ReadOnly _lock As New Object
    Private _minimum, _maximum, _value As Integer
    Private _text As String = ""
    Private _ended, _aborting As Boolean

    ''' <summary>
    ''' The errors the worker reported, in order.
    ''' </summary>
    Public ReadOnly Errors As New List(Of Exception)

    Public ReadOnly Property IsAborting As Boolean Implements IProgressCallback.IsAborting
        Get
            Return _aborting
        End Get
    End Property

    Public Sub Begin(ByVal minimum As Integer, ByVal maximum As Integer) Implements IProgressCallback.Begin
        SetRange(minimum, maximum)
        StepTo(minimum)
    End Sub

    Public Sub Begin() Implements IProgressCallback.Begin
        Begin(0, 100)
    End Sub

    Public Sub SetRange(ByVal minimum As Integer, ByVal maximum As Integer) Implements IProgressCallback.SetRange
        SyncLock _lock
            _minimum = minimum
            _maximum = Math.Max(minimum, maximum)
        End SyncLock
    End Sub

    Public Sub SetText(ByVal text As String) Implements IProgressCallback.SetText
        SyncLock _lock
            _text = text
        End SyncLock
    End Sub

    Public Sub StepTo(ByVal val As Integer) Implements IProgressCallback.StepTo
        SyncLock _lock
            _value = val
        End SyncLock
    End Sub

    Public Sub Increment(ByVal val As Integer) Implements IProgressCallback.Increment
        SyncLock _lock
            _value += val
        End SyncLock
    End Sub

    Public Sub [End]() Implements IProgressCallback.End
        SyncLock _lock
            _ended = True
        End SyncLock
    End Sub

    Public Sub SetError(ByVal ex As Exception) Implements IProgressCallback.SetError
        SyncLock _lock
            Errors.Add(ex)
        End SyncLock
    End Sub

    Private Sub Progress_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        SyncLock _lock
            lblText.Text = _text
            ProgressBar1.Minimum = _minimum
            ProgressBar1.Maximum = _maximum
            ProgressBar1.Value = Math.Max(_minimum, Math.Min(_maximum, _value))
            If Not _ended Then Return
        End SyncLock
        Timer1.Enabled = False
        DialogResult = If(_aborting, Windows.Forms.DialogResult.Cancel, Windows.Forms.DialogResult.OK)
        Close()
    End Sub

    Private Sub bttnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnCancel.Click
        _aborting = True
        bttnCancel.Enabled = False
        lblText.Text = "Cancelling..."
    End Sub
End Class
