Namespace BusinessEntities
Partial Public Class cModProdContainer

#Region " Persisted Properties (Used to persist/load this object) "

    Private _ID As Guid
    Public Overridable Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property

    Private _MRx_ID As Guid
    Public Overridable Property MRx_ID() As Guid
        Get
            Return _MRx_ID
        End Get
        Set(ByVal Value As Guid)
            _MRx_ID = Value
        End Set
    End Property

    Private _PCon_ID As Guid
    Public Overridable Property PCon_ID() As Guid
        Get
            Return _PCon_ID
        End Get
        Set(ByVal Value As Guid)
            _PCon_ID = Value
        End Set
    End Property

    Private _OddEvenCd As String
    Public Overridable Property OddEvenCd() As String
        Get
            Return _OddEvenCd
        End Get
        Set(ByVal Value As String)
            _OddEvenCd = Value
        End Set
    End Property

    Private _InsertStfpID As Guid
    Public Overridable Property InsertStfpID() As Guid
        Get
            Return _InsertStfpID
        End Get
        Set(ByVal Value As Guid)
            _InsertStfpID = Value
        End Set
    End Property

    Private _InsertDt As Date
    Public Overridable Property InsertDt() As Date
        Get
            Return _InsertDt
        End Get
        Set(ByVal Value As Date)
            _InsertDt = Value
        End Set
    End Property

    Private _ModifyStfpID As Guid
    Public Overridable Property ModifyStfpID() As Guid
        Get
            Return _ModifyStfpID
        End Get
        Set(ByVal Value As Guid)
            _ModifyStfpID = Value
        End Set
    End Property

    Private _ModifyDt As Date
    Public Overridable Property ModifyDt() As Date
        Get
            Return _ModifyDt
        End Get
        Set(ByVal Value As Date)
            _ModifyDt = Value
        End Set
    End Property

    Private _StartFINr As Byte?
    Public Overridable Property StartFINr() As Byte?
        Get
            Return _StartFINr
        End Get
        Set(ByVal Value As Byte?)
            _StartFINr = Value
        End Set
    End Property

    Private _FullItemQt As Decimal
    Public Overridable Property FullItemQt() As Decimal
        Get
            Return _FullItemQt
        End Get
        Set(ByVal Value As Decimal)
            _FullItemQt = Value
        End Set
    End Property

    Private _Partial2ItemQt As Decimal
    Public Overridable Property Partial2ItemQt() As Decimal
        Get
            Return _Partial2ItemQt
        End Get
        Set(ByVal Value As Decimal)
            _Partial2ItemQt = Value
        End Set
    End Property

    Private _Partial1ItemQt As Decimal
    Public Overridable Property Partial1ItemQt() As Decimal
        Get
            Return _Partial1ItemQt
        End Get
        Set(ByVal Value As Decimal)
            _Partial1ItemQt = Value
        End Set
    End Property

#End Region

#Region " Non-persisted Properties (Used by the BCL, not persisted) "

    Public Overridable Function CheckIfSaveNeeded() As Boolean
        Return (Me.isNew OrElse Me.isChanged)
    End Function

    Public Overridable Function RemoveUnchanged() As Boolean
        Return Not (Me.isNew OrElse Me.isChanged)
    End Function

    Public Overridable Function CloneMe() As cModProdContainer
        Return New cModProdContainer() With {.ID = _ID, _
                                                 .MRx_ID = _MRx_ID, _
                                                 .PCon_ID = _PCon_ID, _
                                                 .OddEvenCd = _OddEvenCd, _
                                                 .InsertStfpID = _InsertStfpID, _
                                                 .InsertDt = _InsertDt, _
                                                 .ModifyStfpID = _ModifyStfpID, _
                                                 .ModifyDt = _ModifyDt, _
                                                 .StartFINr = _StartFINr, _
                                                 .FullItemQt = _FullItemQt, _
                                                 .Partial2ItemQt = _Partial2ItemQt, _
                                                 .Partial1ItemQt = _Partial1ItemQt}
    End Function

#End Region

End Class
End Namespace
