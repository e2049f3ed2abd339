' Stand-in for the Windows COM component Microsoft.XMLDOM (an XML DOM document), which Mono lacks.
' It carries the component's ProgId so that CreateObject("Microsoft.XMLDOM") creates it, and holds
' only the members that Form1 calls, done over System.Xml.
<Runtime.InteropServices.ProgId("Microsoft.XMLDOM")> _
Public Class DOMDocument
    Private ReadOnly document As New Xml.XmlDocument

    ''' <summary>Load always reads the whole file before it returns.</summary>
    Public Property [async] As Boolean = True
    Public Property resolveExternals As Boolean = True

    Public Sub Load(ByVal path As String)
        document.Load(path)
    End Sub

    Public ReadOnly Property documentElement() As DOMNode
        Get
            Return New DOMNode(document.DocumentElement)
        End Get
    End Property

    Public Function getElementsByTagName(ByVal tagName As String) As DOMNodeList
        Return New DOMNodeList(document.GetElementsByTagName(tagName))
    End Function

End Class

Public Class DOMNode
    Private ReadOnly node As Xml.XmlNode

    Public Sub New(ByVal node As Xml.XmlNode)
        Me.node = node
    End Sub

    Public ReadOnly Property Text() As String
        Get
            Return node.InnerText
        End Get
    End Property

    ''' <summary>The attribute's value, or Nothing when the node has no such attribute.</summary>
    Public Function getAttribute(ByVal name As String) As String
        Dim attribute As Xml.XmlAttribute = node.Attributes(name)
        If attribute Is Nothing Then Return Nothing
        Return attribute.Value
    End Function

    ''' <summary>The first node that the XPath finds below this one, or Nothing when there is none.</summary>
    Public Function selectSingleNode(ByVal xpath As String) As DOMNode
        Dim found As Xml.XmlNode = node.SelectSingleNode(xpath)
        If found Is Nothing Then Return Nothing
        Return New DOMNode(found)
    End Function

    Public Function selectNodes(ByVal xpath As String) As DOMNodeList
        Return New DOMNodeList(node.SelectNodes(xpath))
    End Function

End Class

Public Class DOMNodeList
    Implements IEnumerable
    Private ReadOnly nodes As Xml.XmlNodeList

    Public Sub New(ByVal nodes As Xml.XmlNodeList)
        Me.nodes = nodes
    End Sub

    Default Public ReadOnly Property item(ByVal index As Integer) As DOMNode
        Get
            Return New DOMNode(nodes(index))
        End Get
    End Property

    Public ReadOnly Property length() As Integer
        Get
            Return nodes.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Dim list As New Collections.Generic.List(Of DOMNode)
        For Each node As Xml.XmlNode In nodes
            list.Add(New DOMNode(node))
        Next
        Return list.GetEnumerator()
    End Function

End Class
