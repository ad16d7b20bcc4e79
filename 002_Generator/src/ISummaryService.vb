''' <summary>
''' Abstracts emailing a summary, saving summary HTML with CNC text, and an installation check.
''' </summary>
Public Interface ISummaryService
    Sub Email(Subject As String, Body As String, HTMLSummary As String)
    Sub Save(SummaryPageHTML As String, CNCText As String)

    Function IsOutlookInstalled() As Boolean
End Interface
