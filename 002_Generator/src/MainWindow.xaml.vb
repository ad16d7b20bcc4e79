' The main window adds nothing, so all its behaviour comes from MainWindowBase.
Imports Generator.MainWindowBase

Class MainWindow
    Inherits MainWindowBase
End Class
