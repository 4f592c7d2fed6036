' Converts the aggregate model data set between cModelDatsetEntity and the service's
' ModelDatsetEntity by handing every contained list to the translator service. On the way out,
' BusinessToService stamps a session id from GetSessionID. It sends the model Rx entries, product
' container models and participant profiles, each alongside its matching deleted list. On the way
' in, ServiceToBusiness wraps the translated arrays and the service messages in ClientList
' collections, and the session id is not carried back to the client entity.
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities
Imports TALMEBEX.LoginController
Imports TALMEBEX.Services.FoodManagement


Namespace EntityTranslators
    Public Class ModelDatsetTranslator
        Inherits EntityMapperTranslator(Of cModelDatsetEntity, TALMEBEX.Services.FoodManagement.BusinessObjects.ModelDatsetEntity)

#Region "Properties"

        ''' <summary>
        ''' Session id sent with each outgoing data set. While it holds Guid.Empty, GetSessionID
        ''' fetches one from LoginService instead.
        ''' </summary>
        Dim _sessionId As Guid

        Public Sub New()

        End Sub
        Public Sub New(sessionId As Guid)
            _sessionId = sessionId
        End Sub

        Public Overridable Property SessionID As Guid
            Get
                Return _sessionId
            End Get
            Set(value As Guid)
                _sessionId = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Returns the preset id or, when it is unset, asks a newly created LoginService on each
        ''' call. A fetched id is not kept in _sessionId.
        ''' </summary>
        Private Function GetSessionID() As Guid
            Dim id As Guid = Guid.Empty
            If _sessionId.Equals(New Guid) OrElse _sessionId.Equals(Guid.Empty) Then
                Dim service As TALMEBEX.LoginController.Interface.Services.ILoginService = New TALMEBEX.LoginController.Services.LoginService
                id = service.GetSessionID
            Else
                id = _sessionId
            End If
            Return id
        End Function

        ''' <summary>
        ''' Each list and its deleted counterpart are converted to arrays and translated separately,
        ''' so the service receives removed rows beside the current ones.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cModelDatsetEntity) As BusinessObjects.ModelDatsetEntity

            Return New BusinessObjects.ModelDatsetEntity() With {.SessionID = GetSessionID(), _
                                                                 .ModelRxList = service.Translate(Of BusinessObjects.ModelRx())(value.cModelRxList.ToArray), _
                                                                 .ModelRxDeletedList = service.Translate(Of BusinessObjects.ModelRx())(value.cModelRxDeletedList.ToArray), _
                                                                 .ProdContainerModelList = service.Translate(Of BusinessObjects.ProdContainerModel())(value.cProdContainerModelList.ToArray), _
                                                                 .ProdContainerModelDeletedList = service.Translate(Of BusinessObjects.ProdContainerModel())(value.cProdContainerModelDeletedList.ToArray), _
                                                                 .ParticipantProfileList = service.Translate(Of BusinessObjects.ParticipantProfile())(value.cParticipantProfileList.ToArray), _
                                                                 .ParticipantProfileDeletedList = service.Translate(Of BusinessObjects.ParticipantProfile())(value.cParticipantProfileDeletedList.ToArray)}

        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As BusinessObjects.ModelDatsetEntity) As cModelDatsetEntity

            ' Service messages are copied into a ClientList so that they reach the client together
            ' with the entity.
            Dim model As New cModelDatsetEntity() With {
                                    .cServiceMessages = New Infrastructure.Interface.BusinessEntities.ClientList(Of String)(value.ServiceMessages)}

            ' The service translates each array element by element, and the result is then wrapped
            ' in a ClientList. The active and deleted pairs follow the same order as in
            ' BusinessToService.
            Dim list As cModelRx() = service.Translate(Of cModelRx())(value.ModelRxList)
            model.cModelRxList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cModelRx)(list)

            Dim deleted As cModelRx() = service.Translate(Of cModelRx())(value.ModelRxDeletedList)
            model.cModelRxDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cModelRx)(deleted)

            Dim cont As cProdContainerModel() = service.Translate(Of cProdContainerModel())(value.ProdContainerModelList)
            model.cProdContainerModelList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cProdContainerModel)(cont)

            Dim contd As cProdContainerModel() = service.Translate(Of cProdContainerModel())(value.ProdContainerModelDeletedList)
            model.cProdContainerModelDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cProdContainerModel)(contd)

            Dim pl As cParticipantProfile() = service.Translate(Of cParticipantProfile())(value.ParticipantProfileList)
            model.cParticipantProfileList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantProfile)(pl)

            Dim pld As cParticipantProfile() = service.Translate(Of cParticipantProfile())(value.ParticipantProfileDeletedList)
            model.cParticipantProfileDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantProfile)(pld)

            Return model

        End Function
    End Class
End Namespace
