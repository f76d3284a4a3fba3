''' <summary>
''' Answer of an invoice request: status "201" invoiced now, "200" already invoiced, else an
''' error. The PDF and XML travel as Base64 text.
''' </summary>
Public Class RespFactura
    Public Property request As String
    Public Property status As String
    Public Property msg As String
    Public Property serie As String
    Public Property folio As String
    Public Property uuid As String
    Public Property nombre As String
    Public Property correo As String
    Public Property rfc As String
    Public Property ticket As String
    Public Property pdfFile64 As String
    Public Property xmlFile64 As String
    Public Property fileName As String
    Public Property opcion As String
    Public Property produccion As Boolean
End Class
