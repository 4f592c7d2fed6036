Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities

''' <summary>
''' Contract for the model food package view. Presenters drive binding, read-only state and save or
''' close preparation through it.
''' </summary>
Public Interface IModelFoodPackageView

    ' this method is used to display our bound object in the view
    Sub BindData()

    'Rebind the current UserControl.
    Sub BindData(ByVal item As Guid)

    ''' <summary>
    ''' Rebinds to the record at the given position.
    ''' </summary>
    Sub BindData(ByVal pos As Integer)

    ' view will implememnt control to make it read only/not read only using this method
    Sub MakeReadOnly(ByVal value As Boolean)

    ReadOnly Property CurrentBoundItem() As cModelRx
    ReadOnly Property CurrentBoundFood() As cModProdContainer
    ReadOnly Property EffectiveDate() As DateTime

    Sub SetFocus()

    Sub PrepareToSave()

    Sub PrepareToClose()

End Interface
