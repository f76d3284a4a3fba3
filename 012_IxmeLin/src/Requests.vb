' Lists four HTTP verbs, each tagged with a matching Description.
Imports System.ComponentModel

Public Enum Requests
    <Description("GET")>
    [GET]
    <Description("POST")>
    POST
    <Description("PUT")>
    [PUT]
    <Description("DELETE")>
    DELETE
End Enum
