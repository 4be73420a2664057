''' <summary>
''' Event codes posted to the engine through gpxRao.VBCEvent. pcModifChemin (20) asks the drafting
''' loop to resume from the last kept menu after answers were cut; the wait loops of ModNewRao and
''' OngletRaoModif keep this code.
''' </summary>
Public Enum TypeEvtRao
    pcModifChemin = 20
End Enum
