''' <summary>
''' Event record holding a code, a pointer to a menu name and a return value, with get/set accessors
''' for code and return value.
''' </summary>
Public Structure XEVENT

	Public EvtCode As Integer
	Public EvtMenuNom As IntPtr ' Addr du nom menu
	Public EvtRet As Integer

	Function iGetEvtCode() As Integer
		iGetEvtCode = EvtCode
	End Function

	Sub iSetEvtCode(ByVal aiCode As Integer)
		EvtCode = aiCode
	End Sub


	Function iGetEvtRet() As Integer
		iGetEvtRet = EvtRet
	End Function

	Sub iSetEvtRet(ByVal aiCode As Integer)
		EvtRet = aiCode
	End Sub

End Structure
