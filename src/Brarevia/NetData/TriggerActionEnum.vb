' Trigger timings: Before 0, After 1, InsteadOf 2 by declared order.
Namespace Brarevia.NetData
Public Enum TriggerActionEnum
    Before
    After
    InsteadOf
End Enum
End Namespace
