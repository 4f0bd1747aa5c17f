Public Class ElMa3DDraw1

End Class
