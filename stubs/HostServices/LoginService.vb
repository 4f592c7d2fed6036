' Stand-in for the host's sign-in service (TALMEBEX.LoginController): a plain stand-in, not a sign-in.
' The staff ID, session ID and user names come from the Login element of stubs/SeedData.xml.
Imports System.Xml.Linq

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

        Private ReadOnly _login As XElement

        Public Sub New()
            Me.New(Global.Stubs.SeedData.Load())
        End Sub

        Public Sub New(ByVal data As XDocument)
            _login = data.Root.Element("Login")
        End Sub

        Public Function GetStfpID() As Guid Implements TALMEBEX.LoginController.Interface.Services.ILoginService.GetStfpID
            Return New Guid(_login.@StaffID)
        End Function

        Public Function GetSessionID() As Guid Implements TALMEBEX.LoginController.Interface.Services.ILoginService.GetSessionID
            Return New Guid(_login.@SessionID)
        End Function

        Public Function GetUserNames() As Dictionary(Of Guid, String) Implements TALMEBEX.LoginController.Interface.Services.ILoginService.GetUserNames
            Return _login.Elements("User").ToDictionary(Function(user) New Guid(user.@ID), Function(user) user.@Name)
        End Function
    End Class
End Namespace
