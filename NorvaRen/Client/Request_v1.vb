Imports System.IO
Imports System.Xml.Serialization

Namespace Client
''' <summary>
''' Root type of a request. XmlSerializer names the root element after the class, so XML written or
''' read here starts with a Request_v1 element, and GetVersion reads the version from that name.
''' Each public field becomes a child element of the same name, so renaming a field or an enum
''' member changes the XML that is sent.
''' </summary>
Public Class Request_v1
    ''' <summary>
    ''' Starts as an empty instance, so Application is Nothing only when a caller sets it so. A
    ''' request read by FromXml without an Application element still carries this empty instance,
    ''' and its ApplicationID is then checked in its unset state.
    ''' </summary>
    Public Application As New ApplicationType
    ''' <summary>
    ''' Stays Nothing until a caller assigns it, so ToXml leaves it out of the XML. XmlSerializer
    ''' writes an array field as a Payments element that holds one PaymentType element per entry.
    ''' IsValid calls IsValid on each entry directly, so no entry may be Nothing when IsValid runs.
    ''' An empty array passes with no payment checks at all. Setting both this and VaultOperation
    ''' makes IsValid stop right after the conflict check.
    ''' </summary>
    Public Payments() As PaymentType
    ''' <summary>
    ''' Stays Nothing until set. When it is set, IsValid checks only its Merchant credentials and
    ''' its Count. BatchType starts its own Merchant as a new instance, so an empty Batch still
    ''' reaches the MerchantID and MerchantKey checks with both values Nothing.
    ''' </summary>
    Public Batch As BatchType
    ''' <summary>
    ''' Each entry is checked for Merchant credentials and a TransactionID. As with Payments, no
    ''' entry may be Nothing, because its IsValid is called without a guard.
    ''' </summary>
    Public TransactionStatusQueries() As TransactionStatusQueryType
    ''' <summary>
    ''' Each entry is checked for Merchant credentials, two dates and a RecurringID. No entry may be
    ''' Nothing when IsValid runs.
    ''' </summary>
    Public RecurringStatusQueries() As RecurringStatusQueryType
    ''' <summary>
    ''' IsValid treats this and Payments as exclusive: when both are set, only the two conflict
    ''' paths and any Application errors are reported. When it is set alone, its Merchant and
    ''' VaultStorage are checked, and its Service decides whether a GUID is needed.
    ''' </summary>
    Public VaultOperation As VaultOperationType
    ''' <summary>
    ''' IsValid checks only that Company and Contact are present. Nothing inside either of them is
    ''' validated from the request.
    ''' </summary>
    Public VaultAccount As VaultAccountType
    ''' <summary>
    ''' Starts as a new instance, and every UI type starts all of its children as new instances too.
    ''' ToXml therefore writes the full UI tree, with Enabled and Visible flags, even when the
    ''' caller never touches it. IsValid never reads it.
    ''' </summary>
    Public UI As New UIType
    ''' <summary>
    ''' When it is set, IsValid checks only that its Merchant is not Nothing. The Merchant's ID and
    ''' key are not looked at.
    ''' </summary>
    Public AccountQuery As AccountQueryType
    ''' <summary>
    ''' IsValid never reads this request-level Postback; only the Postback on each payment is
    ''' checked. ToXml still writes it whenever it is set.
    ''' </summary>
    Public Postback As PostbackType

    ''' <summary>
    ''' Reads XML in the shape ToXml writes back into a request. The root element must be
    ''' Request_v1; input that is not well formed or does not match makes Deserialize throw
    ''' InvalidOperationException. Elements missing from the XML leave fields at their initial
    ''' values, so New instances and defaults such as Interval 0 or TimesToProcess -2 survive.
    ''' </summary>
    Public Shared Function FromXml(ByVal xml As String) As Request_v1

        ' A new serializer for the root type is built on each call. XmlSerializer maps every
        ' nested type it can reach through public fields, so each type below has to stay public
        ' with a parameterless constructor. None of them declares a constructor, so each has the
        ' implicit one.
        Dim serializer As New XmlSerializer(GetType(Request_v1))

        ' Wraps the text for Deserialize. A Nothing xml makes the StringReader constructor throw
        ' ArgumentNullException before any parsing starts.
        Dim reader As New StringReader(xml)

        ' Deserialize returns Object; assigning it to Request_v1 relies on implicit conversion.
        Dim ret As Request_v1 = serializer.Deserialize(reader)

        ' Reached only after Deserialize returns. A parse failure leaves the method through its
        ' exception, with no value returned.
        reader.Close()

        ' The result has passed only the shape of the XML. Field rules are not checked here, so
        ' callers run IsValid on the returned request before using it.
        Return ret

    End Function

    ''' <summary>
    ''' Serializes the whole request, including the default instances that were never filled in.
    ''' Fields holding Nothing are left out. Double, Integer, Boolean and enum fields are always
    ''' written, so an unset Amount goes out as 0 and an unset Service as CREATE.
    ''' </summary>
    Public Function ToXml() As String

        ' Uses the same root type as FromXml, so the text written here has the Request_v1 root
        ' that FromXml and GetVersion expect.
        Dim serializer As New XmlSerializer(GetType(Request_v1))

        ' A StringWriter reports UTF-16 as its encoding, so the XML declaration in the result
        ' names utf-16 whatever encoding the text is later sent in.
        Dim writer As New StringWriter()

        ' With the default settings, the root element carries the xsi and xsd namespace
        ' declarations. Public fields become child elements, and enum fields are written by member
        ' name.
        serializer.Serialize(writer, Me)

        ' Closing keeps the written buffer, so ToString below still returns the XML.
        writer.Close()

        ' Returns the whole document as one string, XML declaration included.
        Return writer.ToString

    End Function

    ''' <summary>
    ''' Returns the number after "Request_v" in the root element name, or -1. Example: a root of
    ''' Request_v1 gives 1 and Request_v12 gives 12. Text that is not XML, a root with another name,
    ''' or a suffix that cannot convert to Integer all end in -1, because the conversion happens
    ''' inside the Try.
    ''' </summary>
    Public Shared Function GetVersion(ByVal xml As String) As Integer

        ' Stays -1 unless a root named Request_v with a convertible suffix is found.
        Dim ret As Integer = -1

        ' Every exception raised inside the block is caught below, from parse errors to the
        ' Integer conversion, so callers get a number back rather than an exception.
        Try
            Dim doc As New Xml.XmlDocument()
            ' LoadXml parses the full text, so malformed content anywhere, not only in the root,
            ' sends control to the Catch. Empty text fails here as well, because a document needs
            ' a root element.
            doc.LoadXml(xml)

            ' Name includes any namespace prefix, so a prefixed root element does not match and
            ' yields -1.
            If (doc.DocumentElement.Name.StartsWith("Request_v")) Then
                ' "Request_v" is 9 characters, so Substring(9) keeps only what follows it. The
                ' string converts to Integer implicitly and throws on an empty or non-numeric
                ' suffix, which the Catch turns into -1.
                ret = doc.DocumentElement.Name.Substring(9)
            End If
        Catch
            ' This also covers a suffix that overflows. For example, Request_v99999999999 has a
            ' suffix above Integer.MaxValue (2147483647), so the conversion throws and the result
            ' is -1.
            ret = -1
        End Try

        ' Example: any text written by ToXml gives 1.
        Return ret

    End Function

    ''' <summary>
    ''' Checks the whole request and returns True only when no field was reported. fieldList is
    ''' cleared on entry and then holds the dotted path of every failing field, comma separated with
    ''' no spaces, for example
    ''' "Request_v1.Application.ApplicationID,Request_v1.Payments[0].Merchant.MerchantID". Paths
    ''' from the nested checks come in the order the checks run. Paths collected in validationErrors
    ''' come after all of them: a missing Application, the Payments and VaultOperation conflict, and
    ''' a RETRIEVE vault operation. The Boolean results of the nested IsValid calls are not used, so
    ''' fieldList alone carries the outcome.
    ''' </summary>
    Public Function IsValid(ByRef fieldList As String) As Boolean

        ' The outer loop index. The payments loop uses it first, and each query loop then restarts
        ' it at 0, so these loops have to stay one after another and must never be nested.
        Dim i As Integer
        ' The line-item index. It is used only inside a payment's Level3 block and restarts at 0
        ' for each payment.
        Dim j As Integer
        ' Collects paths that belong to the request as a whole. They are joined onto fieldList
        ' only at the two exits below and are never passed to the nested checks.
        Dim validationErrors As New Collections.Generic.List(Of String)

        ' Every nested IsValid reads fieldList.Length, so fieldList must be a string, not Nothing,
        ' before the first call.
        fieldList = ""

        ' Reported through validationErrors, so this path lands at the end of fieldList, after all
        ' field errors.
        If (Application Is Nothing) Then
            ' Example: with Application set to Nothing and every other part valid, the result is
            ' False and fieldList is just "Request_v1.Application".
            validationErrors.Add("Request_v1.Application")
        Else
            ' ApplicationID must be present with 1 to 50 characters; LanguageID is checked only
            ' when set.
            Application.IsValid("Request_v1.Application", "ApplicationID", True, fieldList)
            ' The two calls append in this order, so an ApplicationID path always comes before a
            ' LanguageID path, for example
            ' "Request_v1.Application.ApplicationID,Request_v1.Application.LanguageID".
            Application.IsValid("Request_v1.Application", "LanguageID", False, fieldList)
        End If

        ' A request carries either payments or a vault operation. When both are set, both paths
        ' are reported, and Application errors already in fieldList are kept. None of the other
        ' checks run.
        If (Payments IsNot Nothing And VaultOperation IsNot Nothing) Then
            ' Added after any "Request_v1.Application" entry already queued, so that path comes
            ' first when Application is Nothing.
            validationErrors.Add("Request_v1.Payments")
            validationErrors.Add("Request_v1.VaultOperation")

            ' At this point fieldList can hold only Application field errors, because no other
            ' check has run yet.
            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                ' Example: an ApplicationID error gives
                ' "Request_v1.Application.ApplicationID,Request_v1.Payments,Request_v1.VaultOperation".
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                ' Example: Application set to Nothing gives
                ' "Request_v1.Application,Request_v1.Payments,Request_v1.VaultOperation", and the
                ' result is False.
                fieldList = String.Join(",", validationErrors.ToArray())
            End If
            ' Returns here, so the Payments, Batch, query, vault and account blocks below never
            ' run for this request.
            Return (fieldList.Length = 0)
        Else
            ' An empty array makes the loop run from 0 to -1, which is zero times, and nothing is
            ' reported.
            If (Payments IsNot Nothing) Then
                ' Indices are zero-based and appear in the reported path, for example
                ' "Request_v1.Payments[2].Merchant.MerchantID".
                For i = 0 To Payments.Length - 1
                    ' TransactionBase starts as a new instance, so this fires only when it was set
                    ' to Nothing. In that case the check below skips every other rule for this
                    ' payment.
                    Payments(i).IsValid("Request_v1.Payments[" & i & "]", "TransactionBase", True, fieldList)
                    ' Guards every later use of TransactionBase in this iteration. Without it, the
                    ' Select Case below would throw on Nothing.
                    If (Payments(i).TransactionBase IsNot Nothing) Then
                        ' TransactionID and TransactionType are required for every payment,
                        ' whatever its type.
                        Payments(i).TransactionBase.IsValid("Request_v1.Payments[" & i & "]", "TransactionID", True, fieldList)
                        ' The TransactionType goes through IsNumeric with limits 1 and 2, and the
                        ' Select below reads the same value. Example: a code of "5" is checked
                        ' here and then selects the "05" branch, which has no Case, so only these
                        ' two checks apply. A TransactionID failure on payment 0 reads
                        ' "Request_v1.Payments[0].TransactionID", with no TransactionBase segment
                        ' in the path.
                        Payments(i).TransactionBase.IsValid("Request_v1.Payments[" & i & "]", "TransactionType", True, fieldList)
                        ' The type code is left-padded to two characters, so "1" selects the "01"
                        ' branch while "15" stays as it is; a missing code counts as empty. A code
                        ' that matches no Case gets only the two checks above. Each branch holds
                        ' its own copy of the shared Customer, Merchant, Level2, Level3,
                        ' Recurring, Postback and ShippingRecipient checks, so a rule change has
                        ' to be repeated in every branch that should follow it.
                        Select Case (Payments(i).TransactionBase.TransactionType & "").PadLeft(2, "0")
                            ' Types 01 and 02 require Merchant credentials, a VaultStorage with a
                            ' GUID, and a positive Amount. Customer, Level2, Level3, Recurring,
                            ' Postback and ShippingRecipient are checked only for the parts
                            ' present.
                            Case "01", "02"
                                ' Customer is optional. When it is set, its name and address
                                ' fields are checked only for format; none of them is required.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "Customer", False, fieldList)
                                ' Only FirstName, LastName, AddressLine1, City, State and ZipCode
                                ' are checked from here. MI, AddressLine2, Country, EmailAddress,
                                ' Telephone, Fax and the Company part go out without any check on
                                ' this path.
                                If (Payments(i).Customer IsNot Nothing) Then
                                    ' With required False this PersonType call records nothing.
                                    ' The IsNot Nothing test on the next line is what decides
                                    ' whether the Name fields are checked.
                                    Payments(i).Customer.IsValid("Request_v1.Payments[" & i & "].Customer", "Name", False, fieldList)
                                    ' Name starts as a new NameType inside PersonType, so this
                                    ' test holds unless a caller set it to Nothing.
                                    If (Payments(i).Customer.Name IsNot Nothing) Then
                                        ' Optional: Nothing passes, and a set value goes to
                                        ' IsAlphaNumeric with limits 0 and 50. A failure on
                                        ' payment 0 reads
                                        ' "Request_v1.Payments[0].Customer.Name.FirstName".
                                        Payments(i).Customer.Name.IsValid("Request_v1.Payments[" & i & "].Customer.Name", "FirstName", False, fieldList)
                                        ' Follows the same rule as FirstName. MI is never asked
                                        ' for on this path.
                                        Payments(i).Customer.Name.IsValid("Request_v1.Payments[" & i & "].Customer.Name", "LastName", False, fieldList)
                                    End If
                                    ' Records nothing, for the same reason as the Name call above.
                                    ' Address starts as a new instance inside PersonType, so the
                                    ' guard on the next line normally holds.
                                    Payments(i).Customer.IsValid("Request_v1.Payments[" & i & "].Customer", "Address", False, fieldList)
                                    If (Payments(i).Customer.Address IsNot Nothing) Then
                                        ' AddressLine1 is passed with a maximum of 256. City,
                                        ' State and ZipCode below are passed with 50.
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "AddressLine1", False, fieldList)
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "City", False, fieldList)
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "State", False, fieldList)
                                        ' This ZipCode is AddressType's alphanumeric field. It is
                                        ' unrelated to Level3's numeric DestinationZipCode.
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "ZipCode", False, fieldList)
                                    End If
                                End If
                                ' Merchant starts as a new instance, and XmlSerializer keeps that
                                ' instance when the element is missing. So this presence check
                                ' fires only when a caller set Merchant to Nothing. A request
                                ' without a Merchant element is instead caught, if at all, by the
                                ' MerchantID and MerchantKey checks below.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "Merchant", True, fieldList)
                                ' True for a default PaymentType, so an untouched Merchant still
                                ' reaches the MerchantID and MerchantKey checks with both values
                                ' Nothing.
                                If (Payments(i).Merchant IsNot Nothing) Then
                                    ' MerchantID is checked as numeric and MerchantKey as
                                    ' alphanumeric, each with 1 to 12 characters.
                                    Payments(i).Merchant.IsValid("Request_v1.Payments[" & i & "].Merchant", "MerchantID", True, fieldList)
                                    Payments(i).Merchant.IsValid("Request_v1.Payments[" & i & "].Merchant", "MerchantKey", True, fieldList)
                                End If
                                ' Unlike types 11, 12 and 17, a vault reference is mandatory here.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "VaultStorage", True, fieldList)
                                ' When VaultStorage is Nothing, only
                                ' "Request_v1.Payments[i].VaultStorage" is added, with the index
                                ' filled in, and the GUID check is skipped.
                                If (Payments(i).VaultStorage IsNot Nothing) Then
                                    Payments(i).VaultStorage.IsValid("Request_v1.Payments[" & i & "].VaultStorage", "Service", True, fieldList)
                                    ' Required: GUID goes to IsAlphaNumeric with limits 1 and 50.
                                    ' A failure on payment 0 adds
                                    ' "Request_v1.Payments[0].VaultStorage.GUID".
                                    Payments(i).VaultStorage.IsValid("Request_v1.Payments[" & i & "].VaultStorage", "GUID", True, fieldList)
                                End If
                                ' Amount is required here, so it must be strictly positive: 0.0,
                                ' negative values and NaN are all reported. The path is
                                ' Payments[i].Amount, with no TransactionBase segment in it.
                                Payments(i).TransactionBase.IsValid("Request_v1.Payments[" & i & "]", "Amount", True, fieldList)
                                ' Level2 directly on the payment is optional. Its set fields are
                                ' checked, and a zero TaxAmount counts as unset.
                                If (Payments(i).Level2 IsNot Nothing) Then
                                    ' When set, CustomerNumber is passed with limits 0 and 17.
                                    ' Nothing passes.
                                    Payments(i).Level2.IsValid("Request_v1.Payments[" & i & "].Level2", "CustomerNumber", False, fieldList)
                                    ' Example: a TaxAmount of -1.5 adds
                                    ' "Request_v1.Payments[i].Level2.TaxAmount", while 0 and 12.0
                                    ' add nothing.
                                    Payments(i).Level2.IsValid("Request_v1.Payments[" & i & "].Level2", "TaxAmount", False, fieldList)
                                End If
                                ' When Level3 is present, its own Level2 must be set, along with
                                ' these fields: DestinationCountryCode (numeric, 1 to 3),
                                ' DestinationZipCode (numeric, 1 to 9), VATInvoiceNumber, and
                                ' VATNumber (1 to 13). Level3.Level2 starts as a new instance, so
                                ' its presence check fires only if it was set to Nothing.
                                If (Payments(i).Level3 IsNot Nothing) Then
                                    ' Example: a Level3 whose Level2 was set to Nothing adds
                                    ' "Request_v1.Payments[0].Level3.Level2" for payment 0, and
                                    ' the two Level2 field checks are then skipped.
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "Level2", True, fieldList)
                                    If (Payments(i).Level3.Level2 IsNot Nothing) Then
                                        ' Uses the same optional rules as the payment-level
                                        ' Level2, with Level3.Level2 in the path.
                                        Payments(i).Level3.Level2.IsValid("Request_v1.Payments[" & i & "].Level3.Level2", "CustomerNumber", False, fieldList)
                                        Payments(i).Level3.Level2.IsValid("Request_v1.Payments[" & i & "].Level3.Level2", "TaxAmount", False, fieldList)
                                    End If
                                    ' Required: passed to IsNumeric with limits 1 and 3.
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DestinationCountryCode", True, fieldList)
                                    ' Required: passed to IsNumeric with limits 1 and 9.
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DestinationZipCode", True, fieldList)
                                    ' The optional Level3 amounts treat 0 as unset. A negative
                                    ' value is reported and a positive one passes.
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DiscountAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DutyAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "NationalTaxAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "ShippingAmount", False, fieldList)
                                    ' A required VATInvoiceNumber goes through IsNumeric with
                                    ' limits 1 and 15.
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "VATInvoiceNumber", True, fieldList)
                                    ' VATNumber goes through IsAlphaNumeric with limits 1 and 13.
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "VATNumber", True, fieldList)
                                    ' VATTaxRate follows the same optional rule as the amounts
                                    ' above: only a negative rate is reported. VATTaxAmount is not
                                    ' asked for here.
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "VATTaxRate", False, fieldList)
                                    ' LineItems may be absent. When present, each item needs
                                    ' AlternateTaxIdentifier, CommodityCode, Description,
                                    ' ProductCode, TaxTypeApplied and UnitOfMeasure. It also needs
                                    ' DiscountIndicator, NetGrossIndicator and DebitCreditIndicator,
                                    ' each exactly one character, a positive Quantity and a
                                    ' positive UnitCost. Its optional amounts are accepted at zero
                                    ' and reported when negative.
                                    If (Payments(i).Level3.LineItems IsNot Nothing) Then
                                        ' Each entry must be non-Nothing, because its IsValid is
                                        ' called directly. Path example: payment 1, item 2 gives
                                        ' "Request_v1.Payments[1].Level3.LineItems[2]" followed by
                                        ' the field name.
                                        For j = 0 To Payments(i).Level3.LineItems.Length - 1
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "AlternateTaxIdentifier", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "CommodityCode", True, fieldList)
                                            ' A one-character indicator: passed with limits 1 and
                                            ' 1, just like DiscountIndicator and
                                            ' NetGrossIndicator.
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "DebitCreditIndicator", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "Description", True, fieldList)
                                            ' Optional: 0 passes as unset, -2.0 is reported and
                                            ' 3.5 passes.
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "DiscountAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "DiscountIndicator", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "ExtendedItemAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "NetGrossIndicator", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "ProductCode", True, fieldList)
                                            ' A required Quantity must be above 0, so an untouched
                                            ' item, which holds the Integer default 0, is reported
                                            ' here.
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "Quantity", True, fieldList)
                                            ' Optional: 0 passes, and -0.5 is reported as
                                            ' "…LineItems[j].TaxAmount".
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TaxAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TaxRate", False, fieldList)
                                            ' TaxTypeApplied is passed with limits 1 and 4.
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TaxTypeApplied", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TotalAmount", False, fieldList)
                                            ' A required UnitCost must be above 0.0, so both 0.0
                                            ' and NaN are reported.
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "UnitCost", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "UnitOfMeasure", True, fieldList)
                                        Next
                                    End If
                                End If
                                ' Recurring is optional. When it is present, Interval must be
                                ' above zero, TimesToProcess -1 or above and StartDate must pass
                                ' IsDate. Amount and DayOfMonth are checked only when non-zero.
                                If (Payments(i).Recurring IsNot Nothing) Then
                                    ' Amount starts at 0, so a recurring amount that was never set
                                    ' passes. A value of -10 is reported.
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "Amount", False, fieldList)
                                    ' Example: DayOfMonth 32 is reported, 0 passes as unset and 15
                                    ' passes.
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "DayOfMonth", False, fieldList)
                                    ' Interval starts at 0, so a Recurring that never set it
                                    ' always adds its Interval path here.
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "Interval", True, fieldList)
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "NonBusinessDay", True, fieldList)
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "Schedule", True, fieldList)
                                    ' A StartDate left as Nothing fails IsDate and is reported.
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "StartDate", True, fieldList)
                                    ' Example: a new RecurringType on payment 0 yields
                                    ' "Request_v1.Payments[0].Recurring.Interval,Request_v1.Payments[0].Recurring.StartDate,Request_v1.Payments[0].Recurring.TimesToProcess"
                                    ' in that order, because Amount and DayOfMonth pass at 0.
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "TimesToProcess", True, fieldList)
                                End If
                                ' Postback is optional, but once it is present its HttpsUrl is
                                ' required, up to 1024 characters.
                                If (Payments(i).Postback IsNot Nothing) Then
                                    ' HttpsUrl goes to IsSslUrl with limits 1 and 1024. A failure
                                    ' on payment 0 adds
                                    ' "Request_v1.Payments[0].Postback.HttpsUrl".
                                    Payments(i).Postback.IsValid("Request_v1.Payments[" & i & "].Postback", "HttpsUrl", True, fieldList)
                                End If
                                ' ShippingRecipient has no presence check at all. When set, it
                                ' gets the same name and address checks as Customer, with
                                ' ShippingRecipient in the path.
                                If (Payments(i).ShippingRecipient IsNot Nothing) Then
                                    Payments(i).ShippingRecipient.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient", "Name", False, fieldList)
                                    If (Payments(i).ShippingRecipient.Name IsNot Nothing) Then
                                        ' Example: a LastName failure on payment 2 reads
                                        ' "Request_v1.Payments[2].ShippingRecipient.Name.LastName".
                                        Payments(i).ShippingRecipient.Name.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Name", "FirstName", False, fieldList)
                                        Payments(i).ShippingRecipient.Name.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Name", "LastName", False, fieldList)
                                    End If
                                    Payments(i).ShippingRecipient.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient", "Address", False, fieldList)
                                    If (Payments(i).ShippingRecipient.Address IsNot Nothing) Then
                                        Payments(i).ShippingRecipient.Address.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Address", "AddressLine1", False, fieldList)
                                        Payments(i).ShippingRecipient.Address.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Address", "City", False, fieldList)
                                        Payments(i).ShippingRecipient.Address.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Address", "State", False, fieldList)
                                        Payments(i).ShippingRecipient.Address.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Address", "ZipCode", False, fieldList)
                                    End If
                                End If
                            ' Types 11, 12 and 17 get the same checks as 01 and 02, except that
                            ' VaultStorage and its GUID are optional and Amount is not checked at
                            ' all.
                            Case "11", "12", "17"
                                ' Paths from this branch come in this order: Customer, Merchant,
                                ' VaultStorage, Level2, Level3, Recurring, Postback,
                                ' ShippingRecipient. The 01 and 02 branch places Amount between
                                ' VaultStorage and Level2.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "Customer", False, fieldList)
                                If (Payments(i).Customer IsNot Nothing) Then
                                    Payments(i).Customer.IsValid("Request_v1.Payments[" & i & "].Customer", "Name", False, fieldList)
                                    If (Payments(i).Customer.Name IsNot Nothing) Then
                                        Payments(i).Customer.Name.IsValid("Request_v1.Payments[" & i & "].Customer.Name", "FirstName", False, fieldList)
                                        Payments(i).Customer.Name.IsValid("Request_v1.Payments[" & i & "].Customer.Name", "LastName", False, fieldList)
                                    End If
                                    Payments(i).Customer.IsValid("Request_v1.Payments[" & i & "].Customer", "Address", False, fieldList)
                                    If (Payments(i).Customer.Address IsNot Nothing) Then
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "AddressLine1", False, fieldList)
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "City", False, fieldList)
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "State", False, fieldList)
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "ZipCode", False, fieldList)
                                    End If
                                End If
                                ' Required, as in every branch that checks Merchant. A cleared
                                ' Merchant adds "Request_v1.Payments[i].Merchant" and skips the
                                ' credential checks.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "Merchant", True, fieldList)
                                If (Payments(i).Merchant IsNot Nothing) Then
                                    Payments(i).Merchant.IsValid("Request_v1.Payments[" & i & "].Merchant", "MerchantID", True, fieldList)
                                    Payments(i).Merchant.IsValid("Request_v1.Payments[" & i & "].Merchant", "MerchantKey", True, fieldList)
                                End If
                                ' Optional here; a GUID that is set is still checked against a
                                ' maximum of 50 characters.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "VaultStorage", False, fieldList)
                                If (Payments(i).VaultStorage IsNot Nothing) Then
                                    ' Called with required False here, where the 01 and 02 branch
                                    ' passes True.
                                    Payments(i).VaultStorage.IsValid("Request_v1.Payments[" & i & "].VaultStorage", "Service", False, fieldList)
                                    ' Optional: a GUID of Nothing passes, so a VaultStorage
                                    ' without a GUID is accepted for types 11, 12 and 17.
                                    Payments(i).VaultStorage.IsValid("Request_v1.Payments[" & i & "].VaultStorage", "GUID", False, fieldList)
                                End If
                                ' The Level2 rules match the 01 and 02 branch: only a negative
                                ' TaxAmount or a failing CustomerNumber is reported.
                                If (Payments(i).Level2 IsNot Nothing) Then
                                    Payments(i).Level2.IsValid("Request_v1.Payments[" & i & "].Level2", "CustomerNumber", False, fieldList)
                                    Payments(i).Level2.IsValid("Request_v1.Payments[" & i & "].Level2", "TaxAmount", False, fieldList)
                                End If
                                ' A present Level3 still needs its Level2, both destination codes,
                                ' VATInvoiceNumber and VATNumber, exactly as in the 01 and 02
                                ' branch.
                                If (Payments(i).Level3 IsNot Nothing) Then
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "Level2", True, fieldList)
                                    If (Payments(i).Level3.Level2 IsNot Nothing) Then
                                        Payments(i).Level3.Level2.IsValid("Request_v1.Payments[" & i & "].Level3.Level2", "CustomerNumber", False, fieldList)
                                        Payments(i).Level3.Level2.IsValid("Request_v1.Payments[" & i & "].Level3.Level2", "TaxAmount", False, fieldList)
                                    End If
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DestinationCountryCode", True, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DestinationZipCode", True, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DiscountAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DutyAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "NationalTaxAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "ShippingAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "VATInvoiceNumber", True, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "VATNumber", True, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "VATTaxRate", False, fieldList)
                                    ' The For reassigns j from 0 for each payment, so item indices
                                    ' in the paths restart for every payment.
                                    If (Payments(i).Level3.LineItems IsNot Nothing) Then
                                        For j = 0 To Payments(i).Level3.LineItems.Length - 1
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "AlternateTaxIdentifier", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "CommodityCode", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "DebitCreditIndicator", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "Description", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "DiscountAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "DiscountIndicator", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "ExtendedItemAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "NetGrossIndicator", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "ProductCode", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "Quantity", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TaxAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TaxRate", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TaxTypeApplied", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TotalAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "UnitCost", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "UnitOfMeasure", True, fieldList)
                                        Next
                                    End If
                                End If
                                ' The same defaults apply here: a Recurring with only StartDate
                                ' set still reports Interval and TimesToProcess, because 0 and -2
                                ' fail the required checks.
                                If (Payments(i).Recurring IsNot Nothing) Then
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "Amount", False, fieldList)
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "DayOfMonth", False, fieldList)
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "Interval", True, fieldList)
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "NonBusinessDay", True, fieldList)
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "Schedule", True, fieldList)
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "StartDate", True, fieldList)
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "TimesToProcess", True, fieldList)
                                End If
                                ' A Postback without a URL is reported as
                                ' "Request_v1.Payments[i].Postback.HttpsUrl".
                                If (Payments(i).Postback IsNot Nothing) Then
                                    Payments(i).Postback.IsValid("Request_v1.Payments[" & i & "].Postback", "HttpsUrl", True, fieldList)
                                End If
                                ' Optional, with no presence check. Only its name and address
                                ' parts are checked.
                                If (Payments(i).ShippingRecipient IsNot Nothing) Then
                                    Payments(i).ShippingRecipient.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient", "Name", False, fieldList)
                                    If (Payments(i).ShippingRecipient.Name IsNot Nothing) Then
                                        Payments(i).ShippingRecipient.Name.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Name", "FirstName", False, fieldList)
                                        Payments(i).ShippingRecipient.Name.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Name", "LastName", False, fieldList)
                                    End If
                                    Payments(i).ShippingRecipient.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient", "Address", False, fieldList)
                                    If (Payments(i).ShippingRecipient.Address IsNot Nothing) Then
                                        Payments(i).ShippingRecipient.Address.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Address", "AddressLine1", False, fieldList)
                                        Payments(i).ShippingRecipient.Address.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Address", "City", False, fieldList)
                                        Payments(i).ShippingRecipient.Address.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Address", "State", False, fieldList)
                                        Payments(i).ShippingRecipient.Address.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Address", "ZipCode", False, fieldList)
                                    End If
                                End If
                            ' Type 15 gets the same checks as 11, 12 and 17, plus an optional
                            ' AuthCode of up to 6 characters. The AuthCode path includes
                            ' TransactionBase (Payments[i].TransactionBase.AuthCode), unlike
                            ' Amount and VANReference, which are reported directly under
                            ' Payments[i].
                            Case "15"
                                ' Checked first, so an AuthCode path comes before every other path
                                ' from this payment except TransactionID and TransactionType.
                                ' Optional here: Nothing passes, and a set value is passed with
                                ' limits 0 and 6.
                                Payments(i).TransactionBase.IsValid("Request_v1.Payments[" & i & "].TransactionBase", "AuthCode", False, fieldList)
                                ' From here on, the calls match the 11, 12 and 17 branch in the
                                ' same order.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "Customer", False, fieldList)
                                If (Payments(i).Customer IsNot Nothing) Then
                                    Payments(i).Customer.IsValid("Request_v1.Payments[" & i & "].Customer", "Name", False, fieldList)
                                    If (Payments(i).Customer.Name IsNot Nothing) Then
                                        Payments(i).Customer.Name.IsValid("Request_v1.Payments[" & i & "].Customer.Name", "FirstName", False, fieldList)
                                        Payments(i).Customer.Name.IsValid("Request_v1.Payments[" & i & "].Customer.Name", "LastName", False, fieldList)
                                    End If
                                    Payments(i).Customer.IsValid("Request_v1.Payments[" & i & "].Customer", "Address", False, fieldList)
                                    If (Payments(i).Customer.Address IsNot Nothing) Then
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "AddressLine1", False, fieldList)
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "City", False, fieldList)
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "State", False, fieldList)
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "ZipCode", False, fieldList)
                                    End If
                                End If

                                ' Required Merchant, with both credentials checked when it is
                                ' present.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "Merchant", True, fieldList)
                                If (Payments(i).Merchant IsNot Nothing) Then
                                    Payments(i).Merchant.IsValid("Request_v1.Payments[" & i & "].Merchant", "MerchantID", True, fieldList)
                                    Payments(i).Merchant.IsValid("Request_v1.Payments[" & i & "].Merchant", "MerchantKey", True, fieldList)
                                End If
                                ' Optional presence: with required False this records nothing,
                                ' whatever VaultStorage holds.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "VaultStorage", False, fieldList)
                                If (Payments(i).VaultStorage IsNot Nothing) Then
                                    Payments(i).VaultStorage.IsValid("Request_v1.Payments[" & i & "].VaultStorage", "Service", False, fieldList)
                                    ' Optional GUID: Nothing passes, and a set value is passed
                                    ' with limits 0 and 50.
                                    Payments(i).VaultStorage.IsValid("Request_v1.Payments[" & i & "].VaultStorage", "GUID", False, fieldList)
                                End If
                                ' Optional Level2 on the payment, checked only for the fields that
                                ' are set.
                                If (Payments(i).Level2 IsNot Nothing) Then
                                    Payments(i).Level2.IsValid("Request_v1.Payments[" & i & "].Level2", "CustomerNumber", False, fieldList)
                                    Payments(i).Level2.IsValid("Request_v1.Payments[" & i & "].Level2", "TaxAmount", False, fieldList)
                                End If
                                ' Level3, when present, brings the same required fields as in the
                                ' other branches.
                                If (Payments(i).Level3 IsNot Nothing) Then
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "Level2", True, fieldList)
                                    If (Payments(i).Level3.Level2 IsNot Nothing) Then
                                        Payments(i).Level3.Level2.IsValid("Request_v1.Payments[" & i & "].Level3.Level2", "CustomerNumber", False, fieldList)
                                        Payments(i).Level3.Level2.IsValid("Request_v1.Payments[" & i & "].Level3.Level2", "TaxAmount", False, fieldList)
                                    End If
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DestinationCountryCode", True, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DestinationZipCode", True, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DiscountAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DutyAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "NationalTaxAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "ShippingAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "VATInvoiceNumber", True, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "VATNumber", True, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "VATTaxRate", False, fieldList)
                                    ' Each line item gets the full set of required item checks; an
                                    ' empty LineItems array adds nothing.
                                    If (Payments(i).Level3.LineItems IsNot Nothing) Then
                                        For j = 0 To Payments(i).Level3.LineItems.Length - 1
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "AlternateTaxIdentifier", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "CommodityCode", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "DebitCreditIndicator", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "Description", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "DiscountAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "DiscountIndicator", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "ExtendedItemAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "NetGrossIndicator", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "ProductCode", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "Quantity", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TaxAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TaxRate", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TaxTypeApplied", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TotalAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "UnitCost", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "UnitOfMeasure", True, fieldList)
                                        Next
                                    End If
                                End If
                                ' Recurring checks run only when Recurring is set; Interval,
                                ' StartDate and TimesToProcess are required once it is.
                                If (Payments(i).Recurring IsNot Nothing) Then
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "Amount", False, fieldList)
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "DayOfMonth", False, fieldList)
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "Interval", True, fieldList)
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "NonBusinessDay", True, fieldList)
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "Schedule", True, fieldList)
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "StartDate", True, fieldList)
                                    Payments(i).Recurring.IsValid("Request_v1.Payments[" & i & "].Recurring", "TimesToProcess", True, fieldList)
                                End If
                                ' Optional Postback, with a URL required once it is present.
                                If (Payments(i).Postback IsNot Nothing) Then
                                    Payments(i).Postback.IsValid("Request_v1.Payments[" & i & "].Postback", "HttpsUrl", True, fieldList)
                                End If
                                ' Optional ShippingRecipient, checked for name and address format
                                ' only.
                                If (Payments(i).ShippingRecipient IsNot Nothing) Then
                                    Payments(i).ShippingRecipient.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient", "Name", False, fieldList)
                                    If (Payments(i).ShippingRecipient.Name IsNot Nothing) Then
                                        Payments(i).ShippingRecipient.Name.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Name", "FirstName", False, fieldList)
                                        Payments(i).ShippingRecipient.Name.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Name", "LastName", False, fieldList)
                                    End If
                                    Payments(i).ShippingRecipient.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient", "Address", False, fieldList)
                                    If (Payments(i).ShippingRecipient.Address IsNot Nothing) Then
                                        Payments(i).ShippingRecipient.Address.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Address", "AddressLine1", False, fieldList)
                                        Payments(i).ShippingRecipient.Address.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Address", "City", False, fieldList)
                                        Payments(i).ShippingRecipient.Address.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Address", "State", False, fieldList)
                                        Payments(i).ShippingRecipient.Address.IsValid("Request_v1.Payments[" & i & "].ShippingRecipient.Address", "ZipCode", False, fieldList)
                                    End If
                                End If
                            ' Types 03 and 06 check only Merchant, an optional Postback, a
                            ' required VANReference of 1 to 16 characters, a positive Amount and
                            ' an optional Level3. Customer, Level2, Recurring and
                            ' ShippingRecipient are not looked at.
                            Case "03", "06"
                                ' The first check in this branch. The order is Merchant, Postback,
                                ' VANReference, Amount, Level3, and then the VaultStorage removal.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "Merchant", True, fieldList)
                                If (Payments(i).Merchant IsNot Nothing) Then
                                    Payments(i).Merchant.IsValid("Request_v1.Payments[" & i & "].Merchant", "MerchantID", True, fieldList)
                                    Payments(i).Merchant.IsValid("Request_v1.Payments[" & i & "].Merchant", "MerchantKey", True, fieldList)
                                End If
                                ' Only the URL is checked, and only when a Postback is present.
                                If (Payments(i).Postback IsNot Nothing) Then
                                    Payments(i).Postback.IsValid("Request_v1.Payments[" & i & "].Postback", "HttpsUrl", True, fieldList)
                                End If
                                ' Required: VANReference goes to IsAlphaNumeric with limits 1 and
                                ' 16. A failure on payment 0 reads
                                ' "Request_v1.Payments[0].VANReference".
                                Payments(i).TransactionBase.IsValid("Request_v1.Payments[" & i & "]", "VANReference", True, fieldList)
                                ' Amount defaults to 0.0, so a type 03 or 06 payment that never
                                ' set it is reported as "Request_v1.Payments[i].Amount".
                                Payments(i).TransactionBase.IsValid("Request_v1.Payments[" & i & "]", "Amount", True, fieldList)
                                ' Level3 is optional here, but once it is present it carries the
                                ' full set of required Level3 and line-item checks.
                                If (Payments(i).Level3 IsNot Nothing) Then
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "Level2", True, fieldList)
                                    If (Payments(i).Level3.Level2 IsNot Nothing) Then
                                        Payments(i).Level3.Level2.IsValid("Request_v1.Payments[" & i & "].Level3.Level2", "CustomerNumber", False, fieldList)
                                        Payments(i).Level3.Level2.IsValid("Request_v1.Payments[" & i & "].Level3.Level2", "TaxAmount", False, fieldList)
                                    End If
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DestinationCountryCode", True, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DestinationZipCode", True, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DiscountAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DutyAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "NationalTaxAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "ShippingAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "VATInvoiceNumber", True, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "VATNumber", True, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "VATTaxRate", False, fieldList)
                                    ' Line items are checked exactly as in the card branches, with
                                    ' indices restarting at 0 for this payment.
                                    If (Payments(i).Level3.LineItems IsNot Nothing) Then
                                        For j = 0 To Payments(i).Level3.LineItems.Length - 1
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "AlternateTaxIdentifier", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "CommodityCode", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "DebitCreditIndicator", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "Description", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "DiscountAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "DiscountIndicator", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "ExtendedItemAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "NetGrossIndicator", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "ProductCode", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "Quantity", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TaxAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TaxRate", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TaxTypeApplied", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TotalAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "UnitCost", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "UnitOfMeasure", True, fieldList)
                                        Next
                                    End If
                                End If
                                ' Side effect: any VaultStorage on a type 03 or 06 payment is
                                ' removed from the request itself, so a ToXml called after IsValid
                                ' leaves it out. Types 13 and 16 do the same; type 04 keeps its
                                ' VaultStorage.
                                If (Payments(i).VaultStorage IsNot Nothing) Then
                                    Payments(i).VaultStorage = Nothing
                                End If
                            ' Type 04 checks only Merchant, an optional Postback and a required
                            ' VANReference. Amount and Level3 are not checked, and VaultStorage is
                            ' left in place.
                            Case "04"
                                ' The order is Merchant, then Postback, then VANReference. Nothing
                                ' else on a type 04 payment is read.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "Merchant", True, fieldList)
                                If (Payments(i).Merchant IsNot Nothing) Then
                                    Payments(i).Merchant.IsValid("Request_v1.Payments[" & i & "].Merchant", "MerchantID", True, fieldList)
                                    Payments(i).Merchant.IsValid("Request_v1.Payments[" & i & "].Merchant", "MerchantKey", True, fieldList)
                                End If
                                ' Only a present Postback is checked.
                                If (Payments(i).Postback IsNot Nothing) Then
                                    Payments(i).Postback.IsValid("Request_v1.Payments[" & i & "].Postback", "HttpsUrl", True, fieldList)
                                End If
                                ' Required, with limits 1 and 16. A failure on payment 3 reads
                                ' "Request_v1.Payments[3].VANReference".
                                Payments(i).TransactionBase.IsValid("Request_v1.Payments[" & i & "]", "VANReference", True, fieldList)
                            ' Types 13 and 16 get the same checks as 03 and 06, except that Amount
                            ' is optional: 0 passes, and only a negative value or NaN is reported.
                            Case "16", "13"
                                ' The checks and their order match the 03 and 06 branch, except
                                ' for the Amount flag below.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "Merchant", True, fieldList)
                                If (Payments(i).Merchant IsNot Nothing) Then
                                    Payments(i).Merchant.IsValid("Request_v1.Payments[" & i & "].Merchant", "MerchantID", True, fieldList)
                                    Payments(i).Merchant.IsValid("Request_v1.Payments[" & i & "].Merchant", "MerchantKey", True, fieldList)
                                End If
                                ' Only a present Postback is checked, as in the 03 and 06 branch.
                                If (Payments(i).Postback IsNot Nothing) Then
                                    Payments(i).Postback.IsValid("Request_v1.Payments[" & i & "].Postback", "HttpsUrl", True, fieldList)
                                End If
                                ' Required, with limits 1 and 16, as for types 03, 04 and 06.
                                Payments(i).TransactionBase.IsValid("Request_v1.Payments[" & i & "]", "VANReference", True, fieldList)
                                ' Example: 0.0 passes as unset, 25.0 passes and -3.0 is reported.
                                Payments(i).TransactionBase.IsValid("Request_v1.Payments[" & i & "]", "Amount", False, fieldList)
                                ' Optional Level3, with its required fields checked once it is
                                ' present.
                                If (Payments(i).Level3 IsNot Nothing) Then
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "Level2", True, fieldList)
                                    If (Payments(i).Level3.Level2 IsNot Nothing) Then
                                        Payments(i).Level3.Level2.IsValid("Request_v1.Payments[" & i & "].Level3.Level2", "CustomerNumber", False, fieldList)
                                        Payments(i).Level3.Level2.IsValid("Request_v1.Payments[" & i & "].Level3.Level2", "TaxAmount", False, fieldList)
                                    End If
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DestinationCountryCode", True, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DestinationZipCode", True, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DiscountAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "DutyAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "NationalTaxAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "ShippingAmount", False, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "VATInvoiceNumber", True, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "VATNumber", True, fieldList)
                                    Payments(i).Level3.IsValid("Request_v1.Payments[" & i & "].Level3", "VATTaxRate", False, fieldList)
                                    ' Line items are checked with the same rules as in every other
                                    ' branch that reads Level3.
                                    If (Payments(i).Level3.LineItems IsNot Nothing) Then
                                        For j = 0 To Payments(i).Level3.LineItems.Length - 1
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "AlternateTaxIdentifier", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "CommodityCode", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "DebitCreditIndicator", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "Description", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "DiscountAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "DiscountIndicator", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "ExtendedItemAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "NetGrossIndicator", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "ProductCode", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "Quantity", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TaxAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TaxRate", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TaxTypeApplied", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "TotalAmount", False, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "UnitCost", True, fieldList)
                                            Payments(i).Level3.LineItems(j).IsValid("Request_v1.Payments[" & i & "].Level3.LineItems[" & j & "]", "UnitOfMeasure", True, fieldList)
                                        Next
                                    End If
                                End If
                                ' Cleared after the checks, as in the 03 and 06 branch, so ToXml
                                ' run after IsValid leaves this payment's VaultStorage out.
                                If (Payments(i).VaultStorage IsNot Nothing) Then
                                    Payments(i).VaultStorage = Nothing
                                End If

                            ' Type 05 requires an AuthCode of 1 to 6 characters, reported as
                            ' Payments[i].TransactionBase.AuthCode, and a positive Amount.
                            ' VaultStorage may be left out, but if it is present its GUID is
                            ' required.
                            Case "05"
                                Payments(i).TransactionBase.IsValid("Request_v1.Payments[" & i & "].TransactionBase", "AuthCode", True, fieldList)
                                ' In this branch Customer comes before Amount and Merchant, so the
                                ' path order is AuthCode, Customer, Amount, Merchant,
                                ' VaultStorage.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "Customer", False, fieldList)
                                If (Payments(i).Customer IsNot Nothing) Then
                                    Payments(i).Customer.IsValid("Request_v1.Payments[" & i & "].Customer", "Name", False, fieldList)
                                    If (Payments(i).Customer.Name IsNot Nothing) Then
                                        Payments(i).Customer.Name.IsValid("Request_v1.Payments[" & i & "].Customer.Name", "FirstName", False, fieldList)
                                        Payments(i).Customer.Name.IsValid("Request_v1.Payments[" & i & "].Customer.Name", "LastName", False, fieldList)
                                    End If
                                    Payments(i).Customer.IsValid("Request_v1.Payments[" & i & "].Customer", "Address", False, fieldList)
                                    If (Payments(i).Customer.Address IsNot Nothing) Then
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "AddressLine1", False, fieldList)
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "City", False, fieldList)
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "State", False, fieldList)
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "ZipCode", False, fieldList)
                                    End If
                                End If
                                ' Required, so it must be above 0.0. Example for payment 0 with
                                ' nothing else wrong except an unset AuthCode and MerchantID:
                                ' "Request_v1.Payments[0].TransactionBase.AuthCode,Request_v1.Payments[0].Amount,Request_v1.Payments[0].Merchant.MerchantID".
                                Payments(i).TransactionBase.IsValid("Request_v1.Payments[" & i & "]", "Amount", True, fieldList)

                                ' Required Merchant, as in every branch that checks it.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "Merchant", True, fieldList)
                                If (Payments(i).Merchant IsNot Nothing) Then
                                    Payments(i).Merchant.IsValid("Request_v1.Payments[" & i & "].Merchant", "MerchantID", True, fieldList)
                                    Payments(i).Merchant.IsValid("Request_v1.Payments[" & i & "].Merchant", "MerchantKey", True, fieldList)
                                End If
                                ' Optional presence: with required False nothing is recorded, and
                                ' the guard below decides whether the GUID is checked.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "VaultStorage", False, fieldList)
                                If (Payments(i).VaultStorage IsNot Nothing) Then
                                    Payments(i).VaultStorage.IsValid("Request_v1.Payments[" & i & "].VaultStorage", "Service", True, fieldList)
                                    ' Required once VaultStorage is present. A VaultStorage with
                                    ' no GUID on payment 0 adds
                                    ' "Request_v1.Payments[0].VaultStorage.GUID".
                                    Payments(i).VaultStorage.IsValid("Request_v1.Payments[" & i & "].VaultStorage", "GUID", True, fieldList)
                                End If
                            ' Type 07 gets the same checks as 05, without the AuthCode check.
                            Case "07"
                                ' The path order is Customer, Amount, Merchant, VaultStorage;
                                ' there is no AuthCode check in this branch.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "Customer", False, fieldList)
                                If (Payments(i).Customer IsNot Nothing) Then
                                    Payments(i).Customer.IsValid("Request_v1.Payments[" & i & "].Customer", "Name", False, fieldList)
                                    If (Payments(i).Customer.Name IsNot Nothing) Then
                                        Payments(i).Customer.Name.IsValid("Request_v1.Payments[" & i & "].Customer.Name", "FirstName", False, fieldList)
                                        Payments(i).Customer.Name.IsValid("Request_v1.Payments[" & i & "].Customer.Name", "LastName", False, fieldList)
                                    End If
                                    Payments(i).Customer.IsValid("Request_v1.Payments[" & i & "].Customer", "Address", False, fieldList)
                                    If (Payments(i).Customer.Address IsNot Nothing) Then
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "AddressLine1", False, fieldList)
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "City", False, fieldList)
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "State", False, fieldList)
                                        Payments(i).Customer.Address.IsValid("Request_v1.Payments[" & i & "].Customer.Address", "ZipCode", False, fieldList)
                                    End If
                                End If
                                ' Required Amount: 0.0, negative values and NaN are reported.
                                Payments(i).TransactionBase.IsValid("Request_v1.Payments[" & i & "]", "Amount", True, fieldList)

                                ' Required Merchant, with both credentials checked when it is
                                ' present.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "Merchant", True, fieldList)
                                If (Payments(i).Merchant IsNot Nothing) Then
                                    Payments(i).Merchant.IsValid("Request_v1.Payments[" & i & "].Merchant", "MerchantID", True, fieldList)
                                    Payments(i).Merchant.IsValid("Request_v1.Payments[" & i & "].Merchant", "MerchantKey", True, fieldList)
                                End If
                                ' Optional presence check that records nothing.
                                Payments(i).IsValid("Request_v1.Payments[" & i & "]", "VaultStorage", False, fieldList)
                                If (Payments(i).VaultStorage IsNot Nothing) Then
                                    Payments(i).VaultStorage.IsValid("Request_v1.Payments[" & i & "].VaultStorage", "Service", True, fieldList)
                                    ' Required once a VaultStorage is present, with limits 1 and
                                    ' 50.
                                    Payments(i).VaultStorage.IsValid("Request_v1.Payments[" & i & "].VaultStorage", "GUID", True, fieldList)
                                End If
                            ' Any other code gets only the TransactionID and TransactionType
                            ' checks, and nothing in the payment is changed.
                            Case Else
                        End Select

                    End If
                Next
            End If

            ' Batch is optional. When it is present, its MerchantID and MerchantKey are checked as
            ' for payments.
            If (Batch IsNot Nothing) Then
                ' Batch.Merchant starts as a new instance, so this reports
                ' "Request_v1.Batch.Merchant" only when a caller set it to Nothing.
                Batch.IsValid("Request_v1.Batch", "Merchant", True, fieldList)
                If (Batch.Merchant IsNot Nothing) Then
                    ' A failure reads "Request_v1.Batch.Merchant.MerchantID".
                    Batch.Merchant.IsValid("Request_v1.Batch.Merchant", "MerchantID", True, fieldList)
                    Batch.Merchant.IsValid("Request_v1.Batch.Merchant", "MerchantKey", True, fieldList)
                End If
                ' Optional Count: 0 is treated as unset, -1 passes and -2 or lower is reported.
                Batch.IsValid("Request_v1.Batch", "Count", False, fieldList)
                Batch.IsValid("Request_v1.Batch", "Net", False, fieldList)
            End If

            ' Each recurring status query needs Merchant credentials, a StartDate and EndDate that
            ' pass IsDate, and a RecurringID of 1 to 50 characters. Errors appear in call order,
            ' EndDate before StartDate.
            If (RecurringStatusQueries IsNot Nothing) Then
                ' i restarts at 0 here, so these indices count recurring status queries, not
                ' payments.
                For i = 0 To RecurringStatusQueries.Length - 1
                    ' Merchant starts as a new instance in RecurringStatusQueryType, so this fires
                    ' only when it was set to Nothing.
                    RecurringStatusQueries(i).IsValid("Request_v1.RecurringStatusQueries[" & i & "]", "Merchant", True, fieldList)
                    If (RecurringStatusQueries(i).Merchant IsNot Nothing) Then
                        RecurringStatusQueries(i).Merchant.IsValid("Request_v1.RecurringStatusQueries[" & i & "].Merchant", "MerchantID", True, fieldList)
                        RecurringStatusQueries(i).Merchant.IsValid("Request_v1.RecurringStatusQueries[" & i & "].Merchant", "MerchantKey", True, fieldList)
                    End If
                    ' IsDate of Nothing is False, so an EndDate that was never set is reported.
                    RecurringStatusQueries(i).IsValid("Request_v1.RecurringStatusQueries[" & i & "]", "EndDate", True, fieldList)
                    RecurringStatusQueries(i).IsValid("Request_v1.RecurringStatusQueries[" & i & "]", "StartDate", True, fieldList)
                    ' Required, with limits 1 and 50. A failure on query 1 reads
                    ' "Request_v1.RecurringStatusQueries[1].RecurringID".
                    RecurringStatusQueries(i).IsValid("Request_v1.RecurringStatusQueries[" & i & "]", "RecurringID", True, fieldList)
                Next
            End If

            ' Each transaction status query needs Merchant credentials and a TransactionID of 1 to
            ' 50 characters.
            If (TransactionStatusQueries IsNot Nothing) Then
                ' i restarts at 0 again, this time counting transaction status queries.
                For i = 0 To TransactionStatusQueries.Length - 1
                    ' Fires only when a caller set Merchant to Nothing, since it starts as a new
                    ' instance.
                    TransactionStatusQueries(i).IsValid("Request_v1.TransactionStatusQueries[" & i & "]", "Merchant", True, fieldList)
                    If (TransactionStatusQueries(i).Merchant IsNot Nothing) Then
                        TransactionStatusQueries(i).Merchant.IsValid("Request_v1.TransactionStatusQueries[" & i & "].Merchant", "MerchantID", True, fieldList)
                        TransactionStatusQueries(i).Merchant.IsValid("Request_v1.TransactionStatusQueries[" & i & "].Merchant", "MerchantKey", True, fieldList)
                    End If
                    ' Required, with limits 1 and 50. A failure on query 0 reads
                    ' "Request_v1.TransactionStatusQueries[0].TransactionID".
                    TransactionStatusQueries(i).IsValid("Request_v1.TransactionStatusQueries[" & i & "]", "TransactionID", True, fieldList)
                Next
            End If

            ' VaultOperation.VaultStorage has no initializer, so it stays Nothing unless set or
            ' read from XML, and the required check then reports it.
            If (VaultOperation IsNot Nothing) Then
                ' Merchant starts as a new instance in VaultOperationType, so this fires only when
                ' it was set to Nothing.
                VaultOperation.IsValid("Request_v1.VaultOperation", "Merchant", True, fieldList)
                If (VaultOperation.Merchant IsNot Nothing) Then
                    ' A failure reads "Request_v1.VaultOperation.Merchant.MerchantID".
                    VaultOperation.Merchant.IsValid("Request_v1.VaultOperation.Merchant", "MerchantID", True, fieldList)
                    VaultOperation.Merchant.IsValid("Request_v1.VaultOperation.Merchant", "MerchantKey", True, fieldList)
                End If
                ' Example: a VaultOperation with only Merchant filled in adds
                ' "Request_v1.VaultOperation.VaultStorage", and the Service branch below is
                ' skipped.
                VaultOperation.IsValid("Request_v1.VaultOperation", "VaultStorage", True, fieldList)
                If (VaultOperation.VaultStorage IsNot Nothing) Then
                    ' A Service of UPDATE must name the stored entry by GUID. CREATE is member 0
                    ' and so the value when Service was never set; it passes here with no GUID
                    ' check. RETRIEVE is not accepted on this path and is reported through
                    ' validationErrors, so it lands at the end of fieldList.
                    If (VaultOperation.VaultStorage.Service = VaultStorageType.VaultServiceType.UPDATE) Then
                        ' Example: UPDATE with no GUID adds
                        ' "Request_v1.VaultOperation.VaultStorage.GUID".
                        VaultOperation.VaultStorage.IsValid("Request_v1.VaultOperation.VaultStorage", "GUID", True, fieldList)
                    ElseIf (VaultOperation.VaultStorage.Service = VaultStorageType.VaultServiceType.RETRIEVE) Then
                        ' Example: RETRIEVE with valid Merchant credentials gives a fieldList of
                        ' just "Request_v1.VaultOperation.VaultStorage.Service" and a False
                        ' result.
                        validationErrors.Add("Request_v1.VaultOperation.VaultStorage.Service")
                    End If
                End If
            End If

            ' Company and Contact must both be present.
            If (VaultAccount IsNot Nothing) Then
                ' Example: an empty VaultAccount gives
                ' "Request_v1.VaultAccount.Company,Request_v1.VaultAccount.Contact", in that
                ' order.
                VaultAccount.IsValid("Request_v1.VaultAccount", "Company", True, fieldList)
                If (VaultAccount.Company IsNot Nothing) Then

                End If
                ' Reported on its own, whatever Company holds.
                VaultAccount.IsValid("Request_v1.VaultAccount", "Contact", True, fieldList)
                If (VaultAccount.Company IsNot Nothing) Then

                End If
            End If

            ' Only the presence of Merchant is checked; its MerchantID and MerchantKey are not.
            ' AccountQuery.Merchant has no initializer, so an AccountQuery without one is reported
            ' as Request_v1.AccountQuery.Merchant.
            If (AccountQuery IsNot Nothing) Then AccountQuery.IsValid("Request_v1.AccountQuery", "Merchant", True, fieldList)

            ' Appends the top-level errors after the field errors. Example: fieldList "A.B" with
            ' validationErrors {"C"} gives "A.B,C"; an empty fieldList gives "C".
            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            ' True only when no check recorded a path.
            Return (fieldList.Length = 0)


        End If


    End Function


    ''' <summary>
    ''' Holds the application's identifier and language. Request_v1.IsValid checks ApplicationID as
    ''' required and LanguageID as optional through this type's IsValid.
    ''' </summary>
    Public Class ApplicationType
        ''' <summary>
        ''' Checked with limits 1 and 50 in both modes; only the Nothing test differs.
        ''' </summary>
        Public ApplicationID As String 'alphaNumeric, 50
        ''' <summary>
        ''' Checked with limits 1 and 5 in both modes.
        ''' </summary>
        Public LanguageID As String 'alphaNumeric, 5

        ''' <summary>
        ''' Checks one named field and appends its path to fieldList as nodeName &amp; "." &amp;
        ''' field. With required True the value must pass its format check with a minimum length of
        ''' 1. With required False a value of Nothing is accepted. A fieldname with no matching Case
        ''' records nothing. Every nested type below follows this contract.
        ''' </summary>
        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            ' Each Case adds at most one path, so this list holds zero or one entry for each call.
            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "ApplicationID"
                    If (required) Then
                        ' A failure reads "Request_v1.Application.ApplicationID" when called from
                        ' Request_v1.IsValid.
                        If (Not IsAlphaNumeric(ApplicationID, 1, 50)) Then validationErrors.Add(nodeName & ".ApplicationID")
                    Else
                        ' Unlike most optional fields, a set ApplicationID or LanguageID is still
                        ' checked with a minimum length of 1.
                        If (ApplicationID IsNot Nothing) Then
                            If (Not IsAlphaNumeric(ApplicationID, 1, 50)) Then validationErrors.Add(nodeName & ".ApplicationID")
                        End If
                    End If
                Case "LanguageID"
                    If (required) Then
                        ' A failure reads "Request_v1.Application.LanguageID".
                        If (Not IsAlphaNumeric(LanguageID, 1, 5)) Then validationErrors.Add(nodeName & ".LanguageID")
                    Else
                        If (LanguageID IsNot Nothing) Then
                            If (Not IsAlphaNumeric(LanguageID, 1, 5)) Then validationErrors.Add(nodeName & ".LanguageID")
                        End If
                    End If
            End Select


            ' A comma is added only between entries, so the list never starts or ends with one.
            ' The same block closes every IsValid below.
            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            ' Covers only this call's errors; entries already in fieldList do not affect the
            ' result.
            Return (validationErrors.Count = 0)
        End Function
    End Class
    ''' <summary>
    ''' Credentials carried by each payment, batch and query. Both values are limited to 12
    ''' characters.
    ''' </summary>
    Public Class MerchantType
        ''' <summary>
        ''' Passed to the three-argument IsNumeric, with limits 1 and 12 when required and 0 and 12
        ''' when optional.
        ''' </summary>
        Public MerchantID As String 'numeric, 12
        ''' <summary>
        ''' Passed to IsAlphaNumeric, with the same limits as MerchantID.
        ''' </summary>
        Public MerchantKey As String 'alphanumeric, 12

        ''' <summary>
        ''' Request_v1.IsValid always calls this with required True, so from there only the branches
        ''' with a minimum of 1 run.
        ''' </summary>
        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "MerchantID"
                    If (required) Then
                        ' Example: a failure on payment 0 reads
                        ' "Request_v1.Payments[0].Merchant.MerchantID".
                        If (Not IsNumeric(MerchantID, 1, 12)) Then validationErrors.Add(nodeName & ".MerchantID")
                    Else
                        If (MerchantID IsNot Nothing) Then
                            ' The optional form passes a minimum of 0, so only the upper limit and
                            ' the numeric form are left to the helper.
                            If (Not IsNumeric(MerchantID, 0, 12)) Then validationErrors.Add(nodeName & ".MerchantID")
                        End If
                    End If
                Case "MerchantKey"
                    If (required) Then
                        If (Not IsAlphaNumeric(MerchantKey, 1, 12)) Then validationErrors.Add(nodeName & ".MerchantKey")
                    Else
                        If (MerchantKey IsNot Nothing) Then
                            If (Not IsAlphaNumeric(MerchantKey, 0, 12)) Then validationErrors.Add(nodeName & ".MerchantKey")
                        End If
                    End If
            End Select

            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Each name part is limited to 50 characters.
    ''' </summary>
    Public Class NameType
        ''' <summary>
        ''' Request_v1.IsValid checks only FirstName and LastName, and always as optional.
        ''' </summary>
        Public FirstName As String 'AlphaNumeric, 50
        Public MI As String  'AlphaNumeric, 50
        Public LastName As String  'AlphaNumeric, 50

        ''' <summary>
        ''' Same contract as the other IsValid methods: each Case adds at most one path, nodeName
        ''' plus the field.
        ''' </summary>
        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "FirstName"
                    If (required) Then
                        If (Not IsAlphaNumeric(FirstName, 1, 50)) Then validationErrors.Add(nodeName & ".FirstName")
                    Else
                        If (FirstName IsNot Nothing) Then
                            ' Optional: Nothing passes, and a set value is passed with limits 0
                            ' and 50.
                            If (Not IsAlphaNumeric(FirstName, 0, 50)) Then validationErrors.Add(nodeName & ".FirstName")
                        End If
                    End If
                Case "MI"
                    If (required) Then
                        If (Not IsAlphaNumeric(MI, 1, 50)) Then validationErrors.Add(nodeName & ".MI")
                    Else
                        If (MI IsNot Nothing) Then
                            If (Not IsAlphaNumeric(MI, 0, 50)) Then validationErrors.Add(nodeName & ".MI")
                        End If
                    End If
                Case "LastName"
                    If (required) Then
                        If (Not IsAlphaNumeric(LastName, 1, 50)) Then validationErrors.Add(nodeName & ".LastName")
                    Else
                        If (LastName IsNot Nothing) Then
                            If (Not IsAlphaNumeric(LastName, 0, 50)) Then validationErrors.Add(nodeName & ".LastName")
                        End If
                    End If
            End Select

            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' AddressLine1 and AddressLine2 allow 256 characters and the other fields 50. EmailAddress
    ''' goes through the e-mail check instead of the alphanumeric one.
    ''' </summary>
    Public Class AddressType
        ''' <summary>
        ''' Request_v1.IsValid checks only AddressLine1, City, State and ZipCode, all as optional.
        ''' </summary>
        Public AddressLine1 As String 'AlphaNumeric 256
        Public AddressLine2 As String 'AlphaNumeric 256
        Public City As String 'AlphaNumeric 50
        Public State As String 'AlphaNumeric 50
        Public ZipCode As String 'AlphaNumeric 50
        Public Country As String 'AlphaNumeric  50
        ''' <summary>
        ''' Goes to IsEmailAddr rather than IsAlphaNumeric, with limits 1 and 50 when required and 0
        ''' and 50 when optional.
        ''' </summary>
        Public EmailAddress As String 'email 50
        Public Telephone As String 'AlphaNumeric 50
        Public Fax As String 'AlphaNumeric 50

        ''' <summary>
        ''' Each Case adds at most one path, built as nodeName plus the field name.
        ''' </summary>
        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "AddressLine1"
                    If (required) Then
                        If (Not IsAlphaNumeric(AddressLine1, 1, 256)) Then validationErrors.Add(nodeName & ".AddressLine1")
                    Else
                        If (AddressLine1 IsNot Nothing) Then
                            ' Optional: Nothing passes, and a set value is passed with limits 0
                            ' and 256.
                            If (Not IsAlphaNumeric(AddressLine1, 0, 256)) Then validationErrors.Add(nodeName & ".AddressLine1")
                        End If
                    End If
                Case "AddressLine2"
                    If (required) Then
                        If (Not IsAlphaNumeric(AddressLine2, 1, 256)) Then validationErrors.Add(nodeName & ".AddressLine2")
                    Else
                        If (AddressLine2 IsNot Nothing) Then
                            If (Not IsAlphaNumeric(AddressLine2, 0, 256)) Then validationErrors.Add(nodeName & ".AddressLine2")
                        End If
                    End If
                Case "City"
                    If (required) Then
                        If (Not IsAlphaNumeric(City, 1, 50)) Then validationErrors.Add(nodeName & ".City")
                    Else
                        If (City IsNot Nothing) Then
                            If (Not IsAlphaNumeric(City, 0, 50)) Then validationErrors.Add(nodeName & ".City")
                        End If
                    End If
                Case "State"
                    If (required) Then
                        If (Not IsAlphaNumeric(State, 1, 50)) Then validationErrors.Add(nodeName & ".State")
                    Else
                        If (State IsNot Nothing) Then
                            If (Not IsAlphaNumeric(State, 0, 50)) Then validationErrors.Add(nodeName & ".State")
                        End If
                    End If
                Case "ZipCode"
                    If (required) Then
                        If (Not IsAlphaNumeric(ZipCode, 1, 50)) Then validationErrors.Add(nodeName & ".ZipCode")
                    Else
                        If (ZipCode IsNot Nothing) Then
                            If (Not IsAlphaNumeric(ZipCode, 0, 50)) Then validationErrors.Add(nodeName & ".ZipCode")
                        End If
                    End If
                Case "Country"
                    If (required) Then
                        If (Not IsAlphaNumeric(Country, 1, 50)) Then validationErrors.Add(nodeName & ".Country")
                    Else
                        If (Country IsNot Nothing) Then
                            If (Not IsAlphaNumeric(Country, 0, 50)) Then validationErrors.Add(nodeName & ".Country")
                        End If
                    End If
                Case "EmailAddress"
                    If (required) Then
                        ' A failure reads nodeName followed by ".EmailAddress".
                        If (Not IsEmailAddr(EmailAddress, 1, 50)) Then validationErrors.Add(nodeName & ".EmailAddress")
                    Else
                        If (EmailAddress IsNot Nothing) Then
                            If (Not IsEmailAddr(EmailAddress, 0, 50)) Then validationErrors.Add(nodeName & ".EmailAddress")
                        End If
                    End If
                Case "Telephone"
                    If (required) Then
                        If (Not IsAlphaNumeric(Telephone, 1, 50)) Then validationErrors.Add(nodeName & ".Telephone")
                    Else
                        If (Telephone IsNot Nothing) Then
                            If (Not IsAlphaNumeric(Telephone, 0, 50)) Then validationErrors.Add(nodeName & ".Telephone")
                        End If
                    End If
                Case "Fax"
                    If (required) Then
                        If (Not IsAlphaNumeric(Fax, 1, 50)) Then validationErrors.Add(nodeName & ".Fax")
                    Else
                        If (Fax IsNot Nothing) Then
                            If (Not IsAlphaNumeric(Fax, 0, 50)) Then validationErrors.Add(nodeName & ".Fax")
                        End If
                    End If
            End Select

            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Address starts as a new instance, so its presence check fires only when a caller set it to
    ''' Nothing.
    ''' </summary>
    Public Class CompanyType
        ''' <summary>
        ''' Checked with limits 1 and 50 when required and 0 and 50 when optional.
        ''' </summary>
        Public Name As String 'AlphaNumeric, 50
        Public Address As New AddressType


        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "Name"
                    If (required) Then
                        If (Not IsAlphaNumeric(Name, 1, 50)) Then validationErrors.Add(nodeName & ".Name")
                    Else
                        If (Name IsNot Nothing) Then
                            If (Not IsAlphaNumeric(Name, 0, 50)) Then validationErrors.Add(nodeName & ".Name")
                        End If
                    End If
                ' With required False this Case records nothing, whatever Address holds.
                Case "Address"
                    If (required) Then
                        If (Address Is Nothing) Then validationErrors.Add(nodeName & ".Address")
                    End If
                Case Else

            End Select

            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' All three parts start as new instances, so XML that leaves them out still yields empty
    ''' objects, and ToXml writes them back.
    ''' </summary>
    Public Class PersonType
        Public Name As New NameType
        Public Address As New AddressType
        Public Company As New CompanyType


        ''' <summary>
        ''' Checks only presence, and only when required is True; with required False nothing is
        ''' ever recorded. The format checks for a person therefore have to be made on its Name and
        ''' Address objects directly.
        ''' </summary>
        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            ' Each Case only compares its part with Nothing.
            Select Case fieldname
                Case "Name"
                    If (required) Then
                        If (Name Is Nothing) Then validationErrors.Add(nodeName & ".Name")
                    End If
                Case "Address"
                    If (required) Then
                        If (Address Is Nothing) Then validationErrors.Add(nodeName & ".Address")
                    End If

                Case "Company"
                    If (required) Then
                        If (Company Is Nothing) Then validationErrors.Add(nodeName & ".Company")
                    End If
                Case Else

            End Select

            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Holds the identifiers, type code, amount and references that every payment carries.
    ''' Request_v1.IsValid passes the payment path as nodeName for TransactionID, TransactionType,
    ''' Amount and VANReference, but the TransactionBase path for AuthCode. This type just appends
    ''' the field name, so that choice alone shapes the reported path.
    ''' </summary>
    Public Class TransactionBaseType

        ''' <summary>
        ''' Required for every payment type, with limits 1 and 50.
        ''' </summary>
        Public TransactionID As String 'AlphaNumeric, 50
        ''' <summary>
        ''' The Select in Request_v1.IsValid pads this to two characters with leading zeros, so "5"
        ''' and "05" pick the same branch.
        ''' </summary>
        Public TransactionType As String 'AlphaNumeric, 5
        Public Reference1 As String 'AlphaNumeric, 50
        Public Reference2 As String 'AlphaNumeric, 50
        ''' <summary>
        ''' The Double default of 0 is what the optional check reads as unset.
        ''' </summary>
        Public Amount As Double
        ''' <summary>
        ''' Required for type 05 and optional for type 15, with a maximum of 6 in both.
        ''' </summary>
        Public AuthCode As String 'AlphaNumeric, 6
        ''' <summary>
        ''' Required for types 03, 04, 06, 13 and 16, with limits 1 and 16.
        ''' </summary>
        Public VANReference As String 'AlphaNumeric, 16


        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "TransactionID"
                    If (required) Then
                        If (Not IsAlphaNumeric(TransactionID, 1, 50)) Then validationErrors.Add(nodeName & ".TransactionID")
                    Else
                        If (TransactionID IsNot Nothing) Then
                            If (Not IsAlphaNumeric(TransactionID, 0, 50)) Then validationErrors.Add(nodeName & ".TransactionID")
                        End If
                    End If
                Case "TransactionType"
                    If (required) Then
                        ' Checked as numeric with limits 1 and 2. A failure on payment 0 reads
                        ' "Request_v1.Payments[0].TransactionType".
                        If (Not IsNumeric(TransactionType, 1, 2)) Then validationErrors.Add(nodeName & ".TransactionType")
                    Else
                        If (TransactionType IsNot Nothing) Then
                            If (Not IsNumeric(TransactionType, 0, 2)) Then validationErrors.Add(nodeName & ".TransactionType")
                        End If
                    End If
                Case "Reference1"
                    If (required) Then
                        If (Not IsAlphaNumeric(Reference1, 1, 50)) Then validationErrors.Add(nodeName & ".Reference1")
                    Else
                        If (Reference1 IsNot Nothing) Then
                            If (Not IsAlphaNumeric(Reference1, 0, 50)) Then validationErrors.Add(nodeName & ".Reference1")
                        End If
                    End If
                Case "Reference2"
                    If (required) Then
                        If (Not IsAlphaNumeric(Reference2, 1, 50)) Then validationErrors.Add(nodeName & ".Reference2")
                    Else
                        If (Reference2 IsNot Nothing) Then
                            If (Not IsAlphaNumeric(Reference2, 0, 50)) Then validationErrors.Add(nodeName & ".Reference2")
                        End If
                    End If
                ' Amount is a Double and has no unset state. In the required check, "required"
                ' means strictly greater than zero. In the optional check, 0 stands for "not
                ' given" and any other value not above zero is reported. Example: -5.00 is
                ' reported in both modes and 0 only when required. NaN is reported in both, since
                ' NaN > 0 is False and NaN <> 0 is True.
                Case "Amount"
                    If (required) Then
                        ' Example: 0.01 passes, while 0.0, -5.0 and NaN are all reported.
                        If (Not Amount > 0.0) Then validationErrors.Add(nodeName & ".Amount")
                    Else
                        If (Amount <> 0.0) Then
                            If (Not Amount > 0.0) Then validationErrors.Add(nodeName & ".Amount")
                        End If
                    End If
                Case "AuthCode"
                    If (required) Then
                        If (Not IsAlphaNumeric(AuthCode, 1, 6)) Then validationErrors.Add(nodeName & ".AuthCode")
                    Else
                        If (AuthCode IsNot Nothing) Then
                            If (Not IsAlphaNumeric(AuthCode, 0, 6)) Then validationErrors.Add(nodeName & ".AuthCode")
                        End If
                    End If
                Case "VANReference"
                    If (required) Then
                        If (Not IsAlphaNumeric(VANReference, 1, 16)) Then validationErrors.Add(nodeName & ".VANReference")
                    Else
                        If (VANReference IsNot Nothing) Then
                            If (Not IsAlphaNumeric(VANReference, 0, 16)) Then validationErrors.Add(nodeName & ".VANReference")
                        End If
                    End If
                Case Else
            End Select


            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' A tax summary that can sit directly on a payment or inside Level3. The same rules apply in
    ''' both places; only the nodeName, and so the path, differs.
    ''' </summary>
    Public Class Level2Type


        ''' <summary>
        ''' Checked with limits 1 and 17 when required and 0 and 17 when optional.
        ''' </summary>
        Public CustomerNumber As String 'AlphaNumeric, 17
        ''' <summary>
        ''' The Double default of 0 passes in both modes.
        ''' </summary>
        Public TaxAmount As Double

        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "CustomerNumber"
                    If (required) Then
                        If (Not IsAlphaNumeric(CustomerNumber, 1, 17)) Then validationErrors.Add(nodeName & ".CustomerNumber")
                    Else
                        If (CustomerNumber IsNot Nothing) Then
                            If (Not IsAlphaNumeric(CustomerNumber, 0, 17)) Then validationErrors.Add(nodeName & ".CustomerNumber")
                        End If
                    End If
                ' Zero is allowed even when required; only a negative TaxAmount is reported.
                Case "TaxAmount"
                    If (required) Then
                        ' Example: -0.01 is reported in both modes, while 0.0 passes even here.
                        If (TaxAmount < 0.0) Then validationErrors.Add(nodeName & ".TaxAmount")
                    Else
                        If (TaxAmount <> 0.0) Then
                            If (TaxAmount < 0.0) Then validationErrors.Add(nodeName & ".TaxAmount")
                        End If
                    End If
                Case Else
            End Select


            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Level2 starts as a new instance. The amount and rate fields accept zero even when required;
    ''' only negatives are reported.
    ''' </summary>
    Public Class Level3Type

        ''' <summary>
        ''' Request_v1.IsValid requires this part whenever Level3 is present. Being a new instance,
        ''' it passes unless it was set to Nothing.
        ''' </summary>
        Public Level2 As New Level2Type
        Public ShippingAmount As Double
        ''' <summary>
        ''' Held as text so leading zeros survive, and checked as numeric with limits 1 and 9 when
        ''' required.
        ''' </summary>
        Public DestinationZipCode As String 'Numeric, 9
        ''' <summary>
        ''' Held as text and checked as numeric with limits 1 and 3 when required.
        ''' </summary>
        Public DestinationCountryCode As String 'Numeric, 3
        Public VATNumber As String 'Alphanumeric, 13
        Public DiscountAmount As Double
        Public DutyAmount As Double
        Public NationalTaxAmount As Double
        ''' <summary>
        ''' Required from Request_v1.IsValid, where it is checked as numeric with limits 1 and 15.
        ''' </summary>
        Public VATInvoiceNumber As String 'Numeric, 15
        Public VATTaxAmount As Double
        Public VATTaxRate As Double
        ''' <summary>
        ''' Stays Nothing until set. Request_v1.IsValid loops over it only when it is present.
        ''' </summary>
        Public LineItems() As Level3LineItemType

        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "Level2"
                    If (required) Then
                        If (Level2 Is Nothing) Then validationErrors.Add(nodeName & ".Level2")
                    End If
                Case "ShippingAmount"
                    If (required) Then
                        ' Example: a ShippingAmount of -5.0 is reported, while 0.0 passes even
                        ' when required.
                        If (ShippingAmount < 0.0) Then validationErrors.Add(nodeName & ".ShippingAmount")
                    Else
                        If (ShippingAmount <> 0.0) Then
                            If (ShippingAmount < 0.0) Then validationErrors.Add(nodeName & ".ShippingAmount")
                        End If
                    End If
                ' The zip and country codes are held as strings and checked as numeric text, up to
                ' 9 and 3 characters, so leading zeros are kept.
                Case "DestinationZipCode"
                    If (required) Then
                        ' Example: a failure on payment 0 reads
                        ' "Request_v1.Payments[0].Level3.DestinationZipCode".
                        If (Not IsNumeric(DestinationZipCode, 1, 9)) Then validationErrors.Add(nodeName & ".DestinationZipCode")
                    Else
                        If (DestinationZipCode IsNot Nothing) Then
                            If (Not IsNumeric(DestinationZipCode, 0, 9)) Then validationErrors.Add(nodeName & ".DestinationZipCode")
                        End If
                    End If
                Case "DestinationCountryCode"
                    If (required) Then
                        If (Not IsNumeric(DestinationCountryCode, 1, 3)) Then validationErrors.Add(nodeName & ".DestinationCountryCode")
                    Else
                        If (DestinationCountryCode IsNot Nothing) Then
                            If (Not IsNumeric(DestinationCountryCode, 0, 3)) Then validationErrors.Add(nodeName & ".DestinationCountryCode")
                        End If
                    End If
                Case "VATNumber"
                    If (required) Then
                        If (Not IsAlphaNumeric(VATNumber, 1, 13)) Then validationErrors.Add(nodeName & ".VATNumber")
                    Else
                        If (VATNumber IsNot Nothing) Then
                            If (Not IsAlphaNumeric(VATNumber, 0, 13)) Then validationErrors.Add(nodeName & ".VATNumber")
                        End If
                    End If
                Case "DiscountAmount"
                    If (required) Then
                        If (DiscountAmount < 0.0) Then validationErrors.Add(nodeName & ".DiscountAmount")
                    Else
                        If (DiscountAmount <> 0.0) Then
                            If (DiscountAmount < 0.0) Then validationErrors.Add(nodeName & ".DiscountAmount")
                        End If
                    End If
                Case "DutyAmount"
                    If (required) Then
                        If (DutyAmount < 0.0) Then validationErrors.Add(nodeName & ".DutyAmount")
                    Else
                        If (DutyAmount <> 0.0) Then
                            If (DutyAmount < 0.0) Then validationErrors.Add(nodeName & ".DutyAmount")
                        End If
                    End If
                Case "NationalTaxAmount"
                    If (required) Then
                        If (NationalTaxAmount < 0.0) Then validationErrors.Add(nodeName & ".NationalTaxAmount")
                    Else
                        If (NationalTaxAmount <> 0.0) Then
                            If (NationalTaxAmount < 0.0) Then validationErrors.Add(nodeName & ".NationalTaxAmount")
                        End If
                    End If
                Case "VATInvoiceNumber"
                    If (required) Then
                        If (Not IsNumeric(VATInvoiceNumber, 1, 15)) Then validationErrors.Add(nodeName & ".VATInvoiceNumber")
                    Else
                        If (VATInvoiceNumber IsNot Nothing) Then
                            If (Not IsAlphaNumeric(VATInvoiceNumber, 0, 15)) Then validationErrors.Add(nodeName & ".VATInvoiceNumber")
                        End If
                    End If
                Case "VATTaxAmount"
                    If (required) Then
                        If (VATTaxAmount < 0.0) Then validationErrors.Add(nodeName & ".VATTaxAmount")
                    Else
                        If (VATTaxAmount <> 0.0) Then
                            If (VATTaxAmount < 0.0) Then validationErrors.Add(nodeName & ".VATTaxAmount")
                        End If
                    End If
                Case "VATTaxRate"
                    If (required) Then
                        If (VATTaxRate < 0.0) Then validationErrors.Add(nodeName & ".VATTaxRate")
                    Else
                        If (VATTaxRate <> 0.0) Then
                            If (VATTaxRate < 0.0) Then validationErrors.Add(nodeName & ".VATTaxRate")
                        End If
                    End If
                Case "LineItems"
                    If (required) Then
                        If (LineItems Is Nothing) Then validationErrors.Add(nodeName & ".LineItems")
                    End If
                Case Else

            End Select


            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Unlike Level2Type and Level3Type, a required amount here must be strictly positive. Example:
    ''' a required TaxAmount of 0 is reported on a line item but passes in Level2Type.
    ''' </summary>
    Public Class Level3LineItemType

        ''' <summary>
        ''' The line-item fields below are all checked by Request_v1.IsValid for each item: the
        ''' strings as required, the amounts and rates as optional, and Quantity and UnitCost as
        ''' required.
        ''' </summary>
        Public CommodityCode As String 'AlphaNumeric, 12
        Public Description As String 'AlphaNumeric, 35
        Public ProductCode As String 'AlphaNumeric, 12
        ''' <summary>
        ''' The Integer default 0 fails the required check, so every item has to set a Quantity.
        ''' </summary>
        Public Quantity As Integer
        Public UnitOfMeasure As String 'AlphaNumeric/uppercase, 12
        ''' <summary>
        ''' The Double default 0.0 fails the required check, so every item has to set a UnitCost.
        ''' </summary>
        Public UnitCost As Double
        Public TaxAmount As Double
        Public TaxRate As Double
        Public DiscountAmount As Double
        Public AlternateTaxIdentifier As String ' AlphaNumeric, 15
        Public TaxTypeApplied As String ' AlphaNumeric, 35
        ''' <summary>
        ''' Checked with limits 1 and 1, so it has to be set on each item.
        ''' </summary>
        Public DiscountIndicator As String 'AlphaNumeric, 1
        Public NetGrossIndicator As String ' AlphaNumeric, 1
        Public ExtendedItemAmount As Double
        Public DebitCreditIndicator As String ' AlphaNumeric, 1

        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "CommodityCode"
                    If (required) Then
                        If (Not IsAlphaNumeric(CommodityCode, 1, 12)) Then validationErrors.Add(nodeName & ".CommodityCode")
                    Else
                        If (CommodityCode IsNot Nothing) Then
                            If (Not IsAlphaNumeric(CommodityCode, 0, 12)) Then validationErrors.Add(nodeName & ".CommodityCode")
                        End If
                    End If
                Case "Description"
                    If (required) Then
                        If (Not IsAlphaNumeric(Description, 1, 35)) Then validationErrors.Add(nodeName & ".Description")
                    Else
                        If (Description IsNot Nothing) Then
                            If (Not IsAlphaNumeric(Description, 0, 35)) Then validationErrors.Add(nodeName & ".Description")
                        End If
                    End If
                Case "ProductCode"
                    If (required) Then
                        If (Not IsAlphaNumeric(ProductCode, 1, 12)) Then validationErrors.Add(nodeName & ".ProductCode")
                    Else
                        If (ProductCode IsNot Nothing) Then
                            If (Not IsAlphaNumeric(ProductCode, 0, 12)) Then validationErrors.Add(nodeName & ".ProductCode")
                        End If
                    End If
                ' Quantity is an Integer. The optional check treats 0 as unset and reports
                ' negatives.
                Case "Quantity"
                    If (required) Then
                        ' Example: Quantity 0 or -2 is reported when required, and 3 passes.
                        If (Not Quantity > 0) Then validationErrors.Add(nodeName & ".Quantity")
                    Else
                        If (Quantity <> 0) Then
                            If (Not Quantity > 0) Then validationErrors.Add(nodeName & ".Quantity")
                        End If
                    End If
                Case "UnitOfMeasure"
                    If (required) Then
                        If (Not IsAlphaNumeric(UnitOfMeasure, 1, 12)) Then validationErrors.Add(nodeName & ".UnitOfMeasure")
                    Else
                        If (UnitOfMeasure IsNot Nothing) Then
                            If (Not IsAlphaNumeric(UnitOfMeasure, 0, 12)) Then validationErrors.Add(nodeName & ".UnitOfMeasure")
                        End If
                    End If
                Case "UnitCost"
                    If (required) Then
                        If (Not UnitCost > 0.0) Then validationErrors.Add(nodeName & ".UnitCost")
                    Else
                        If (UnitCost <> 0.0) Then
                            If (Not UnitCost > 0.0) Then validationErrors.Add(nodeName & ".UnitCost")
                        End If
                    End If
                Case "TaxAmount"
                    If (required) Then
                        ' Example: a TaxAmount of 0.0 is reported in required mode, while
                        ' Level2Type would let the same value pass.
                        If (Not TaxAmount > 0.0) Then validationErrors.Add(nodeName & ".TaxAmount")
                    Else
                        If (TaxAmount <> 0.0) Then
                            If (Not TaxAmount > 0.0) Then validationErrors.Add(nodeName & ".TaxAmount")
                        End If
                    End If
                Case "TaxRate"
                    If (required) Then
                        If (Not TaxRate > 0.0) Then validationErrors.Add(nodeName & ".TaxRate")
                    Else
                        If (TaxRate <> 0.0) Then
                            If (Not TaxRate > 0.0) Then validationErrors.Add(nodeName & ".TaxRate")
                        End If
                    End If
                Case "DiscountAmount"
                    If (required) Then
                        If (Not DiscountAmount > 0.0) Then validationErrors.Add(nodeName & ".DiscountAmount")
                    Else
                        If (DiscountAmount <> 0.0) Then
                            If (Not DiscountAmount > 0.0) Then validationErrors.Add(nodeName & ".DiscountAmount")
                        End If
                    End If
                Case "ExtendedItemAmount"
                    If (required) Then
                        If (Not ExtendedItemAmount > 0.0) Then validationErrors.Add(nodeName & ".ExtendedItemAmount")
                    Else
                        If (ExtendedItemAmount <> 0.0) Then
                            If (Not ExtendedItemAmount > 0.0) Then validationErrors.Add(nodeName & ".ExtendedItemAmount")
                        End If
                    End If
                Case "AlternateTaxIdentifier"
                    If (required) Then
                        If (Not IsAlphaNumeric(AlternateTaxIdentifier, 1, 15)) Then validationErrors.Add(nodeName & ".AlternateTaxIdentifier")
                    Else
                        If (AlternateTaxIdentifier IsNot Nothing) Then
                            If (Not IsAlphaNumeric(AlternateTaxIdentifier, 0, 15)) Then validationErrors.Add(nodeName & ".AlternateTaxIdentifier")
                        End If
                    End If
                Case "TaxTypeApplied"
                    If (required) Then
                        If (Not IsAlphaNumeric(TaxTypeApplied, 1, 4)) Then validationErrors.Add(nodeName & ".TaxTypeApplied")
                    Else
                        If (TaxTypeApplied IsNot Nothing) Then
                            If (Not IsAlphaNumeric(TaxTypeApplied, 0, 4)) Then validationErrors.Add(nodeName & ".TaxTypeApplied")
                        End If
                    End If
                Case "DiscountIndicator"
                    If (required) Then
                        ' With limits 1 and 1, the indicator must be set on each item.
                        If (Not IsAlphaNumeric(DiscountIndicator, 1, 1)) Then validationErrors.Add(nodeName & ".DiscountIndicator")
                    Else
                        If (DiscountIndicator IsNot Nothing) Then
                            If (Not IsAlphaNumeric(DiscountIndicator, 0, 1)) Then validationErrors.Add(nodeName & ".DiscountIndicator")
                        End If
                    End If
                Case "NetGrossIndicator"
                    If (required) Then
                        If (Not IsAlphaNumeric(NetGrossIndicator, 1, 1)) Then validationErrors.Add(nodeName & ".NetGrossIndicator")
                    Else
                        If (NetGrossIndicator IsNot Nothing) Then
                            If (Not IsAlphaNumeric(NetGrossIndicator, 0, 1)) Then validationErrors.Add(nodeName & ".NetGrossIndicator")
                        End If
                    End If
                Case "DebitCreditIndicator"
                    If (required) Then
                        If (Not IsAlphaNumeric(DebitCreditIndicator, 1, 1)) Then validationErrors.Add(nodeName & ".DebitCreditIndicator")
                    Else
                        If (DebitCreditIndicator IsNot Nothing) Then
                            If (Not IsAlphaNumeric(DebitCreditIndicator, 0, 1)) Then validationErrors.Add(nodeName & ".DebitCreditIndicator")
                        End If
                    End If
                Case Else
            End Select


            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Enums serialize by member name. Schedule defaults to MONTHLY and NonBusinessDay to THATDAY,
    ''' their first members, when they are not set.
    ''' </summary>
    Public Class RecurringType

        ''' <summary>
        ''' Members number from 0, so MONTHLY is the default value.
        ''' </summary>
        Public Enum ScheduleType
            MONTHLY
            DAILY
        End Enum

        ''' <summary>
        ''' Members number from 0, so THATDAY is the default value.
        ''' </summary>
        Public Enum NonBusinessDayType
            THATDAY
            BEFORE
            AFTER
        End Enum

        Public Schedule As ScheduleType
        ''' <summary>
        ''' 0 marks Interval as unset for the optional check; a required Interval must be 1 or more.
        ''' </summary>
        Public Interval As Integer = 0 'numeric
        ''' <summary>
        ''' The Integer default 0 is what the optional check reads as unset.
        ''' </summary>
        Public DayOfMonth As Integer
        ''' <summary>
        ''' Kept as text and checked only with IsDate.
        ''' </summary>
        Public StartDate As String 'date
        ''' <summary>
        ''' The initial 0 is what the optional check reads as unset.
        ''' </summary>
        Public Amount As Double = 0 'numeric
        ''' <summary>
        ''' -2 marks TimesToProcess as unset. A required value passes at -1 or above, so -2 and
        ''' lower are reported.
        ''' </summary>
        Public TimesToProcess As Integer = -2 'numeric
        Public NonBusinessDay As NonBusinessDayType


        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname

                Case "Interval"
                    If (required) Then
                        ' Example: -3 is reported in both modes, while 0 is reported only when
                        ' required.
                        If (Interval <= 0) Then validationErrors.Add(nodeName & ".Interval")
                    Else
                        If (Interval <> 0) Then
                            If (Interval <= 0) Then validationErrors.Add(nodeName & ".Interval")
                        End If
                    End If
                ' The range 1 to 31 does not depend on the month, so 31 passes whatever Schedule
                ' or StartDate say. The optional check treats 0 as unset.
                Case "DayOfMonth"
                    If (required) Then
                        ' Example: 0 and 32 are reported when required. In the optional check, 0
                        ' is skipped as unset.
                        If (DayOfMonth < 1 Or DayOfMonth > 31) Then validationErrors.Add(nodeName & ".DayOfMonth")
                    Else
                        If (DayOfMonth <> 0) Then
                            If (DayOfMonth < 1 Or DayOfMonth > 31) Then validationErrors.Add(nodeName & ".DayOfMonth")
                        End If
                    End If
                Case "StartDate"
                    If (required) Then
                        ' StartDate is kept as text; only the IsDate result matters, and the text
                        ' is sent as the caller wrote it.
                        If (Not IsDate(StartDate)) Then validationErrors.Add(nodeName & ".StartDate")
                    Else
                        If (StartDate IsNot Nothing) Then
                            If (Not IsDate(StartDate)) Then validationErrors.Add(nodeName & ".StartDate")
                        End If
                    End If
                Case "Amount"
                    If (required) Then
                        ' Example: 0.0 is reported when required but skipped when optional, and
                        ' -10.0 is reported in both modes.
                        If (Not Amount > 0.0) Then validationErrors.Add(nodeName & ".Amount")
                    Else
                        If (Amount <> 0) Then
                            If (Not Amount > 0.0) Then validationErrors.Add(nodeName & ".Amount")
                        End If
                    End If
                Case "TimesToProcess"
                    If (required) Then
                        ' Example: -1 passes and -2 is reported when required. In the optional
                        ' check, -2 is skipped as unset and -5 is reported.
                        If (TimesToProcess < -1) Then validationErrors.Add(nodeName & ".TimesToProcess")
                    Else
                        If (TimesToProcess <> -2) Then
                            If (TimesToProcess < -1) Then validationErrors.Add(nodeName & ".TimesToProcess")
                        End If
                    End If
                Case Else
            End Select


            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function

    End Class

    ''' <summary>
    ''' Service defaults to CREATE, member 0, when it is neither set nor present in the XML.
    ''' </summary>
    Public Class VaultStorageType

        ''' <summary>
        ''' Members number from 0: CREATE is 0, UPDATE is 1 and RETRIEVE is 2. Request_v1.IsValid
        ''' compares Service with UPDATE and RETRIEVE.
        ''' </summary>
        Public Enum VaultServiceType
            CREATE
            UPDATE
            RETRIEVE
        End Enum


        ''' <summary>
        ''' Checked with limits 1 and 50 when required and 0 and 50 when optional.
        ''' </summary>
        Public GUID As String 'alphanumeric, 50
        ''' <summary>
        ''' Read by Request_v1.IsValid only on a VaultOperation, where UPDATE requires a GUID and
        ''' RETRIEVE is reported.
        ''' </summary>
        Public Service As VaultServiceType

        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "GUID"
                    If (required) Then
                        ' Example: a failure under a payment reads
                        ' "Request_v1.Payments[0].VaultStorage.GUID".
                        If (Not IsAlphaNumeric(GUID, 1, 50)) Then validationErrors.Add(nodeName & ".GUID")
                    Else
                        If (GUID IsNot Nothing) Then
                            If (Not IsAlphaNumeric(GUID, 0, 50)) Then validationErrors.Add(nodeName & ".GUID")
                        End If
                    End If
                Case Else
            End Select


            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' HttpsUrl goes through IsSslUrl, with a limit of 1024 characters.
    ''' </summary>
    Public Class PostbackType
        ''' <summary>
        ''' Goes to IsSslUrl with limits 1 and 1024 when required.
        ''' </summary>
        Public HttpsUrl As String 'URI, 1024

        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "HttpsUrl"
                    If (required) Then
                        ' A failure under a payment reads
                        ' "Request_v1.Payments[i].Postback.HttpsUrl".
                        If (Not IsSslUrl(HttpsUrl, 1, 1024)) Then validationErrors.Add(nodeName & ".HttpsUrl")
                    Else
                        If (HttpsUrl IsNot Nothing) Then
                            If (Not IsSslUrl(HttpsUrl, 0, 1024)) Then validationErrors.Add(nodeName & ".HttpsUrl")
                        End If
                    End If
                Case Else
            End Select


            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Merchant starts as a new instance, and BatchPayment defaults to CREDITCARD, its first
    ''' member.
    ''' </summary>
    Public Class BatchType

        ''' <summary>
        ''' Members number from 0, so CREDITCARD is the default value.
        ''' </summary>
        Public Enum BatchPaymentType
            CREDITCARD
            PURCHASECARD
        End Enum

        ''' <summary>
        ''' As a new instance, it passes the presence check unless it was set to Nothing.
        ''' </summary>
        Public Merchant As New MerchantType
        ''' <summary>
        ''' Defaults to 0 and is written by ToXml whenever a Batch is present.
        ''' </summary>
        Public Net As Double = 0
        ''' <summary>
        ''' The initial 0 is what the optional check reads as unset.
        ''' </summary>
        Public Count As Integer = 0
        Public BatchPayment As BatchPaymentType

        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "Merchant"
                    If (required) Then
                        If (Merchant Is Nothing) Then validationErrors.Add(nodeName & ".Merchant")
                    End If
                Case "Count"
                    If (required) Then
                        ' Example: Count -1 passes in both modes, while -2 is reported.
                        If (Count < -1) Then validationErrors.Add(nodeName & ".Count")
                    Else
                        If (Not Count = 0) Then
                            If (Count < -1) Then validationErrors.Add(nodeName & ".Count")
                        End If
                    End If
                Case Else
            End Select


            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Merchant starts as a new instance, so its presence check fires only when a caller set it to
    ''' Nothing.
    ''' </summary>
    Public Class TransactionStatusQueryType
        ''' <summary>
        ''' As a new instance, it passes the presence check unless it was set to Nothing.
        ''' </summary>
        Public Merchant As MerchantType = New MerchantType()
        ''' <summary>
        ''' Required from Request_v1.IsValid, with limits 1 and 50.
        ''' </summary>
        Public TransactionID As String 'AlphaNumeric, 50

        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "Merchant"
                    If (required) Then
                        If (Merchant Is Nothing) Then validationErrors.Add(nodeName & ".Merchant")
                    End If
                Case "TransactionID"
                    If (required) Then
                        ' A failure on query 0 reads
                        ' "Request_v1.TransactionStatusQueries[0].TransactionID".
                        If (Not IsAlphaNumeric(TransactionID, 1, 50)) Then validationErrors.Add(nodeName & ".TransactionID")
                    Else
                        If (TransactionID IsNot Nothing) Then
                            If (Not IsAlphaNumeric(TransactionID, 0, 50)) Then validationErrors.Add(nodeName & ".TransactionID")
                        End If
                    End If
                Case Else
            End Select


            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' The dates are kept as text and checked only with IsDate.
    ''' </summary>
    Public Class RecurringStatusQueryType
        ''' <summary>
        ''' As a new instance, it passes the presence check unless it was set to Nothing.
        ''' </summary>
        Public Merchant As MerchantType = New MerchantType()
        ''' <summary>
        ''' Required from Request_v1.IsValid, with limits 1 and 50.
        ''' </summary>
        Public RecurringID As String 'AlphaNumeric, 50
        ''' <summary>
        ''' Required, so a StartDate of Nothing fails IsDate and is reported.
        ''' </summary>
        Public StartDate As String 'date
        ''' <summary>
        ''' Required, and checked before StartDate in Request_v1.IsValid.
        ''' </summary>
        Public EndDate As String 'date

        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "Merchant"
                    If (required) Then
                        If (Merchant Is Nothing) Then validationErrors.Add(nodeName & ".Merchant")
                    End If
                Case "RecurringID"
                    If (required) Then
                        If (Not IsAlphaNumeric(RecurringID, 1, 50)) Then validationErrors.Add(nodeName & ".RecurringID")
                    Else
                        If (RecurringID IsNot Nothing) Then
                            If (Not IsAlphaNumeric(RecurringID, 0, 50)) Then validationErrors.Add(nodeName & ".RecurringID")
                        End If
                    End If
                Case "StartDate"
                    If (required) Then
                        ' A failure on query 0 reads
                        ' "Request_v1.RecurringStatusQueries[0].StartDate".
                        If (Not IsDate(StartDate)) Then validationErrors.Add(nodeName & ".StartDate")
                    Else
                        If (StartDate IsNot Nothing) Then
                            If (Not IsDate(StartDate)) Then validationErrors.Add(nodeName & ".StartDate")
                        End If
                    End If
                Case "EndDate"
                    If (required) Then
                        If (Not IsDate(EndDate)) Then validationErrors.Add(nodeName & ".EndDate")
                    Else
                        If (EndDate IsNot Nothing) Then
                            If (Not IsDate(EndDate)) Then validationErrors.Add(nodeName & ".EndDate")
                        End If
                    End If
                Case Else
            End Select


            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Merchant and TransactionBase start as new instances. Every other part stays Nothing until
    ''' set, so ToXml writes only the parts the caller filled in.
    ''' </summary>
    Public Class PaymentType
        ''' <summary>
        ''' Every branch that checks Merchant requires it, and this new instance satisfies that
        ''' unless it was cleared.
        ''' </summary>
        Public Merchant As MerchantType = New MerchantType()
        ''' <summary>
        ''' The TransactionID and TransactionType checks run on this for every payment. As a new
        ''' instance, it is present unless a caller cleared it.
        ''' </summary>
        Public TransactionBase As TransactionBaseType = New TransactionBaseType()
        ''' <summary>
        ''' Optional in every branch. Only the name and address formats are checked when it is set.
        ''' </summary>
        Public Customer As PersonType
        Public ShippingRecipient As PersonType
        Public Level2 As Level2Type
        Public Level3 As Level3Type
        Public Recurring As RecurringType
        ''' <summary>
        ''' Required for types 01 and 02, optional for 05, 07, 11, 12, 15 and 17, and removed by
        ''' IsValid for 03, 06, 13 and 16.
        ''' </summary>
        Public VaultStorage As VaultStorageType
        Public Postback As PostbackType

        ''' <summary>
        ''' Checks presence only, and only when required is True; the format checks live on each
        ''' part's own IsValid.
        ''' </summary>
        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "Merchant"
                    If (required) Then
                        ' Example: a cleared Merchant on payment 0 adds
                        ' "Request_v1.Payments[0].Merchant".
                        If (Merchant Is Nothing) Then validationErrors.Add(nodeName & ".Merchant")
                    End If
                Case "TransactionBase"
                    If (required) Then
                        If (TransactionBase Is Nothing) Then validationErrors.Add(nodeName & ".TransactionBase")
                    End If
                Case "Customer"
                    If (required) Then
                        If (Customer Is Nothing) Then validationErrors.Add(nodeName & ".Customer")
                    End If
                Case "ShippingRecipient"
                    If (required) Then
                        If (ShippingRecipient Is Nothing) Then validationErrors.Add(nodeName & ".ShippingRecipient")
                    End If
                Case "Level2"
                    If (required) Then
                        If (Level2 Is Nothing) Then validationErrors.Add(nodeName & ".Level2")
                    End If
                Case "Level3"
                    If (required) Then
                        If (Level3 Is Nothing) Then validationErrors.Add(nodeName & ".Level3")
                    End If
                Case "Recurring"
                    If (required) Then
                        If (Recurring Is Nothing) Then validationErrors.Add(nodeName & ".Recurring")
                    End If
                Case "VaultStorage"
                    If (required) Then
                        If (VaultStorage Is Nothing) Then validationErrors.Add(nodeName & ".VaultStorage")
                    End If
                Case "Postback"
                    If (required) Then
                        If (Postback Is Nothing) Then validationErrors.Add(nodeName & ".Postback")
                    End If


                Case Else
            End Select

            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' A pair of dates held as text. It has no IsValid of its own.
    ''' </summary>
    Public Class DateRangeType
        Public StartDate As String 'date
        Public EndDate As String 'date
    End Class


    ''' <summary>
    ''' Merchant starts as a new instance; VaultStorage has no initializer.
    ''' </summary>
    Public Class VaultOperationType
        ''' <summary>
        ''' As a new instance, it passes the presence check unless it was set to Nothing.
        ''' </summary>
        Public Merchant As MerchantType = New MerchantType()
        ''' <summary>
        ''' Request_v1.IsValid requires it whenever a VaultOperation is present.
        ''' </summary>
        Public VaultStorage As VaultStorageType

        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "Merchant"
                    If (required) Then
                        If (Merchant Is Nothing) Then validationErrors.Add(nodeName & ".Merchant")
                    End If
                Case "VaultStorage"
                    If (required) Then
                        ' Example: the path reads "Request_v1.VaultOperation.VaultStorage".
                        If (VaultStorage Is Nothing) Then validationErrors.Add(nodeName & ".VaultStorage")
                    End If
                Case Else

            End Select

            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Both parts stay Nothing until set, so each missing one is reported on its own.
    ''' </summary>
    Public Class VaultAccountType

        ''' <summary>
        ''' Required from Request_v1.IsValid. Only its presence is checked.
        ''' </summary>
        Public Company As CompanyType
        ''' <summary>
        ''' Required from Request_v1.IsValid. Only its presence is checked.
        ''' </summary>
        Public Contact As PersonType

        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "Company"
                    If (required) Then
                        If (Company Is Nothing) Then validationErrors.Add(nodeName & ".Company")
                    End If
                Case "Contact"
                    If (required) Then
                        If (Contact Is Nothing) Then validationErrors.Add(nodeName & ".Contact")
                    End If
                Case Else

            End Select

            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Merchant has no initializer, unlike the other request parts, so it stays Nothing unless set
    ''' or present in the XML.
    ''' </summary>
    Public Class AccountQueryType

        Public Merchant As MerchantType

        Public Function IsValid(ByVal nodeName As String, ByVal fieldname As String, ByVal required As Boolean, ByRef fieldList As String) As Boolean

            Dim validationErrors As New Collections.Generic.List(Of String)

            Select Case fieldname
                Case "Merchant"
                    If (required) Then
                        ' Example: an AccountQuery with no Merchant adds
                        ' "Request_v1.AccountQuery.Merchant".
                        If (Merchant Is Nothing) Then validationErrors.Add(nodeName & ".Merchant")
                    End If

                Case Else

            End Select

            If (fieldList.Length > 0 And validationErrors.Count > 0) Then
                fieldList &= "," & String.Join(",", validationErrors.ToArray())
            ElseIf (validationErrors.Count > 0) Then
                fieldList = String.Join(",", validationErrors.ToArray())
            End If

            Return (validationErrors.Count = 0)
        End Function
    End Class

    ''' <summary>
    ''' Settings for the hosted payment screen. IsValid does not check them.
    ''' </summary>
    Public Class UIType

        ''' <summary>
        ''' Starts as a new instance, so the SinglePayment settings are always written by ToXml.
        ''' </summary>
        Public SinglePayment As New SinglePaymentUIType

    End Class
    ''' <summary>
    ''' One enable and visibility setting for each address field. Each starts as a new UIFieldType,
    ''' so all of them are enabled and visible by default.
    ''' </summary>
    Public Class UIAddressType
        Public AddressLine1 As New UIFieldType
        Public AddressLine2 As New UIFieldType
        Public City As New UIFieldType
        Public State As New UIFieldType
        Public ZipCode As New UIFieldType
        Public Country As New UIFieldType
        Public EmailAddress As New UIFieldType
        Public Telephone As New UIFieldType
        Public Fax As New UIFieldType

    End Class
    ''' <summary>
    ''' Both parts start as new instances, so the whole person tree is written by ToXml.
    ''' </summary>
    Public Class UIPersonType
        Public Name As New UINameType
        Public Address As New UIAddressType
    End Class

    ''' <summary>
    ''' One setting for each name part, each enabled and visible by default.
    ''' </summary>
    Public Class UINameType
        Public FirstName As New UIFieldType
        Public MI As New UIFieldType
        Public LastName As New UIFieldType
    End Class

    ''' <summary>
    ''' One setting for each of these amount and reference fields, each enabled and visible by
    ''' default.
    ''' </summary>
    Public Class UITransactionBaseType
        Public Reference1 As New UIFieldType
        Public Amount As New UIFieldType
        Public TaxAmount As New UIFieldType
        Public ShippingAmount As New UIFieldType
    End Class

    Public Class SinglePaymentUIType
        ''' <summary>
        ''' Starts as a new instance, so its four field settings are always present.
        ''' </summary>
        Public TransactionBase As New UITransactionBaseType
        ''' <summary>
        ''' Starts as a new instance, so its name and address settings are always present.
        ''' </summary>
        Public Customer As New UIPersonType
        ''' <summary>
        ''' True unless the caller turns it off. As a Boolean it is always written by ToXml.
        ''' </summary>
        Public PostAuthorizationAnalysis As Boolean = True
    End Class
    ''' <summary>
    ''' Every field starts enabled and visible. Both flags are value types, so ToXml writes them for
    ''' every field.
    ''' </summary>
    Public Class UIFieldType
        ''' <summary>
        ''' Defaults to True. As a Boolean, it is written even when left unchanged.
        ''' </summary>
        Public Enabled As Boolean = True
        Public Visible As Boolean = True
    End Class

End Class
End Namespace
