''' <summary>
''' State of a file or catalog; Unknown is the not verified state
''' </summary>
Public Enum FileStatusType
    Unknown
    Initialized
    Same
    Different
    Missing
    Extra
    Dirty
End Enum

''' <summary>
''' Outcome of comparing two file records
''' </summary>
Public Enum FileCompResultType
    SourceNotInitialized
    DestNotInitialized
    NotComparable
    Identical
    DestDifferentPath
    SourceDifferentPath
    DestDateLater
    DestSizeLarger
    DestSizeSmaller
End Enum

Public Enum CatalogType
    Source
End Enum

Public Enum CatalogStorageType
    Xml
    Binary
End Enum

Public Enum TimerType
    Active
    Failed
    Paused
    Retry
    TimedOutBusy
End Enum
