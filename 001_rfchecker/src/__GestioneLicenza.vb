''' <summary>
''' Declares no members: nothing calls one.
''' </summary>
Public Class __GestioneLicenza

End Class
