' Backs an editor that holds a check state, an integer and an amount, stored together in the
' choice's Value as T or F, then the integer with an optional c suffix, then the amount, separated
' by #. The constructor parses that string into the fields. Each setter marks the choice dirty,
' notifies listeners and asks a pass-through function to rebuild the help grid. ExecuteAccept
' writes the same format back. Unchecking, or setting the integer to its current value, goes
' through the Enter command so the choice is committed straight away.
Imports DBController
Imports System.Windows.Input

Public Class CheckAndControlViewModel

    Inherits MeasuredUserControlViewModel

#Region " Variables... "

    Private _IsChecked As Boolean = False
    Private _ValueText As String
    Private _Value As Integer = 0
    Private _IsUDEnabled As Boolean
    Private _Amount As String
    ''' <summary>
    ''' Starts True, so Enter can commit the stored value before any edit.
    ''' </summary>
    Private _IsDirty As Boolean = True

#End Region

#Region " Properties... "

    Public Property IsChecked As Boolean
        Get
            Return _IsChecked
        End Get
        Set(value As Boolean)
            If _IsChecked <> value Then
                _IsChecked = value
                OnPropertyChanged("IsChecked")
                Me.IsDefaultChoice = False
                Me.IsDirty = True
                OnChoiceChanged(Parameter)
                CalculateForHelp()
                ' Unchecking commits at once through the Enter path, which runs because IsDirty
                ' was just set. Checking waits for further input.
                If Not _IsChecked Then
                    '''' Шаблон: Начален избраник
                    HandleEnterCommand.Execute(Nothing)
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property ValueText As String
        Get
            Return _ValueText
        End Get
    End Property

    Public Property Value As Integer
        Get
            Return _Value
        End Get
        Set(value As Integer)
            If _Value <> value Then
                _Value = value
                OnPropertyChanged("Value")
                Me.IsDefaultChoice = False
                Me.IsDirty = True
                OnChoiceChanged(Parameter)
                CalculateForHelp()
            Else
                '''' Шаблон: Избран отговор и начален отговор
                '''' Избраникът е одобрен и трябва да затвори контрола при ESDE
                HandleEnterCommand.Execute(Nothing)
            End If
        End Set
    End Property

    Public ReadOnly Property IsUDEnabled As Boolean
        Get
            Return _IsUDEnabled
        End Get
    End Property

    Public Property Amount As String
        Get
            Return _Amount
        End Get
        Set(value As String)
            ' The comparison is on strings, so "2.5" and "2.50" count as a change.
            If _Amount <> value Then
                _Amount = value
                OnPropertyChanged("Amount")
                Me.IsDefaultChoice = False
                Me.IsDirty = True
                OnChoiceChanged(Parameter)
                CalculateForHelp()
            End If
        End Set
    End Property

    Private Property IsDirty As Boolean
        Get
            Return _IsDirty
        End Get
        Set(value As Boolean)
            _IsDirty = value
        End Set
    End Property

#End Region

