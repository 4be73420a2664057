''' <summary>
''' Values for MsgRao.AsBtAnnul and MsgRao.AsBtNon. MsgRao shows a button only when its value is 1,
''' so JAMAIS hides it.
''' </summary>
Public Enum E_BT
    JAMAIS = 0
End Enum
