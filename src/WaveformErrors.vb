''' <summary>
''' NoError is 0, and each name without an explicit value takes the previous value plus one.
''' </summary>
Public Enum WaveformErrors
    NoError
    OutOfRange
    XMinOutofRange
    XMaxOutofRange
    XMinGreaterXMax
    IndexMinOutofRange
    IndexMaxOutofRange
    IndexMinGreaterIndexMax
    Complex
    NotComplex
    XDataIncompatible
    YDataIncompatible = 11
    InvalidNumPoints
    InvalidName
    IncompatibleRealImagException
    SParameterMissing
    WindowNumPointsLow
    InvalidNumBalancedPorts
    InvalidFileData
    WidthTooLarge
    WidthMustBePositive
    PercentOutOfRange
    VoltageTooLarge
    WaveformCollectionEmpty
    PortDoesNotExist
    InsufficientWritePermissions
    InvalidFrequencyStart
End Enum
