''' <summary>
''' Four status values with implicit Integer values from zero: OK is 0, FAIL 1, INFO 2, UNKNOWN 3.
''' </summary>
Public Enum EStatus
    OK
    FAIL
    INFO
    UNKNOWN
End Enum
