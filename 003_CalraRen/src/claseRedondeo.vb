''' <summary>
''' Rounds half up to 0–4 decimals: Fix splits off the integer part, the fraction is scaled, 0.5 is
''' added and the result is truncated. For 2.345 at two places, Int(34.5+0.5)=35, which gives 2.35.
''' Other place counts return the value unchanged.
''' </summary>
Public Class claseRedondeo

    Private intR As Integer, decR As Decimal

    Public Function Redondeo(ByVal Valor As Decimal, ByRef Decimales As Integer)
        intR = Fix(Valor)
        decR = Int((Valor - intR) * (10 ^ Decimales) + 0.5)

        Select Case Decimales
            Case 0
                Valor = intR + (decR / 1)
            Case 1
                Valor = intR + (decR / 10)
            Case 2
                Valor = intR + (decR / 100)
            Case 3
                Valor = intR + (decR / 1000)
            Case 4
                Valor = intR + (decR / 10000)
        End Select

        Return Valor
    End Function

End Class
