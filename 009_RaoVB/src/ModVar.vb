''' <summary>
''' The deed's variable routines, which their callers name as ModVar (GetVariable, AjoutVarDtRep,
''' CtrlDtRep, GenererDtRepActe, WriteVarToRep and the gNew*VarRep tables).
''' </summary>
Partial Module ModVar

    Private log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModVar))

End Module
