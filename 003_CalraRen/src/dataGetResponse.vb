''' <summary>
''' dataGetResponse pairs status with datasetPdv; dataResponse holds datasetPdv alone.
''' </summary>
Public Class dataGetResponse
    Public Property status As String
    Public Property datasetPdv As String
End Class

Public Class dataResponse
    Public Property datasetPdv As String
End Class
