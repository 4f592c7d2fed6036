' Holds one record that ties a product key, Prod_ID, to a rule key, FDR_ID, with a decimal
' NutritionalEqNr and both insert and modify audit fields. It is serializable and marked for
' self-validation. The properties pass straight through to private fields and do no tracking, so
' whether the record must be saved comes from the base class's isNew and isChanged flags.
' CheckIfSaveNeeded and RemoveUnchanged always return opposite values, and CloneMe copies all
' eight fields into a new instance.
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace BusinessEntities


    <Serializable(), Microsoft.Practices.EnterpriseLibrary.Validation.Validators.HasSelfValidation()> _
    Public Class cFoodRuleProd : Inherits cWICBusinessObject


#Region " Private Class Members "

        Private _ID As Guid
        Private _FDR_ID As Guid
        Private _Prod_ID As Guid
        ''' <summary>
        ''' Decimal keeps NutritionalEqNr exact in base ten, so a value such as 0.1 is stored and
        ''' cloned without binary rounding.
        ''' </summary>
        Private _NutritionalEqNr As Decimal
        Private _InsertStfpID As Guid
        Private _InsertDt As Date
        ''' <summary>
        ''' Until a caller sets them, the modify pair holds Guid.Empty and Date.MinValue, because
        ''' nothing in this class fills them in.
        ''' </summary>
        Private _ModifyStfpID As Guid
        Private _ModifyDt As Date


#End Region

#Region " Properties "

        Public Overridable Property ID() As Guid
            Get
                Return _ID
            End Get
            Set(ByVal value As Guid)
                _ID = value
            End Set
        End Property

        Public Overridable Property FDR_ID() As Guid
            Get
                Return _FDR_ID
            End Get
            Set(ByVal value As Guid)
                _FDR_ID = value
            End Set
        End Property

        Public Overridable Property Prod_ID() As Guid
            Get
                Return _Prod_ID
            End Get
            Set(ByVal value As Guid)
                _Prod_ID = value
            End Set
        End Property

        Public Overridable Property NutritionalEqNr() As Decimal
            Get
                Return _NutritionalEqNr
            End Get
            Set(ByVal value As Decimal)
                _NutritionalEqNr = value
            End Set
        End Property

        Public Overridable Property InsertStfpID() As Guid
            Get
                Return _InsertStfpID
            End Get
            Set(ByVal value As Guid)
                _InsertStfpID = value
            End Set
        End Property

        Public Overridable Property InsertDt() As Date
            Get
                Return _InsertDt
            End Get
            Set(ByVal value As Date)
                _InsertDt = value
            End Set
        End Property

        Public Overridable Property ModifyStfpID() As Guid
            Get
                Return _ModifyStfpID
            End Get
            Set(ByVal value As Guid)
                _ModifyStfpID = value
            End Set
        End Property

        Public Overridable Property ModifyDt() As Date
            Get
                Return _ModifyDt
            End Get
            Set(ByVal value As Date)
                _ModifyDt = value
            End Set
        End Property


#End Region

#Region " Methods "

        ''' <summary>
        ''' Determines if the EM needs to be saved. 
        ''' </summary>
        Public Overridable Function CheckIfSaveNeeded() As Boolean
            Return MyBase.isNew OrElse MyBase.isChanged
        End Function

        Public Overridable Function RemoveUnchanged() As Boolean
            ' Negates the same test that CheckIfSaveNeeded uses, so in any state exactly one of
            ' the two returns True.
            Return Not (MyBase.isNew OrElse MyBase.isChanged)
        End Function

        Public Overridable Function CloneMe() As cFoodRuleProd

            ' Only the eight values below reach the copy, and the new instance keeps its own
            ' base-class isNew and isChanged state. Every value is a value type or an immutable
            ' String, so editing the clone never alters the source.
            Dim objClone As New cFoodRuleProd

            With objClone
                .ID = Me._ID
                .FDR_ID = Me._FDR_ID
                .Prod_ID = Me._Prod_ID
                .NutritionalEqNr = Me._NutritionalEqNr
                .InsertStfpID = Me._InsertStfpID
                .InsertDt = Me._InsertDt
                .ModifyStfpID = Me._ModifyStfpID
                .ModifyDt = Me._ModifyDt
            End With

            Return objClone

        End Function

#End Region

    End Class

End Namespace
