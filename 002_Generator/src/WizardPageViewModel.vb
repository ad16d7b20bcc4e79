' Holds the state of one wizard page: the process and task it was built with, whether it is the
' current page, and a collection of user control view models. IsValid is True when that collection
' has items, or for an Execution task when the process reports IsComplete. Collection changes and
' the IsCurrentPage setter re-announce IsValid so bound views stay in step.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized

Public Class WizardPageViewModel
    Inherits ViewModel


#Region "Properties"
    Private _objGenLogicProcess As GenLogic.Process
    Public ReadOnly Property GenLogicProcess() As GenLogic.Process
        Get
            Return _objGenLogicProcess
        End Get
    End Property

    Private _objTask As clsEnums.enmTask
    Public ReadOnly Property Task() As clsEnums.enmTask
        Get
            Return _objTask
        End Get
    End Property

    Private _bolIsCurrentPage As Boolean = False
    Public Property IsCurrentPage() As Boolean
        Get
            Return _bolIsCurrentPage
        End Get
        Set
            _bolIsCurrentPage = Value
            OnPropertyChanged("IsCurrentPage")
            ' IsValid does not read IsCurrentPage, but it is re-announced here so a view re-checks
            ' the page whenever it becomes or stops being current.
            OnPropertyChanged("IsValid")
        End Set
    End Property

    ''' <summary>
    ''' Example: an Execution page with no controls and an incomplete process gives False, and
    ''' adding one control gives True whatever the task.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            ' Check For Valid Page
            If _userControls.Count > 0 Then Return True
            If _objTask = clsEnums.enmTask.Execution Then
                If _objGenLogicProcess IsNot Nothing Then
                    Return _objGenLogicProcess.IsComplete
                End If
            End If
            Return False

        End Get
    End Property

    Private _userControls As ObservableCollection(Of UserControlViewModel) = New ObservableCollection(Of UserControlViewModel)
    Public ReadOnly Property UserControls() As ObservableCollection(Of UserControlViewModel)
        Get
            Return _userControls
        End Get
    End Property
#End Region

#Region "Events"
    Private Sub UserControls_CollectionChanged(Sender As Object, e As NotifyCollectionChangedEventArgs)

        ' Adding the first item or removing the last one is the only way a change can flip the
        ' Count > 0 test, so other adds and removes raise nothing.
        If (e.Action = NotifyCollectionChangedAction.Add AndAlso _userControls.Count = 1) OrElse (e.Action = NotifyCollectionChangedAction.Remove AndAlso _userControls.Count = 0) Or e.Action = NotifyCollectionChangedAction.Reset Then
            ' a change in the UserControls.Count for 0 to more tham zero or more than zero to zero means the validity of this page may have changed.
            OnPropertyChanged("IsValid")
        End If

    End Sub
#End Region

#Region "Constructors"
    Public Sub New(objGenLogicProcess As DBController.GenLogic.Process, objTask As DBController.clsEnums.enmTask)
        _objGenLogicProcess = objGenLogicProcess

        _objTask = objTask

        AddHandler _userControls.CollectionChanged, AddressOf UserControls_CollectionChanged
    End Sub
#End Region


End Class
