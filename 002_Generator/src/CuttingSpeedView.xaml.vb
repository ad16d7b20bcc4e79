Imports System.Windows
Imports System.Windows.Controls
Imports CustomControls

Partial Public Class CuttingSpeedView
    Inherits UserControl


End Class
