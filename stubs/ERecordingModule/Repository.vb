' Stand-in for the repository of the e-recording module. The e-recording database is the XML data
' file ERecordingData.xml beside this project, copied to the output.
Imports System.Globalization
Imports System.IO
Imports ERecordingModule.Domain
Imports ERecordingModule.TypeDefinition

Namespace ERecordingModule.Repository

    Public Module Database

        ''' <summary>
        ''' The path of the data file that plays the database; the shipped file by default.
        ''' </summary>
        Public Property ConnectionInfo As String = Path.Combine(AppContext.BaseDirectory, "ERecordingData.xml")

        ''' <summary>
        ''' The document stored with that sequence in the saved package with that id; Nothing when
        ''' none is stored.
        ''' </summary>
        Friend Function StoredDocument(ByVal ePackageId As Integer, ByVal sequence As Integer) As XElement
            Return (From doc In XElement.Load(ConnectionInfo).<E_PACKAGE>.<DOCUMENT>
                    Where doc.Parent.@Id = CStr(ePackageId) AndAlso doc.@Sequence = CStr(sequence)).FirstOrDefault()
        End Function

    End Module

    Public Class Instruments

        ''' <summary>
        ''' Nothing when no instrument type has the code.
        ''' </summary>
        Public Shared Function FindInstrumentTypeByCode(ByVal code As String) As InstrumentType
            Return GetInstrumentTypes().Find(Function(t) t.Code = code)
        End Function

        Public Shared Function GetInstrumentTypes() As List(Of InstrumentType)
            Return (From t In XElement.Load(ConnectionInfo).<INSTRUMENT_TYPE>
                    Select New InstrumentType With {.Code = t.@Code, .Name = t.@Name}).ToList()
        End Function

    End Class

    Public Class Vendors

        ''' <summary>
        ''' An unknown code gives a vendor with Id 0 and no name.
        ''' </summary>
        Public Shared Function GetVendor(ByVal code As String) As Vendor
            Dim stored = XElement.Load(ConnectionInfo).<VENDOR>.FirstOrDefault(Function(v) v.@Code = code)
            If stored Is Nothing Then Return New Vendor()
            Return New Vendor With {.Id = CInt(stored.@Id), .Name = stored.@Name}
        End Function

    End Class

    Public Class Options

        Public Shared Function GetValueFromOptions(ByVal key As String) As String
            Return XElement.Load(ConnectionInfo).<OPTION>.Where(Function(o) o.@Key = key).@Value
        End Function

    End Class

    Public Class Taxes

        ''' <summary>
        ''' Deed and public-trust tax are taken on the consideration, mortgage tax on the mortgage
        ''' consideration, each at its rate in the options. A tax is Nothing where its amount is.
        ''' </summary>
        Public Shared Sub CalculateTaxes(ByVal doc As IERecordDocument)
            doc.Taxes = New DocumentTaxes With {
                .DeedTax = doc.Consideration * Rate("DeedTaxRate"),
                .MortgageTax = doc.MortgageConsideration * Rate("MortgageTaxRate"),
                .PublicTrustTax = doc.Consideration * Rate("PublicTrustTaxRate")}
        End Sub

        ''' <summary>
        ''' The taxes stored for the document with doc's sequence in the saved package.
        ''' </summary>
        Public Shared Sub RetrieveTaxes(ByVal doc As IERecordDocument, ByVal ePackageId As Integer)
            Dim stored = StoredDocument(ePackageId, doc.Sequence)
            doc.Taxes = New DocumentTaxes With {
                .DeedTax = CType(stored?.Attribute("DeedTax"), Decimal?),
                .MortgageTax = CType(stored?.Attribute("MortgageTax"), Decimal?),
                .PublicTrustTax = CType(stored?.Attribute("PublicTrustTax"), Decimal?)}
        End Sub

        Private Shared Function Rate(ByVal key As String) As Decimal
            Return Decimal.Parse(Options.GetValueFromOptions(key), CultureInfo.InvariantCulture)
        End Function

    End Class

    Public Class Images

        ''' <summary>
        ''' The images stored for the document with that sequence in the saved package; empty when
        ''' none are stored.
        ''' </summary>
        Public Shared Function RetrieveDocumentsImages(ByVal ePackageId As Integer, ByVal sequence As Integer) As List(Of IEmbeddedDocument)
            Dim result As New List(Of IEmbeddedDocument)
            Dim stored = StoredDocument(ePackageId, sequence)
            If stored IsNot Nothing Then
                For Each image In stored.<IMAGE>
                    Dim nonRecordable = image.@NonRecordable = "Y"
                    result.Add(New EmbeddedDocument With {.InstrumentCode = image.@Code,
                                                          .InstrumentName = image.@Name,
                                                          .EncodedFile = image.Value,
                                                          .NonRecordable = nonRecordable,
                                                          .DocumentType = If(nonRecordable, EmbeddedDocumentType.NonRecording, EmbeddedDocumentType.Recording),
                                                          .DocumentSequence = sequence,
                                                          .ePackageId = ePackageId})
                Next
            End If
            Return result
        End Function

    End Class

End Namespace
