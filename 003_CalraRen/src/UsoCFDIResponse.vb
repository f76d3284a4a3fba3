''' <summary>
''' The CFDI use and tax regime catalogues.
''' </summary>
Public Class UsoCFDIResponse
    Public Property status As Boolean
    Public Property request As String
    Public Property msg As String
    Public Property countUsoCFDI As Integer
    Public Property countRegimenFiscal As Integer
    Public Property UsoCFDI As List(Of UsoCFDI)
    Public Property RegimenFiscal As List(Of RegimenFiscal)
End Class

''' <summary>
''' The issuer's data for the invoice form, with the catalogues and the default CFDI use.
''' </summary>
Public Class CFDIData
    Public Property status As Boolean
    Public Property request As String
    Public Property msg As String
    Public Property rfc As String
    Public Property nombre As String
    Public Property defaultUsoCfdi As String
    Public Property regimenFiscales As List(Of RegimenFiscal)
    Public Property usosCfdi As List(Of UsoCFDI)
End Class

Public Class UsoCFDI
    Public Property c_UsoCFDI As String
    Public Property Descripcion As String
End Class

Public Class RegimenFiscal
    Public Property c_RegimenFiscal As String
    Public Property Descripcion As String
End Class
