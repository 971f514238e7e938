''' <summary>
''' Declares a progress reporter: begin with or without a range, update text and position, poll
''' IsAborting, end, or report an error.
''' </summary>
Public Interface IProgressCallback
    Sub Begin(ByVal minimum As Integer, ByVal maximum As Integer)
    Sub Begin()
    Sub SetRange(ByVal minimum As Integer, ByVal maximum As Integer)
    Sub SetText(ByVal text As String)
    Sub StepTo(ByVal val As Integer)
    Sub Increment(ByVal val As Integer)
    ReadOnly Property IsAborting As Boolean
    Sub [End]()
    Sub SetError(ByVal ex As Exception)
End Interface
