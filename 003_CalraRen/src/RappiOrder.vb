''' <summary>
''' A Rappi order as its NEW_ORDER webhook sends it: the order's detail, the customer and the store.
''' </summary>
Public Class RappiOrder
    Property order_detail As order_detail
    Property customer As customer
    Property store As store
End Class

Public Class order_detail
    Property order_id As String
    Property cooking_time As Integer
    Property created_at As String
    Property delivery_method As String
    Property totals As totals
    Property items As List(Of items)
End Class

Public Class totals
    Property total_products_with_discount As Decimal
    Property total_products_without_discount As Decimal
    Property total_order As Decimal
    Property charges As totals__charges
    Property other_totals As totals__other_totals
End Class

''' <summary>
''' One row of BDDel's orders table with the order as Rappi sent it. status: 0 waiting, 1 accepted,
''' 2 in process, 3 ready, 4 on its way, 5 delivered, 86 rejected.
''' </summary>
Public Class order
    Property orderId As String
    Property platform As String
    Property storeId As String
    Property status As Integer
    Property subTotal As Decimal
    Property total As Decimal
    Property createdTime As String
    Property acceptedTime As String
    Property readyTime As String
    Property rejectedTime As String
    Property rejectedReason As String
    Property cookingTime As Integer
    Property deliveryMethod As String
    Property clientName As String
    Property clientPhone As String
    Property orderData As RappiOrder
End Class

''' <summary>
''' The answer to Rappi's webhooks: status "OK" when the event was taken.
''' </summary>
Public Class Rappi_NEW_ORDER_Webhook_Response
    Property status As String
    Property description As String
End Class

''' <summary>
''' A till's Rappi settings (SQLite rappiTerminals): its address, its store and its state.
''' </summary>
Public Class Rappi_Terminal_Post
    Property terminal As String
    Property ipaddr As String
    Property storeid As String
    Property status As Integer
    Property lastUpdate As DateTime
End Class

Public Class Rappi_Terminal_Response
    Property status As String
    Property message As String
End Class
