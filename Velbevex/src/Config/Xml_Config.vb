' Keeps application settings in one XML file, by default config.xml beside the executable, and
' reads or writes them by slash-separated element paths under the root element. The constructor
' loads or creates the file and saves it at once, so the file exists after construction. Every
' write walks or builds the path and then saves the whole document straight away. Reads never
' create elements and return a caller-supplied default when a step is missing.
Imports System.Windows.Forms
Imports System.Xml
Namespace Config
Public Class Xml_Config

    Private _xmlfilename As String = ""
    Private _xml As XmlDocument

    Public Sub New(Optional ByVal xmlfilename As String = "")

        ' An empty or whitespace-only name falls back to the startup folder, so a program in
        ' C:\app uses C:\app\config.xml.
        If String.IsNullOrWhiteSpace(xmlfilename) Then
            Me._xmlfilename = Application.StartupPath & "\config.xml"
        Else
            Me._xmlfilename = xmlfilename
        End If

        Me._xml = New XmlDocument
        If System.IO.File.Exists(Me._xmlfilename) Then
            Me._xml.Load(Me._xmlfilename)
        Else
            ' A new file gets only the declaration here; the next check adds the root element that
            ' every path hangs from.
            Me._xml.AppendChild(Me._xml.CreateXmlDeclaration("1.0", "utf-8", Nothing))
        End If
        If IsNothing(_xml.DocumentElement) Then
            Me._xml.AppendChild(_xml.CreateElement("root"))
        End If

        Me._xml.Save(Me._xmlfilename)
    End Sub
    Public Sub Write(ByVal groupby As String, ByVal content As String)
        Dim segments = groupby.Split("/"c)
        Dim node = Me._xml.DocumentElement


        For Each segment In segments
            ' GetElementsByTagName searches all descendants, not only direct children, so a
            ' segment matches the first element of that name anywhere below the current node, in
            ' document order.
            Dim matches As XmlNodeList = node.GetElementsByTagName(segment)
            ' With no match, index 0 of an XmlNodeList yields Nothing, so the segment is created;
            ' "connection/main" on an empty root builds root/connection/main.
            If matches.Count <= 0 AndAlso IsNothing(matches(0)) Then
                Dim child = _xml.CreateElement(segment)
                node.AppendChild(child)
                node = child
            Else
                node = matches(0)
            End If
        Next
        ' Replaces any child elements of the final node with a single text node.
        node.InnerText = content
        _xml.Save(Me._xmlfilename)
    End Sub
    Public Sub Write_Attribute(ByVal groupby As String, ByVal AttributeName As String, ByVal content As String)
        Dim segments = groupby.Split("/"c)
        Dim node = Me._xml.DocumentElement

        For Each segment In segments
            Dim matches As XmlNodeList = node.GetElementsByTagName(segment)
            If matches.Count <= 0 AndAlso IsNothing(matches(0)) Then
                Dim child = _xml.CreateElement(segment)
                node.AppendChild(child)
                node = child
            Else
                node = matches(0)
            End If
        Next
        If Not IsNothing(node.Attributes(AttributeName)) Then
            node.Attributes(AttributeName).Value = content
        Else
            node.SetAttribute(AttributeName, content)
        End If

        _xml.Save(Me._xmlfilename)

    End Sub
    Public Function Read(ByVal groupby As String, Optional ByVal defaultvales As String = "") As String
        Dim segments = groupby.Split("/"c)
        Dim node = Me._xml.DocumentElement
        For Each segment In segments
            Dim matches As XmlNodeList = node.GetElementsByTagName(segment)

            ' The first missing segment ends the walk with the default, so reading never adds
            ' elements.
            If matches.Count > 0 AndAlso Not IsNothing(matches(0)) Then
                node = matches(0)
            Else
                Return defaultvales
            End If
        Next
        ' InnerText joins the text of all descendants when the path ends on a parent element.
        Return node.InnerText

    End Function
    Public Function Read_Attribute(ByVal groupby As String, ByVal AttributesName As String, Optional ByVal defaultvales As String = "") As String
        Dim segments = groupby.Split("/"c)
        Dim node = Me._xml.DocumentElement
        For Each segment In segments
            Dim matches As XmlNodeList = node.GetElementsByTagName(segment)

            If matches.Count > 0 AndAlso Not IsNothing(matches(0)) Then
                node = matches(0)
            Else
                Return defaultvales
            End If
        Next
        ' A path that exists but lacks the attribute also yields the default.
        If IsNothing(node.Attributes(AttributesName)) Then
            Return defaultvales
        Else
            Return node.Attributes(AttributesName).Value
        End If
    End Function
    Public Property XmlDocument As XmlDocument
        Get
            Return Me._xml
        End Get
        Set(value As XmlDocument)
            ' A document set here is saved over the same file path by the next write.
            Me._xml = value
        End Set
    End Property


    ''' <summary>
    ''' As the default property, instance("main") reads and writes connection/main, whose stored
    ''' text is the DesCipher-encoded form.
    ''' </summary>
    Default Public Property ConnectionString(ByVal connanme As String) As String
        Get
            Return security.DesCipher.Decode(Read("connection/" & connanme), "")
        End Get
        Set(value As String)
            Write("connection/" & connanme, security.DesCipher.Encode(value, ""))
            Me._xml.Save(Me._xmlfilename)
        End Set
    End Property
End Class
End Namespace
