Option Compare Text
''' <summary>
''' Turns a money amount into uppercase Spanish words in parentheses, followed by the cents as
''' "NN/100" and "M.N." or "USD". Callers set Clase_DblImporte and Clase_StrMoneda, call
''' Clase_ConvierteImporteAtexto, then read Clase_StrImporte. Every helper shares its state through
''' the private fields below, so the order of calls inside the class matters.
''' </summary>
Public Class claseImporteAtexto
    Public Clase_StrImporte As String
    Public Clase_DblImporte As Double
    ''' <summary>
    ''' "P" selects pesos and "M.N."; any other value selects dollars and "USD". Because of Option
    ''' Compare Text, "p" also counts as pesos.
    ''' </summary>
    Public Clase_StrMoneda As String
    Private StrEntero As String, DblEntero As Double
    Private StrDecimal As String, DblDecimal As Double
    Private BolBanPesos As Boolean, BolBanPesos2 As Boolean
    Private IntLongEntero As Integer
    Private IntLongitud As Integer, IntPosicion1 As Integer
    Private IntPosicion2 As Integer, IntPosicion3 As Integer
    Private StrNum10_15 As String
    Private StrDecimal_100 As String
    Private StrCantidad As String
    ''' <summary>
    ''' Set to True before each three-digit group is spelled. Texto_0_9 clears it only when the
    ''' whole group is zero, so callers can leave empty thousands or units groups out of the text.
    ''' </summary>
    Private BolBanMiles As Boolean
    Private StrMonedaSing As String
    Private StrMonedaPlur As String
    Private IntMensaje As Integer
    ''' <summary>
    ''' Index 0 of all three tables is never loaded. Digits of zero are handled by explicit branches
    ''' before any lookup.
    ''' </summary>
    Private Str1_15(15) As String
    Private Str10_90(9) As String
    Private Str100_900(9) As String

    Public Sub Clase_ConvierteImporteAtexto()


        Carga_textos()
        Texto_moneda()

        ' Rounds to cents before taking the integer part. For 9.999, Int(999.9+0.5)=1000 and
        ' 1000/100=10, so the integer is 10 and the cents become 0, not 99.
        DblEntero = Int(Int(100 * Clase_DblImporte + 0.5) / 100)

        'convertimos a texto
        StrEntero = Mid$(Str$(DblEntero), 2)
        IntLongEntero = Len(StrEntero)
        'cantidad en decimales
        DblDecimal = Clase_DblImporte - DblEntero
        ' Cents come from the same rounded total in whole units. For 1234.567, this gives 123457 -
        ' 123400 = 57.
        DblDecimal = Int(100 * Clase_DblImporte + 0.5) - 100 * DblEntero
        StrDecimal = Mid$(Str$(DblDecimal), 2)
        'Corrige error en decenas
        If Len(StrDecimal) = 1 Then
            ' A single digit of cents is padded, so 5 becomes "05" and the result reads "05/100".
            StrDecimal = "0" & StrDecimal
        ElseIf Val(StrDecimal) = 0 Then
            StrDecimal = "00"
        End If
        'Une entero y decimal
        StrCantidad = StrEntero & "." & StrDecimal

        'DECIMAL_A_100 (cantidad decimal/100)
        StrDecimal_100 = StrDecimal & "/100 "
        If Clase_StrMoneda = "P" Then
            StrDecimal_100 &= "M.N."
        Else
            StrDecimal_100 &= "USD"
        End If

        ' Seven to nine digits are split into a millions group and two three-digit groups. Four to
        ' six digits go to Texto_1000_999999, and up to three digits are spelled directly.
        If IntLongEntero > 9 Then
            IntMensaje = 1
            ExhibeMensaje()
        ElseIf IntLongEntero > 3 Then
            If IntLongEntero > 6 Then
                ' Takes the leading one to three digits as the millions count. For 12345678,
                ' StrCantidad is "12345678.00" and this yields "12".
                StrEntero = Mid$(StrCantidad, 1, IntLongEntero - 6)
                ' Both flags stop Texto_pesos and Texto_peso from adding the currency word inside
                ' the millions group.
                BolBanPesos = True 'indica que es pesos
                BolBanPesos2 = True 'indica que es pesos
                IntLongitud = IntLongEntero - 6
                Define_texto()
                ' Only a lone leading 1 reads as the singular "UN MILLON". "21" still gives
                ' "VEINTE Y UN MILLONES".
                If IntLongitud = 1 Then
                    If IntPosicion1 = 1 Then
                        Clase_StrImporte = StrNum10_15 & "MILLON "
                        Texto_millones()
                    Else
                        Clase_StrImporte = StrNum10_15 & "MILLONES "
                        Texto_millones()
                    End If
                Else
                    Clase_StrImporte = StrNum10_15 & "MILLONES "
                    Texto_millones()
                End If
            Else
                Texto_1000_999999()
            End If
        Else
            BolBanPesos = False 'Indica que no es pesos
            BolBanPesos2 = False  'Indica que no es pesos
            IntLongitud = IntLongEntero
            Define_texto()
            Clase_StrImporte = StrNum10_15 & StrDecimal_100
        End If
        ' The parentheses are added in every branch, including the one for more than nine digits.
        Clase_StrImporte = "(" & Clase_StrImporte & ")"

    End Sub

    ''' <summary>
    ''' Spells StrEntero, which has IntLongitud digits (1 to 3), into StrNum10_15. It adds the
    ''' currency word only when BolBanPesos2 is False.
    ''' </summary>
    Private Sub Define_texto()
        Select Case IntLongitud
            Case 1
                IntPosicion1 = Val(StrEntero)
                If IntPosicion1 = 0 Then
                    StrNum10_15 = "CERO "
                    Texto_pesos()
                ElseIf IntPosicion1 = 1 Then
                    StrNum10_15 = "UN "
                    Texto_peso()
                Else
                    StrNum10_15 = Str1_15(IntPosicion1)
                    Texto_pesos()
                End If
            Case 2
                IntPosicion2 = Val(Mid$(StrEntero, 1, 1))
                IntPosicion1 = Val(Mid$(StrEntero, 2, 1))
                Texto_0_9()
            Case 3
                IntPosicion3 = Val(Mid$(StrEntero, 1, 1))
                IntPosicion2 = Val(Mid$(StrEntero, 2, 1))
                IntPosicion1 = Val(Mid$(StrEntero, 3, 1))
                ' The hundreds digit is split into "greater than 1" and "exactly 1" so that a bare
                ' 100 reads "CIEN" while 101 to 199 use "CIENTO". For example, 101 gives "CIENTO
                ' UN PESOS".
                If IntPosicion3 > 0 Then
                    If IntPosicion3 > 1 Then
                        If IntPosicion2 > 1 Then
                            Texto_y_un()
                            StrNum10_15 = Str100_900(IntPosicion3) & StrNum10_15
                            Texto_pesos()
                        ElseIf IntPosicion2 <> 0 Then
                            Texto_10_19()
                            StrNum10_15 = Str100_900(IntPosicion3) & StrNum10_15
                            Texto_pesos()
                        Else
                            If IntPosicion1 = 0 Then
                                StrNum10_15 = Str100_900(IntPosicion3)
                                Texto_pesos()
                            ElseIf IntPosicion1 = 1 Then
                                StrNum10_15 = Str100_900(IntPosicion3) & "UN "
                                Texto_pesos()
                            Else
                                StrNum10_15 = Str100_900(IntPosicion3) & Str1_15(IntPosicion1)
                                Texto_pesos()
                            End If
                        End If
                    Else
                        If IntPosicion2 > 1 Then
                            Texto_y_un()
                            StrNum10_15 = Str100_900(IntPosicion3) & StrNum10_15
                            Texto_pesos()
                        ElseIf IntPosicion2 <> 0 Then
                            Texto_10_19()
                            StrNum10_15 = Str100_900(IntPosicion3) & StrNum10_15
                            Texto_pesos()
                        Else
                            If IntPosicion1 = 0 Then
                                StrNum10_15 = "CIEN "
                                Texto_pesos()
                            ElseIf IntPosicion1 = 1 Then
                                StrNum10_15 = Str100_900(IntPosicion3) & "UN "
                                Texto_pesos()
                            Else
                                StrNum10_15 = Str100_900(IntPosicion3) & Str1_15(IntPosicion1)
                                Texto_pesos()
                            End If
                        End If
                    End If
                Else
                    ' With no hundreds digit, such as the group "045", only the last two digits
                    ' are spelled.
                    Texto_0_9()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' For 21001, the first call spells "21" as "VEINTE Y UN MIL ". The second spells "001", and
    ''' because BolBanPesos is still True, it gives "UN PESOS", not "UN PESO".
    ''' </summary>
    Private Sub Texto_1000_999999()
        StrEntero = Mid$(StrCantidad, 1, IntLongEntero - 3)
        BolBanPesos = True
        BolBanPesos2 = True
        IntLongitud = IntLongEntero - 3
        Define_texto()
        Clase_StrImporte = StrNum10_15 & "MIL "
        ' Takes the last three integer digits. Position IntLongEntero-2 counts from the start of
        ' StrCantidad, so the decimal point is not reached.
        StrEntero = Mid$(StrCantidad, IntLongEntero - 2, 3)
        BolBanPesos2 = False
        BolBanMiles = True
        IntLongitud = 3
        Define_texto()
        ' If the units group was all zeros, Define_texto ended with "CERO" plus the currency word.
        ' Only the currency word is kept instead, so 5000 reads "CINCO MIL PESOS".
        If BolBanMiles = True Then
            Clase_StrImporte = Clase_StrImporte & StrNum10_15 & StrDecimal_100
        Else
            Clase_StrImporte = Clase_StrImporte & StrMonedaPlur & StrDecimal_100
        End If
    End Sub

    ''' <summary>
    ''' Spells the thousands group of a seven-to-nine-digit amount. When that group is zero it goes
    ''' straight to the units group. If both are zero, "DE" joins the currency to the millions, as
    ''' in 1000000 giving "UN MILLON DE PESOS 00/100 M.N.".
    ''' </summary>
    Private Sub Texto_millones()
        StrEntero = Mid$(StrCantidad, IntLongEntero - 5, 3)
        BolBanPesos2 = True
        BolBanMiles = True
        IntLongitud = 3
        Define_texto()
        ' A nonzero thousands group gets "MIL" and is followed by the units group. For 1500000,
        ' this gives "UN MILLON QUINIENTOS MIL PESOS".
        If BolBanMiles Then
            Clase_StrImporte = Clase_StrImporte & StrNum10_15 & "MIL "
            Texto_Millones2()
        Else
            StrEntero = Mid$(StrCantidad, IntLongEntero - 2, 3)
            BolBanPesos2 = False
            BolBanMiles = True
            IntLongitud = 3
            Define_texto()
            If Not BolBanMiles Then
                Clase_StrImporte = Clase_StrImporte & "DE " & StrMonedaPlur & StrDecimal_100
            Else
                Texto_Millones2()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends the units group after millions or thousands. As in Texto_1000_999999, an all-zero
    ''' group contributes only the plural currency word.
    ''' </summary>
    Private Sub Texto_Millones2()
        StrEntero = Mid$(StrCantidad, IntLongEntero - 2, 3)
        BolBanPesos2 = False
        BolBanMiles = True
        IntLongitud = 3
        Define_texto()
        If BolBanMiles Then
            Clase_StrImporte = Clase_StrImporte & StrNum10_15 & StrDecimal_100
        Else
            Clase_StrImporte = Clase_StrImporte & StrMonedaPlur & StrDecimal_100
        End If
    End Sub

    ''' <summary>
    ''' Spells the two low digits held in IntPosicion2 and IntPosicion1, then adds the currency word
    ''' if BolBanPesos2 allows it.
    ''' </summary>
    Private Sub Texto_0_9()
        If IntPosicion2 > 1 Then
            Texto_y_un()
            Texto_pesos()
        ElseIf IntPosicion2 <> 0 Then
            Texto_10_19()
            Texto_pesos()
        Else
            If IntPosicion1 = 0 Then
                StrNum10_15 = "CERO "
                ' An all-zero pair marks the current three-digit group as empty for the callers
                ' that read BolBanMiles.
                BolBanMiles = False
                Texto_pesos()
            ElseIf IntPosicion1 = 1 Then
                StrNum10_15 = "UN "
                ' BolBanPesos stays True for amounts of 1000 or more, so a final 1 still takes the
                ' plural, as in "MIL UN PESOS". Under 1000 it takes "PESO".
                If BolBanPesos Then
                    Texto_pesos()
                Else
                    Texto_peso()
                End If
            Else
                StrNum10_15 = Str1_15(IntPosicion1)
                Texto_pesos()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Values 10 to 15 have their own words. Values 16 to 19 are built from parts, so 17 becomes
    ''' "DIEZ Y SIETE ".
    ''' </summary>
    Private Sub Texto_10_19()
        Select Case IntPosicion1
            Case 0
                StrNum10_15 = Str1_15(10)
            Case 1
                StrNum10_15 = Str1_15(11)
            Case 2
                StrNum10_15 = Str1_15(12)
            Case 3
                StrNum10_15 = Str1_15(13)
            Case 4
                StrNum10_15 = Str1_15(14)
            Case 5
                StrNum10_15 = Str1_15(15)
            Case Else
                StrNum10_15 = Str1_15(10) & "Y " & Str1_15(IntPosicion1)
        End Select
    End Sub

    ''' <summary>
    ''' Builds tens from 20 up. For example, 20 gives "VEINTE ", 21 gives "VEINTE Y UN ", and 25
    ''' gives "VEINTE Y CINCO ".
    ''' </summary>
    Private Sub Texto_y_un()
        If IntPosicion1 = 0 Then
            StrNum10_15 = Str10_90(IntPosicion2)
        ElseIf IntPosicion1 = 1 Then
            StrNum10_15 = Str10_90(IntPosicion2) & "Y UN "
        Else
            StrNum10_15 = Str10_90(IntPosicion2) & "Y " & Str1_15(IntPosicion1)
        End If
    End Sub

    ''' <summary>
    ''' BolBanPesos2 is False only while spelling an amount under 1000 or the final three-digit
    ''' group. That keeps the currency word at the end of the text.
    ''' </summary>
    Private Sub Texto_pesos()
        If BolBanPesos2 = False Then
            StrNum10_15 = StrNum10_15 & StrMonedaPlur
        End If
    End Sub

    Private Sub Texto_peso()
        If BolBanPesos2 = False Then
            StrNum10_15 = StrNum10_15 & StrMonedaSing
        End If
    End Sub

    ''' <summary>
    ''' Reloaded on every conversion. Each entry ends in a space so that pieces can be joined
    ''' directly.
    ''' </summary>
    Private Sub Carga_textos()
        Str1_15(1) = "UNO "
        Str1_15(2) = "DOS "
        Str1_15(3) = "TRES "
        Str1_15(4) = "CUATRO "
        Str1_15(5) = "CINCO "
        Str1_15(6) = "SEIS "
        Str1_15(7) = "SIETE "
        Str1_15(8) = "OCHO "
        Str1_15(9) = "NUEVE "
        Str1_15(10) = "DIEZ "
        Str1_15(11) = "ONCE "
        Str1_15(12) = "DOCE "
        Str1_15(13) = "TRECE "
        Str1_15(14) = "CATORCE "
        Str1_15(15) = "QUINCE "
        Str10_90(1) = "DIEZ "
        Str10_90(2) = "VEINTE "
        Str10_90(3) = "TREINTA "
        Str10_90(4) = "CUARENTA "
        Str10_90(5) = "CINCUENTA "
        Str10_90(6) = "SESENTA "
        Str10_90(7) = "SETENTA "
        Str10_90(8) = "OCHENTA "
        Str10_90(9) = "NOVENTA "
        Str100_900(1) = "CIENTO "
        Str100_900(2) = "DOSCIENTOS "
        Str100_900(3) = "TRESCIENTOS "
        Str100_900(4) = "CUATROCIENTOS "
        Str100_900(5) = "QUINIENTOS "
        Str100_900(6) = "SEISCIENTOS "
        Str100_900(7) = "SETECIENTOS "
        Str100_900(8) = "OCHOCIENTOS "
        Str100_900(9) = "NOVECIENTOS "
    End Sub

    ''' <summary>
    ''' Sets the singular and plural words that Texto_peso and Texto_pesos append.
    ''' </summary>
    Private Sub Texto_moneda()
        If Clase_StrMoneda = "P" Then
            StrMonedaSing = "PESO "
            StrMonedaPlur = "PESOS "
        Else
            StrMonedaSing = "DOLAR "
            StrMonedaPlur = "DOLARES "
        End If
    End Sub

    Private Sub ExhibeMensaje()
        Select Case IntMensaje
            Case 1
            Case 2
        End Select
    End Sub
End Class
