Imports Authentic.Rao.Text

Namespace Authentic.Rao.IO.Text

    ''' <summary>Donne la cible du lien d'une variable (le lien HYPERLINK qui la porte dans Word).</summary>
    Public Delegate Function VariableUriCallback(Of T)(ByVal variable As IVariable(Of T)) As Uri

End Namespace
