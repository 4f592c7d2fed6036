' Stand-in for the host's food management view constants (TALMEBEX.FMViewModule.Constants).

Namespace TALMEBEX.FMViewModule.Constants
    Public Class WICConstants
        ''' <summary>
        ''' The package filter kept under the state key "ModelDatasetFilter". The package screen writes
        ''' CurrentRx or ExpiredRx and the profiles screen reads ActiveModels or InactiveModels: the same
        ''' filters, so they share values.
        ''' </summary>
        Public Enum ModelRxListType
            CurrentRx
            ExpiredRx
            AllRx
            ActiveModels = CurrentRx
            InactiveModels = ExpiredRx
        End Enum
    End Class
End Namespace
