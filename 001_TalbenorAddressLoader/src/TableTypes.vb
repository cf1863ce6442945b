''' <summary>
''' Enumeration used to identify which table the user has defined
''' </summary>
Friend Module TableTypes
    Public Enum TableType
        None = 0
        standard = 2
        plus = 3
        premium = 4
        standard_v2 = 5
        plus_v2 = 6
        premium_v2 = 7
        unrecognisedTable = 1
    End Enum
End Module
