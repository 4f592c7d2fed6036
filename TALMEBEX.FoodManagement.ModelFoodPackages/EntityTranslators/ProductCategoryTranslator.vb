Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Services.FoodManagement.BusinessObjects
Imports TALMEBEX.Services.Base.BusinessObjects
Imports TALMEBEX.FoodManagement.ModelFoodPackages.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Library
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services

Namespace EntityTranslators
    ''' <summary>
    ''' Entity Translator from Business client entity to service entity
    ''' </summary>
    Public Class ProductCategoryTranslator
        Inherits EntityMapperTranslator(Of cProductCategory, ProductCategory)

#Region " Constructors "

        ''' <summary>
        ''' Default construtor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Constructor that can define the values for the StfpID and other services values.
        ''' </summary>
        ''' <param name="stfpId">Identifier of the stfp that will be used as default value</param>
        ''' <param name="users">Dictionary of userId and userName to be used as default values</param>
        ''' <remarks>Some businees rules need this values as default values</remarks>
        Public Sub New(ByVal stfpId As Guid, ByVal users As Dictionary(Of Guid, String))
            ' An empty stfpId or a Nothing users dictionary makes the lookups fall back to
            ' LoginService.
            _stfpId = stfpId
            _users = users
        End Sub

#End Region

#Region " Properties "

        Private _stfpId As Guid
        ''' <summary>
        ''' Get or set the logged user stfp
        ''' </summary>
        ''' <value>Stfp identifier</value>
        ''' <remarks>Default value to use in some business rules</remarks>
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property

        ''' <summary>
        ''' Get logged user stfpID.
        ''' </summary>
        ''' <returns>Stfp identifier</returns>
        ''' <remarks></remarks>
        Private Function GetStfpID() As Guid
            ' An empty _stfpId is never replaced here, so each call in that state queries
            ' LoginService.
            Dim returnValue As Guid = Nothing
            If _stfpId.Equals(Nothing) OrElse _stfpId.Equals(Guid.Empty) Then
                Dim loginService As ILoginService = New LoginService
                returnValue = loginService.GetStfpID
            Else
                returnValue = _stfpId
            End If
            Return returnValue
        End Function

        Private _users As Dictionary(Of Guid, String)
        ''' <summary>
        ''' Return the UserName for the received ID.
        ''' </summary>
        ''' <param name="id">Identifier of the user that want to get the UserName.</param>
        ''' <returns>UserName</returns>
        ''' <remarks></remarks>
        Private Function GetUserName(ByVal id As Guid) As String
            ' Names are loaded once and cached. A Nothing result is retried on the next call, and
            ' an unknown id gives an empty string.
            Dim returnValue As String = String.Empty
            If _users Is Nothing Then
                Dim loginService As ILoginService = New LoginService
                _users = loginService.GetUserNames()
            End If
            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                returnValue = _users(id)
            End If
            Return returnValue
        End Function

#End Region

#Region " Methods "

        ''' <summary>
        ''' Convert the <see cref="cProductCategory">business object</see> on a <see cref="ProductCategory">service object</see>
        ''' </summary>
        ''' <param name="service">service whit the translators implemented</param>
        ''' <param name="value"><see cref="cProductCategory">business object</see> to be converted</param>
        ''' <returns>Converted client entity to service entity</returns>
        ''' <remarks></remarks>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, ByVal value As cProductCategory) As ProductCategory
            ' Only the flags and the five category fields are sent. No audit stamps are set for
            ' categories.
            Dim returnValue As New ProductCategory
            returnValue.isNew = value.isNew
            returnValue.isChanged = value.isChanged

            returnValue.ID = value.ID
            returnValue.FC_ID = value.FC_ID
            returnValue.Name = value.Name
            returnValue.SubCategoryNr = value.SubCategoryNr
            returnValue.CategoryNr = value.CategoryNr
            Return returnValue

        End Function

        ''' <summary>
        ''' Convert the <see cref="ProductCategory">service object</see> on a <see cref="cProductCategory">business object</see> 
        ''' </summary>
        ''' <param name="service">Service whit the translators implemented</param>
        ''' <param name="value"><see cref="ProductCategory">service object</see> to be converted</param>
        ''' <returns>Converted service object to business entity</returns>
        ''' <remarks></remarks>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, ByVal value As ProductCategory) As cProductCategory
            ' Each field is stored in OriginalValues under its property name. These are the
            ' baseline for change tracking.
            Dim returnValue As New cProductCategory

            ' Clear first so the baseline holds only what this load records.
            returnValue.OriginalValues.Clear()
            returnValue.ID = value.ID
            returnValue.OriginalValues.Add("ID", value.ID)
            returnValue.FC_ID = value.FC_ID
            returnValue.OriginalValues.Add("FC_ID", value.FC_ID)
            returnValue.Name = value.Name
            returnValue.OriginalValues.Add("Name", value.Name)
            returnValue.SubCategoryNr = value.SubCategoryNr
            returnValue.OriginalValues.Add("SubCategoryNr", value.SubCategoryNr)
            returnValue.CategoryNr = value.CategoryNr
            returnValue.OriginalValues.Add("CategoryNr", value.CategoryNr)

            Return returnValue

        End Function

#End Region

    End Class
End Namespace
