''' <summary>
''' Lists six joint kinds, whose values count up from 0 in declaration order.
''' </summary>
Public Enum 接头类型
    搭接
    套筒
    反丝
    对焊
    单面焊
    双面焊
End Enum
