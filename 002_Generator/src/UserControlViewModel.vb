' Serves as the base view model for choosing one alternative of a parameter. The constructor takes
' the parameter's alternatives and sorts them. If nothing is chosen yet, it puts a dashed
' placeholder alternative at the top. Setting Choice writes through to the parameter. Focus
' commands raise GotFocus and LostFocus. The accept command's logic comes from derived classes,
' which use the protected On methods to raise the choice and help-screen events.
Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports System.Windows.Input
Imports DBController

''' <summary>
''' Abstract class for parameter-specific ViewModels. 
''' Contains common fields and events.
''' </summary>
Public MustInherit Class UserControlViewModel
    Inherits ViewModel

    Private ReadOnly _Parameter As clsParameter
    
    Public ReadOnly Property Parameter As clsParameter
        Get
            Return _Parameter
        End Get
    End Property

    Private ReadOnly _Alternatives As clsAlternativeCol
    Public ReadOnly Property Alternatives As clsAlternativeCol
        Get
            Return _Alternatives
        End Get
    End Property

    ''' <summary>
    ''' Every instance creates this placeholder, but it enters Alternatives only when the parameter
    ''' has no choice, and it gets its dashed text only when a parameter is supplied.
    ''' </summary>
    Private ReadOnly _NullAlternative As New clsAlternative

    Public ReadOnly Property NullAlternative As clsAlternative
        Get
            Return _NullAlternative
        End Get
    End Property

    Private _Choice As clsAlternative = Nothing

    Public Property Choice As clsAlternative
        Get
            Return _Choice
        End Get
        Set
            _Choice = Value
            ' Setting Choice requires the view model to have been built with a parameter, since
            ' the value is always written through to it.
            _Parameter.Choice = Value
        End Set
    End Property


    ''' <summary>
    ''' This starts True, and nothing in this class changes it.
    ''' </summary>
    Private _IsDefaultChoice As Boolean = True

    Public Property IsDefaultChoice As Boolean
        Get
            Return _IsDefaultChoice
        End Get
        Set(ByVal value As Boolean)
            _IsDefaultChoice = value
        End Set
    End Property


    Private _Title As String

    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property

    ''' <summary>
    ''' When the parameter is Nothing, Alternatives, Choice and Title stay unset.
    ''' </summary>
    Sub New(ByVal objParameter As clsParameter)
        _Parameter = objParameter
        If _Parameter IsNot Nothing Then
            _Alternatives = objParameter.Alternatives
            ' Sorting happens before the placeholder is inserted, so the placeholder stays first
            ' whatever the sort order puts at the front.
            _Alternatives.SortBySortOrder()

            _Choice = objParameter.Choice

            _NullAlternative.ValueText = "------"

            ' For example, a parameter with alternatives A and B and no choice yields the list
            ' "------", A, B.
            If _Choice Is Nothing Then
                _Alternatives.Insert(0, _NullAlternative)
            End If

            'set help title bar
            _Title = objParameter.NameText
        End If
    End Sub


    Public Event ChoiceChanged As EventHandler(Of ChoiceChangedEventArgs)
    Public Event ChoiceMade As EventHandler
    Public Event GotFocus As EventHandler
    Public Event LostFocus As EventHandler
    Public Event RequestNewHelpScreen As EventHandler(Of RequestNewHelpScreenEventArgs)

    Protected Overridable Sub OnChoiceChanged(ByVal objParameter As clsParameter)
        RaiseEvent ChoiceChanged(Me, New ChoiceChangedEventArgs(objParameter))
    End Sub
    Protected Overridable Sub OnChoiceMade()
        ' ChoiceMade and the focus events pass Nothing as their event arguments, so handlers must
        ' not read e.
        RaiseEvent ChoiceMade(Me, Nothing)
    End Sub
    Protected Overridable Sub OnGotFocus()
        RaiseEvent GotFocus(Me, Nothing)
    End Sub
    Protected Overridable Sub OnLostFocus()
        RaiseEvent LostFocus(Me, Nothing)
    End Sub

    Protected Overridable Sub OnRequestNewHelpScreen(ByVal objAlternativeToShow As clsAlternative)
        RaiseEvent RequestNewHelpScreen(Me, New RequestNewHelpScreenEventArgs(objAlternativeToShow))

    End Sub


#Region " ICommand "

    Dim _cmdGotFocusCommand As ICommand
    Dim _cmdLostFocusCommand As ICommand
    Dim _cmdAcceptCommand As ICommand

    Public ReadOnly Property GotFocusCommand As ICommand
        Get
            ' The command is created on the first read and reused afterwards, so every binding
            ' gets the same instance.
            If _cmdGotFocusCommand Is Nothing Then
                _cmdGotFocusCommand = New RelayCommand(AddressOf ExecuteGotFocus)
            End If
            Return _cmdGotFocusCommand
        End Get
    End Property

    Public ReadOnly Property LostFocusCommand As ICommand
        Get
            If _cmdLostFocusCommand Is Nothing Then
                _cmdLostFocusCommand = New RelayCommand(AddressOf ExecuteLostFocus)
            End If
            Return _cmdLostFocusCommand
        End Get
    End Property


#End Region


    Public ReadOnly Property AcceptCommand As ICommand
        Get
            If _cmdAcceptCommand Is Nothing Then
                ' CanExecuteAccept decides whether controls bound to this command are enabled.
                _cmdAcceptCommand = New RelayCommand(AddressOf ExecuteAccept, AddressOf CanExecuteAccept)
            End If
            Return _cmdAcceptCommand
        End Get
    End Property

    Private Sub ExecuteGotFocus(ByVal parm As Object)
        OnGotFocus()
    End Sub

    Private Sub ExecuteLostFocus(ByVal parm As Object)
        OnLostFocus()
    End Sub

    ''' <summary>
    ''' Derived classes decide when accepting is allowed and what accepting does.
    ''' </summary>
    Protected MustOverride Function CanExecuteAccept(ByVal param As Object) As Boolean
    Protected MustOverride Sub ExecuteAccept(ByVal parm As Object)


End Class

''' <summary>
''' Carries the parameter whose choice changed to ChoiceChanged handlers.
''' </summary>
Public Class ChoiceChangedEventArgs
    Inherits EventArgs

    Public Property Parameter As clsParameter


    Public Sub New(ByVal objParameter As clsParameter)
        Parameter = objParameter
    End Sub
End Class

Public Class RequestNewHelpScreenEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' This is exposed as a public field rather than a property.
    ''' </summary>
    Public AlternativeToShow As clsAlternative

    Public Sub New(ByVal objAlternativeToShow As clsAlternative)
        AlternativeToShow = objAlternativeToShow
    End Sub
End Class
