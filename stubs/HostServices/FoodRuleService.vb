' Stand-in for the host's food rule service (TALMEBEX.FoodRuleController): the food categories with
' their dates, read from the FoodCategories element of stubs/SeedData.xml. Their IDs are the FC_ID of
' the server's product containers.
Imports System.Xml.Linq
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace TALMEBEX.FoodRuleController.Interface.BusinessEntities
    Public Class cFoodCategoryReadOnly
        Public Property ID As Guid
        Public Property CategoryNr As Byte
        Public Property Name As String
        Public Property EffectiveDtToUse As DateTimeOffset
        Public Property EndDtToUse As DateTimeOffset
    End Class
End Namespace

Namespace TALMEBEX.FoodRuleController.Interface.Services
    Public Interface IFoodRuleService
        Function GetFoodCategories(ByVal activeOnly As Boolean, ByVal forceReload As Boolean) As ClientList(Of cFoodCategoryReadOnly)
    End Interface
End Namespace

Namespace TALMEBEX.FoodRuleController.Services
    Public Class FoodRuleService
        Implements TALMEBEX.FoodRuleController.Interface.Services.IFoodRuleService

        Private ReadOnly _data As XDocument

        Public Sub New(ByVal data As XDocument)
            _data = data
        End Sub

        ''' <summary>
        ''' New objects on every call, sorted by category number. activeOnly keeps the categories active
        ''' today; forceReload changes nothing, as the stand-in keeps no cache.
        ''' </summary>
        Public Function GetFoodCategories(ByVal activeOnly As Boolean, ByVal forceReload As Boolean) As ClientList(Of cFoodCategoryReadOnly) Implements TALMEBEX.FoodRuleController.Interface.Services.IFoodRuleService.GetFoodCategories
            Dim categories = Global.Stubs.SeedData.ReadAll(Of cFoodCategoryReadOnly)(_data.Root.Element("FoodCategories"))
            Return New ClientList(Of cFoodCategoryReadOnly)(
                From c In categories
                Where Not activeOnly OrElse (c.EffectiveDtToUse.Date <= Today AndAlso Today <= c.EndDtToUse.Date)
                Order By c.CategoryNr)
        End Function
    End Class
End Namespace
