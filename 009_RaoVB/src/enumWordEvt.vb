''' <summary>
''' Values of gWordEvt: 0 while no Word event is pending, 2 once a document is closing, as
''' gMonWord_DocumentBeforeClose sets it.
''' </summary>
Public Enum enumWordEvt
    Inexistant = 0
    Fermeture = 2
End Enum
