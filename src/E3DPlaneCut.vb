Public Class E3DPlaneCut

End Class
