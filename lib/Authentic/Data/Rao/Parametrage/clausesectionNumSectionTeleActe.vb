Imports System.Xml.Serialization

Namespace Authentic.Data.Rao.Parametrage

    ''' <summary>Le numéro de la section de l'acte télétransmis ; -1 envoie la clause en deuxième partie.</summary>
    Public Enum clausesectionNumSectionTeleActe
        ''' <summary>
        ''' The XmlEnum text is what NumSectionTeleActe holds in the file; each member's value
        ''' equals that text, so CInt gives the section number, and -1 is the only negative one.
        ''' </summary>
        <XmlEnum("-1")> ItemMoins1 = -1
        ''' <summary>
        ''' Sections run from 1 to 20 without gaps; when reading, XmlSerializer rejects any other
        ''' attribute text.
        ''' </summary>
        <XmlEnum("1")> Item1 = 1
        <XmlEnum("2")> Item2 = 2
        <XmlEnum("3")> Item3 = 3
        <XmlEnum("4")> Item4 = 4
        <XmlEnum("5")> Item5 = 5
        <XmlEnum("6")> Item6 = 6
        <XmlEnum("7")> Item7 = 7
        <XmlEnum("8")> Item8 = 8
        <XmlEnum("9")> Item9 = 9
        <XmlEnum("10")> Item10 = 10
        <XmlEnum("11")> Item11 = 11
        <XmlEnum("12")> Item12 = 12
        <XmlEnum("13")> Item13 = 13
        <XmlEnum("14")> Item14 = 14
        <XmlEnum("15")> Item15 = 15
        <XmlEnum("16")> Item16 = 16
        <XmlEnum("17")> Item17 = 17
        <XmlEnum("18")> Item18 = 18
        <XmlEnum("19")> Item19 = 19
        <XmlEnum("20")> Item20 = 20
    End Enum

End Namespace