#Region " CTOR & methods... "

    Public Sub New(objParameter As clsParameter)
        MyBase.New(objParameter)

        ' The Value must hold three #-separated parts with a whole number in the middle, or the
        ' constructor throws.
        _ValueText = Choice.ValueText


        ' The whole value is parsed into these locals before any field is set.
        Dim bolIsChecked As Boolean
        Dim intValue As Integer
        Dim bolIsUDEnabled As Boolean
        Dim decAmount As Decimal

        Select Case Choice.Value.Split("#")(0)
            Case "T"
                bolIsChecked = True
            Case Else
                bolIsChecked = False
        End Select

        Dim strTemp As String = Choice.Value.Split("#")(1)
        ' IndexOf > 0 only finds a c that follows at least one character, as in "5c". The flag is
        ' stored inverted: a c means IsUDEnabled is False, and ExecuteAccept adds the c back in
        ' that case. "T#5c#2.5" gives IsChecked True, Value 5, IsUDEnabled False and Amount "2.5".
        If strTemp.IndexOf("c") > 0 Then
            bolIsUDEnabled = True
            strTemp = strTemp.Replace("c", "")
        Else
            bolIsUDEnabled = False
        End If
        intValue = CInt(strTemp)

        strTemp = Choice.Value.Split("#")(2)
        decAmount = CDec(strTemp)

        Me._IsChecked = bolIsChecked
        Me._Value = intValue
        Me._IsUDEnabled = Not (bolIsUDEnabled)
        Me._Amount = decAmount.ToString

    End Sub

    Protected Sub ExecuteHandleEnter()
        If IsDirty OrElse IsDefaultChoice Then
            '''' this is the Enter key on the [TextBox]
            OnChoiceChanged(Parameter)
            If Me.AcceptCommand.CanExecute(Nothing) Then Me.AcceptCommand.Execute(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Passes the current state to the function stored under the pass-through key. The help screen
    ''' is refreshed with the choice only when that function reports isOK. A missing or failing
    ''' function is reported in a message box.
    ''' </summary>
    Private Sub CalculateForHelp()
        Try

            Dim objReturn As clsFault = CType(Parameter.PassThroughObject("pCreateGridInAlternative#Func(Of Boolean, Integer, String, clsAlternative, clsFault)"), Func(Of Boolean, Integer, String, clsAlternative, clsFault)).Invoke(IsChecked, Value, _Amount, Choice)

            If objReturn.isOK = False Then
                Exit Sub
            End If

            OnRequestNewHelpScreen(Choice)
        Catch ex As Exception
            MsgBox(ex.ToString, vbExclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Този обект се използва за да се изпълни командта за събитието KeyEnter.
    ''' </summary>
    Private _HandleEnterCommand As ICommand
    Public ReadOnly Property HandleEnterCommand As ICommand
        Get
            If _HandleEnterCommand Is Nothing Then
                _HandleEnterCommand = New RelayCommand(AddressOf ExecuteHandleEnter)
            End If
            Return _HandleEnterCommand
        End Get
    End Property

    ''' <summary>
    ''' Методът го изпълнява натискането на бутона "Accept".
    ''' </summary>
    ''' <param name="param">.</param>
    ''' <returns></returns>
    Protected Overrides Function CanExecuteAccept(param As Object) As Boolean
        ' Every state can be committed; there is nothing to validate.
        Return True
    End Function

    ''' <summary>
    ''' Методът го изпълнява натискането на бутона "Accept"
    ''' и така устанавя избраната от потребителя възможност.
    ''' </summary>
    ''' <param name="parm">.</param>
    Protected Overrides Sub ExecuteAccept(parm As Object)
        IsDirty = False
        IsDefaultChoice = False
        ' If building the value throws, the exception is swallowed and OnChoiceMade is not raised,
        ' even though IsDirty is already cleared.
        Try
            '''' Local values... 
            Choice.Value = Value.ToString

            Dim strLocal As String = ""
            ' Both branches produce the same layout and differ only in the T or F prefix. For
            ' IsChecked True, Value 5, IsUDEnabled True and Amount "2.5" the result is "T#5#2.5".
            If Not IsChecked Then

                ' Checked=False -> Value=Disabled, for example "F#5c#2.5"
                strLocal = "F#" & Value.ToString & If(IsUDEnabled, "", "c") & "#" & Amount

                Choice.Value = strLocal
            Else

                '''' Checked=True -> Value as-is!
                strLocal = "T"

                strLocal = strLocal & "#" & Value.ToString

                If Not IsUDEnabled Then
                    strLocal = strLocal & "c"
                End If

                strLocal = strLocal & "#" & Amount

                Choice.Value = strLocal

            End If

            OnChoiceMade()

        Catch ex As Exception

        End Try

    End Sub

#End Region

End Class
