' Stand-in support: reads the seed data file (stubs/SeedData.xml, embedded in the Stubs assembly) that the
' host service stand-ins and the food management server stand-in load their data from.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq

Namespace Stubs
    ''' <summary>
    ''' The seed data. An element fills an object of the type it names (or of the asked type): each
    ''' attribute sets the property of its name, and child elements of type X fill the array property
    ''' XList. An attribute missing on a row is taken from the file's Defaults element, if there.
    ''' </summary>
    Public Module SeedData

        ''' <summary>A fresh copy of the seed data file, which the caller may change.</summary>
        Public Function Load() As XDocument
            Using stream As Stream = GetType(SeedData).Assembly.GetManifestResourceStream("SeedData.xml")
                Return XDocument.Load(stream)
            End Using
        End Function

        Friend Function Read(Of T)(ByVal element As XElement) As T
            Return CType(Read(GetType(T), element), T)
        End Function

        ''' <summary>Every child element of the parent that names type T, read as T.</summary>
        Friend Function ReadAll(Of T)(ByVal parent As XElement) As List(Of T)
            Return parent.Elements(GetType(T).Name).Select(Function(e) Read(Of T)(e)).ToList()
        End Function

        Private Function Read(ByVal type As Type, ByVal element As XElement) As Object
            Dim item As Object = Activator.CreateInstance(type)
            Dim defaults As XElement = element.Document.Root.Element("Defaults")
            For Each prop As PropertyInfo In type.GetProperties()
                If Not prop.CanWrite Then Continue For
                If prop.PropertyType.IsArray Then
                    Dim itemType As Type = prop.PropertyType.GetElementType()
                    If prop.Name <> itemType.Name & "List" Then Continue For
                    Dim children As XElement() = element.Elements(itemType.Name).ToArray()
                    Dim values As Array = Array.CreateInstance(itemType, children.Length)
                    For i As Integer = 0 To children.Length - 1
                        values.SetValue(Read(itemType, children(i)), i)
                    Next
                    prop.SetValue(item, values, Nothing)
                Else
                    Dim text As XAttribute = If(element.Attribute(prop.Name), defaults?.Attribute(prop.Name))
                    If text IsNot Nothing Then prop.SetValue(item, Parse(text.Value, prop.PropertyType), Nothing)
                End If
            Next
            Return item
        End Function

        Private Function Parse(ByVal text As String, ByVal type As Type) As Object
            Dim target As Type = If(Nullable.GetUnderlyingType(type), type)
            If target Is GetType(Guid) Then Return New Guid(text)
            If target Is GetType(DateTimeOffset) Then Return DateTimeOffset.Parse(text, CultureInfo.InvariantCulture)
            Return Convert.ChangeType(text, target, CultureInfo.InvariantCulture)
        End Function

    End Module
End Namespace
