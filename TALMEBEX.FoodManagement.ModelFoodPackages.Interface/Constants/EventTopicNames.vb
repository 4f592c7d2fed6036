' Reuses the infrastructure event topic names here, adding none.
Namespace Constants
Public Class EventTopicNames
    Inherits Global.TALMEBEX.Infrastructure.[Interface].Constants.EventTopicNames

End Class
End Namespace
