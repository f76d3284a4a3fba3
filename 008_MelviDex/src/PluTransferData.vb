''' <summary>
''' One point-of-sale product as FrmPlus sends it to FrmRappi: its code, short and long names, the
''' nine price tables and the tax table.
''' </summary>
Public Class PluTransferData
    Property plu As String
    Property nomC As String
    Property nomL As String
    Property precio1 As Decimal
    Property precio2 As Decimal
    Property precio3 As Decimal
    Property precio4 As Decimal
    Property precio5 As Decimal
    Property precio6 As Decimal
    Property precio7 As Decimal
    Property precio8 As Decimal
    Property precio9 As Decimal
    Property tabIva As Decimal
End Class
