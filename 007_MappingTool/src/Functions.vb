''' <summary>
''' Enumerations naming column type categories, grouping, aggregates, sort order, source kinds and
''' filter operators; DType folds many type names onto five shared values.
''' </summary>
Public Enum DType
    tinyint = 0
    numeric = 0
    smallint = 0
    [float] = 0
    [int] = 0
    money = 0
    [double] = 0
    [decimal] = 0
    [byte] = 0
    int16 = 0
    int32 = 0
    int64 = 0
    [sbyte] = 0
    [single] = 0
    uint16 = 0
    uint32 = 0
    uint64 = 0

    ''' <summary>
    ''' All text type names share value 1, so a DType value cannot tell which name, such as varchar
    ''' or text, was given.
    ''' </summary>
    [string] = 1
    varchar = 1
    text = 1
    [char] = 1

    datetime = 2
    [date] = 2

    [boolean] = 3

    guid = 4
End Enum

#Region "Types"
Public Enum GroupByExtension
    None
    Cube
    Rollup
    All
End Enum
Public Enum GroupingAggregate
    GroupBy
    Sum
    Avg
    Min
    Max
    Count
    SumDistinct
    AvgDistinct
    MinDistinct
    MaxDistinct
    CountDistinct

    StDev
    StDevP
    [Var]
    VarP

End Enum

Public Enum Sort
    NoSort
    Ascending
    Descending
End Enum

Public Enum TableType
    Table
    View
    Procedure
End Enum
#End Region

#Region "Filters"
Public Enum TextFilter
    ''' <summary>
    ''' Choose is value 0, so an unset filter field defaults to it.
    ''' </summary>
    Choose
    Contains
    StartsWith
    EndsWith
    [Is]
    [IsNot]
    IsNull
    IsNotNull
End Enum
Public Enum OtherFilter
    Choose
    GreaterThan
    GreaterThanOrEqualTo
    LesserThan
    LesserThanOrEqualTo
    EqualTo
    NotEqualTo
    IsNull
    IsNotNull
End Enum
#End Region
