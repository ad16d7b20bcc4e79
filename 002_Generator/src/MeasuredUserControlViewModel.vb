' Adds a unit-of-measure caption to user-control view models, taken from the first alternative
' that has non-empty unit text.
Imports DBController

Public MustInherit Class MeasuredUserControlViewModel

    Inherits UserControlViewModel

#Region " Variables... "

    Private _UofM As String = String.Empty

#End Region

#Region " Properties... "

    Public ReadOnly Property UofM As String
        Get
            Return _UofM
        End Get
    End Property

    Public ReadOnly Property IsUofMVisible As Boolean
        Get
            Return Not String.IsNullOrEmpty(_UofM)
        End Get
    End Property

#End Region

#Region " CTOR & methods... "

    Public Sub New(objParameter As clsParameter)
        MyBase.New(objParameter)

        ' SkipWhile followed by FirstOrDefault finds the first alternative with unit text. If none
        ' has any, UofM stays empty and IsUofMVisible is False.
        Dim objAlternative As clsAlternative = Alternatives.SkipWhile(Function(a) String.IsNullOrEmpty(a.TextForUnitsOfMeasure)).FirstOrDefault
        If Not objAlternative Is Nothing Then
            _UofM = objAlternative.TextForUnitsOfMeasure
        End If
    End Sub

#End Region

End Class
