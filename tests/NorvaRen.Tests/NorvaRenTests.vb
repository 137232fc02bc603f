Imports NorvaRen.Client
Imports NorvaRen.VAN
Imports Xunit

''' <summary>
''' Exercises the request, response and VAN message classes with xUnit facts and theories. Shared
''' constants build request XML: H opens a request up to the transaction type code, each case
''' appends a code and the rest of the body, and E closes the payments and the root. Round-trip
''' tests serialize with ToXml, parse back with FromXml and compare values and text. Validation
''' tests run IsValid on parsed requests and read the comma-separated list of failing field paths
''' written into its ByRef argument. GetVersion and the Validation helpers are checked on single
''' strings, including Nothing and malformed text.
''' </summary>
Public Class NorvaRenTests
    Const H = "<Request_v1><Application><ApplicationID>DemoApp</ApplicationID></Application><Payments><PaymentType><Merchant><MerchantID>123456</MerchantID><MerchantKey>KEY123</MerchantKey></Merchant><TransactionBase><TransactionID>T1001</TransactionID><TransactionType>"
    ''' <summary>
    ''' Url holds a plain http address, so any request carrying it also fails the HttpsUrl check.
    ''' </summary>
    Const E = "</PaymentType></Payments></Request_v1>", Url = "<Postback><HttpsUrl>http://x.com</HttpsUrl></Postback>"
    Const Sale11 = H & "11</TransactionType><Amount>10.00</Amount></TransactionBase>" & E
    ''' <summary>
    ''' Sale1 adds a VaultStorage GUID to a type-1 sale, and the VAN round trip reads that GUID
    ''' back.
    ''' </summary>
    Const Sale1 = H & "1</TransactionType><Amount>10.00</Amount></TransactionBase><VaultStorage><GUID>A1B2C3D4</GUID></VaultStorage>" & E
    ''' <summary>
    ''' L3 completes a request after its type code with bad Level3 data: NationalTaxAmount is -1,
    ''' the line item lacks AlternateTaxIdentifier, and Recurring has no TimesToProcess.
    ''' </summary>
    Const L3 = "</TransactionType><Amount>1</Amount><VANReference>R</VANReference></TransactionBase><Level3><DestinationZipCode>1</DestinationZipCode><DestinationCountryCode>1</DestinationCountryCode><VATNumber>1</VATNumber><NationalTaxAmount>-1</NationalTaxAmount><VATInvoiceNumber>1</VATInvoiceNumber><LineItems><Level3LineItemType><CommodityCode>1</CommodityCode><Description>1</Description><ProductCode>1</ProductCode><Quantity>1</Quantity><UnitOfMeasure>1</UnitOfMeasure><UnitCost>1</UnitCost><TaxTypeApplied>1</TaxTypeApplied><DiscountIndicator>1</DiscountIndicator><NetGrossIndicator>1</NetGrossIndicator><DebitCreditIndicator>1</DebitCreditIndicator></Level3LineItemType></LineItems></Level3><Recurring><Interval>1</Interval><StartDate>01/01/20</StartDate></Recurring><VaultStorage><GUID>G</GUID></VaultStorage>" & E
    ''' <summary>
    ''' X3 is the failure list every type reports for L3; XR adds TimesToProcess, which types 1, 11
    ''' and 15 report and types 3 and 16 do not.
    ''' </summary>
    Const X3 = "Request_v1.Payments[0].Level3.NationalTaxAmount,Request_v1.Payments[0].Level3.LineItems[0].AlternateTaxIdentifier", XR = X3 & ",Request_v1.Payments[0].Recurring.TimesToProcess"

    <Fact>
    Public Sub RequestRoundTripKeepsItsParts()
        ' Merchant and TransactionBase are filled without being created, so the PaymentType
        ' constructor supplies them.
        Dim p As New Request_v1.PaymentType
        p.Merchant.MerchantID = "123456" : p.Merchant.MerchantKey = "KEY123"
        p.TransactionBase.TransactionID = "T1" : p.TransactionBase.TransactionType = "11" : p.TransactionBase.Amount = 12.34
        p.Customer = New Request_v1.PersonType
        p.Customer.Name.FirstName = "Ann" : p.Customer.Address.City = "Zürich" : p.Customer.Address.EmailAddress = "ann@example.com"
        Dim r As New Request_v1
        r.Application.ApplicationID = "App1"
        r.Payments = New Request_v1.PaymentType() {p}
        Dim xml = r.ToXml()
        ' The declaration names utf-16, and the non-ASCII city must still come back unchanged.
        Assert.Contains("utf-16", xml)
        Assert.Equal(1, Request_v1.GetVersion(xml))
        Dim b = Request_v1.FromXml(xml), q = b.Payments(0)
        Assert.Equal(New Object() {"App1", "123456", "KEY123", "T1", "11", 12.34, "Ann", "Zürich", "ann@example.com"},
            New Object() {b.Application.ApplicationID, q.Merchant.MerchantID, q.Merchant.MerchantKey, q.TransactionBase.TransactionID, q.TransactionBase.TransactionType, q.TransactionBase.Amount, q.Customer.Name.FirstName, q.Customer.Address.City, q.Customer.Address.EmailAddress})
        ' Reserializing the parsed copy must reproduce the first text exactly.
        Assert.Equal(xml, b.ToXml())
        ' A document rooted in another message type is rejected rather than read as an empty
        ' request.
        Assert.Throws(Of InvalidOperationException)(Function() Request_v1.FromXml("<Response_v1/>"))
    End Sub

    <Theory>
    <InlineData("<Request_v1/>", 1, -1, -1, -1)> <InlineData("<Request_v12/>", 12, -1, -1, -1)> <InlineData("<Request_vX/>", -1, -1, -1, -1)>
    <InlineData("<Response_v1/>", -1, 1, -1, -1)> <InlineData("<VanRequest_v1/>", -1, -1, 1, -1)> <InlineData("<VanResponse_v7/>", -1, -1, -1, 7)>
    <InlineData("<x:Request_v1 xmlns:x='u'/>", -1, -1, -1, -1)> <InlineData("garbage <", -1, -1, -1, -1)> <InlineData(Nothing, -1, -1, -1, -1)>
    Public Sub GetVersionReadsOnlyItsOwnRoot(xml As String, r As Integer, s As Integer, vr As Integer, vs As Integer)
        ' Each GetVersion matches only its own root name and returns the digits after _v, so
        ' Request_v12 gives 12; a non-numeric suffix, a namespace prefix, malformed text or
        ' Nothing gives -1 without throwing.
        Assert.Equal(New Integer() {r, s, vr, vs}, New Integer() {Request_v1.GetVersion(xml), Response_v1.GetVersion(xml), VanRequest_v1.GetVersion(xml), VanResponse_v1.GetVersion(xml)})
    End Sub

    <Theory>
    <InlineData(Sale11, "")> <InlineData(Sale1, "")>
    <InlineData("<Request_v1><Payments><PaymentType><Merchant><MerchantID>12a</MerchantID></Merchant><TransactionBase><TransactionType>1</TransactionType></TransactionBase>" & E,
        "Request_v1.Application.ApplicationID,Request_v1.Payments[0].TransactionID,Request_v1.Payments[0].Merchant.MerchantID,Request_v1.Payments[0].Merchant.MerchantKey,Request_v1.Payments[0].VaultStorage,Request_v1.Payments[0].Amount")>
    <InlineData(H & "11</TransactionType></TransactionBase>" & Url & "</PaymentType></Payments><VaultOperation/></Request_v1>", "Request_v1.Payments,Request_v1.VaultOperation")>
    <InlineData(H & "11</TransactionType></TransactionBase><Customer><Address><City>a;b</City></Address></Customer>" & Url & E,
        "Request_v1.Payments[0].Customer.Address.City,Request_v1.Payments[0].Postback.HttpsUrl")>
    <InlineData(H & "1" & L3, XR)> <InlineData(H & "11" & L3, XR)> <InlineData(H & "15" & L3, XR)> <InlineData(H & "3" & L3, X3)> <InlineData(H & "16" & L3, X3)>
    <InlineData("<Request_v1><Application><ApplicationID>A</ApplicationID></Application><Payments><PaymentType><TransactionBase><TransactionID>T</TransactionID></TransactionBase>" & E, "Request_v1.Payments[0].TransactionType")>
    Public Sub IsValidListsFailingFields(xml As String, expected As String)
        ' Seeding with old proves IsValid overwrites the list, leaving an empty string when
        ' nothing fails.
        Dim fields = "old"
        ' The third row reports TransactionID and Amount under Payments[0] itself, not under
        ' TransactionBase, and lists VaultStorage for a type-1 payment without it; the last row
        ' lists only TransactionType although Merchant and Amount are absent too.
        Assert.Equal(expected = "", Request_v1.FromXml(xml).IsValid(fields))
        Assert.Equal(expected, fields)
    End Sub

    <Theory>
    <InlineData("A", "Ab 1-.,#&()/!'é", 1, 50, True)> <InlineData("A", "", 1, 5, False)> <InlineData("A", "", 0, 5, True)>
    <InlineData("A", "abcdef", 1, 5, False)> <InlineData("A", "a;b", 0, 5, False)>
    <InlineData("N", "1,2-3", 1, 12, True)> <InlineData("N", "12a", 1, 12, False)> <InlineData("N", "1234567890123", 1, 12, False)>
    <InlineData("P", "(555) 123-4567 x9", 1, 20, True)> <InlineData("P", "555+1", 1, 20, False)>
    <InlineData("S", "HtTpS://a.com/p?x&y", 1, 1024, True)> <InlineData("S", "http://a.com", 1, 1024, False)>
    <InlineData("S", "https://a.com/p=1", 1, 1024, True)> <InlineData("S", "https://my-shop.com/p", 1, 1024, True)>
    <InlineData("S", "https://a.com:8443/p", 1, 1024, True)> <InlineData("S", "https://a.com/p?x=1&y=2", 1, 1024, True)> <InlineData("S", "https://a.com", 1, 12, False)>
    <InlineData("D", "99/99/99", 0, 0, True)> <InlineData("D", "1/31/1999", 0, 0, False)>
    <InlineData("E", "a.b+c@x-y.com", 1, 50, True)> <InlineData("E", "a@b.museum", 1, 50, False)> <InlineData("E", "abc@d.com", 1, 8, False)>
    Public Sub ValidationRules(kind As String, data As String, min As Integer, max As Integer, ok As Boolean)
        Dim got As Boolean
        Select Case kind
            ' Spaces, accented letters and -.,#&()/!' pass but ';' fails; an empty string passes
            ' only when min is 0.
            Case "A" : got = Validation.IsAlphaNumeric(data, min, max)
            Case "N" : got = Validation.IsNumeric(data, min, max)
            ' Digits, spaces, parentheses, hyphens and an x extension pass, but '+' fails.
            Case "P" : got = Validation.IsPhone(data, min, max)
            Case "S" : got = Validation.IsSslUrl(data, min, max)
            ' IsDate accepts 99/99/99 but rejects 1/31/1999, so a two-digit shape counts, not a
            ' real calendar date.
            Case "D" : got = Validation.IsDate(data)
            Case "E" : got = Validation.IsEmailAddr(data, min, max)
        End Select
        Assert.Equal(ok, got)
        ' For empty-string rows, Or evaluates all six validators on Nothing, and each must return
        ' False even with min 0.
        If data = "" Then Assert.False(Validation.IsAlphaNumeric(Nothing, 0, 5) Or Validation.IsNumeric(Nothing, 0, 5) Or Validation.IsPhone(Nothing, 0, 5) Or Validation.IsSslUrl(Nothing, 0, 5) Or Validation.IsDate(Nothing) Or Validation.IsEmailAddr(Nothing, 0, 5))
    End Sub

    <Fact>
    Public Sub OptionalAndRequiredChecksTestTheirOwnField()
        Dim f = "", l As New Request_v1.Level3LineItemType With {.Description = "d"}
        ' An optional unset ProductCode passes, an optional TimesToProcess of -5 fails, and a
        ' required Count of 5 passes.
        Assert.Equal(New Boolean() {True, False, True}, New Boolean() {l.IsValid("L", "ProductCode", False, f),
            New Request_v1.RecurringType With {.TimesToProcess = -5}.IsValid("R", "TimesToProcess", False, f), New Request_v1.BatchType With {.Count = 5}.IsValid("B", "Count", True, f)})
        ' Only the failing check appends to f, written as prefix, dot and field name.
        Assert.Equal("R.TimesToProcess", f)
    End Sub

    <Fact>
    Public Sub CreditCardPaymentCopiesNineMembersAndVanXmlRoundTrips()
        Dim p = Request_v1.FromXml(Sale1).Payments(0)
        p.Customer = New Request_v1.PersonType : p.ShippingRecipient = New Request_v1.PersonType : p.Level2 = New Request_v1.Level2Type
        p.Level3 = New Request_v1.Level3Type : p.Recurring = New Request_v1.RecurringType : p.Postback = New Request_v1.PostbackType
        Dim c As New VanRequest_v1.CreditCardPaymentType(p)
        ' The constructor takes all nine members from the payment, and each pair must compare
        ' equal.
        Assert.Equal(New Object() {p.Merchant, p.Customer, p.ShippingRecipient, p.Level2, p.Level3, p.Recurring, p.TransactionBase, p.VaultStorage, p.Postback},
            New Object() {c.Merchant, c.Customer, c.ShippingRecipient, c.Level2, c.Level3, c.Recurring, c.TransactionBase, c.VaultStorage, c.Postback})
        ' A Nothing payment surfaces as NullReferenceException from the constructor.
        Assert.Throws(Of NullReferenceException)(Function() New VanRequest_v1.CreditCardPaymentType(Nothing))
        c.CardNumber = "4111111111111111"
        Dim v As New VanRequest_v1 With {.CreditCardPayments = {c}}
        Dim back = VanRequest_v1.FromXml(v.ToXml()).CreditCardPayments(0)
        ' Card number and the GUID from Sale1 both survive the VAN XML round trip.
        Assert.Equal("4111111111111111A1B2C3D4", back.CardNumber & back.VaultStorage.GUID)
        ' With no payments set, CreditCardPayments is left out of the XML.
        Assert.DoesNotContain("CreditCardPayments", New VanRequest_v1().ToXml())
    End Sub

    <Fact>
    Public Sub VanResponseWrapsResponseAsElement()
        Dim v As New VanResponse_v1
        ' ServerResponse and Response are used without being created, so the constructor supplies
        ' them.
        v.ServerResponse.ResponseCode = 7
        Dim pr As New Response_v1.PaymentResponseType
        pr.Response.ResponseCode = "00" : pr.TransactionResponse.AuthCode = "AB12"
        v.Response.PaymentResponses = New Response_v1.PaymentResponseType() {pr}
        Dim xml = v.ToXml()
        ' Inside the VAN wrapper the response serializes as a Response element, not a Response_v1
        ' root.
        Assert.Contains("<Response>", xml)
        Assert.DoesNotContain("<Response_v1", xml)
        Assert.Equal(1, VanResponse_v1.GetVersion(xml))
        Dim b = VanResponse_v1.FromXml(xml)
        Assert.Equal(7, b.ServerResponse.ResponseCode)
        Assert.Equal("AB12", b.Response.PaymentResponses(0).TransactionResponse.AuthCode)
        Assert.Equal("00", Response_v1.FromXml(v.Response.ToXml()).PaymentResponses(0).Response.ResponseCode)
        ' A PaymentResponseType serialized alone has a different root, so Response_v1.GetVersion
        ' gives -1.
        Assert.Equal(-1, Response_v1.GetVersion(pr.ToXml()))
    End Sub
End Class
