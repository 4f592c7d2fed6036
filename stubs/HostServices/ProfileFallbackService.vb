' Stand-in for the host's profile fallback service (TALMEBEX.ProfileFallbackController): the fallback
' age ranges of participant profiles, read from the ProfileFallbacks element of stubs/SeedData.xml.
Imports System.Xml.Linq

Namespace TALMEBEX.ProfileFallbackController.Interface.Services
    Public Interface IProfileFallbackService
        ''' <summary>Maps a profile's (minimum, maximum) age in months to the ages of its fallback profile.</summary>
        Function GetProfileFallbacks() As Dictionary(Of (Integer, Integer), (Integer, Integer))
    End Interface
End Namespace

Namespace TALMEBEX.ProfileFallbackController.Services
    Public Class ProfileFallbackService
        Implements TALMEBEX.ProfileFallbackController.Interface.Services.IProfileFallbackService

        Private ReadOnly _data As XDocument

        Public Sub New(ByVal data As XDocument)
            _data = data
        End Sub

        Public Function GetProfileFallbacks() As Dictionary(Of (Integer, Integer), (Integer, Integer)) Implements TALMEBEX.ProfileFallbackController.Interface.Services.IProfileFallbackService.GetProfileFallbacks
            Return _data.Root.Element("ProfileFallbacks").Elements("ProfileFallback").ToDictionary(
                Function(e) (CInt(e.@MinAgeMoNr), CInt(e.@MaxAgeMoNr)),
                Function(e) (CInt(e.@FallbackMinAgeMoNr), CInt(e.@FallbackMaxAgeMoNr)))
        End Function
    End Class
End Namespace
