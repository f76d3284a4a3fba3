' Declares integer-backed enumerations for order-cancellation reasons, webhook event kinds and log
' levels, with Spanish Description attributes giving readable text for the members of the first
' two.
Imports System.ComponentModel

Public Enum Rappi_cancel_type As Integer
    <Description("Precio incorrecto en un producto.")>
    ITEM_WRONG_PRICE = 0
    <Description("Producto no encontrado.")>
    ITEM_NOT_FOUND = 1
    <Description("Producto no disponible.")>
    ITEM_OUT_OF_STOCK = 2
    <Description("Falta informacion en orden.")>
    ORDER_MISSING_INFORMATION = 3
    <Description("Falta informacion en direccion de orden.")>
    ORDER_MISSING_ADDRESS_INFORMATION = 4
    <Description("Total de orden incorrecto.")>
    ORDER_TOTAL_INCORRECT = 5
End Enum

''' <summary>
''' Members are numbered 0 to 6 in declaration order, so an integer for an event converts back to
''' its member with a plain cast.
''' </summary>
Public Enum WebHook_Events As Integer
    <Description("Evento de creación de la orden")>
    NEW_ORDER = 0
    <Description("Eventos de cancelación de pedidos")>
    ORDER_EVENT_CANCEL = 1
    <Description("Otros eventos del pedido")>
    ORDER_OTHER_EVENT = 2
    <Description("Eventos de aprobación del menú")>
    MENU_APPROVED = 3
    <Description("Eventos de rechazo del menú")>
    MENU_REJECTED = 4
    <Description("ste evento habilita el proceso de health check")>
    PING = 5
    <Description("Este evento habilita el proceso información de conectividad de las tiendas. (Cuando deja o vuelve a estar disponible para operar)")>
    STORE_CONNECTIVITY = 6
End Enum

''' <summary>
''' Log levels as WriteLog numbers them.
''' </summary>
Public Enum dmsgType As Integer
    ''' <summary>
    ''' Only 1 and 3 are named; converting another integer such as 2 still gives a dmsgType value,
    ''' just one matching no member.
    ''' </summary>
    Informativo = 1
    [Error] = 3
End Enum
