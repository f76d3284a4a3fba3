''' <summary>
''' Groups a large set of account fields as plain auto-properties with no logic, so every value is
''' exactly what the caller assigned. Monetary amounts, including the nine separate payment slots
''' pago1 through pago9, are Decimal, while hora, fecha and several status-like fields stay strings,
''' so no date or number parsing happens here. The opening employee appears twice, as the string
''' empleado_abridor_num and as a nested EmpleadoVista object, and each is set independently. The
''' property [sub] is bracketed because Sub is a Visual Basic keyword.
''' </summary>
Public Class CuentaVista
    Public Property id As Integer
    Public Property hora As String
    Public Property fecha As String
    Public Property pos As String
    Public Property cuenta As String
    Public Property num_personas As Integer
    Public Property num_notas As Integer
    Public Property empleado_abridor_num As String
    Public Property empleado_abridor As EmpleadoVista
    Public Property tipo_cuenta As String
    Public Property cliente As String
    Public Property [sub] As Decimal
    Public Property iva As Decimal
    Public Property cre As Decimal
    Public Property cam As Decimal
    Public Property caja As String
    Public Property folio As Integer
    Public Property locacion As String
    Public Property hrc As String
    Public Property sta As String
    Public Property env As Integer
    Public Property nombre_cuenta As String
    Public Property numero_impreso As Integer
    Public Property tip_vxt As String
    Public Property estado_abierto As String
    Public Property pro As String
    Public Property pago1 As Decimal
    Public Property pago2 As Decimal
    Public Property pago3 As Decimal
    Public Property pago4 As Decimal
    Public Property pago5 As Decimal
    Public Property pago6 As Decimal
    Public Property pago7 As Decimal
    Public Property pago8 As Decimal
    Public Property pago9 As Decimal
    Public Property folio_txt As String
    Public Property dia As Integer
    Public Property tipo As Integer
    Public Property hom As Integer
    Public Property fwd As String
    Public Property nota As String
    Public Property sta_es_efe As String
    Public Property num_pro As String
    Public Property sub_cal As Decimal
    Public Property iva_cal As Decimal
    Public Property sta_web As Integer

End Class
