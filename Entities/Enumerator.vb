Public Class Enumerator
    ''' <summary>
    ''' Same numbers as DAL.Enumerator.StatusType: Nothing and NoAction 0, Add and Insert 1, Edit and
    ''' Update 2, Delete 3.
    ''' </summary>
    Enum StatusType As Byte
        NoAction
        Insert
        Update
        Delete
        [Nothing] = NoAction
        Add = Insert
        Edit = Update
    End Enum
End Class
