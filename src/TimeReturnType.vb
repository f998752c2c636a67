''' <summary>
''' Chooses whether time-domain results come in ohms or as Rho values.
''' </summary>
Public Enum TimeReturnType
    Ohms
    Rho
End Enum
