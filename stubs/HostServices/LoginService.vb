' Stand-in for the host's sign-in service (TALMEBEX.LoginController): a plain stand-in, not a sign-in.

Namespace TALMEBEX.LoginController.Interface.Services
    Public Interface ILoginService
        Function GetStfpID() As Guid
        Function GetSessionID() As Guid
        Function GetUserNames() As Dictionary(Of Guid, String)
    End Interface
End Namespace

Namespace TALMEBEX.LoginController.Services
    Public Class LoginService
        Implements TALMEBEX.LoginController.Interface.Services.ILoginService

        Public Function GetStfpID() As Guid Implements TALMEBEX.LoginController.Interface.Services.ILoginService.GetStfpID
            Throw New NotImplementedException()
        End Function

        Public Function GetSessionID() As Guid Implements TALMEBEX.LoginController.Interface.Services.ILoginService.GetSessionID
            Throw New NotImplementedException()
        End Function

        Public Function GetUserNames() As Dictionary(Of Guid, String) Implements TALMEBEX.LoginController.Interface.Services.ILoginService.GetUserNames
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
