' Shows tooling combinations from the clsTMToolingSelectionCol handed over in the parameter's
' PassThroughObject, in a grid bound through a CollectionViewSource. The constructor groups the
' combinations by holder family into a filter list. It adds an "All" entry with key 0 when there
' are several families and selects the first entry. Choosing a filter sets a row filter on the
' view and refreshes the row count shown in Comments. Choosing a row tries the accept command at
' once, which looks up the alternative whose ID equals the row's "Key" column.
Option Explicit On
Option Infer Off
Imports System.ComponentModel
Imports System.Windows.Data
Imports System.Windows.Input
Imports DBController

Public Class TMToolingGridViewModel
    Inherits UserControlViewModel

    Private _ToolingAlternatives As clsTMToolingSelectionCol
    Private _ToolingAlternativesViewSource As New CollectionViewSource()
    Private _Filters As List(Of clsComboListMember)
    Private _SelectedFilter As clsComboListMember
    Private _SelectedItem As DataRowView
    Private _LivePreviewItem As DataRowView = Nothing
    Private _HolderFamilyFilter As String
    Private _ToolingAlternativesCount As Integer

    Public ReadOnly Property ToolingAlternativesViewSource As CollectionViewSource
        Get
            Return _ToolingAlternativesViewSource
        End Get
    End Property

    Public ReadOnly Property Filters As List(Of clsComboListMember)
        Get
            Return _Filters
        End Get
    End Property

    Public Property SelectedFilter As clsComboListMember
        Get
            Return _SelectedFilter
        End Get
        Set(value As clsComboListMember)
            ' The same entry is ignored. During construction the field is still Nothing, so the
            ' first assignment always passes.
            If value Is _SelectedFilter Then Return
            _SelectedFilter = value
            OnPropertyChanged(NameOf(SelectedFilter))
            ' The view must be a BindingListCollectionView, the view type that offers
            ' CustomFilter; any other view type makes this cast throw.
            Dim objViewSource As BindingListCollectionView = CType(_ToolingAlternativesViewSource.View, BindingListCollectionView)
            ' Key 0 is the "All" entry and removes the filter. A family name has its single quotes
            ' doubled, so a'b becomes HolderFamilyName = 'a''b'.
            objViewSource.CustomFilter = If(_SelectedFilter.Key = 0, Nothing, "HolderFamilyName = '" & Replace(_SelectedFilter.Text, "'", "''") & "'")
            ToolingAlternativesCount = objViewSource.Count
        End Set
    End Property

    Public Property SelectedItem As DataRowView
        Get
            Return _SelectedItem
        End Get
        Set(value As DataRowView)
            _SelectedItem = value
            OnPropertyChanged(NameOf(SelectedItem))
            OnChoiceChanged(Parameter)
            If AcceptCommand.CanExecute(Nothing) Then
                AcceptCommand.Execute(Nothing)
            End If
        End Set
    End Property

    Public ReadOnly Property IsMultipleFilters As Boolean
        Get
            Return _Filters.Count > 1
        End Get
    End Property

    ''' <summary>
    ''' The private setter also raises Comments, because the Comments text is derived from this
    ''' count.
    ''' </summary>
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
            ' A Nothing row requests no help screen; otherwise the row's Key column is converted
            ' to an Int32 alternative ID.
            If _LivePreviewItem IsNot Nothing Then
                OnRequestNewHelpScreen(Alternatives.FindByID(Convert.ToInt32(LivePreviewItem("Key"))))
            End If
        End Set
    End Property


    Public ReadOnly Property HolderFamilyFilter As String
        Get
            Return _HolderFamilyFilter
        End Get
    End Property

    Public Sub New(objParameter As clsParameter)
        MyBase.New(objParameter)
        _ToolingAlternatives = CType(objParameter.PassThroughObject("clsTMToolingSelectionCol"), clsTMToolingSelectionCol)
        _ToolingAlternativesViewSource.Source = _ToolingAlternatives.UserDisplayGridData
        ' Families keep the order of their first appearance, and each takes the HolderFamilyID of
        ' its first combination. For families A, B, A the list is A, B, and it becomes All, A, B
        ' once "All" is inserted.
        _Filters = (From g In _ToolingAlternatives Group By g.HolderFamilyName Into Group Select New clsComboListMember(Group.First.HolderFamilyID, HolderFamilyName)).ToList
        If IsMultipleFilters Then
            _Filters.Insert(0, New clsComboListMember(0, UITranslate("All")))
        End If
        ' Assigning through the property applies the filter and sets the count. The collection
        ' must hold at least one combination, or indexing the empty list throws.
        SelectedFilter = _Filters(0)

        _HolderFamilyFilter = objParameter.NameText

    End Sub

    Protected Overrides Function CanExecuteAccept(param As Object) As Boolean
        Return SelectedItem IsNot Nothing
    End Function

    Protected Overrides Sub ExecuteAccept(parm As Object)
        Choice = Alternatives.FindByID(Convert.ToInt32(SelectedItem("Key")))
        OnChoiceMade()
    End Sub


End Class
