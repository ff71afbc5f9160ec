Imports System.Xml.Serialization

''' <summary>The server's timetable list, &lt;table class="lineTimeTable"&gt;.</summary>
<XmlRoot("table")>
Public Class table
    <XmlElement("tr")> Public Property tr As tableTr()
End Class

Public Class tableTr
    <XmlElement("td")> Public Property td As tableTrTd()
End Class

Public Class tableTrTd
    <XmlText> Public Property text As String
    <XmlElement("a")> Public Property a As tableTrTdA

    ''' <summary>The cell's text, or its link's text where it holds a link.</summary>
    Public ReadOnly Property displaytext As String
        Get
            Return If(a Is Nothing, text, a.text)
        End Get
    End Property

    Public ReadOnly Property linkurl As String
        Get
            Return a?.href
        End Get
    End Property
End Class

Public Class tableTrTdA
    <XmlAttribute> Public Property href As String
    <XmlText> Public Property text As String
End Class
