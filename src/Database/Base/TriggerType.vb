Namespace Database.Base
''' <summary>
''' Before is 1 and After is 0, so an unset value means After.
''' </summary>
Public Enum TriggerType
    Before = 1
    After = 0
End Enum
End Namespace
