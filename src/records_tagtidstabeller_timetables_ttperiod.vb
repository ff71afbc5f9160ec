Imports System.Xml.Serialization

''' <summary>The timetable server's period form.</summary>
Public Class records_tagtidstabeller_timetables_ttperiod
    Public Class logdata_auto
        Public Class record_area
            ''' <summary>One period of the form: &lt;input value="..." checked="..."&gt;period text&lt;/input&gt;.</summary>
            <XmlRoot("input")>
            Public Class record_areaRowType
                <XmlAttribute> Public Property value As String
                <XmlAttribute> Public Property checked As String
                <XmlText> Public Property period As String
            End Class
        End Class
    End Class
End Class
