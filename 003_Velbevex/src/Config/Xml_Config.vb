Imports System.Windows.Forms
Imports System.Xml
Namespace Config
''' <summary>
''' Settings are addressed by a slash path of element names under the root element. Every write
''' saves the whole file at once.
''' </summary>
Public Class Xml_Config

    Private _xmlfilename As String = ""
    Private _xml As XmlDocument

    Public Sub New(Optional ByVal xmlfilename As String = "")

        If String.IsNullOrWhiteSpace(xmlfilename) Then
            Me._xmlfilename = Application.StartupPath & "\config.xml"
        Else
            Me._xmlfilename = xmlfilename
        End If

        Me._xml = New XmlDocument
        If System.IO.File.Exists(Me._xmlfilename) Then
            Me._xml.Load(Me._xmlfilename)
        Else
            ' A new document gets only the declaration here. The root element is added below, so
            ' DocumentElement is never Nothing after the constructor, which always saves and so
            ' creates the file on first run.
            Dim nowroot = Me._xml.CreateXmlDeclaration("1.0", "utf-8", Nothing)
            Me._xml.AppendChild(nowroot)
        End If
        If IsNothing(_xml.DocumentElement) Then
            Dim nowsignalroot = _xml.CreateElement("root")
            Me._xml.AppendChild(nowsignalroot)
        End If

        Me._xml.Save(Me._xmlfilename)
    End Sub
    Public Sub Write(ByVal groupby As String, ByVal content As String)
        ' "connection/default" means root, then connection, then default.
        Dim tbngb = groupby.Split("/"c)
        Dim nowtbee = Me._xml.DocumentElement


        For Each tbg In tbngb
            ' GetElementsByTagName searches all descendants, not only children, so the first match
            ' at any depth is used.
            Dim findtm As XmlNodeList = nowtbee.GetElementsByTagName(tbg)
            ' A missing segment is created as a child, and later segments are built under it.
            If findtm.Count <= 0 AndAlso IsNothing(findtm(0)) Then
                Dim nowit = _xml.CreateElement(tbg)
                nowtbee.AppendChild(nowit)
                nowtbee = nowit
            Else
                nowtbee = findtm(0)
            End If
        Next
        nowtbee.InnerText = content
        _xml.Save(Me._xmlfilename)
    End Sub
    Public Sub Write_Attribute(ByVal groupby As String, ByVal AttributeName As String, ByVal content As String)
        Dim tbngb = groupby.Split("/"c)
        Dim nowtbee = Me._xml.DocumentElement

        For Each tbg In tbngb
            Dim findtm As XmlNodeList = nowtbee.GetElementsByTagName(tbg)
            If findtm.Count <= 0 AndAlso IsNothing(findtm(0)) Then
                Dim nowit = _xml.CreateElement(tbg)
                nowtbee.AppendChild(nowit)
                nowtbee = nowit
            Else
                nowtbee = findtm(0)
            End If
        Next
        If Not IsNothing(nowtbee.Attributes(AttributeName)) Then
            nowtbee.Attributes(AttributeName).Value = content
        Else
            nowtbee.SetAttribute(AttributeName, content)
        End If

        _xml.Save(Me._xmlfilename)

    End Sub
    Public Function Read(ByVal groupby As String, Optional ByVal defaultvales As String = "") As String
        Dim tbngb = groupby.Split("/"c)
        Dim nowtbee = Me._xml.DocumentElement
        For Each tbg In tbngb
            Dim findtm As XmlNodeList = nowtbee.GetElementsByTagName(tbg)

            If findtm.Count > 0 AndAlso Not IsNothing(findtm(0)) Then
                nowtbee = findtm(0)
            Else
                ' A missing segment returns the default, and nothing is created or saved.
                Return defaultvales
            End If
        Next
        Return nowtbee.InnerText

    End Function
    Public Function Read_Attribute(ByVal groupby As String, ByVal AttributesName As String, Optional ByVal defaultvales As String = "") As String
        Dim tbngb = groupby.Split("/"c)
        Dim nowtbee = Me._xml.DocumentElement
        For Each tbg In tbngb
            Dim findtm As XmlNodeList = nowtbee.GetElementsByTagName(tbg)

            If findtm.Count > 0 AndAlso Not IsNothing(findtm(0)) Then
                nowtbee = findtm(0)
            Else
                Return defaultvales
            End If
        Next
        If IsNothing(nowtbee.Attributes(AttributesName)) Then
            Return defaultvales
        Else
            Return nowtbee.Attributes(AttributesName).Value
        End If
    End Function
    Public Property XmlDocument As XmlDocument
        Get
            Return Me._xml
        End Get
        Set(value As XmlDocument)
            Me._xml = value
        End Set
    End Property


    Default Public Property ConnectionString(ByVal connanme As String) As String
        Get
            ' The value is stored encoded under connection/<name>; the setter writes only the
            ' encoded text.
            Dim texstr = Read("connection/" & connanme)
            texstr = security.DesCipher.Decode(texstr, "")
            Return texstr
        End Get
        Set(value As String)
            Dim texstr = security.DesCipher.Encode(value, "")
            Write("connection/" & connanme, texstr)
            Me._xml.Save(Me._xmlfilename)
        End Set
    End Property
End Class
End Namespace
