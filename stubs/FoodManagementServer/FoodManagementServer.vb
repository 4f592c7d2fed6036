' Stand-in for the food management server behind IFoodManagementProxyService: an in-process server
' that keeps its data in memory, loaded once from the Server element of stubs/SeedData.xml.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Linq
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.Services.FoodManagement.BusinessObjects

Namespace TALMEBEX.FoodManagementProxyService
    ''' <summary>
    ''' Hands out copies only, so a client never changes the stored rows by reference. SaveModels applies
    ''' each level of what it is sent: rows flagged isNew are inserted with their children, rows flagged
    ''' isChanged get the sent values, rows in a deleted list are removed, and the children of every sent
    ''' row are applied the same way.
    ''' </summary>
    Public Class FoodManagementServer
        Implements IFoodManagementProxyService

        Private ReadOnly _models As List(Of ModelRx)
        Private ReadOnly _containers As List(Of ProdContainerModel)
        Private ReadOnly _profiles As List(Of ParticipantProfile)
        Private ReadOnly _rules As List(Of FoodRule)
        Private ReadOnly _productCategories As List(Of ProductCategory)

        Public Sub New()
            Me.New(Global.Stubs.SeedData.Load())
        End Sub

        Public Sub New(ByVal seed As XDocument)
            Dim server As XElement = seed.Root.Element("Server")
            _models = Global.Stubs.SeedData.ReadAll(Of ModelRx)(server)
            _containers = Global.Stubs.SeedData.ReadAll(Of ProdContainerModel)(server)
            _profiles = Global.Stubs.SeedData.ReadAll(Of ParticipantProfile)(server)
            _rules = Global.Stubs.SeedData.ReadAll(Of FoodRule)(server)
            _productCategories = Global.Stubs.SeedData.ReadAll(Of ProductCategory)(server)
        End Sub

        Public Function GetModels() As ModelDatsetEntity Implements IFoodManagementProxyService.GetModels
            Return New ModelDatsetEntity With {
                .ModelRxList = Copy(_models.ToArray()),
                .ProdContainerModelList = Copy(_containers.ToArray()),
                .ParticipantProfileList = Copy(_profiles.ToArray())}
        End Function

        Public Function SaveModels(ByVal data As ModelDatsetEntity) As ModelDatsetEntity Implements IFoodManagementProxyService.SaveModels
            Apply(_models, data.ModelRxList, data.ModelRxDeletedList, AddressOf ApplyModelChildren)
            Apply(_containers, data.ProdContainerModelList, data.ProdContainerModelDeletedList, AddressOf ApplyContainerChildren)
            Apply(Of ParticipantProfile)(_profiles, data.ParticipantProfileList, data.ParticipantProfileDeletedList, Nothing)
            Return GetModels()
        End Function

        Public Function GetFoodRules() As FoodRulesDatasetEntity Implements IFoodManagementProxyService.GetFoodRules
            Return New FoodRulesDatasetEntity With {
                .FoodRuleList = Copy(_rules.ToArray()),
                .ParticipantProfileList = Copy(_profiles.ToArray()),
                .ProductCategoryList = Copy(_productCategories.ToArray())}
        End Function

        Private Shared Sub ApplyModelChildren(ByVal stored As ModelRx, ByVal sent As ModelRx)
            stored.ModRXPartProfileList = Applied(stored.ModRXPartProfileList, sent.ModRXPartProfileList, sent.ModRXPartProfileDeletedList, Nothing)
            stored.ModProdContainerList = Applied(stored.ModProdContainerList, sent.ModProdContainerList, sent.ModProdContainerDeletedList, Nothing)
        End Sub

        Private Shared Sub ApplyContainerChildren(ByVal stored As ProdContainerModel, ByVal sent As ProdContainerModel)
            stored.FIRebateRateModelList = Applied(stored.FIRebateRateModelList, sent.FIRebateRateModelList, sent.FIRebateRateModelDeletedList, Nothing)
            stored.DetailProductModelList = Applied(stored.DetailProductModelList, sent.DetailProductModelList, sent.DetailProductModelDeletedList, AddressOf ApplyDetailProductChildren)
        End Sub

        Private Shared Sub ApplyDetailProductChildren(ByVal stored As DetailProductModel, ByVal sent As DetailProductModel)
            stored.UPCRebateRateModelList = Applied(stored.UPCRebateRateModelList, sent.UPCRebateRateModelList, sent.UPCRebateRateModelDeletedList, Nothing)
        End Sub

        Private Shared Function Applied(Of T As ServiceBusinessObject)(ByVal stored As T(), ByVal sent As T(), ByVal deleted As T(), ByVal children As Action(Of T, T)) As T()
            Dim rows As List(Of T) = stored.ToList()
            Apply(rows, sent, deleted, children)
            Return rows.ToArray()
        End Function

        Private Shared Sub Apply(Of T As ServiceBusinessObject)(ByVal stored As List(Of T), ByVal sent As T(), ByVal deleted As T(), ByVal children As Action(Of T, T))
            For Each row As T In deleted
                stored.RemoveAll(Function(s) IdOf(s) = IdOf(row))
            Next
            For Each row As T In sent
                If row.isNew Then
                    Dim inserted As T = Copy(row)
                    ClearFlags(inserted)
                    stored.Add(inserted)
                Else
                    Dim target As T = stored.Find(Function(s) IdOf(s) = IdOf(row))
                    If row.isChanged Then
                        ' The row's own values; its child lists are applied below.
                        For Each prop As PropertyInfo In GetType(T).GetProperties(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                            If Not prop.PropertyType.IsArray Then prop.SetValue(target, prop.GetValue(row, Nothing), Nothing)
                        Next
                    End If
                    If children IsNot Nothing Then children(target, row)
                End If
            Next
        End Sub

        Private Shared Function IdOf(ByVal row As Object) As Guid
            Return CType(row.GetType().GetProperty("ID").GetValue(row, Nothing), Guid)
        End Function

        ''' <summary>Stored rows are neither new nor changed, down to their children.</summary>
        Private Shared Sub ClearFlags(ByVal row As ServiceBusinessObject)
            row.isNew = False
            row.isChanged = False
            For Each prop As PropertyInfo In row.GetType().GetProperties()
                If prop.PropertyType.IsArray AndAlso GetType(ServiceBusinessObject).IsAssignableFrom(prop.PropertyType.GetElementType()) Then
                    For Each child As ServiceBusinessObject In CType(prop.GetValue(row, Nothing), Array)
                        ClearFlags(child)
                    Next
                End If
            Next
        End Sub

        ''' <summary>A deep copy (the data objects are serializable).</summary>
        Private Shared Function Copy(Of T)(ByVal value As T) As T
            Dim formatter As New BinaryFormatter()
            Using buffer As New MemoryStream()
                formatter.Serialize(buffer, value)
                buffer.Position = 0
                Return CType(formatter.Deserialize(buffer), T)
            End Using
        End Function

    End Class
End Namespace
