' Maps one F_etiquette record to XML as four text elements, with the date kept as unparsed text.
Imports System.Xml.Serialization

<XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class F_etiquette

    Public f_etiquette_si As String
    Public f_etiquette_datesigne As String
    Public f_etiquette_numdos As String
    Public f_etiquette_libdos As String

End Class
