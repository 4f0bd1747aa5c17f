Public Class Elem3Del1

End Class
