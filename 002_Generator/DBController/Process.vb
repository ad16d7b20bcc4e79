Namespace GenLogic

    Public Class Process

#Region "Declarations"
        Private _enmOperator As clsEnums.enmOperator
        Private _enmPrivateLabel As clsEnums.enmPrivateLabel
        Private _enmMeasuringSystem As clsEnums.enmMeasuringSystem
        Private _enmToolingAmericanMetric As clsEnums.enmMeasuringSystem
        Private _enmToolingSystem As clsEnums.enmToolingSystem
        Private _objActiveParameter As clsParameter
        Private _objGeneratedObject As GeneratedObject
#End Region

#Region "Properties"
        Public ReadOnly Property PrivateLabel As clsEnums.enmPrivateLabel
            Get
                Return _enmPrivateLabel
            End Get
        End Property

        Public ReadOnly Property Disclaimer As String
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property MeasuringSystem As clsEnums.enmMeasuringSystem
            Get
                Return _enmMeasuringSystem
            End Get
        End Property

        Public ReadOnly Property ToolingAmericanMetric As clsEnums.enmMeasuringSystem
            Get
                Return _enmToolingAmericanMetric
            End Get
        End Property

        Public ReadOnly Property LanguageList As clsComboList
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property MeasuringSystemList As clsComboList
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property ToolingAmericanMetricList As clsComboList
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property ToolingSystemList As clsToolingSystemCol
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property ToolingSystem As clsEnums.enmToolingSystem
            Get
                Return _enmToolingSystem
            End Get
        End Property

        Public ReadOnly Property ActiveParameter As clsParameter
            Get
                Return _objActiveParameter
            End Get
        End Property

        Public ReadOnly Property IsComplete As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property CompletedPopupText As String
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property GeneratedObject As GeneratedObject
            Get
                Return _objGeneratedObject
            End Get
        End Property
#End Region

#Region "Constructor"
        Public Sub New(objOperator As clsEnums.enmOperator, objRequester As clsRequester)
            _enmOperator = objOperator
        End Sub
#End Region

#Region "Methods"
        Public Function SetMeasuringSystem(enmMeasuringSystem As clsEnums.enmMeasuringSystem, objRequester As clsRequester) As clsFault
            Return New clsFault
        End Function

        Public Function SetToolingAmericanMetric(enmMeasuringSystem As clsEnums.enmMeasuringSystem, objRequester As clsRequester) As clsFault
            Return New clsFault
        End Function

        Public Function SetToolingSystem(enmToolingSystem As clsEnums.enmToolingSystem, objRequester As clsRequester) As clsFault
            Return New clsFault
        End Function

        Public Function HandleParameterChoiceMade(objRequester As clsRequester) As clsFault
            Return New clsFault
        End Function

        Public Function ChangeActiveParameter(objParameter As clsParameter, objRequester As clsRequester) As clsFault
            Return New clsFault
        End Function
#End Region

    End Class

    ''' <summary>
    ''' The tooling systems a process offers.
    ''' </summary>
    Public Class clsToolingSystemCol
        Inherits List(Of clsToolingSystem)

        Public Sub SortByToolingSystem()
            Sort(Function(x, y) x.ToolingSystem.CompareTo(y.ToolingSystem))
        End Sub
    End Class

End Namespace
