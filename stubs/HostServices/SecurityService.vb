' Stand-in for the host's security service (TALMEBEX.SecurityController): a plain stand-in that grants
' the signed-in user add, edit and delete on every screen.
Imports TALMEBEX.Infrastructure.Interface

Namespace TALMEBEX.SecurityController.Interface.Services
    Public Interface ISecurityService
        Function GetUnitPermission(ByVal viewName As String) As IUnitAccess
    End Interface
End Namespace

Namespace TALMEBEX.SecurityController.Services
    Public Class SecurityService
        Implements TALMEBEX.SecurityController.Interface.Services.ISecurityService

        Public Function GetUnitPermission(ByVal viewName As String) As IUnitAccess Implements TALMEBEX.SecurityController.Interface.Services.ISecurityService.GetUnitPermission
            Return New FullAccess()
        End Function

        Private Class FullAccess
            Implements IUnitAccess

            Public ReadOnly Property CanAdd As Boolean Implements IUnitAccess.CanAdd
                Get
                    Return True
                End Get
            End Property

            Public ReadOnly Property CanEdit As Boolean Implements IUnitAccess.CanEdit
                Get
                    Return True
                End Get
            End Property

            Public ReadOnly Property CanDelete As Boolean Implements IUnitAccess.CanDelete
                Get
                    Return True
                End Get
            End Property
        End Class
    End Class
End Namespace
