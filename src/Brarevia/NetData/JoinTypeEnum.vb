' Lists three join kinds, valued 0 to 2 in declared order.
Namespace Brarevia.NetData
Public Enum JoinTypeEnum
    InnerJoin
    LeftJoin
    RightJoin
End Enum
End Namespace
