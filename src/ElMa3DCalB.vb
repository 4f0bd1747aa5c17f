Public Class ElMa3DCalB

End Class
