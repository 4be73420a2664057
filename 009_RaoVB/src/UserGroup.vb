Imports System.Xml.Serialization

''' <summary>
''' Content of a deed lock file BL_&lt;deed&gt;.xml: the user holding the lock, in User(0).
''' </summary>
<XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class UserGroup

    <XmlElement("User")> Public User() As User

End Class
