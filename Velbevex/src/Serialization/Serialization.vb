Imports System.IO
Imports System.Text
Imports System.Runtime.Serialization.Json

Namespace Serialization
Public Class Serialization
    ''' <summary>
    ''' Uses the object's runtime type, so a Nothing argument throws at GetType. The result is the
    ''' UTF-8 JSON text.
    ''' </summary>
    Public Shared Function JsionSerialization(ByVal VObject As Object) As String
        Dim JS As New DataContractJsonSerializer(VObject.GetType)
        Dim ms As New MemoryStream
        JS.WriteObject(ms, VObject)
        ms.Position = 0
        ' The array is sized to the whole stream, and one Read from a MemoryStream fills it
        ' completely.
        Dim Content(ms.Length - 1) As Byte
        ms.Read(Content, 0, ms.Length)
        Dim context As String = Text.Encoding.UTF8.GetString(Content)
        ms.Close()
        Return context
    End Function
    ''' <summary>
    ''' VObject is the target type. The caller must cast the returned Object.
    ''' </summary>
    Public Shared Function JsionDeSerialization(ByVal Context As String, ByVal VObject As Type) As Object
        Dim JS As New DataContractJsonSerializer(VObject)
        Dim ms As New MemoryStream
        Dim Content() As Byte = Text.Encoding.UTF8.GetBytes(Context)
        ms.Write(Content, 0, Content.Length)
        ms.Position = 0
        Dim obj As Object = JS.ReadObject(ms)
        ms.Close()
        Return obj
    End Function

    ''' <summary>
    ''' Produces Base64 text, so the binary form can be stored as a string. BinaryDeSerialization
    ''' reverses it.
    ''' </summary>
    Public Shared Function BinarySerialization(ByVal Vobject As Object) As String
        Dim binary_formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim ms As New IO.MemoryStream
        binary_formatter.Serialize(ms, Vobject)
        ms.Position = 0

        Dim buf(ms.Length - 1) As Byte
        ms.Read(buf, 0, ms.Length)

        Return Convert.ToBase64String(buf)
    End Function
    Public Shared Function BinaryDeSerialization(ByVal VContent As String) As Object
        Dim binary_formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim ms As New IO.MemoryStream
        ' Text that is not Base64 throws FormatException here, before any deserialization.
        Dim buf() As Byte = Convert.FromBase64String(VContent)
        ms.Write(buf, 0, buf.Length)
        ms.Position = 0
        Return binary_formatter.Deserialize(ms)
    End Function
    ''' <summary>
    ''' Like the JSON variant, this needs a non-Nothing object, and the type must be one
    ''' XmlSerializer can handle.
    ''' </summary>
    Public Shared Function XmlSerialization(ByVal VObject As Object) As String
        Dim ser As New Xml.Serialization.XmlSerializer(VObject.GetType)
        Dim ms As New MemoryStream
        ser.Serialize(ms, VObject)
        ms.Position = 0
        Dim content(ms.Length - 1) As Byte
        ms.Read(content, 0, content.Length)
        Return Text.Encoding.UTF8.GetString(content)
    End Function
    ''' <summary>
    ''' Expects text produced by XmlSerialization for the same VType, re-encoded as UTF-8 for the
    ''' serializer.
    ''' </summary>
    Public Shared Function XmlDeSerialization(ByVal VContent As String, ByVal VType As Type) As Object
        Dim ser As New Xml.Serialization.XmlSerializer(VType)
        Dim Content() As Byte = Text.Encoding.UTF8.GetBytes(VContent)
        Dim ms As New MemoryStream
        ms.Write(Content, 0, Content.Length)
        ms.Position = 0
        Return ser.Deserialize(ms)
    End Function

    ''' <summary>
    ''' DataContractSerializer output, decoded as UTF-8. DataDeSerialization with the same type
    ''' reverses it.
    ''' </summary>
    Public Shared Function DataSerialization(ByVal VObject As Object) As String
        Dim Dcs As New Runtime.Serialization.DataContractSerializer(VObject.GetType)
        Dim ms As New MemoryStream
        Dcs.WriteObject(ms, VObject)
        ms.Position = 0
        Dim Content(ms.Length - 1) As Byte
        ms.Read(Content, 0, Content.Length)
        Return Text.Encoding.UTF8.GetString(Content)
    End Function
    Public Shared Function DataDeSerialization(ByVal VContent As String, ByVal VType As Type) As Object
        Dim Dcs As New Runtime.Serialization.DataContractSerializer(VType)
        Dim Content() As Byte = Text.Encoding.UTF8.GetBytes(VContent)
        Dim ms As New MemoryStream
        ms.Write(Content, 0, Content.Length)
        ms.Position = 0
        Return Dcs.ReadObject(ms)
    End Function

End Class
End Namespace
