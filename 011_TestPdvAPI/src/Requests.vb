' Lists the HTTP methods, each tagged with a Description attribute holding its verb text.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports Newtonsoft
Imports Newtonsoft.Json
Imports OtpNet

Public Enum Requests
    <Description("GET")> [GET] = 0
    <Description("POST")> POST
    <Description("PUT")> PUT
    <Description("DELETE")> DELETE
End Enum
