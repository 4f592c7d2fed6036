Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities
Imports TALMEBEX.LoginController
Imports TALMEBEX.Services.FoodManagement


Namespace EntityTranslators
    ''' <summary>
    ''' Maps the whole food rules data set in both directions: the rules, the participant profiles
    ''' and the product categories, each live list beside its deleted list, element by element
    ''' through the translators registered with the translator service.
    ''' </summary>
    Public Class FoodRulesDatasetTranslator
        Inherits EntityMapperTranslator(Of cFoodRulesDatasetEntity, TALMEBEX.Services.FoodManagement.BusinessObjects.FoodRulesDatasetEntity)

#Region "Properties"

        ''' <summary>
        ''' Holds the session id sent with every outgoing dataset; until a constructor or the
        ''' property sets it, it keeps the Guid default, which GetSessionID treats as unset.
        ''' </summary>
        Dim _sessionId As Guid

        ''' <summary>
        ''' With this constructor the session id stays unset, so each BusinessToService call asks
        ''' the login service for it.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Passing a session id here lets translations skip the login service, unless the value
        ''' passed is itself Guid.Empty.
        ''' </summary>
        Public Sub New(sessionId As Guid)
            _sessionId = sessionId
        End Sub

        ''' <summary>
        ''' Setting Guid.Empty here restores the fallback to the login service on the next
        ''' translation.
        ''' </summary>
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
        ''' When no session id was supplied, the login service is asked for it on every call.
        ''' </summary>
        Private Function GetSessionID() As Guid
            Dim id As Guid = Guid.Empty
            ' A field never assigned matches this test, so the parameterless constructor always
            ' takes the service branch.
            If _sessionId.Equals(New Guid) OrElse _sessionId.Equals(Guid.Empty) Then
                ' A new LoginService is created on every call; none is kept between translations.
                Dim service As TALMEBEX.LoginController.Interface.Services.ILoginService = New TALMEBEX.LoginController.Services.LoginService
                id = service.GetSessionID
            Else
                id = _sessionId
            End If
            Return id
        End Function

        ''' <summary>
        ''' Every client list must be non-null, because ToArray is called on each one. Service
        ''' messages are not sent.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cFoodRulesDatasetEntity) As BusinessObjects.FoodRulesDatasetEntity

            ' The session id is resolved once per dataset, and each of the six lists goes through
            ' service.Translate, which hands every element to the translator for its type; a
            ' cFoodRule, for example, goes through FoodRuleTranslator, which stamps its audit
            ' fields and translates its nested profile and product lists.
            Return New BusinessObjects.FoodRulesDatasetEntity() With {.SessionID = GetSessionID(), _
                                                                     .FoodRuleList = service.Translate(Of BusinessObjects.FoodRule())(value.cFoodRuleList.ToArray), _
                                                                     .FoodRuleDeletedList = service.Translate(Of BusinessObjects.FoodRule())(value.cFoodRuleDeletedList.ToArray), _
                                                                     .ParticipantProfileList = service.Translate(Of BusinessObjects.ParticipantProfile())(value.cParticipantProfileList.ToArray), _
                                                                     .ParticipantProfileDeletedList = service.Translate(Of BusinessObjects.ParticipantProfile())(value.cParticipantProfileDeletedList.ToArray), _
                                                                     .ProductCategoryList = service.Translate(Of BusinessObjects.ProductCategory())(value.cProductCategoryList.ToArray), _
                                                                     .ProductCategoryDeletedList = service.Translate(Of BusinessObjects.ProductCategory())(value.cProductCategoryDeletedList.ToArray)}

        End Function

        ''' <summary>
        ''' Each array from the service is wrapped in a new ClientList.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As BusinessObjects.FoodRulesDatasetEntity) As cFoodRulesDatasetEntity

            ' The message strings need no translation, so the service array is wrapped in a
            ' ClientList as it is.
            Dim rules As New cFoodRulesDatasetEntity() With {
                                    .cServiceMessages = New Infrastructure.Interface.BusinessEntities.ClientList(Of String)(value.ServiceMessages)}

            ' FoodRuleTranslator's ServiceToBusiness handles each rule here, so this one call also
            ' rebuilds every rule's profile and product lists and their original values.
            Dim list As cFoodRule() = service.Translate(Of cFoodRule())(value.FoodRuleList)
            rules.cFoodRuleList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cFoodRule)(list)

            ' Deleted rules stay in a list of their own, apart from the live ones, so the next
            ' save can send them back separately.
            Dim deleted As cFoodRule() = service.Translate(Of cFoodRule())(value.FoodRuleDeletedList)
            rules.cFoodRuleDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cFoodRule)(deleted)

            ' Participant profiles and product categories follow the same pattern as the rules:
            ' one live list and one deleted list, each translated element by element.
            Dim pl As cParticipantProfile() = service.Translate(Of cParticipantProfile())(value.ParticipantProfileList)
            rules.cParticipantProfileList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantProfile)(pl)

            Dim pld As cParticipantProfile() = service.Translate(Of cParticipantProfile())(value.ParticipantProfileDeletedList)
            rules.cParticipantProfileDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantProfile)(pld)

            Dim pc As cProductCategory() = service.Translate(Of cProductCategory())(value.ProductCategoryList)
            rules.cProductCategoryList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cProductCategory)(pc)

            Dim pcd As cProductCategory() = service.Translate(Of cProductCategory())(value.ProductCategoryDeletedList)
            rules.cProductCategoryDeletedList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cProductCategory)(pcd)

            ' The result is a new client entity built from the service object's lists; the service
            ' object itself is not modified.
            Return rules

        End Function
    End Class
End Namespace
