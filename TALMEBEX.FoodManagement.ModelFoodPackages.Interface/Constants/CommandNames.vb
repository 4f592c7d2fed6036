' Reuses the infrastructure command names here, adding none of its own.
Namespace Constants
Public Class CommandNames
    Inherits Global.TALMEBEX.Infrastructure.[Interface].Constants.CommandNames

End Class
End Namespace
