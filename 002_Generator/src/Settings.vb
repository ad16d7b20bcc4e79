''' <summary>
''' Gives view models access to My.Settings through ISettings: they read and write values by
''' property name, and Save persists them.
''' </summary>
Public Class Settings
    Implements ISettings
    Default Public Property Item(ByVal propertyName As String) As [Object] Implements ISettings.Item
        Get
            Return My.Settings(propertyName)
        End Get
        Set
            My.Settings(propertyName) = value
        End Set
    End Property

    Public Sub Save() Implements ISettings.Save
        My.Settings.Save()
    End Sub
End Class
