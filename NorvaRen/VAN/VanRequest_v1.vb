' Defines the version-1 VAN request document, which reuses the client Request_v1 types and adds a
' card payment subtype plus application-profile and vault-process wrappers. ToXml and FromXml map
' it through XmlSerializer. GetVersion reads the number after VanRequest_v in the root element
' name and returns -1 on any failure.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports NorvaRen.Client

Namespace VAN
Public Class VanRequest_v1
    Public Class CreditCardPaymentType
        Inherits Request_v1.PaymentType

        Public CardNumber As String
        Public CardExpirationDate As String
        Public CVV As String
        Public TrackData As String
        Public ExternalDevice As ExternalDeviceType

        ''' <summary>
        ''' XmlSerializer needs this public parameterless constructor, because the class also
        ''' declares a constructor that takes a PaymentType.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Copies the nine listed base members from an existing payment. CardNumber,
        ''' CardExpirationDate, CVV, TrackData and ExternalDevice stay Nothing and must be set
        ''' afterwards. Passing Nothing raises NullReferenceException on the first member read.
        ''' </summary>
        Public Sub New(ByVal payment As Request_v1.PaymentType)
            MyBase.New()
            Merchant = payment.Merchant
            Customer = payment.Customer
            ShippingRecipient = payment.ShippingRecipient
            Level2 = payment.Level2
            Level3 = payment.Level3
            Recurring = payment.Recurring
            TransactionBase = payment.TransactionBase
            VaultStorage = payment.VaultStorage
            Postback = payment.Postback
        End Sub
    End Class

    Public Class ApplicationProfileType
        Public Application As New Request_v1.ApplicationType
    End Class

    Public Class ExternalDeviceType
        Public Data As String
        Public DeviceID As String
    End Class

    Public Class VaultProcessType
        Public VaultOperation As Request_v1.VaultOperationType
        Public Data As String
    End Class

    Public ApplicationProfile As ApplicationProfileType
    ''' <summary>
    ''' Each item serializes its own card fields as well as the fields it inherits from PaymentType.
    ''' </summary>
    Public CreditCardPayments() As CreditCardPaymentType
    Public Batch As Request_v1.BatchType
    Public TransactionStatusQueries() As Request_v1.TransactionStatusQueryType
    Public RecurringStatusQueries() As Request_v1.RecurringStatusQueryType
    Public VaultProcess As VaultProcessType
    Public VaultAccount As Request_v1.VaultAccountType
    Public AccountQuery As Request_v1.AccountQueryType
    Public Postback As Request_v1.PostbackType

    Public Shared Function FromXml(ByVal xml As String) As VanRequest_v1
        Dim serializer As New XmlSerializer(GetType(VanRequest_v1))
        Dim reader As New StringReader(xml)
        FromXml = CType(serializer.Deserialize(reader), VanRequest_v1)
        reader.Close()
    End Function

    Public Function ToXml() As String
        Dim serializer As New XmlSerializer(GetType(VanRequest_v1))
        Dim writer As New StringWriter
        serializer.Serialize(writer, Me)
        writer.Close()
        Return writer.ToString
    End Function

    ''' <summary>
    ''' Example: a root named VanRequest_v1 gives 1, while a client Response_v1 root fails the
    ''' prefix check and gives -1.
    ''' </summary>
    Public Shared Function GetVersion(ByVal xml As String) As Integer
        GetVersion = -1
        Try
            Dim doc As New XmlDocument
            doc.LoadXml(xml)
            If Not doc.DocumentElement.Name.StartsWith("VanRequest_v") Then Return GetVersion
            GetVersion = CInt(doc.DocumentElement.Name.Substring("VanRequest_v".Length))
        Catch
            GetVersion = -1
        End Try
    End Function
End Class
End Namespace
