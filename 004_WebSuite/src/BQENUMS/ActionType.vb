Namespace BQENUMS
    ''' <summary>
    ''' Operation IDs that ChangeIDHistory records (gp_ChangeIDHistoryAddRecord), written from their
    ''' callers: an ID change is 0 (ChangeID, ClientMerge) and a delete 1 (every page that deletes);
    ''' an update (NotificationSubscribers) takes the next number.
    ''' </summary>
    Public Enum ActionType
        ChangeID = 0
        Delete = 1
        Update = 2
    End Enum
End Namespace
