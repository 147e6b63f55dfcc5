Namespace Production
''' <summary>
''' The kind of record a production work order template or batch is for, sent as @RecordTypeID.
''' </summary>
Public Enum RecordType As Integer
    Mark = 1
    Item = 2
End Enum
End Namespace
