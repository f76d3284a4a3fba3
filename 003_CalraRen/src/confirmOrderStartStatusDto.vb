' Holds plain data classes with auto-implemented properties and no behavior, so every value is
' filled in and read by other code. The order-related classes describe line items with their
' subitems, charges, other totals, delivery discounts, the customer and the store. storeIdDto
' carries one store's identifiers, client credentials, webhook settings and access token.
' ItemRappiMenu and CategoryRappiMenu describe menu entries grouped under categories, and the last
' classes record saved menus and categories per store.
Imports System.ComponentModel.DataAnnotations
Public Class totals__charges
    Property shipping As Decimal
    Property service_fee As Decimal
End Class

Public Class totals__other_totals
    Property tip As Decimal
    Property total_rappi_pay As Decimal
    Property total_rappi_credits As Decimal
End Class

Public Class items
    Property sku As String
    Property id As String
    Property name As String
    Property type As String
    Property comments As String
    Property unit_price_with_discount As Decimal
    Property unit_price_without_discount As Decimal
    Property percentage_discount As Decimal
    Property quantity As Decimal
    ''' <summary>
    ''' This list starts as Nothing until assigned, so callers must check it before iterating.
    ''' Subitems repeat the item price fields but have no further nesting.
    ''' </summary>
    Property subitems As List(Of items__subitems)
End Class

Public Class items__subitems
    Property sku As String
    Property id As String
    Property name As String
    Property type As String
    Property comments As String
    Property unit_price_with_discount As Decimal
    Property unit_price_without_discount As Decimal
    Property percentage_discount As Decimal
    Property quantity As Decimal
End Class

Public Class delivery_discount
    Property total_percentage_discount As Decimal
    Property total_value_discount As Decimal
End Class

Public Class customer
    Property first_name As String
    Property last_name As String
    Property phone_number As String
    Property document_number As String
    Property user_type As String
End Class

Public Class store
    Property internal_id As String
    Property external_id As String
    Property name As String
End Class

Public Class CfgJSONDataRappi
    ''' <summary>
    ''' This list starts as Nothing until assigned, so an empty configuration must be checked before
    ''' looping.
    ''' </summary>
    Property Rappi As List(Of rappiStoreJSONData)
End Class
Public Class rappiStoreJSONData
    Property storeId As Integer
    Property storeName As String
End Class

Public Class storeIdDto
    ''' <summary>
    ''' storeId is Double here but Integer in rappiStoreJSONData, so matching a configured store
    ''' against this value needs a numeric conversion.
    ''' </summary>
    Property storeId As Double
    Property integrationId As Double
    Property name As String
    Property clientId As String
    Property clientSecret As String
    Property audience As String
    Property pdvServer As String

    Property webhook_Url As String
    Property webhook_secretKey As String
    Property webhook_lastUpdate As DateTime

    Property rappiURL As Integer
    Property rappiAuth As Integer
    Property rappiAccessToken As String
    Property rappiAccessTokenJSON As String
End Class

Public Class RappiMenuDto
    Property storeid As String
    Property items As List(Of ItemRappiMenu)
End Class

Public Class ItemRappiMenu
    Property sku As String
    Property plu As String
    Property name As String = Nothing
    Property description As String = Nothing
    Property stock As String
    Property type As String
    Property price As Decimal
    Property category As CategoryRappiMenu
    Property imageUrl As String = Nothing
    ''' <summary>
    ''' Entries nest through children, which can go to any depth, so walking a menu needs recursion
    ''' or a stack.
    ''' </summary>
    Property children As List(Of ItemRappiMenu)
    Property availableFrom As String
    Property availableTo As String
    Property rappiIds As List(Of String)
    Property sortingPosition As Integer = 0
    Property maxLimit As Integer = 0
End Class

Public Class CategoryRappiMenu
    Property id As String
    Property name As String
    ''' <summary>
    ''' Range is inclusive, so 0 and 20 both pass. It is checked only when DataAnnotations
    ''' validation runs, not when the property is assigned.
    ''' </summary>
    <Range(0, 20)>
    Property minQty As Integer
    <Range(0, 20)>
    Property maxQty As Integer
    Property sortingPosition As Integer
End Class

Public Class RappiMenuDT
    Property id As Integer
    Property storeid As String
    Property storeName As String
    Property menuName As String
    ''' <summary>
    ''' The brackets are needed because Date is a Visual Basic keyword.
    ''' </summary>
    Property [date] As DateTime
End Class

Public Class RappiMenuCat
    Property id As String
    Property rappiId As String
    Property name As String
    Property sortingPosition As Integer
End Class
