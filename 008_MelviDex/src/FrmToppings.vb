''' <summary>
''' Declares a public class whose body adds no fields, methods or events.
''' </summary>
Public Class FrmToppings

End Class
