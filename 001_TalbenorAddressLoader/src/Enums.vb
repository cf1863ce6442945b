''' <summary>
''' The loader's enumerations. A module, so that the files that do not import it can still name
''' databaseType, addressBase and loadStatus unqualified.
''' </summary>
Friend Module Enums
    ''' <summary>
    ''' The target database chosen on the SelectDatabase page or by -targetDatabase.
    ''' </summary>
    Public Enum databaseType
        None = 0
        Access
        FDB
        Postgis
        SqlServer
        SqlServer2005
        Oracle
    End Enum

    ''' <summary>
    ''' The AddressBase edition of the data, or the format found in a target table. None is zero,
    ''' so that a field compared with Nothing reads as no format; no_file (no separate target
    ''' format chosen) is the same value.
    ''' </summary>
    Public Enum addressBase
        None = 0
        no_file = 0
        unrecognisedTable = 1
        standard = 2
        plus = 3
        premium = 4
        standard_v2 = 5
        plus_v2 = 6
        premium_v2 = 7
    End Enum

    ''' <summary>
    ''' The state of a load, checked by Cancel, the form's closing and the load loops.
    ''' </summary>
    Public Enum loadStatus
        notStarted = 0
        inProgress
        cancelled
        complete
    End Enum
End Module
