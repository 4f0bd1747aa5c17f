Public Class MouseShift

End Class
