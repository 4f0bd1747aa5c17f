Public Class ElMa3DPos1

End Class
