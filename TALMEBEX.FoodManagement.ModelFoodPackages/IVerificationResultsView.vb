Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.HelperClasses

''' <summary>
''' View contract for the verification results screen: it shows the results of a verification.
''' </summary>
Public Interface IVerificationResultsView

    Sub DisplayValidationResults(ByRef models As ClientList(Of ModelVerifyResults))

End Interface
