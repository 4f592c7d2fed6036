' Stand-in for the host's cache configuration service (TALMEBEX.CacheConfigController): a plain
' stand-in, as the stand-in host caches no food rules.

Namespace TALMEBEX.CacheConfigController.Interface.Services
    Public Interface ICacheConfigService
        ''' <summary>Tells the host that the food rule data changed.</summary>
        Sub UpdateFoodRule()
    End Interface
End Namespace

Namespace TALMEBEX.CacheConfigController.Services
    Public Class CacheConfigService
        Implements TALMEBEX.CacheConfigController.Interface.Services.ICacheConfigService

        Public Sub UpdateFoodRule() Implements TALMEBEX.CacheConfigController.Interface.Services.ICacheConfigService.UpdateFoodRule
            ' Nothing is cached, so there is nothing to refresh.
        End Sub
    End Class
End Namespace
