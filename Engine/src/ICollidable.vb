''' <summary>
''' Declares a class with no members, so its instances carry no state or behavior.
''' </summary>
Public Class ICollidable

End Class
