Option Explicit On 
Option Strict On

<Flags()> Public Enum CounterTypeEnum
    None = 0
    Venue = 1
    Layout = 2
    Area = 4
    Gate = 8
    Checkpoint = 16
    User = 32
    All = 63
End Enum
