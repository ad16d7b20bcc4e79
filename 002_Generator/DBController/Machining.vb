Namespace GenLogic.ObjectElement

    Public Class Machining

        Public Shared Function Calculate_ChamferValues(ByRef decChamferLength As Decimal, objRequester As clsRequester, strInputLength As String, strLengthOrAngle As String, objGeneratedObject As GeneratedObject) As String
            Return "OK"
        End Function

    End Class

End Namespace
