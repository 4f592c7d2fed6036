' Reuses the infrastructure workspace names here, adding none of its own.
Namespace Constants
Public Class WorkspaceNames
    Inherits Global.TALMEBEX.Infrastructure.[Interface].Constants.WorkspaceNames

End Class
End Namespace
