Imports System.Globalization

Namespace GenLogic.ObjectElement

    ''' <summary>
    ''' Machining rules that the rows check their input with.
    ''' </summary>
    Public Class Machining

        ''' <summary>
        ''' The chamfer at the start of the thread. The longest chamfer of an angle (to the axis)
        ''' reaches the thread root: thread depth / tan(angle). It is returned in
        ''' decChamferLength (user's unit) whenever the angle is valid.
        ''' </summary>
        ''' <returns>"OK", or why the chamfer length and angle do not fit the thread.</returns>
        Public Shared Function Calculate_ChamferValues(ByRef decChamferLength As Decimal, objRequester As clsRequester, strInputLength As String, strLengthOrAngle As String, objGeneratedObject As GeneratedObject) As String
            Dim objGen As GeneratedObject = objGeneratedObject
            Dim decInput, decAngle As Decimal
            If objGen Is Nothing OrElse objGen.ThreadP = 0 Then Return "Choose the thread before the chamfer."
            If Not Process.UserNumber(strInputLength, decInput) OrElse Not Process.UserNumber(strLengthOrAngle, decAngle) Then Return "The chamfer length and angle must be numbers."
            If decAngle <= 0 OrElse decAngle >= 90 Then Return "The chamfer angle must lie between 0 and 90 degrees."
            decChamferLength = Math.Round(objGen.ToUser(objGen.ThreadDepth / CDec(Math.Tan(decAngle * Math.PI / 180))), 4)
            If decInput <= 0 Then Return "The chamfer length must be above 0."
            If decInput > decChamferLength Then Return "A chamfer of " & decInput.ToString(CultureInfo.CurrentCulture) & " " & objGen.LengthUnit & " at " & decAngle.ToString(CultureInfo.CurrentCulture) & " degrees cuts below the root of " & objGen.ThreadName & "; it may be " & decChamferLength.ToString("0.0000", CultureInfo.CurrentCulture) & " " & objGen.LengthUnit & " at most."
            If objGen.ThreadLength > 0 AndAlso objGen.FromUser(decInput) >= objGen.ThreadLength Then Return "The chamfer must be shorter than the thread length of " & objGen.Fmt(objGen.ThreadLength) & " " & objGen.LengthUnit & "."
            Return "OK"
        End Function

    End Class

End Namespace
