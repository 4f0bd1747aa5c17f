Public Class ElMa3DCalc

End Class
