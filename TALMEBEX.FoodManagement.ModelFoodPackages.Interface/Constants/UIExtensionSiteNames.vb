' Reuses the infrastructure UI extension site names here, adding none.
Namespace Constants
Public Class UIExtensionSiteNames
    Inherits Global.TALMEBEX.Infrastructure.[Interface].Constants.UIExtensionSiteNames

End Class
End Namespace
