Namespace Authentic.Portail.Services

    ''' <summary>Référentiel historisé dont le portail donne la version courante.</summary>
    Public Enum E_HISTO_VERSION
        ''' <summary>La matière juridique (la bible des clauses), dans laquelle les actes sont rédigés.</summary>
        BIBLE = 0
    End Enum

End Namespace
