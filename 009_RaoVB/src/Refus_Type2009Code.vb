''' <summary>
''' One-member enum U; with no XmlType attribute, its XML type keeps the VB name and sets no
''' namespace.
''' </summary>
Public Enum Refus_Type2009Code
	U
End Enum
