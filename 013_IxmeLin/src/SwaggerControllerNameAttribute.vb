''' <summary>
''' Attaches one non-empty controller name to a class, and ControllerName reads it back.
''' </summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
Public Class SwaggerControllerNameAttribute : Inherits Attribute
Public Sub New(ByVal ctrlrName As String)
' An empty string is rejected with ArgumentNullException, the same as Nothing.
If String.IsNullOrEmpty(ctrlrName) Then
Throw New ArgumentNullException("ctrlrName")
End If
ControllerName = ctrlrName
End Sub
Private _ControllerName As String
Public Property ControllerName() As String
Get
Return Me._ControllerName
End Get
Set(ByVal value As String)
Me._ControllerName = value
End Set
End Property
End Class
