' Defines the version-1 response document as a tree of public-field classes that XmlSerializer
' maps to and from XML by field name. A sender fills whichever top-level fields apply and calls
' ToXml. A receiver calls GetVersion on the raw text to read the version from the root element
' name, then calls FromXml to rebuild the object. Fields declared As New are never Nothing after
' construction or deserialization. The other fields stay Nothing until set, and while Nothing they
' are left out of the XML.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Namespace Client
Public Class Response_v1

    Public Class ResponseType
        Public ResponseIndicator As String
        Public ResponseCode As String
        Public ResponseMessage As String
    End Class

    Public Class VaultResponseType
        Public Response As ResponseType
        Public GUID As String
        Public ExpirationDate As String
        Public Last4 As String
        Public PaymentDescription As String
        Public PaymentTypeID As String
    End Class

    Public Class RecurringResponseType
        Public RecurringID As String
    End Class

    Public Class TransactionResponseType
        Public AuthCode As String
        Public AVSResult As String
        Public CVVResult As String
        Public VANReference As String
        Public TransactionID As String
        Public Last4 As String
        Public PaymentDescription As String
        Public Amount As Double
        Public PaymentTypeID As String
        Public Reference1 As String
        Public TransactionDate As String
    End Class

    Public Class BatchResponseType
        ''' <summary>
        ''' Created here so that a deserialized batch response always has a Response object, even
        ''' when the XML has no Response element, because XmlSerializer runs field initializers
        ''' through the parameterless constructor.
        ''' </summary>
        Public Response As New ResponseType
        Public BatchNumber As String
        Public BatchReference As String
        Public Net As Double
        Public Count As Integer
        Public BatchPayment As Request_v1.BatchType.BatchPaymentType
    End Class

    Public Class PaymentResponseType
        Public Response As New ResponseType
        Public VaultResponse As VaultResponseType
        Public RecurringResponse As RecurringResponseType
        Public TransactionResponse As New TransactionResponseType
        Public Customer As New Request_v1.PersonType

        ''' <summary>
        ''' Serializes only this payment, so the root element is PaymentResponseType rather than
        ''' Response_v1, and GetVersion on this text returns -1. The XML declaration names utf-16,
        ''' the encoding of a StringWriter.
        ''' </summary>
        Public Function ToXml() As String
            Dim serializer As New XmlSerializer(GetType(PaymentResponseType))
            Dim writer As New StringWriter
            serializer.Serialize(writer, Me)
            writer.Close()
            ' StringWriter keeps its buffer after Close, so ToString still returns the full text.
            Return writer.ToString
        End Function

    End Class

    Public Class TransactionStatusQueryResponseType
        Public Response As New ResponseType
        Public VaultResponse As VaultResponseType
        Public RecurringResponse As RecurringResponseType
        Public TransactionResponse As New TransactionResponseType
        Public TransactionSettlementStatus As New TransactionSettlementStatusType
        Public Customer As New Request_v1.PersonType
    End Class

    Public Class TransactionSettlementStatusType
        Public TransactionType As String
        Public SettlementType As String
        Public SettlementDate As String
        Public BatchReference As String
    End Class

    Public Class RecurringStatusQueryResponseType
        ''' <summary>
        ''' These are four independent arrays, and nothing here ties their lengths or orders
        ''' together. Each one serializes as a wrapper element named after the field, with one child
        ''' per item named after the item type.
        ''' </summary>
        Public Responses() As ResponseType
        Public TransactionResponses() As TransactionResponseType
        Public TransactionSettlementStatuses() As TransactionSettlementStatusType
        Public Customers() As Request_v1.PersonType
    End Class

    Public Class VaultAccountResponseType
        Public Response As New ResponseType
        Public VaultAccount As Request_v1.VaultAccountType
        Public Merchant As Request_v1.MerchantType
    End Class

    Public Class AccountQueryResponseType
        Public Response As New ResponseType
        Public Merchant As Request_v1.MerchantType
        Public Services() As String
        Public Active As Boolean
    End Class

    Public PaymentResponses() As PaymentResponseType
    Public BatchResponse As BatchResponseType
    Public TransactionStatusQueryResponses() As TransactionStatusQueryResponseType
    Public RecurringStatusQueryResponses() As RecurringStatusQueryResponseType
    Public VaultResponse As VaultResponseType
    Public VaultAccountResponse As VaultAccountResponseType
    Public AccountQueryResponse As AccountQueryResponseType

    ''' <summary>
    ''' Deserialize throws on malformed XML or on a root element other than Response_v1. Unlike in
    ''' GetVersion, that exception reaches the caller.
    ''' </summary>
    Public Shared Function FromXml(ByVal xml As String) As Response_v1
        Dim serializer As New XmlSerializer(GetType(Response_v1))
        Dim reader As New StringReader(xml)
        FromXml = CType(serializer.Deserialize(reader), Response_v1)
        reader.Close()
    End Function

    Public Function ToXml() As String
        Dim serializer As New XmlSerializer(GetType(Response_v1))
        Dim writer As New StringWriter
        serializer.Serialize(writer, Me)
        writer.Close()
        Return writer.ToString
    End Function

    ''' <summary>
    ''' Returns the number after the Response_v prefix of the root element name. It returns -1 when
    ''' the text is not well-formed XML, when the root has another name, or when the suffix is not a
    ''' number. Example: a root of Response_v1 gives 1; a root of VanResponse_v1 fails the prefix
    ''' check and gives -1; a root of Response_vX makes CInt throw, which is caught as -1.
    ''' </summary>
    Public Shared Function GetVersion(ByVal xml As String) As Integer
        GetVersion = -1
        Try
            Dim doc As New XmlDocument
            doc.LoadXml(xml)
            If Not doc.DocumentElement.Name.StartsWith("Response_v") Then Return GetVersion
            GetVersion = CInt(doc.DocumentElement.Name.Substring("Response_v".Length))
        Catch
            GetVersion = -1
        End Try
    End Function

End Class
End Namespace
