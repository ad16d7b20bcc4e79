' Shows tooling combinations from the clsTTToolingSelectionCol passed in the parameter's
' PassThroughObject, with one drop-down filter per column listed in the data's FilterColumns. All
' filters share the DataView behind the grid's view. FilterCol builds one RowFilter from every
' filter's selection, and each Filter rebuilds its value list from the rows that currently pass
' that RowFilter. A change of selection raises PropertyChanged with an empty name, which
' BindingList turns into a Reset. FilterCol answers a Reset by rebuilding the RowFilter and the
' row count shown in Comments.
Option Explicit On
Imports System.ComponentModel
Imports System.Windows.Data
Imports System.Windows.Input
Imports DBController
Public Class TTToolingGridViewModel
    Inherits UserControlViewModel

    Private _ToolingAlternatives As clsTTToolingSelectionCol
    Private _ToolingAlternativesViewSource As New CollectionViewSource()
    Private _ToolingAlternativesViewSourceCollection As DataView
    Private _ToolingAlternativesCount As Integer
    Private _SelectedItem As DataRowView
    Private _LivePreviewItem As DataRowView = Nothing
    Private _FilterList As List(Of DataColumEnhanced)
    Private _Filters As FilterCol
    Private _cmdResetFiltersCommand As ICommand

    Public ReadOnly Property ToolingAlternativesViewSource As CollectionViewSource
        Get
            Return _ToolingAlternativesViewSource
        End Get
    End Property

    Public ReadOnly Property ToolingAlternativesViewSourceCollection As DataView
        Get
            Return _ToolingAlternativesViewSourceCollection
        End Get
    End Property

    Public ReadOnly Property Filters As FilterCol
        Get
            Return _Filters
        End Get
    End Property

    Public Property SelectedItem As DataRowView
        Get
            Return _SelectedItem
        End Get
        Set(value As DataRowView)
            _SelectedItem = value
            OnPropertyChanged(NameOf(SelectedItem))
            OnChoiceChanged(Parameter)
            ' Every row change, including Nothing, is reported. Only a non-Nothing row passes
            ' CanExecuteAccept and gets accepted.
            If AcceptCommand.CanExecute(Nothing) Then
                AcceptCommand.Execute(Nothing)
            End If
        End Set
    End Property

    Private Property ToolingAlternativesCount As Integer
        Get
            Return _ToolingAlternativesCount
        End Get
        Set(value As Integer)
            _ToolingAlternativesCount = value
            OnPropertyChanged(NameOf(ToolingAlternativesCount))
            OnPropertyChanged(NameOf(Comments))
        End Set
    End Property

    Public ReadOnly Property Comments As String
        Get
            Return String.Format(UITranslate("Tool combinations: {0}"), ToolingAlternativesCount)
        End Get
    End Property

    Public Property LivePreviewItem As DataRowView
        Get
            Return _LivePreviewItem
        End Get
        Set(value As DataRowView)
            _LivePreviewItem = value
            OnPropertyChanged(NameOf(LivePreviewItem))
            If _LivePreviewItem IsNot Nothing Then
                OnRequestNewHelpScreen(Alternatives.FindByID(Convert.ToInt32(LivePreviewItem("Key"))))
            End If
        End Set
    End Property

    Public Sub New(objParameter As clsParameter)
        MyBase.New(objParameter)
        _ToolingAlternatives = CType(objParameter.PassThroughObject("clsTTToolingSelectionCol"), clsTTToolingSelectionCol)
        _ToolingAlternativesViewSource.Source = _ToolingAlternatives.UserDisplayGridData
        ' Filtering works on this DataView's RowFilter rather than on the view's CustomFilter, and
        ' the same DataView is handed to every Filter.
        _ToolingAlternativesViewSourceCollection = CType(CType(_ToolingAlternativesViewSource.View, BindingListCollectionView).SourceCollection, DataView)
        ' Clears any sort on the shared DataView before the filters read it.
        _ToolingAlternativesViewSourceCollection.Sort = ""

        ' This must be set before FilterCol is built, because the FilterCol constructor reads
        ' _FilterList from this view model.
        _FilterList = _ToolingAlternatives.UserDisplayGridData.FilterColumns
        _Filters = New FilterCol(Me)
    End Sub

    Public ReadOnly Property ResetFiltersCommand As ICommand
        Get
            If _cmdResetFiltersCommand Is Nothing Then
                _cmdResetFiltersCommand = New RelayCommand(AddressOf ExecuteResetFilters)
            End If

            Return _cmdResetFiltersCommand
        End Get
    End Property

    Protected Overrides Function CanExecuteAccept(param As Object) As Boolean
        Return SelectedItem IsNot Nothing
    End Function

    Protected Overrides Sub ExecuteAccept(parm As Object)
        Choice = Alternatives.FindByID(Convert.ToInt32(SelectedItem("Key")))
        OnChoiceMade()
    End Sub

