' Declares three parameterless calls that a main form must provide.
Imports Landador.Finestre
Imports C1.Win.C1FlexGrid

Public Interface ILandadorFormMain
    Sub StopRunning()
    Sub SetText()
    Sub UpdateDateTimeFormat()
End Interface
