Namespace BQENUMS
    ''' <summary>
    ''' The operation that a ChangeIDHistory row records (its OperationID), written from its caller:
    ''' the simple time card logs a deleted time entry as the other time pages do, with 1.
    ''' </summary>
    Public Enum ChangeIDType
        TimeEntryID = 1
    End Enum
End Namespace
