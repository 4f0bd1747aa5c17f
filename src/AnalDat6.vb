Public Class AnalDat6

End Class
