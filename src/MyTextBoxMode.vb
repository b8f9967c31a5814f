Public Enum MyTextBoxMode As UInteger
    ''' <summary>
    ''' 普通模式
    ''' </summary>
    Normal
    ''' <summary>
    ''' 仅数位
    ''' </summary>
    OnlyDigits
    ''' <summary>
    ''' 数字和小数点
    ''' </summary>
    DigitsWithDecimal

End Enum