#Region " C L A S S E S "

    Private Sub ExecuteResetFilters(parm As Object)
        Filters.Reset()
    End Sub


    Public Class [Filter]
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Shared by all filters and used as each one's initial selection, so Reset skips filters
        ''' still holding this instance.
        ''' </summary>
        Public Shared AllText As String = UITranslate("All")
        Private _Items As List(Of String)
        Private _SelectedFilter As String = AllText
        Private _ColumnName As String
        Private _Caption As String
        Private _Data As DataView
        ''' <summary>
        ''' Stays Nothing until Items is first read; it then holds the size of that first list and
        ''' decides Visible.
        ''' </summary>
        Private _InitialSize As Integer? = Nothing

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Overridable Sub OnPropertyChanged(strPropertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
        End Sub

        Public Sub New(ColumnName As String, Caption As String, Data As DataView)
            _ColumnName = ColumnName
            _Caption = Caption
            _Data = Data
        End Sub

        Protected Sub FillItems()
            ' Collects the distinct values of the column among the rows passing the current
            ' RowFilter, as strings. A DBNull cell yields the empty-string entry.
            _Items = (From g In _Data.ToTable.AsEnumerable Group By f = g(_ColumnName) Into Group Select strValue = f.ToString).ToList
            ' Values are sorted as text, so "10" comes before "9"; "All" is put first only
            ' afterwards.
            _Items.Sort()
            _Items.Insert(0, AllText)
        End Sub


        Public ReadOnly Property Items As List(Of String)
            Get
                ' The list is rebuilt on every read, so once other filters narrow the rows, it
                ' shows only values still present.
                FillItems()
                If _InitialSize Is Nothing Then
                    _InitialSize = _Items.Count
                    OnPropertyChanged(NameOf(Visible))
                End If
                Return _Items
            End Get
        End Property

        Public Property SelectedFilter As String
            Get
                Return _SelectedFilter
            End Get
            Set(value As String)
                If value Is _SelectedFilter Then Return
                _SelectedFilter = value
                ' The empty name tells bindings that every property changed, so Items is reread.
                ' It also makes the owning BindingList raise a Reset, which reapplies the row
                ' filter.
                OnPropertyChanged("")
            End Set
        End Property

        Public ReadOnly Property ColumnName As String
            Get
                Return _ColumnName
            End Get
        End Property

        Public ReadOnly Property Caption As String
            Get
                Return _Caption
            End Get
        End Property

        Public ReadOnly Property Visible As Boolean
            Get
                ' The filter is shown until Items has been read. Afterwards it is shown only when
                ' the first list held "All" plus at least two values, so a size of 2 hides it.
                Return If(_InitialSize IsNot Nothing, CBool(_InitialSize > 2), True)
            End Get
        End Property


    End Class

    Public Class FilterCol
        Inherits BindingList(Of [Filter])
        Private _ViewModel As TTToolingGridViewModel

        Sub New(ViewModel As TTToolingGridViewModel)
            _ViewModel = ViewModel
            ' Creates one Filter per filter column, all on the same DataView. Add raises ItemAdded
            ' rather than Reset, so the filter is applied explicitly afterwards.
            For Each objFilterColumn As DataColumEnhanced In _ViewModel._FilterList
                Add(New [Filter](objFilterColumn.ColumnName, objFilterColumn.Caption, _ViewModel.ToolingAlternativesViewSourceCollection))
            Next
            UpdateFilter()
        End Sub


        Protected Overrides Sub OnListChanged(e As ListChangedEventArgs)
            ' Only a Reset reapplies the filters; an ItemChanged event from a named property such
            ' as Visible does not.
            If e.ListChangedType = ListChangedType.Reset Then
                UpdateFilter()
            End If
            MyBase.OnListChanged(e)
        End Sub


        Protected Sub UpdateFilter()
            Dim strText As String = ""
            For Each objFilter As [Filter] In Me
                ' Each non-"All" filter adds an AND term with doubled quotes, for example " AND A
                ' = 'x' AND B = 'y'". Column names are inserted unbracketed. The empty choice
                ' stands for rows with no value and gives " AND A IS NULL".
                strText &= If(objFilter.SelectedFilter <> TTToolingGridViewModel.Filter.AllText, If(objFilter.SelectedFilter = "", $" AND {objFilter.ColumnName} IS NULL", $" AND {objFilter.ColumnName} = '{Replace(objFilter.SelectedFilter, "'", "''")}'"), "")
            Next

            ' Drops the five-character leading " AND ", so " AND A = 'x' AND B IS NULL" becomes "A
            ' = 'x' AND B IS NULL". When every filter is on "All", the RowFilter is empty and
            ' every row shows.
            _ViewModel.ToolingAlternativesViewSourceCollection.RowFilter = If(strText.StartsWith(" AND "), strText.Substring(5), strText)
            ' The count is taken after the new RowFilter is set, and setting it refreshes
            ' Comments.
            _ViewModel.ToolingAlternativesCount = _ViewModel.ToolingAlternativesViewSourceCollection.Count
        End Sub

        Public Sub Reset()
            ' Filters already on AllText return early. Each other filter triggers its own Reset
            ' and its own UpdateFilter run.
            For Each objFilter As Filter In Me
                objFilter.SelectedFilter = TTToolingGridViewModel.Filter.AllText
            Next
        End Sub

    End Class


#End Region
End Class
