' Four HTTP verbs, each with a Description attribute holding its text.
Imports System.ComponentModel

Public Enum Requests
    <Description("GET")> [GET]
    <Description("POST")> POST
    <Description("PUT")> [PUT]
    <Description("DELETE")> [DELETE]
End Enum
