Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports Newtonsoft.Json.Linq
Imports Xunit
Imports IxmeLin.WebApi_VarsSubsFunc

''' <summary>
''' Gift cards, reward cards, redeeming against a ticket and the app's data over HTTP through
''' Startup, against the SQL Server stand-in with the rows of seed/giftcards.sql.
''' </summary>
<Collection("Sql")>
Public Class GiftCardsTests

    ''' <summary>
    ''' Handed in by xUnit through the constructor. Every HTTP call, token and direct database read
    ''' in this class goes through it.
    ''' </summary>
    Private ReadOnly s As SqlFixture
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test asks s.Token() once and every Call_
    ''' reuses that bearer.
    ''' </summary>
    Private ReadOnly token As String

    Public Sub New(fixture As SqlFixture)
        s = fixture
        token = s.Token()
    End Sub

    ''' <summary>
    ''' Sends the request with the class token and fails the test unless the status is the expected
    ''' one. The failure message carries the route, the numeric status and the raw body. The body is
    ''' then handed back as a JObject when it is one.
    ''' </summary>
    Private Function Call_(method As HttpMethod, route As String, expected As HttpStatusCode, Optional json As String = Nothing) As JObject
        Dim resp = s.Send(method, route, token, json)
        Dim text = resp.Content.ReadAsStringAsync().Result
        Assert.True(resp.StatusCode = expected, route & ": " & CInt(resp.StatusCode) & " " & text)
        ' Only a body whose first character is "{" is parsed. An array, plain text or a body with
        ' leading whitespace gives Nothing, so callers that index the result need a JSON-object
        ' answer.
        Return If(text.StartsWith("{"), JObject.Parse(text), Nothing)
    End Function

    ' The 26 digits of 001's ticket code: account pointer, sales date (ddMMyyyy), total x 100.
    Private Function TicketQr() As String
        ' The code is the account pointer padded to six digits, the sales date as ddMMyyyy and 116
        ' with two decimals. 116 formats as "0000000116.00" and loses its point to give
        ' "000000011600", so 6 + 8 + 12 = 26 digits, the length the redeem test asserts.
        Dim ptr = CInt(s.Scalar("BDPdv", "SELECT PdvCta_Con FROM PdvCta WHERE PdvCta_Cta = '710001'"))
        Dim fecVta = CDate(s.Scalar("BDPdv", "SELECT PdvPrm_FecVta FROM PdvPrm"))
        ' PadLeft only fills. A pointer longer than six digits would make the code longer than 26.
        Return ptr.ToString.PadLeft(6, "0"c) & fecVta.ToString("ddMMyyyy") & 116D.ToString("0000000000.00").Replace(".", "")
    End Function

    ' A card's life: created with 100.00, topped up by PUT and by PATCH, its balance and history,
    ' a second creation refused, deleted.
    <Fact>
    Public Sub GiftCard_CreateTopUpTwiceBalanceHistoryDelete()
        ' A new number answers 201, and the opening amount of 100 becomes the balance.
        Dim rs = Call_(HttpMethod.Post, "giftcards", HttpStatusCode.Created, "{""cardNumber"":""710003"",""name"":""ANA SETENTA"",""email"":""ana71@example.com"",""nip"":""1234"",""amount"":100,""store"":7}")
        Assert.Equal(100D, rs("giftcards")(0)("balance").Value(Of Decimal))
        ' A PUT with amount 50 adds to the balance.
        Call_(HttpMethod.Put, "giftcards/710003", HttpStatusCode.OK, "{""amount"":50}")
        ' A PATCH adds 25.5 and records store 8, giving 100 + 50 + 25.5 = 175.5.
        rs = Call_(New HttpMethod("PATCH"), "giftcards/710003", HttpStatusCode.OK, "{""amount"":25.5,""store"":8}")
        Assert.Equal(175.5D, rs("giftcards")(0)("balance").Value(Of Decimal))

        Dim card = Call_(HttpMethod.Get, "giftcards/710003", HttpStatusCode.OK)("giftcards")(0)
        Assert.Equal("ANA SETENTA", card("name").ToString())
        Assert.Equal(175.5D, card("balance").Value(Of Decimal))
        ' Each load is one movement, so three calls give three history rows.
        Dim history = CType(card("history"), JArray)
        Assert.Equal(3, history.Count)
        ' The charges are sorted before comparing, so the test does not depend on the order the
        ' history comes back in.
        Assert.Equal(New Decimal() {100D, 50D, 25.5D}, history.Select(Function(h) h("Car").Value(Of Decimal)).OrderByDescending(Function(c) c).ToArray())
        ' The store sent as the number 7 is kept as the three-character "007". The PATCH's store 8
        ' comes back as "008".
        Assert.Equal("007", Enumerable.First(history, Function(h) h("Car").Value(Of Decimal) = 100D)("Suc").ToString())
        Assert.Equal("008", Enumerable.First(history, Function(h) h("Car").Value(Of Decimal) = 25.5D)("Suc").ToString())

        ' An existing number answers 303 with the card as it is (not followed: it names the card).
        Using noRedirect As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False}) With {.BaseAddress = New Uri(s.BaseUrl)}
            ' This client bypasses s.Send, so the bearer header is added by hand. Auto-redirect is
            ' off so the 303 itself can be inspected.
            noRedirect.DefaultRequestHeaders.TryAddWithoutValidation("Authorization", "Bearer " & token)
            ' The same card number posted again with amount 10.
            Dim resp = noRedirect.PostAsync("giftcards", New StringContent("{""cardNumber"":""710003"",""amount"":10}", Text.Encoding.UTF8, "application/json")).Result
            Assert.Equal(HttpStatusCode.SeeOther, resp.StatusCode)
            Assert.EndsWith("/giftcards/710003", resp.Headers.Location.ToString())
            rs = JObject.Parse(resp.Content.ReadAsStringAsync().Result)
        End Using
        ' The 303 body reports status false but still carries the card.
        Assert.False(rs("status").Value(Of Boolean))
        ' The balance stays 175.5, so the second creation's amount of 10 is not loaded.
        Assert.Equal(175.5D, rs("giftcards")(0)("balance").Value(Of Decimal))

        ' Deleting answers 200.
        Call_(HttpMethod.Delete, "giftcards/710003", HttpStatusCode.OK)
        ' A GET afterwards still answers 200, with count 0 rather than a 404.
        Assert.Equal(0, Call_(HttpMethod.Get, "giftcards/710003", HttpStatusCode.OK)("count").Value(Of Integer))
    End Sub

    ' With posting on, loading a card sells it on the till: an account of the gift card terminal
    ' paid in full, whose number, cashier and folio the card's movement keeps.
    <Fact>
    Public Sub GiftCard_LoadPostedAsTillSale()
        ' Turns posting on in the settings row. Only GiftCardPOST is reset in Finally; the
        ' cashier, PLU, terminal and prefix columns keep the values written here.
        SetGiftCardSettings("GiftCardPOST = 1, GiftCardCashier = '71', GiftCardPayPlu = '91001', GiftCardPos = '71', GiftCardPrefix = '990000', GiftCardCertPlu = '71001'")
        Try
            Dim rs = Call_(HttpMethod.Post, "giftcards", HttpStatusCode.Created, "{""cardNumber"":""710004"",""amount"":250}")
            ' A new card has a single movement, its load.
            Dim move = rs("giftcards")(0)("history")(0)
            ' The movement keeps the folio text "Certif" and the configured cashier "71".
            Assert.Equal("Certif", move("Fol").ToString())
            Assert.Equal("71", move("Caj").ToString())
            Dim cta = move("Cta").ToString()
            ' The till account named by the movement holds the 250 in PdvCta_91 and carries the
            ' same folio text.
            Assert.Equal(250D, CDec(s.Scalar("BDPdv", "SELECT PdvCta_91 FROM PdvCta WHERE PdvCta_Cta = '" & cta & "' AND PdvCta_FolTxt = 'Certif'")))
            ' The account's line is named "Cer " plus the card number.
            Assert.Equal("Cer 710004", CStr(s.Scalar("BDPdv", "SELECT PdvCdx_NomL FROM PdvCdx WHERE PdvCdx_Cta = '" & cta & "'")))
            ' The payment row uses the configured pay PLU and the full amount.
            Assert.Equal(250D, CDec(s.Scalar("BDPdv", "SELECT PdvPag_Imp FROM PdvPag WHERE PdvPag_Cta = '" & cta & "' AND PdvPag_Plu = '91001'")))
        Finally
            SetGiftCardSettings("GiftCardPOST = 0")
        End Try
    End Sub

    ' A prefix shorter than an account number still gives each posted load its own account.
    <Fact>
    Public Sub GiftCard_ShortPrefix_EachLoadItsOwnAccount()
        ' The prefix '98000' has five characters, one short of the six-digit account numbers.
        SetGiftCardSettings("GiftCardPOST = 1, GiftCardCashier = '71', GiftCardPayPlu = '91001', GiftCardPos = '71', GiftCardPrefix = '98000', GiftCardCertPlu = '71001'")
        Try
            ' ToArray forces both posts to run in order. Each result's first movement names the
            ' account the load was posted to.
            Dim ctas = {"710021", "710022"}.Select(Function(c) Call_(HttpMethod.Post, "giftcards", HttpStatusCode.Created, "{""cardNumber"":""" & c & """,""amount"":10}")("giftcards")(0)("history")(0)("Cta").ToString()).ToArray()
            ' Distinct accounts show the second load did not reuse the first one's number.
            Assert.NotEqual(ctas(0), ctas(1))
        Finally
            SetGiftCardSettings("GiftCardPOST = 0")
        End Try
    End Sub

    ''' <summary>
    ''' The assignments text is spliced into an UPDATE of the SQLite settings row with suc = 0, so
    ''' callers must pass a valid comma-separated SET list.
    ''' </summary>
    Private Sub SetGiftCardSettings(assignments As String)
        Using conn As New System.Data.SQLite.SQLiteConnection(CalraRen.Vars.mStrSQLiteDataDBConnString)
            Using cmd As New System.Data.SQLite.SQLiteCommand("UPDATE WebAPI_Pdv_Prm SET " & assignments & " WHERE suc = 0", conn)
                conn.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' The PIN is kept encrypted; a change needs the old PIN in the form the check decrypts, and a
    ' wrong one leaves the PIN as it was.
    <Fact>
    Public Sub GiftCard_ChangePinWithRightAndWrongOldPin()
        ' The same encryption object the API uses, so the test can encrypt and decrypt the values
        ' it checks.
        Dim aes = CalraRen.Vars.AesEncryption
        Call_(HttpMethod.Post, "giftcards", HttpStatusCode.Created, "{""cardNumber"":""710002"",""nip"":""1234"",""amount"":0}")
        ' The stored PIN comes back encrypted. It differs from "1234" but decrypts to it.
        Dim nip = Call_(HttpMethod.Get, "giftcards/710002", HttpStatusCode.OK)("giftcards")(0)("nip").ToString()
        Assert.NotEqual("1234", nip)
        Assert.Equal("1234", aes.Decrypt_CBC(nip))

        ' The old PIN given here is the encryption of "0000", not the current PIN. The change is
        ' refused with 400 and count 0.
        Dim rs = Call_(HttpMethod.Put, "giftcards/cambioPin", HttpStatusCode.BadRequest, "{""cardnumber"":""710002"",""anteriorPin"":""" & aes.Encrypt_CBC("0000") & """,""pin"":""5678""}")
        Assert.Equal(0, rs("count").Value(Of Integer))
        ' Read straight from CerCer to show the refused change wrote nothing.
        Assert.Equal("1234", aes.Decrypt_CBC(CStr(s.Scalar("BDCer", "SELECT CerCer_Nip FROM CerCer WHERE CerCer_Cve = '710002'"))))

        ' The stored ciphertext, passed back as the old PIN, is accepted, and the answer carries
        ' the new PIN encrypted.
        rs = Call_(HttpMethod.Put, "giftcards/cambioPin", HttpStatusCode.OK, "{""cardnumber"":""710002"",""anteriorPin"":""" & nip & """,""pin"":""5678""}")
        Assert.Equal("5678", aes.Decrypt_CBC(rs("giftcards")(0)("nip").ToString()))
        ' A freshly encrypted "5678" is accepted as the old PIN too, and the stored value then
        ' decrypts to "4321".
        Call_(HttpMethod.Put, "giftcards/cambioPin", HttpStatusCode.OK, "{""cardnumber"":""710002"",""anteriorPin"":""" & aes.Encrypt_CBC("5678") & """,""pin"":""4321""}")
        Assert.Equal("4321", aes.Decrypt_CBC(CStr(s.Scalar("BDCer", "SELECT CerCer_Nip FROM CerCer WHERE CerCer_Cve = '710002'"))))
    End Sub

    ' A reward card's life: created, points earned twice and redeemed once, balance and history,
    ' the points details, deleted.
    <Fact>
    Public Sub Reward_CreateMovementsDetailsDelete()
        ' The client block is stored with the card and echoed back in the creation answer.
        Dim rs = Call_(HttpMethod.Post, "rewards", HttpStatusCode.Created, "{""cardNumber"":""710011"",""client"":{""nombre"":""LUIS SETENTA"",""email"":""luis71@example.com"",""colonia"":""CENTRO"",""codigoPostal"":""64000"",""grupo"":""1"",""sexo"":""1"",""estadoCivil"":""2"",""categoria"":""3"",""fecNacimiento"":""1990-05-17T00:00:00""}}")
        Dim client = rs("rewards")(0)("client")
        Assert.Equal("LUIS SETENTA", client("nombre").ToString())
        Assert.Equal("CENTRO", client("colonia").ToString())
        Assert.Equal("64000", client("codigoPostal").ToString())
        ' Two positive movements of 80 and 40 and one of -30 give sales of 120 and redemptions of
        ' 30. The balance is 120 - 30 = 90.
        Call_(HttpMethod.Put, "rewards/710011", HttpStatusCode.OK, "{""amount"":80,""store"":""7"",""folio"":""7101"",""note"":""1"",""cashier"":""71""}")
        Call_(HttpMethod.Put, "rewards/710011", HttpStatusCode.OK, "{""amount"":40,""store"":""7"",""folio"":""7102"",""note"":""1"",""cashier"":""71""}")
        rs = Call_(HttpMethod.Put, "rewards/710011", HttpStatusCode.OK, "{""amount"":-30,""store"":""7"",""folio"":""7103"",""note"":""1"",""cashier"":""71""}")
        Dim card = rs("rewards")(0)
        Assert.Equal(120D, card("sales").Value(Of Decimal))
        Assert.Equal(30D, card("redemptions").Value(Of Decimal))
        Assert.Equal(90D, card("balance").Value(Of Decimal))

        card = Call_(HttpMethod.Get, "rewards/710011", HttpStatusCode.OK)("rewards")(0)
        Assert.Equal(90D, card("balance").Value(Of Decimal))
        Assert.Equal(3, CType(card("history"), JArray).Count)
        ' The group sent as "1" is kept as "001".
        Assert.Equal("001", card("client")("grupo").ToString())

        ' Points details answer the redeem method's description and a data list. Entry "71" has
        ' the value 10.
        Dim details = Call_(HttpMethod.Get, "rewards/details", HttpStatusCode.OK)
        Assert.Equal("Categoria - Porcentaje", details("redeemPointsMethodDescription").ToString())
        Assert.Equal(10D, Enumerable.First(CType(details("data"), JArray), Function(d) d("cve").ToString() = "71")("val").Value(Of Decimal))

        Call_(HttpMethod.Delete, "rewards/710011", HttpStatusCode.OK)
        ' As with gift cards, a deleted reward card reads back as 200 with count 0.
        Assert.Equal(0, Call_(HttpMethod.Get, "rewards/710011", HttpStatusCode.OK)("count").Value(Of Integer))
    End Sub

    ' The ticket read by its QR, a gift card redeemed against its note: the account row then holds
    ' the card, and the card cannot be used again while the account is open.
    <Fact>
    Public Sub Redeem_TicketByQrThenGiftCard()
        Dim qr = TicketQr()
        ' Six digits of pointer, eight of date and twelve of amount.
        Assert.Equal(26, qr.Length)
        ' The QR resolves to account 710001, whose subtotal is 100.
        Dim ticket = Call_(HttpMethod.Get, "redeem/ticket/" & qr, HttpStatusCode.OK)("ticket")(0)
        Assert.Equal("710001", ticket("cuenta").ToString())
        Assert.Equal(100D, ticket("subTotal").Value(Of Decimal))
        Assert.Equal("HAMBURGUESA SENCILLA", ticket("plus")(0)("nombreLargo").ToString())

        ' The trailing 1 is part of the redeem route. The charge of 116 matches the total the QR
        ' carries.
        Dim rs = Call_(HttpMethod.Post, "redeem/giftcard/710005/" & qr & "/1", HttpStatusCode.OK)
        Assert.Equal("Autorizado.", rs("msg").ToString())
        Assert.Equal(116D, rs("charge").Value(Of Decimal))
        ticket = Call_(HttpMethod.Get, "redeem/ticket/" & qr, HttpStatusCode.OK)("ticket")(0)
        ' After redeeming, the ticket names the card in tarjetaCertificado and reports statusWeb
        ' 2.
        Assert.Equal("710005", ticket("tarjetaCertificado").ToString())
        Assert.Equal(2, ticket("statusWeb").Value(Of Integer))

        ' The same card on the still-open account is refused with 404 and the in-transaction
        ' message.
        rs = Call_(HttpMethod.Post, "redeem/giftcard/710005/" & qr & "/1", HttpStatusCode.NotFound)
        Assert.Equal("Tarjeta en proceso de transaccion.", rs("msg").ToString())
    End Sub

    ' Paying with a certificate loads the till's catalogues and answers 201.
    <Fact>
    Public Sub PagoCertificado_Answers201()
        ' The HTTP status is 200, while the body is the text "201".
        Dim resp = s.Send(HttpMethod.Post, "pagocert/710005/" & TicketQr(), token)
        Assert.Equal(HttpStatusCode.OK, resp.StatusCode)
        Assert.Equal("201", resp.Content.ReadAsStringAsync().Result)
    End Sub

    ' The app's user, gift card and reward card are deleted from BDApp, named by Cfg\BDApp.cfg;
    ' a delete without a token is refused.
    <Fact>
    Public Sub AppData_DeleteUserAndCards()
        ' The API reads BDApp's connection from this file. The test writes the fixture's server
        ' into it and removes it in Finally so no later test sees it.
        Dim cfg = mPathWEBAPI & "Cfg\BDApp.cfg"
        Directory.CreateDirectory(mPathWEBAPI & "Cfg")
        File.WriteAllText(cfg, s.SqlServer)
        Try
            ' Checked before the authorised deletes, so the refused call cannot have removed the
            ' user.
            Assert.Equal(HttpStatusCode.Unauthorized, s.Send(HttpMethod.Delete, "appusr/app71@example.com").StatusCode)
            ' Each delete must answer 200; the failure message carries the body of the route that
            ' failed.
            For Each route In {"appusr/app71@example.com", "appcer/710009", "apprec/710019"}
                Dim resp = s.Send(HttpMethod.Delete, route, token)
                Assert.True(resp.StatusCode = HttpStatusCode.OK, route & ": " & resp.Content.ReadAsStringAsync().Result)
            Next
            ' Each row is counted directly in BDApp to show it is gone.
            Assert.Equal(0, CInt(s.Scalar("BDApp", "SELECT COUNT(*) FROM users WHERE email = 'app71@example.com'")))
            Assert.Equal(0, CInt(s.Scalar("BDApp", "SELECT COUNT(*) FROM giftcard WHERE card_number = '710009'")))
            Assert.Equal(0, CInt(s.Scalar("BDApp", "SELECT COUNT(*) FROM rewards_card WHERE card_number = '710019'")))
        Finally
            File.Delete(cfg)
        End Try
    End Sub

    ' A card number that does not exist: no card found, no top-up, no PIN change, no redeem.
    <Fact>
    Public Sub GiftCard_UnknownNumber()
        ' An unknown number reads as 200 with count 0.
        Dim rs = Call_(HttpMethod.Get, "giftcards/719999", HttpStatusCode.OK)
        Assert.Equal(0, rs("count").Value(Of Integer))
        ' A top-up of an unknown card answers 500 and writes no movement into CerCdx.
        Call_(HttpMethod.Put, "giftcards/719999", HttpStatusCode.InternalServerError, "{""amount"":50}")
        Assert.Equal(0, CInt(s.Scalar("BDCer", "SELECT COUNT(*) FROM CerCdx WHERE CerCdx_Cve = '719999'")))
        ' A PIN change for an unknown card with an empty old PIN is refused with 400.
        Call_(HttpMethod.Put, "giftcards/cambioPin", HttpStatusCode.BadRequest, "{""cardnumber"":""719999"",""anteriorPin"":"""",""pin"":""1111""}")
        ' Redeeming with an unknown card answers 400 with the insufficient-balance message.
        rs = Call_(HttpMethod.Post, "redeem/giftcard/719999/" & TicketQr() & "/1", HttpStatusCode.BadRequest)
        Assert.Equal("Saldo insuficiente.", rs("msg").ToString())
    End Sub
End Class
