Imports System.ComponentModel.DataAnnotations

Namespace IxmeLin.Security
    ''' <summary>
    ''' Marker attribute with no members of its own, allowed once per property and not inherited by
    ''' overriding properties.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, Inherited:=False, AllowMultiple:=False)>
    Friend NotInheritable Class OptionalAttribute
        Inherits Attribute
    End Class

    ''' <summary>
    ''' Every string field defaults to an empty string rather than Nothing, so a body that omits a
    ''' field still yields a usable value.
    ''' </summary>
    Public Class AuthRequest
        'Return the user specified in the Request.Headers.Authorization definition
        Public Property username As String = ""
        'Return the password specified in the Request.Headers.Authorization definition
        Public Property password As String = ""
        'Grant type 
        <Required>
        Public Property grant_type As String = "password"
        'Refresh Token
        Public Property refresh_token As String = ""
        'PDV Api2 Query?
        Public Property pdvapi As Boolean = False
        'IP:Port
        Public Property terminal As String = ""
        'Reg. Upload Info.
        Public Property uploadReportsData As Boolean = False
        'Client ID
        Public Property client_id As String = ""
        'Client Secret
        Public Property client_secret As String = ""
    End Class

    Public Class Refresh_Token_Data
        Public Property Status As Boolean
        Public Property Msg As String
        Public Property RefreshToken As String
        Public Property UserId As Integer
        ''' <summary>
        ''' IsValid is an Integer here, while the validation responses below carry their isValid as
        ''' a String.
        ''' </summary>
        Public Property IsValid As Integer
        Public Property [Date] As DateTime
        Public Property Ip As String
        Public Property Terminal As String
    End Class

    Public Class Validate_Token_Post
        Public Property token As String
    End Class

    Public Class Validate_Token_Response
        Public Property msg As String
        Public Property isValid As String
    End Class

    Public Class Validate_Refresh_Token_Post
        Public Property refresh_token As String
    End Class

    ''' <summary>
    ''' All three fields are strings, including the user id and date, so callers must parse them
    ''' themselves.
    ''' </summary>
    Public Class Validate_Refresh_Token_Response
        Public Property userid As String
        Public Property isValid As String
        Public Property [date] As String
    End Class
End Namespace
