' Describes a participant profile by type code, special-diet and multiples flags, an optional age
' range in months and audit stamps, and builds readable labels from those values.
' ProfileConcatenation computes its label on each read from the current fields. DisplayName and
' DisplayNameSelected instead store text decorated at set time, so they must be set after the
' flags and ages they read. DisplayNameSelected is derived from DisplayName and reset whenever
' DisplayName is set. CloneMe copies only the stored record fields, and the save checks use the
' inherited isNew and isChanged flags.
Imports System
Imports TALMEBEX.Infrastructure.[Interface].BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators

Namespace BusinessEntities

    <Serializable()>
    <HasSelfValidation()>
    Public Class cParticipantProfile
        Inherits cWICBusinessObject

        Private _partTypeCodeDescription As String
        ''' <summary>
        ''' Starting at "" rather than Nothing lets DisplayNameSelected build on an empty base
        ''' before DisplayName is ever set.
        ''' </summary>
        Private _displayName As String = ""
        Private _displayNameSelected As String = ""

        Private _ID As System.Guid
        Private _ParticipantTypeCd As String
        Private _SpecialDietIn As Boolean
        Private _MultiplesIn As Boolean
        ''' <summary>
        ''' Nullable Byte, so an age bound is either absent or in the range 0 to 255 months.
        ''' </summary>
        Private _MinAgeMoNr As System.Nullable(Of Byte)
        Private _MaxAgeMoNr As System.Nullable(Of Byte)
        Private _FoodPackageSwitchIn As Boolean
        Private _Status As String
        Private _ModifyStfpID As System.Guid
        Private _ModifyDt As System.DateTime
        Private _InsertStfpID As System.Guid
        Private _InsertDt As System.DateTime
        Private _BFLevelCd As String
        Private _CombineAverageIn As Boolean

        Public Property PartTypeCodeDescription As String
            Get
                Return _partTypeCodeDescription
            End Get
            Set(ByVal value As String)

                _partTypeCodeDescription = value

            End Set
        End Property

        Public ReadOnly Property ProfileConcatenation() As String
            Get
                Return ProfileConcatenationProcess()
            End Get
        End Property

        ''' <summary>
        ''' Starts from PartTypeCodeDescription and appends a suffix for each set flag, then the age
        ''' range. For example, "Infant" with SpecialDietIn True, MultiplesIn False, MinAgeMoNr 0
        ''' and MaxAgeMoNr 5 gives "Infant - Special Diet - 0 to 5 months".
        ''' </summary>
        Private Function ProfileConcatenationProcess() As String

            Dim newValue As String = _partTypeCodeDescription

            If _SpecialDietIn Then
                newValue = newValue & " - Special Diet"
            End If

            If _MultiplesIn Then
                newValue = newValue & " - Multiples"
            End If

            ' The range is shown only when both bounds exist and the maximum is above zero; a
            ' minimum of 0 is still printed.
            If _MinAgeMoNr.HasValue AndAlso _MaxAgeMoNr.HasValue AndAlso _MaxAgeMoNr.Value > 0 Then
                newValue = newValue & " - " & _MinAgeMoNr.ToString & " to " & _MaxAgeMoNr.ToString & " months"
            End If

            Return newValue

        End Function

        ''' <summary>
        ''' Differs from ProfileConcatenationProcess by leaving out the Multiples suffix and
        ''' printing the range even when the maximum is 0. The non-short-circuit And evaluates both
        ''' HasValue checks.
        ''' </summary>
        Private Function GetProfileName() As String

            Dim newValue As String = _partTypeCodeDescription

            If _SpecialDietIn Then
                newValue = newValue & " - Special Diet"
            End If

            If _MinAgeMoNr.HasValue And _MaxAgeMoNr.HasValue Then
                newValue = newValue & " - " & _MinAgeMoNr.ToString & " to " & _MaxAgeMoNr.ToString & " months"
            End If

            Return newValue

        End Function

        Public Property DisplayName As String
            Get
                Return _displayName
            End Get
            Set(ByVal value As String)

                ' The suffixes come from the flags and ages at the moment of the set, so changing
                ' them later leaves DisplayName as it was. Passing the current DisplayName back in
                ' appends the suffixes again. For example, "Child" with MultiplesIn True,
                ' MinAgeMoNr 12 and MaxAgeMoNr 60 becomes "Child - Multiples - Age 12-60".
                If _SpecialDietIn Then value = value & " - Special Diet"
                If _MultiplesIn Then value = value & " - Multiples"
                ' Only MinAgeMoNr is checked. A missing MaxAgeMoNr prints as empty text, so
                ' minimum 3 with no maximum yields " - Age 3-".
                If _MinAgeMoNr.HasValue Then value = value & " - Age " & _MinAgeMoNr.ToString & "-" & _MaxAgeMoNr.ToString

                _displayName = value
                ' Every DisplayName set overwrites any earlier " - Auto Switch" choice in
                ' DisplayNameSelected.
                _displayNameSelected = _displayName


            End Set
        End Property

        Public Property DisplayNameSelected As String
            Get
                Return _displayNameSelected
            End Get
            Set(ByVal value As String)

                ' Takes the choice as text and compares it case-insensitively, so "True" or "TRUE"
                ' appends " - Auto Switch" to the current DisplayName. Any other value, including
                ' Nothing, resets it to the plain DisplayName.
                If LCase(value) = "true" Then
                    _displayNameSelected = _displayName & " - Auto Switch"
                Else
                    _displayNameSelected = _displayName
                End If
            End Set
        End Property

        Public Sub New()
        End Sub

        Public Overridable Property ID() As System.Guid
            Get
                Return _ID
            End Get
            Set(ByVal value As System.Guid)
                _ID = value
            End Set
        End Property

        Public Overridable Property ParticipantTypeCd() As String
            Get
                Return _ParticipantTypeCd
            End Get
            Set(ByVal value As String)
                _ParticipantTypeCd = value
            End Set
        End Property

        Public Overridable Property SpecialDietIn() As Boolean
            Get
                Return _SpecialDietIn
            End Get
            Set(ByVal value As Boolean)
                _SpecialDietIn = value
            End Set
        End Property

        Public Overridable Property MultiplesIn() As Boolean
            Get
                Return _MultiplesIn
            End Get
            Set(ByVal value As Boolean)
                _MultiplesIn = value
            End Set
        End Property

        Public Overridable Property MinAgeMoNr() As System.Nullable(Of Byte)
            Get
                Return _MinAgeMoNr
            End Get
            Set(ByVal value As System.Nullable(Of Byte))
                _MinAgeMoNr = value
            End Set
        End Property

        Public Overridable Property MaxAgeMoNr() As System.Nullable(Of Byte)
            Get
                Return _MaxAgeMoNr
            End Get
            Set(ByVal value As System.Nullable(Of Byte))
                _MaxAgeMoNr = value
            End Set
        End Property

        Public Overridable Property FoodPackageSwitchIn() As Boolean
            Get
                Return _FoodPackageSwitchIn
            End Get
            Set(ByVal value As Boolean)
                _FoodPackageSwitchIn = value
            End Set
        End Property

        Public Overridable Property Status() As String
            Get
                Return _Status
            End Get
            Set(ByVal value As String)
                _Status = value
            End Set
        End Property

        Public Overridable Property ModifyStfpID() As System.Guid
            Get
                Return _ModifyStfpID
            End Get
            Set(ByVal value As System.Guid)
                _ModifyStfpID = value
            End Set
        End Property

        Public Overridable Property ModifyDt() As System.DateTime
            Get
                Return _ModifyDt
            End Get
            Set(ByVal value As System.DateTime)
                _ModifyDt = value
            End Set
        End Property

        Public Overridable Property InsertStfpID() As System.Guid
            Get
                Return _InsertStfpID
            End Get
            Set(ByVal value As System.Guid)
                _InsertStfpID = value
            End Set
        End Property

        Public Overridable Property InsertDt() As System.DateTime
            Get
                Return _InsertDt
            End Get
            Set(ByVal value As System.DateTime)
                _InsertDt = value
            End Set
        End Property

        Public Overridable Property BFLevelCd() As String
            Get
                Return _BFLevelCd
            End Get
            Set(ByVal value As String)
                _BFLevelCd = value
            End Set
        End Property

        Public Overridable Property CombineAverageIn() As Boolean
            Get
                Return _CombineAverageIn
            End Get
            Set(ByVal value As Boolean)
                _CombineAverageIn = value
            End Set
        End Property

        ''' <summary>
        ''' True when the profile is new or has been changed.
        ''' </summary>
        Public Overridable Function CheckIfSaveNeeded() As Boolean

            Return isNew OrElse isChanged

        End Function

        Public Overridable Function RemoveUnchanged() As Boolean

            ' By De Morgan's law, this is the exact negation of CheckIfSaveNeeded.
            Return Not isNew AndAlso Not isChanged

        End Function

        ''' <summary>
        ''' Copies the stored record fields, including ID. PartTypeCodeDescription, DisplayName and
        ''' DisplayNameSelected are not carried over, so the copy's ProfileConcatenation starts from
        ''' a Nothing description and DisplayName is "" until set again.
        ''' </summary>
        Public Overridable Function CloneMe() As cParticipantProfile

            Return New cParticipantProfile With {
                .ID = Me._ID,
                .ParticipantTypeCd = Me._ParticipantTypeCd,
                .SpecialDietIn = Me._SpecialDietIn,
                .MultiplesIn = Me._MultiplesIn,
                .MinAgeMoNr = Me._MinAgeMoNr,
                .MaxAgeMoNr = Me._MaxAgeMoNr,
                .FoodPackageSwitchIn = Me._FoodPackageSwitchIn,
                .Status = Me._Status,
                .ModifyStfpID = Me._ModifyStfpID,
                .ModifyDt = Me._ModifyDt,
                .InsertStfpID = Me._InsertStfpID,
                .InsertDt = Me._InsertDt,
                .BFLevelCd = Me._BFLevelCd,
                .CombineAverageIn = Me._CombineAverageIn
            }

        End Function

    End Class

End Namespace
