''' <summary>
''' Values encode the measurement: the hundreds digit gives the mode pair (1 dd, 2 cd, 3 dc, 4 cc)
''' and the last two digits the port pair, as in Scd21 = 221.
''' </summary>
Public Enum BalMeasurement
    'For some enums exact values are important
    Sdd21 = 121
    Sdd12 = 112
    Sdd22 = 122
    Sdd11 = 111
    Scd21 = 221
    Scd12 = 212
    Scd22 = 222
    Scd11 = 211
    Sdc21 = 321
    Sdc12 = 312
    Sdc22 = 322
    Sdc11 = 311
    Scc21 = 421
    Scc12 = 412
    Scc22 = 422
    Scc11 = 411
    Sdd43 = 143
    Sdd34 = 134
    Sdd44 = 144
    Sdd33 = 133
    Scd43 = 243
    Scd34 = 234
    Scd44 = 244
    Scd33 = 233
    Sdc43 = 343
    Sdc34 = 334
    Sdc44 = 344
    Sdc33 = 333
    Scc43 = 443
    Scc34 = 434
    Scc44 = 444
    Scc33 = 433
End Enum
