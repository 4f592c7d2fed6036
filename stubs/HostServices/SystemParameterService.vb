' Stand-in for the host's system parameters (TALMEBEX.SystemParameterController), read from the
' SystemParameters element of stubs/SeedData.xml.
Imports System.Xml.Linq
Imports TALMEBEX.SystemParameterController.Interface.BusinessEntities

Namespace TALMEBEX.SystemParameterController.Interface.BusinessEntities
    Public Class cSystemParameter
        Public Property Name As String
        Public Property CharacterValue As String
        Public Property IntegerValue As Integer?
        Public Property DecimalValue As Decimal?
    End Class
End Namespace

Namespace TALMEBEX.SystemParameterController.Interface.Services
    Public Interface ISystemParameterService
        Function GetSystemParameter(ByVal name As String) As cSystemParameter
    End Interface
End Namespace

Namespace TALMEBEX.SystemParameterController.Services
    Public Class SystemParameterService
        Implements TALMEBEX.SystemParameterController.Interface.Services.ISystemParameterService

        Private ReadOnly _data As XDocument

        ''' <summary>Reads the parameters from the given data, e.g. a seed copy with another delivery method.</summary>
        Public Sub New(ByVal data As XDocument)
            _data = data
        End Sub

        ''' <summary>A new object per call, or Nothing for an unknown parameter.</summary>
        Public Function GetSystemParameter(ByVal name As String) As cSystemParameter Implements TALMEBEX.SystemParameterController.Interface.Services.ISystemParameterService.GetSystemParameter
            Dim found As XElement = _data.Root.Element("SystemParameters").Elements("cSystemParameter").FirstOrDefault(Function(e) e.@Name = name)
            Return If(found Is Nothing, Nothing, Global.Stubs.SeedData.Read(Of cSystemParameter)(found))
        End Function
    End Class
End Namespace
