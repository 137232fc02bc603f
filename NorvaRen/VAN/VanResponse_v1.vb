' Defines the version-1 VAN response document: a server status, an optional application profile,
' and a complete client Response_v1 nested inside it. It serializes, deserializes and reports its
' version in the same way as the other versioned documents, keyed on the VanResponse_v root name.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Namespace VAN
Public Class VanResponse_v1

    Public Class ServerResponseType
        ''' <summary>
        ''' This is numeric here, while ResponseCode in the client ResponseType is a string.
        ''' </summary>
        Public ResponseCode As Integer
        Public ResponseMessage As String
    End Class

    Public Class ApplicationProfileResposeType
        Public Application As Client.Request_v1.ApplicationType
        Public ApplicationName As String
        Public Logo As String
        Public Settings As String
    End Class

    Public ServerResponse As New ServerResponseType
    Public ApplicationProfileResponse As ApplicationProfileResposeType
    ''' <summary>
    ''' Nested as a child element named Response rather than as a root, so Response_v1.GetVersion
    ''' does not apply to this text; VanResponse_v1.GetVersion reads the outer root instead.
    ''' </summary>
    Public Response As New Client.Response_v1

    Public Shared Function FromXml(ByVal xml As String) As VanResponse_v1
        Dim serializer As New XmlSerializer(GetType(VanResponse_v1))
        Dim reader As New StringReader(xml)
        FromXml = CType(serializer.Deserialize(reader), VanResponse_v1)
        reader.Close()
    End Function

    Public Function ToXml() As String
        Dim serializer As New XmlSerializer(GetType(VanResponse_v1))
        Dim writer As New StringWriter
        serializer.Serialize(writer, Me)
        writer.Close()
        Return writer.ToString
    End Function

    Public Shared Function GetVersion(ByVal xml As String) As Integer
        GetVersion = -1
        Try
            Dim doc As New XmlDocument
            doc.LoadXml(xml)
            If Not doc.DocumentElement.Name.StartsWith("VanResponse_v") Then Return GetVersion
            GetVersion = CInt(doc.DocumentElement.Name.Substring("VanResponse_v".Length))
        Catch
            GetVersion = -1
        End Try
    End Function
End Class
End Namespace
