' Selects which part of an item a mapping carries, including single date-time fields.
Namespace Mapping
Public Enum ConnectedProperties
    Value
    Quality
    Timestamp
    Year
    Month
    Day
    Hour
    Minute
    Second
    Millisecond
End Enum
End Namespace
