''' <summary>
''' Token answer of the Rappi sign-in (client credentials). expires is not part of the answer; it is
''' the UTC time the token ends, worked out when it is received.
''' </summary>
Public Class Rappi_Access_Token_Response
    Property access_token As String
    Property expires_in As Integer
    Property scope As String
    Property token_type As String
    Property expires As DateTime
End Class

''' <summary>
''' One store entry of a webhook as Rappi returns it.
''' </summary>
Public Class Rappi_Webhook_Store
    Property store_id As String
    Property url As String
    Property state As String
End Class

''' <summary>
''' A webhook event with its stores: the answer of get, change-url and change-status.
''' </summary>
Public Class Rappi_Webhook_Get_Response
    Property [event] As String
    Property stores As List(Of Rappi_Webhook_Store)
End Class

''' <summary>
''' The answer of create and reset-secret, which also carries the webhook's secret.
''' </summary>
Public Class Rappi_Webhook_Post_Response
    Property [event] As String
    Property secret As String
    Property stores As List(Of Rappi_Webhook_Store)
End Class

Public Class Rappi_Webhook_Request_Data
    Property stores As List(Of String)
    Property url As String
End Class

Public Class Rappi_WebHook_Request
    Property [event] As String
    Property data As List(Of Rappi_Webhook_Request_Data)
End Class

Public Class Rappi_Webhook_Delete_Request
    Property stores As List(Of Long)
End Class

''' <summary>
''' message comes from Rappi; status is set from the HTTP result.
''' </summary>
Public Class Rappi_Webhook_Delete_Response
    Property message As String
    Property status As Boolean
End Class

Public Class Rappi_Webhook_Change_Status_Stores_Request_Data
    Property enable As List(Of String)
    Property disable As List(Of String)
End Class

Public Class Rappi_Webhook_Change_Status_Request_Data
    Property stores As Rappi_Webhook_Change_Status_Stores_Request_Data
End Class

''' <summary>
''' One row of rappiStoresWebhooks.
''' </summary>
Public Class Rappi_Webhook_data
    Property storeId As Long
    Property eventId As Integer
    Property eventIdName As String
    Property url As String
    Property secretKey As String
    Property state As String
    Property lastUpdate As DateTime
End Class

''' <summary>
''' An error answer from Rappi.
''' </summary>
Public Class Rappi_message
    Property message As String
End Class
