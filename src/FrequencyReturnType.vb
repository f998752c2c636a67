''' <summary>
''' Chooses log magnitude with phase in degrees, or real and imaginary parts.
''' </summary>
Public Enum FrequencyReturnType
    LogMagDegrees
    RealImag
End Enum
