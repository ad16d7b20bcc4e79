' Exposes the owning combo box's help grid data and ties the grid selection to that owner.
' Choosing a row looks up the owner alternative whose ValueText equals the row's "Key" column and
' makes it the owner's selection. The owner is fixed at construction and supplies both the data
' and the alternatives.
Imports System.Data

Public Class GridAndTextViewModel
    Inherits HelpScreenViewModel

    Private _SelectedItem As DataRowView

    Private _Data As DBController.DataTableEnhanced
    Private _Owner As Generator.ComboBoxViewModel

    Public ReadOnly Property Data As DBController.DataTableEnhanced
        Get
            Return _Data
        End Get
    End Property

    Public Property SelectedItem As DataRowView
        Get
            Return _SelectedItem
        End Get
        Set(value As DataRowView)
            ' If the selection is cleared or the row's key matches the owner's current selection,
            ' nothing changes: no field update and no notification.
            If value Is Nothing OrElse _Owner.SelectedItem.ValueText = CStr(value("Key")) Then Exit Property

            _SelectedItem = value

            ' The key is compared as text, so a key of 7 matches an alternative whose ValueText is
            ' "7".
            _Owner.SelectedItem = _Owner.Alternatives.Find(Function(objAlternative) objAlternative.ValueText = CStr(value("Key")))

            OnPropertyChanged("SelectedItem")
        End Set
    End Property

    ReadOnly Property Owner As Generator.ComboBoxViewModel
        Get
            Return _Owner
        End Get
    End Property

    Sub New(objOwner As Generator.ComboBoxViewModel)
        _Owner = objOwner
        ' The table reference is taken once here, and Data has no setter that replaces it.
        _Data = objOwner.Parameter.HelpDisplayGridData
    End Sub
End Class
