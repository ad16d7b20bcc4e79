' Abstracts showing messages, clsFault faults and an about box, with adjustable dialog size.
Imports DBController

Public Interface IDialogService
    Sub Show(message As String, Optional onClosedCallback As Action(Of DialogResult) = Nothing)
    Sub ShowFault(objFault As clsFault)
    Sub ShowAbout()

    Property Width As Integer
    Property Height As Integer
End Interface
