' Stand-in for TALMEBEX.Infrastructure.Control's WICComboBox, WICExtender and AcceptedType, the host's
' combo box and field-rules extender: only the members that the module's designers set.
Namespace TALMEBEX.Infrastructure.Control

    ''' <summary>The kind of value a field accepts.</summary>
    Public Enum AcceptedType
        NONE = 0
    End Enum

    ''' <summary>A combo box that can be made read-only.</summary>
    Public Class WICComboBox
        Inherits ComboBox

        Private _readOnly As Boolean

        Public Property AllowNull() As Boolean
        Public Property MyActiveList() As Object
        Public Property MyList() As Object
        Public Property Type() As AcceptedType

        ''' <summary>When True the user cannot change the selection.</summary>
        Public Property [ReadOnly]() As Boolean
            Get
                Return _readOnly
            End Get
            Set(ByVal value As Boolean)
                _readOnly = value
                Enabled = Not value
            End Set
        End Property
    End Class

    ''' <summary>Records the field rules that designers give to controls.</summary>
    Public Class WICExtender
        Inherits System.ComponentModel.Component

        Private ReadOnly _rules As New Dictionary(Of System.Windows.Forms.Control, Hashtable)

        Public Sub SetRequired(ByVal ctrl As System.Windows.Forms.Control, ByVal value As Boolean)
            Rules(ctrl)("Required") = value
        End Sub

        Public Sub SetCanBeNegative(ByVal ctrl As System.Windows.Forms.Control, ByVal value As Boolean)
            Rules(ctrl)("CanBeNegative") = value
        End Sub

        Public Sub SetIntegerLength(ByVal ctrl As System.Windows.Forms.Control, ByVal length As Byte)
            Rules(ctrl)("IntegerLength") = length
        End Sub

        Public Sub SetValueType(ByVal ctrl As System.Windows.Forms.Control, ByVal type As AcceptedType)
            Rules(ctrl)("ValueType") = type
        End Sub

        Private Function Rules(ByVal ctrl As System.Windows.Forms.Control) As Hashtable
            If Not _rules.ContainsKey(ctrl) Then _rules(ctrl) = New Hashtable
            Return _rules(ctrl)
        End Function
    End Class

End Namespace
