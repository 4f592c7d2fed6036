' Stand-in for the host's code tables (TALMEBEX.CodeController): code lists by category and code
' descriptions, read from the CodeCategory elements of stubs/SeedData.xml.
Imports System.Xml.Linq
Imports TALMEBEX.CodeController.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace TALMEBEX.CodeController.Interface.BusinessEntities
    ''' <summary>The code tables.</summary>
    Public Enum cCodeCategory
        OddEvenMonthIn = 1
        ParticipantTypeCd = 99
        InfantBFLevelCd = 164
        MothersBFLevelCd = 165
    End Enum

    Public Class cCode
        Public Property AssignedCd As String
        Public Property LongDc As String
        Public Property Status As String
    End Class

    ''' <summary>The codes of one category.</summary>
    Public Class cCodeDataset
        Public Property cCodeList As New ClientList(Of cCode)
    End Class
End Namespace

Namespace TALMEBEX.CodeController.Interface.Services
    Public Interface ICodeService
        Function GetCodeDescription(ByVal category As cCodeCategory, ByVal code As String) As String
        Function GetCodeList(ByVal category As cCodeCategory, ByVal activeOnly As Boolean) As cCodeDataset
    End Interface
End Namespace

Namespace TALMEBEX.CodeController.Services
    Public Class CodeService
        Implements TALMEBEX.CodeController.Interface.Services.ICodeService

        Private ReadOnly _data As XDocument

        Public Sub New(ByVal data As XDocument)
            _data = data
        End Sub

        ''' <summary>The long description of the code, or an empty string for an unknown code.</summary>
        Public Function GetCodeDescription(ByVal category As cCodeCategory, ByVal code As String) As String Implements TALMEBEX.CodeController.Interface.Services.ICodeService.GetCodeDescription
            Dim found As cCode = GetCodeList(category, False).cCodeList.Find(Function(c) c.AssignedCd = code)
            Return If(found Is Nothing, String.Empty, found.LongDc)
        End Function

        ''' <summary>New code objects on every call; activeOnly keeps the codes of status "A".</summary>
        Public Function GetCodeList(ByVal category As cCodeCategory, ByVal activeOnly As Boolean) As cCodeDataset Implements TALMEBEX.CodeController.Interface.Services.ICodeService.GetCodeList
            Dim result As New cCodeDataset
            For Each table As XElement In _data.Root.Element("Codes").Elements("CodeCategory").Where(Function(e) e.@Name = category.ToString())
                result.cCodeList.AddRange(Global.Stubs.SeedData.ReadAll(Of cCode)(table).Where(Function(c) Not activeOnly OrElse c.Status = "A"))
            Next
            Return result
        End Function
    End Class
End Namespace
