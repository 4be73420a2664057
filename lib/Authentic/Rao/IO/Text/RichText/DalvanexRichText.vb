Imports System.IO
Imports System.Text
Imports System.Xml
Imports Authentic.Rao.Aglae.Text
Imports Authentic.Rao.Text
Imports Authentic.Rao.Text.RichText
Imports AglaeStyle = Authentic.Rao.Aglae.Text.RichText.Style

Namespace Authentic.Rao.IO.Text.RichText

    ''' <summary>
    ''' Le format des clauses AGLAE de la bible, les fichiers .frt.
    '''
    ''' Un .frt est un document XML en UTF-8. La racine (de nom libre, "frt" d'ordinaire) contient
    ''' un élément &lt;p&gt; par paragraphe ; son attribut facultatif style nomme le style de
    ''' paragraphe de la feuille de styles (Normal sans attribut). Dans un paragraphe :
    '''   - le texte, tel quel (les blancs sont gardés) ;
    '''   - &lt;b&gt;, &lt;i&gt;, &lt;u&gt; : gras, italique, souligné ; &lt;h&gt; : texte masqué ;
    '''   - &lt;span style="nom"&gt; : le style de caractère de ce nom ;
    '''   - &lt;var name=":V_6" visible="false"&gt;contenu&lt;/var&gt; : une variable, par son nom
    '''     sans indice ; son contenu (même balisage) est son texte par défaut ; visible vaut true
    '''     par défaut, et une variable dans &lt;h&gt; est masquée.
    ''' Ces éléments s'imbriquent. Un nom de style absent de la feuille donne le style Normal.
    ''' Exemple :
    '''   &lt;frt&gt;&lt;p&gt;Le vendeur &lt;b&gt;&lt;var name=":1H_6"&gt;NOM&lt;/var&gt;&lt;/b&gt; déclare...&lt;/p&gt;&lt;/frt&gt;
    ''' </summary>
    Public NotInheritable Class DalvanexRichText

        Private Sub New()
        End Sub

        Public Const DefaultFileExtension As String = ".frt"

        ''' <summary>Lit une clause .frt en texte riche, aux styles de type <typeparamref name="T"/>.</summary>
        Public Class Reader(Of T As {BasicTextStyle, New})

            Private ReadOnly _defaultStyle As T
            Private ReadOnly _stylesManager As IStylesManager(Of AglaeStyle)
            Private ReadOnly _newLine As String

            ''' <param name="defaultStyle">Style des paragraphes sans attribut style ; Nothing = le style Normal du gestionnaire.</param>
            ''' <param name="stylesManager">Donne le style de chaque nom lu.</param>
            ''' <param name="newLine">Séparateur des paragraphes quand le texte lu est mis à plat.</param>
            Public Sub New(ByVal defaultStyle As T, ByVal stylesManager As IStylesManager(Of AglaeStyle), ByVal newLine As String)
                _defaultStyle = defaultStyle
                _stylesManager = stylesManager
                _newLine = newLine
            End Sub

            ''' <summary>Le texte lu par le dernier <see cref="LoadDocument"/>.</summary>
            Public ReadOnly Property Document As IRichText(Of T)

            ''' <summary>Lit la clause du flux, en UTF-8 quand <paramref name="encoding"/> est Nothing.</summary>
            Public Sub LoadDocument(ByVal stream As Stream, ByVal encoding As Encoding)
                Dim xml As New XmlDocument() With {.PreserveWhitespace = True}
                Using sr As New StreamReader(stream, If(encoding, New UTF8Encoding(False)), encoding Is Nothing)
                    xml.Load(sr)
                End Using
                Dim doc As New RichTextDocument(Of T)(_newLine)
                For Each n As XmlNode In xml.DocumentElement.ChildNodes
                    If n.NodeType <> XmlNodeType.Element Then Continue For
                    If n.Name <> "p" Then Throw New InvalidDataException("Élément inattendu dans une clause : <" & n.Name & ">")
                    Dim p = doc.AppendParagraph(ParagraphStyle(DirectCast(n, XmlElement).GetAttribute("style")))
                    ReadInline(n, p, New T())
                Next
                _Document = doc
            End Sub

            ''' <summary>Le style d'un paragraphe : celui du nom donné, sinon le style par défaut, sinon Normal.</summary>
            Private Function ParagraphStyle(ByVal name As String) As T
                Dim s As AglaeStyle = If(name = "", Nothing, _stylesManager?.GetStyle(name))
                If s Is Nothing AndAlso _defaultStyle IsNot Nothing Then Return DirectCast(_defaultStyle.Copy(), T)
                Dim ps As New T()
                ps.Style = If(s, _stylesManager?.GetStyle("Normal"))
                Return ps
            End Function

            ''' <summary>Ajoute à <paramref name="p"/> le contenu de <paramref name="node"/>, mis en forme par <paramref name="style"/>.</summary>
            Private Sub ReadInline(ByVal node As XmlNode, ByVal p As Paragraph(Of T), ByVal style As T)
                For Each n As XmlNode In node.ChildNodes
                    Select Case n.NodeType
                        Case XmlNodeType.Text, XmlNodeType.Whitespace, XmlNodeType.SignificantWhitespace, XmlNodeType.CDATA
                            p.Elements.Add(New TextRun(Of T)(n.Value, style))
                        Case XmlNodeType.Element
                            Dim e = DirectCast(n, XmlElement)
                            Dim s As T = DirectCast(style.Copy(), T)
                            Select Case e.Name
                                Case "b" : s.Bold = True
                                Case "i" : s.Italic = True
                                Case "u" : s.Underline = True
                                Case "h" : s.Visible = False
                                Case "span"
                                    Dim cs = _stylesManager?.GetStyle(e.GetAttribute("style"))
                                    If cs IsNot Nothing Then s.Style = cs
                                Case "var"
                                    Dim content As New RichTextDocument(Of T)(_newLine)
                                    ReadInline(e, content.AppendParagraph(p.Style), s)
                                    Dim visible As Boolean = s.Visible AndAlso e.GetAttribute("visible") <> "false"
                                    p.Elements.Add(New Variable(Of T)(e.GetAttribute("name"), visible, If(e.HasChildNodes, content, Nothing), s))
                                    Continue For
                                Case Else
                                    Throw New InvalidDataException("Élément inattendu dans une clause : <" & e.Name & ">")
                            End Select
                            ReadInline(e, p, s)
                    End Select
                Next
            End Sub

        End Class

    End Class

End Namespace
