Namespace Database.Base
''' <summary>
''' Explicit values run Insert 2, Update 1, Delete 0, so Delete is the default value.
''' </summary>
Public Enum TriggerEvent
    Insert = 2
    Update = 1
    Delete = 0
End Enum
End Namespace
