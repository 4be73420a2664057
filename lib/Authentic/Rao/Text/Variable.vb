Namespace Authentic.Rao.Text

    ''' <summary>Une variable d'un paragraphe, avec son contenu par défaut.</summary>
    Public Class Variable(Of T)
        Inherits RichTextElement(Of T)
        Implements IVariable(Of T)

        ''' <summary>
        ''' Content may be Nothing. GetVariables walks only a paragraph's Elements, not this
        ''' Content, so variables nested in a default content are not yielded.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal visible As Boolean, ByVal content As IReadOnlyRichText(Of T), ByVal style As T)
            Me.Name = name
            Me.Visible = visible
            Me.Content = content
            ' Style is stored on the base element, as for TextRun.
            Me.Style = style
        End Sub

        Public ReadOnly Property Name As String Implements IVariable(Of T).Name
        Public ReadOnly Property Visible As Boolean Implements IVariable(Of T).Visible
        Public ReadOnly Property Content As IReadOnlyRichText(Of T) Implements IVariable(Of T).Content

    End Class

End Namespace
