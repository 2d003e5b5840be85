' Stand-in for the host's API (EDP data processor): the format definition, a DataSet opened from
' the format's .xsd, one table a section, one text column an element, and the EDD line number.
Imports System.Xml
Imports System.Xml.Schema

Namespace EarthSoft.EDP
    Public Class EddFormatDefinition
        Inherits DataSet

        Public ReadOnly Property Schema As XmlSchema
        Public Property Package As EddPackage
        Public ReadOnly Property CommentIndicator As String() = {"#"}

        Public Sub New(ByVal xsdPath As String)
            Dim schemas As New XmlSchemaSet() With {.XmlResolver = New XmlUrlResolver()}
            Using reader As XmlReader = XmlReader.Create(IO.Path.GetFullPath(xsdPath))
                Schema = schemas.Add(Nothing, reader)
            End Using
            schemas.Compile()
            For Each item As XmlSchemaObject In Schema.Items
                Dim section As XmlSchemaElement = TryCast(item, XmlSchemaElement)
                Dim sequence As XmlSchemaSequence = Nothing
                If section IsNot Nothing AndAlso TypeOf section.ElementSchemaType Is XmlSchemaComplexType Then
                    sequence = TryCast(CType(section.ElementSchemaType, XmlSchemaComplexType).ContentTypeParticle, XmlSchemaSequence)
                End If
                If sequence Is Nothing Then Continue For
                Dim table As DataTable = Tables.Add(XmlConvert.DecodeName(section.Name))
                For Each child As XmlSchemaElement In sequence.Items
                    table.Columns.Add(New EddColumn(XmlConvert.DecodeName(child.Name), TypeCodeOf(child.ElementSchemaType.TypeCode)))
                Next
                table.Columns.Add("Line", GetType(Integer))
            Next
        End Sub

        Private Shared Function TypeCodeOf(ByVal xsdType As XmlTypeCode) As TypeCode
            Select Case xsdType
                Case XmlTypeCode.Decimal : Return TypeCode.Decimal
                Case XmlTypeCode.Double : Return TypeCode.Double
                Case XmlTypeCode.Int : Return TypeCode.Int32
                Case XmlTypeCode.DateTime : Return TypeCode.DateTime
                Case Else : Return TypeCode.String
            End Select
        End Function
    End Class

    ''' <summary>An EDD column: text in the table, with the type that the format defines.</summary>
    Public Class EddColumn
        Inherits DataColumn

        Public ReadOnly Property DefinedTypeCode As TypeCode

        Public Sub New(ByVal name As String, ByVal definedType As TypeCode)
            MyBase.New(name, GetType(String))
            DefinedTypeCode = definedType
        End Sub
    End Class
End Namespace
