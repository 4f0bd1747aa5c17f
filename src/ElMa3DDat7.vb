Public Class ElMa3DDat7

End Class
