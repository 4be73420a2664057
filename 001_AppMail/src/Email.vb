' Holds one mail message's details as strings plus an attachment count and list, mapped to
' French-named XML elements for XmlSerializer.
Imports System.Collections

<Serializable()> _
Public Class Email

    <Xml.Serialization.XmlElement("OBJECT")> Public Objet As String = ""

    <Xml.Serialization.XmlElement("TIME")> Public time As String = ""

    <Xml.Serialization.XmlElement("SENDER")> Public sender As String = ""

    <Xml.Serialization.XmlElement("ENTRYID")> Public EntryId As String = ""

    <Xml.Serialization.XmlElement("VERS")> Public vers As String = ""

    ''' <summary>
    ''' Set independently of PiecesJointes; nothing here keeps it equal to the list's count.
    ''' </summary>
    <Xml.Serialization.XmlElement("NBPIECE")> Public nbPiece As Integer = 0

    ''' <summary>
    ''' The untyped ArrayList is written as PIECE elements under PIECES_JOINTES, each read back as
    ''' PieceJointe.
    ''' </summary>
    <Xml.Serialization.XmlArray("PIECES_JOINTES"), Xml.Serialization.XmlArrayItem("PIECE", GetType(PieceJointe))> Public PiecesJointes As New ArrayList

End Class
