''' <summary>
''' Declares two nested enums: a byte-sized change status with many alias names, and a Long-backed
''' day set.
''' </summary>
Public Class Enumerator
    ''' <summary>
    ''' Values follow declaration order: NoAction 0, Insert 1, Update 2, Delete 3.
    ''' </summary>
    Enum StatusType As Byte
        NoAction 'None
        Insert
        Update
        Delete
        ''' <summary>
        ''' Each alias shares its target's value, so Add and Insert both equal 1 and compare as
        ''' equal.
        ''' </summary>
        Add = Insert
        Create = Insert
        [New] = Insert
        NewItem = Insert
        NewRegister = Insert
        Edit = Update
        Modify = Update
        UpdateItem = Update
        Remove = Delete
        DeleteItem = Delete
        None = NoAction
        NoChanged = NoAction
        Obtain = NoAction
        getItem = NoAction
        Read = NoAction
        [Select] = NoAction
    End Enum

    Enum Day As Long
        ''' <summary>
        ''' Values run from 41 to 46; casting any other Long gives an unnamed Day value, not an
        ''' error.
        ''' </summary>
        Lunes = 41
        Martes = 42
        Miercoles = 43
        Jueves = 44
        Viernes = 45
        Sabado = 46
    End Enum
End Class
