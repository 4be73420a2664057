Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>Les images des fenêtres de RaoVB (images vides).</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("RaoVB.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property _6emeSens() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("_6emeSens", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Buffer1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Buffer1", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property calendrier() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("calendrier", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ClauseSuppr() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ClauseSuppr", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ClauseSuppr_rouge() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ClauseSuppr_rouge", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DegradeBleu() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DegradeBleu", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DegradeVert() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DegradeVert", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Enregistrer() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Enregistrer", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Fermer() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Fermer", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Imprimer() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Imprimer", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ImprimerNB() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ImprimerNB", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Infobulle() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Infobulle", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LoupeRao() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LoupeRao", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MemoBlack() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MemoBlack", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property petitDrapeauOrange() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("petitDrapeauOrange", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property petitDrapeauVert() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("petitDrapeauVert", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property petitPlus() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("petitPlus", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property petitPoursuivre() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("petitPoursuivre", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property petitPrecedent() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("petitPrecedent", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property petitRefresh() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("petitRefresh", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property petitStop() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("petitStop", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property petitSuivant() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("petitSuivant", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RaoPuceBas() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RaoPuceBas", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RaoPuceDroite() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RaoPuceDroite", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RaoPuceDroiteSelection() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RaoPuceDroiteSelection", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RaoPuceHaut() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RaoPuceHaut", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RAOpuceMoins() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RAOpuceMoins", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RAOpucePlus() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RAOpucePlus", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RAOpupuceMoins() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RAOpupuceMoins", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RAOpupucePlus() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RAOpupucePlus", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rech_rao() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("rech_rao", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ri() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ri", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property V_rao() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("V_rao", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
