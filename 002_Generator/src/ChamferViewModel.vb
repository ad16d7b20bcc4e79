' Backs a chamfer editor with three text boxes whose values travel together in an alternative's
' Value string as mode#txt1#txt2#txt3. Picking an alternative, or loading the stored choice,
' splits that string into the three boxes and sets which boxes are editable from the mode; mode
' "0" locks all three. Edits to the first or third box are validated, and the third box's check
' fills the second box with a computed length, which in turn re-checks the first. Errors collect
' in an Errors store that WPF reads through IDataErrorInfo. Accepting rebuilds the Value string
' from the mode and the three boxes.
Imports DBController
Imports System.ComponentModel
Imports System.Windows.Input

Public Class ChamferViewModel

    Inherits UserControlViewModel
    Implements IDataErrorInfo

#Region " Variables... "

    ''' <summary>
    ''' Current alternative. NullAlternative stands for no pick, which the constructor sets when
    ''' there is no stored choice.
    ''' </summary>
    Private _SelectedItem As clsAlternative = Nothing
    Private _LivePreviewItem As clsAlternative = Nothing
    Private _IsDropDownOpen As Boolean


    Private _txt1Label As String
    Private _txt2Label As String
    Private _txt3Label As String

    Private _txt1Text As String
    Private _txt2Text As String
    Private _txt3Text As String
    Private _txt1IsReadOnly As Boolean
    Private _txt2IsReadOnly As Boolean
    Private _txt3IsReadOnly As Boolean

    ''' <summary>
    ''' Messages keyed by property name. The validate methods fill it, and CanExecuteAccept and the
    ''' IDataErrorInfo indexer read it.
    ''' </summary>
    Private _Errors As New Errors
    ''' <summary>
    ''' Starts True, so Enter can commit a stored choice before any edit. ExecuteAccept resets it.
    ''' </summary>
    Private _IsDirty As Boolean = True

#End Region

#Region " Properties... "

    Public Property SelectedItem As clsAlternative
        Get
            Return _SelectedItem
        End Get
        Set(value As clsAlternative)
            ' NullAlternative is ignored, so the current pick and the boxes stay as they were.
            If value IsNot NullAlternative Then
                _SelectedItem = value
                OnPropertyChanged("SelectedItem")
                IsDefaultChoice = False
                IsDirty = True
                OnChoiceChanged(Parameter)
                ' The box fields are written directly rather than through the properties, so no
                ' validation or change cascade runs here. The Value must hold at least four
                ' #-separated parts, or the indexing throws.
                _txt1Text = SelectedItem.Value.Split("#")(1)
                _txt2Text = SelectedItem.Value.Split("#")(2)
                _txt3Text = SelectedItem.Value.Split("#")(3)

                ' Mode "0" locks every box and accepts at once, since nothing is left to type. Any
                ' other mode keeps the second box read-only, because txt3Validate computes it.
                Select Case SelectedItem.Value.Split("#")(0)

                    Case "0"

                        _txt1IsReadOnly = True
                        _txt2IsReadOnly = True
                        _txt3IsReadOnly = True
                        If Me.AcceptCommand.CanExecute(Nothing) Then Me.AcceptCommand.Execute(Nothing)

                    Case Else

                        _txt1IsReadOnly = False
                        _txt2IsReadOnly = True
                        _txt3IsReadOnly = False

                End Select
                ' An empty name tells WPF bindings that every property changed. This refreshes the
                ' directly written boxes and read-only flags together.
                OnPropertyChanged("")
            End If
        End Set
    End Property

    Public Property LivePreviewItem As clsAlternative
        Get
            Return _LivePreviewItem
        End Get
        Set(value As clsAlternative)
            _LivePreviewItem = value
            OnPropertyChanged("LivePreviewItem")
            ' Previewing an item only requests a help screen for it; the pick itself does not
            ' change.
            OnRequestNewHelpScreen(LivePreviewItem)
        End Set
    End Property

    Public Property IsDropDownOpen As Boolean
        Get
            Return _IsDropDownOpen
        End Get
        Set(value As Boolean)
            _IsDropDownOpen = value
            OnPropertyChanged("IsDropDownOpen")
        End Set
    End Property


    Public ReadOnly Property txt1Label As String
        Get
            Return _txt1Label
        End Get
    End Property
    Public ReadOnly Property txt2Label As String
        Get
            Return _txt2Label
        End Get
    End Property
    Public ReadOnly Property txt3Label As String
        Get
            Return _txt3Label
        End Get
    End Property
    ''' <summary>
    ''' Геометричната дължина.
    ''' </summary>
    ''' <returns></returns>
    Public Property txt1Text As String
        Get
            Return _txt1Text
        End Get
        Set(value As String)
            ' Order matters. The first box is checked against the second, and then the third is
            ' re-checked because its check takes the first box as input and may rewrite txt2Text.
            If (Not _txt1Text = value) Then
                _txt1Text = value
                Me.IsDefaultChoice = False
                Me.IsDirty = True
                txt1Validate()
                OnPropertyChanged("txt1Text")
                OnChoiceChanged(Parameter)
                txt3Validate(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Дължина на фаската по ISO.
    ''' </summary>
    ''' <returns></returns>
    Public Property txt2Text As String
        Get
            Return _txt2Text
        End Get
        Set(value As String)
            ' Setting the second box does not mark the choice dirty. It only re-checks the first
            ' box, whose rule compares against this value, and raises txt1Text so the error
            ' display updates.
            If (Not _txt2Text = value) Then
                Me._txt2Text = value
                txt1Validate(True)
                OnPropertyChanged("txt2Text")
            End If
        End Set
    End Property

    Public Property txt3Text As String
        Get
            Return _txt3Text
        End Get
        Set(value As String)
            ' Only the third box's own check runs here. The first box is re-checked indirectly
            ' when that check rewrites txt2Text.
            If (Not _txt3Text = value) Then
                _txt3Text = value
                Me.IsDefaultChoice = False
                Me.IsDirty = True
                txt3Validate()
                OnPropertyChanged("txt3Text")
                OnChoiceChanged(Parameter)
            End If
        End Set
    End Property

    Public Property txt1IsReadOnly As Boolean
        Get
            Return _txt1IsReadOnly
        End Get
        Set(value As Boolean)
            _txt1IsReadOnly = value
            OnPropertyChanged("txt1IsReadOnly")
        End Set
    End Property

    Public Property txt2IsReadOnly As Boolean
        Get
            Return _txt2IsReadOnly
        End Get
        Set(value As Boolean)
            _txt2IsReadOnly = value
            OnPropertyChanged("txt2IsReadOnly")
        End Set
    End Property

    Public Property txt3IsReadOnly As Boolean
        Get
            Return _txt3IsReadOnly
        End Get
        Set(value As Boolean)
            _txt3IsReadOnly = value
            OnPropertyChanged("txt3IsReadOnly")
        End Set
    End Property

    Private ReadOnly Property [Errors] As Errors
        Get
            Return _Errors
        End Get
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

    ''' <summary>
    ''' Restores the stored choice by ID among the alternatives and reads the three labels from
    ''' ExtraText as label1#label2#label3. It then fills the boxes and read-only flags from the
    ''' stored Value the same way the SelectedItem setter does, but without accepting.
    ''' </summary>
    Public Sub New(objParameter As clsParameter)
        MyBase.New(objParameter)

        If Choice IsNot Nothing Then
            _SelectedItem = Me.Alternatives.FindByID(Choice.ID)
        Else
            _SelectedItem = NullAlternative
        End If
        _IsDropDownOpen = True

        ' A missing label part is swallowed: labels already read keep their text and the rest stay
        ' Nothing.
        Try
            _txt1Label = objParameter.ExtraText.Split("#")(0)
            _txt2Label = objParameter.ExtraText.Split("#")(1)
            _txt3Label = objParameter.ExtraText.Split("#")(2)
        Catch ex As Exception

        End Try

        ' With no choice yet the boxes stay empty until an alternative is picked.
        If Choice Is Nothing Then Return
        _txt1Text = Choice.Value.Split("#")(1)
        _txt2Text = Choice.Value.Split("#")(2)
        _txt3Text = Choice.Value.Split("#")(3)

        Select Case Choice.Value.Split("#")(0)

            Case "0"

                _txt1IsReadOnly = True
                _txt2IsReadOnly = True
                _txt3IsReadOnly = True

            Case Else

                _txt1IsReadOnly = False
                _txt2IsReadOnly = True
                _txt3IsReadOnly = False

        End Select

    End Sub

    Private _HandleEnterCommand As ICommand
    Public ReadOnly Property HandleEnterCommand As ICommand
        Get
            ' Created on first use and then reused, so bindings always get the same command
            ' instance.
            If _HandleEnterCommand Is Nothing Then
                _HandleEnterCommand = New RelayCommand(AddressOf ExecuteHandleEnter)
            End If
            Return _HandleEnterCommand
        End Get
    End Property

    ''' <summary>
    ''' Accept stays disabled while any field has an error or no alternative is picked.
    ''' </summary>
    Protected Overrides Function CanExecuteAccept(param As Object) As Boolean
        Return Not [Errors].HasErrors AndAlso SelectedItem IsNot NullAlternative
    End Function

    ''' <summary>
    ''' Commits the edit and makes the picked alternative the choice. Its Value is rebuilt from the
    ''' kept mode and the three boxes; for example, mode "1" with boxes "2", "2.0000" and "45" gives
    ''' "1#2#2.0000#45".
    ''' </summary>
    Protected Overrides Sub ExecuteAccept(parm As Object)
        IsDirty = False
        IsDefaultChoice = False
        Choice = SelectedItem
        Choice.Value = Choice.Value.Split("#")(0) & "#" & txt1Text & "#" & txt2Text & "#" & txt3Text

        OnChoiceMade()

    End Sub

    Protected Sub ExecuteHandleEnter()
        ' Enter only commits when something changed or the shown value is still the default, so
        ' pressing Enter again on an accepted value does nothing.
        If IsDirty OrElse IsDefaultChoice Then
            '''' this is the Enter key on the [TextBox]
            OnChoiceChanged(Parameter)
            If Me.AcceptCommand.CanExecute(Nothing) Then Me.AcceptCommand.Execute(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Clears the old txt1Text error, then adds one when the first box is numeric and larger than
    ''' the second. For txt1 "3" and txt2 "2" the message is "2 &gt; 3 !!". A non-numeric first box
    ''' gets no error here.
    ''' </summary>
    Public Sub txt1Validate(Optional IsRaisePropertyChanged As Boolean = False)

        [Errors].ClearErrors("txt1Text")
        'Код за валидация на геометричната дължина на фаската.

        If IsNumeric(txt1Text) Then
            'Проверка дали проверяваната дължина е по-малка от
            'дължината на фаската txt2
            If CDec(txt1Text) > CDec(txt2Text) Then
                [Errors].AddError("txt1Text", txt2Text & " > " & txt1Text & " !!", False)
            End If

        End If

        ' The txt1Text setter raises its own notification, so only callers outside it ask for one
        ' here.
        If IsRaisePropertyChanged Then OnPropertyChanged("txt1Text")

    End Sub

    ''' <summary>
    ''' Валидация на введените данни за фаска.
    ''' </summary>
    ''' 
    Public Sub txt3Validate(Optional IsRaisePropertyChanged As Boolean = False)

        ' Cleared first, so a corrected value drops the previous message. The check itself runs
        ' only when both the first and third boxes are numeric.
        [Errors].ClearErrors("txt3Text")

        If IsNumeric(txt1Text) AndAlso IsNumeric(txt3Text) Then
            Try

                'Проверка за вход Goals.ChamferInput на подадена фаска и край на фаската
                'за да може да се калкулира правилно.


                Dim objGeneratedObject As DBController.GenLogic.GeneratedObject = CType(Me.Parameter.PassThroughObject("GeneratedObject"), DBController.GenLogic.GeneratedObject)
                Dim strChamferCheck As String
                ' Passed into Calculate_ChamferValues. Whatever it holds afterwards is written to
                ' the second box with four decimals, for example 1.5 becomes "1.5000". That
                ' assignment re-checks the first box through the txt2Text setter.
                Dim decLengthOfChamfer_txt2 As Decimal
                Dim decInputLength_txt1 As Decimal = CDec(txt1Text)
                Dim decLengthOrAngle As Decimal

                decLengthOrAngle = CDec(txt3Text)

                'Проверки на фаска:
                strChamferCheck = GenLogic.ObjectElement.Machining.Calculate_ChamferValues(decLengthOfChamfer_txt2, Nothing, CStr(decInputLength_txt1), CStr(decLengthOrAngle), objGeneratedObject)

                ' Any result other than "OK" is kept as the txt3Text error message.
                If strChamferCheck <> "OK" Then
                    [Errors].AddError("txt3Text", strChamferCheck, False)
                End If

                'Записва дължината на разстояние от проверяваната по
                'Y до края на фаската в txt2 -> но без проверка в txt2Validate().
                txt2Text = System.Convert.ToDouble(decLengthOfChamfer_txt2).ToString("#0.0000")

            Catch ex As Exception
                ' Any exception in the check, including the cast of the pass-through object, is
                ' shown in a message box instead of being raised, and no error is recorded for it.
                MsgBox(ex.ToString)
            End Try
        End If


        If IsRaisePropertyChanged Then OnPropertyChanged("txt3Text")

    End Sub

#Region " Implementation of IDataErrorInfo ( yucky! )"

#Region " IDataErrorInfo Members... "

    Public ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
        Get
            ' No object-level error is reported; errors exist only per property.
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Item(propertyName As String) As String Implements IDataErrorInfo.Item
        Get
            ' Several messages for one property are shown one per line. Nothing means the bound
            ' box shows no error.
            If [Errors].ContainsKey(propertyName) Then _
                Return String.Join(Environment.NewLine, [Errors](propertyName))
            Return Nothing
        End Get
    End Property

#End Region

#End Region

#End Region

End Class
