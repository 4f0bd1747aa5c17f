Public Class AnalDat8

End Class
