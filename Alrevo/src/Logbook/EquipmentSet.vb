' Declares only an empty parameterless constructor and carries no state.
Namespace Logbook
Public Class EquipmentSet

    Sub New()

    End Sub

End Class
End Namespace
