' Backs a help panel that lists materials from a key/value dictionary, filtered by tabs that match
' the first letter of the key, plus a tab for all. It stays linked to a ComboBoxViewModel owner:
' the owner's live preview switches the tab. Picking a row selects the alternative whose ValueText
' equals the row's key, which commits it through the owner's SelectedItem setter. An optional
' "Header" entry supplies the two column headers and is removed from the list.
Imports DBController
Imports System.ComponentModel
Imports System.Windows.Data

Public Class MaterialGridViewModel
    Inherits HelpScreenViewModel

#Region " Variables... "

    ''' <summary>
    ''' The last tab is the translated All label, which turns filtering off.
    ''' </summary>
    Private ReadOnly _Tabs As String() = New String() {"P", "M", "K", "N", "S", "H", UITranslate("All")}
    Private _CurrentTab As String
    Private _MaterialsDict As Dictionary(Of String, String)
    Private _MaterialsDictViewSource As CollectionViewSource = New CollectionViewSource()
    Private _SelectedItem As KeyValuePair(Of String, String)
    Private _Owner As ComboBoxViewModel
    Private _KeyHeader As String
    Private _ValueHeader As String

#End Region

#Region " Properties... "

    Public ReadOnly Property Tabs As String()
        Get
            Return _Tabs
        End Get
    End Property

    Public Property CurrentTab As String
        Get
            Return _CurrentTab
        End Get
        Set(value As String)
            ' Refreshing the view reruns MaterialsFilter with the new tab.
            If _CurrentTab <> value Then
                _CurrentTab = value
                _MaterialsDictViewSource.View.Refresh()
                OnPropertyChanged("CurrentTab")
            End If
        End Set
    End Property

    Public ReadOnly Property MaterialsDictViewSource As CollectionViewSource
        Get
            Return _MaterialsDictViewSource
        End Get
    End Property


    Public Property SelectedItem As KeyValuePair(Of String, String)
        Get
            Return _SelectedItem
        End Get
        Set(value As KeyValuePair(Of String, String))
            ' The assignment is skipped when the owner already shows this key. This stops the
            ' owner's change from feeding back here. An owner with no selection takes the key.
            If _Owner.SelectedItem Is Nothing OrElse _Owner.SelectedItem.ValueText <> value.Key Then
                _SelectedItem = value
                _Owner.SelectedItem = _Owner.Alternatives.Find(Function(objAlternative) objAlternative.ValueText = value.Key)
                OnPropertyChanged("SelectedItem")
            End If

        End Set
    End Property

    Public ReadOnly Property Owner As ComboBoxViewModel
        Get
            Return _Owner
        End Get
    End Property

    Public ReadOnly Property KeyHeader As String
        Get
            Return _KeyHeader
        End Get
    End Property

    Public ReadOnly Property ValueHeader As String
        Get
            Return _ValueHeader
        End Get
    End Property

#End Region

#Region " CTOR & methods... "

    Public Sub New(objMaterialsDict As Dictionary(Of String, String), objOwner As ComboBoxViewModel)
        _Owner = objOwner
        ' The starting tab is the first letter of the owner's current value, so a value starting
        ' with M opens tab M. Without a value it is P, the first tab. The field is set directly
        ' because the CurrentTab setter refreshes the view, which has no source yet.
        If Owner.SelectedItem IsNot Nothing AndAlso Not String.IsNullOrEmpty(Owner.SelectedItem.ValueText) Then
            _CurrentTab = Owner.SelectedItem.ValueText.Substring(0, 1)
        Else
            _CurrentTab = _Tabs(0)
        End If

        ' A weak subscription, so the long-lived owner does not keep replaced grids alive.
        PropertyChangedEventManager.AddHandler(_Owner, AddressOf Owner_PropertyChanged, String.Empty)

        ' Copied, so removing the header entry leaves the caller's dictionary untouched.
        _MaterialsDict = New Dictionary(Of String, String)(objMaterialsDict)
        Dim strHeader As String = ""
        If _MaterialsDict.TryGetValue("Header", strHeader) Then
            ' The header value is split as key header#value header. It must contain a #, or the
            ' second index throws.
            _KeyHeader = strHeader.Split("#"c)(0)
            _ValueHeader = strHeader.Split("#"c)(1)
            _MaterialsDict.Remove("Header")
        End If

        _MaterialsDictViewSource.Source = _MaterialsDict
        AddHandler _MaterialsDictViewSource.Filter, New FilterEventHandler(AddressOf MaterialsFilter)

    End Sub

    Private Sub MaterialsFilter(sender As Object, e As FilterEventArgs)
        Dim item As KeyValuePair(Of String, String) = e.Item
        ' On the All tab e.Accepted is left as it is, so every row shows. On any other tab only
        ' keys starting with the tab letter pass.
        If CurrentTab <> UITranslate("All") Then
            e.Accepted = item.Key.StartsWith(CurrentTab)
        End If
    End Sub

    Private Sub Owner_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        ' Only live preview changes matter. With no previewed value, the tab falls back to the
        ' first one.
        If e.PropertyName = "LivePreviewItem" Then
            Dim strTab As String
            If Owner.LivePreviewItem IsNot Nothing AndAlso Not String.IsNullOrEmpty(Owner.LivePreviewItem.ValueText) Then
                strTab = Owner.LivePreviewItem.ValueText.Substring(0, 1)
            Else
                strTab = _Tabs(0)
            End If
            CurrentTab = strTab
        End If

    End Sub

#End Region

End Class
