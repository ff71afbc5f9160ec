' Stand-in for the maker's library IXVALINLib: XML deserialisation helpers.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Namespace IXVALINGeneric
    Public Module XmlSupport
        Public Function CreateObjectFromXmlString(Of T)(xml As String) As T
            Using reader = XmlReader.Create(New StringReader(xml))
                Return XmlDeserialize(Of T)(reader)
            End Using
        End Function

        Public Function XmlDeserialize(Of T)(reader As XmlReader) As T
            Return New XmlSerializer(GetType(T)).Deserialize(reader)
        End Function
    End Module
End Namespace
