' Stand-in for the host's error message table (TALMEBEX.ErrorMessageController), read from the
' ErrorMessages element of stubs/SeedData.xml. A text's {n} placeholders never exceed the parameters
' that the module passes with its number.
Imports System.Xml.Linq
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities

Namespace TALMEBEX.ErrorMessageController.Interface.BusinessEntities
    Public Class cErrorMessage
        Public Property PublicErrorDc As String
    End Class
End Namespace

Namespace TALMEBEX.ErrorMessageController.Interface.Services
    Public Interface IErrorMessageService
        Function GetErrorMessage(ByVal number As Integer) As cErrorMessage
    End Interface
End Namespace

Namespace TALMEBEX.ErrorMessageController.Services
    Public Class ErrorMessageService
        Implements TALMEBEX.ErrorMessageController.Interface.Services.IErrorMessageService

        Private ReadOnly _data As XDocument

        Public Sub New(ByVal data As XDocument)
            _data = data
        End Sub

        ''' <summary>A new object per call, since callers rewrite PublicErrorDc.</summary>
        Public Function GetErrorMessage(ByVal number As Integer) As cErrorMessage Implements TALMEBEX.ErrorMessageController.Interface.Services.IErrorMessageService.GetErrorMessage
            Dim found As XElement = _data.Root.Element("ErrorMessages").Elements("cErrorMessage").FirstOrDefault(Function(e) CInt(e.@ErrorNumber) = number)
            If found Is Nothing Then Throw New KeyNotFoundException("No error message " & number & ".")
            Return Global.Stubs.SeedData.Read(Of cErrorMessage)(found)
        End Function
    End Class
End Namespace
