' Stand-in for the domain classes of the e-recording module: only the properties that PRIA
' Conversion sets and reads.
Imports ERecordingModule.TypeDefinition

Namespace ERecordingModule.Domain

    Public Class ERequestPackage
        Implements IRequestPackage

        Public Property ePackageId As Integer Implements IRequestPackage.ePackageId
        Public Property VersionIdentifier As String Implements IRequestPackage.VersionIdentifier
        Public Property SubmitterName As String Implements IRequestPackage.SubmitterName
        Public Property RequestingParty As RequestingParty Implements IRequestPackage.RequestingParty
        Public Property ReceivingParty As ReceivingParty Implements IRequestPackage.ReceivingParty
        Public Property SubmittingParty As SubmittingParty Implements IRequestPackage.SubmittingParty
        Public Property Package As Package Implements IRequestPackage.Package
        Public Property PackageNumber As String Implements IRequestPackage.PackageNumber
        Public Property Comments As String Implements IRequestPackage.Comments
        Public Property MaxPayment As Decimal? Implements IRequestPackage.MaxPayment
        Public Property DocumentCount As Integer Implements IRequestPackage.DocumentCount
        Public ReadOnly Property Status As New PackageStatus Implements IRequestPackage.Status
    End Class

    Public Class EResponsePackage
        Implements IResponsePackage

        Public Property OriginalRequest As IRequestPackage Implements IResponsePackage.OriginalRequest
        Public Property ResponseType As ResponseType Implements IResponsePackage.ResponseType
        Public Property Status As StatusType Implements IResponsePackage.Status
        Public Property ePackageId As Integer Implements IResponsePackage.ePackageId
        Public Property Package As Package Implements IResponsePackage.Package

        ''' <summary>
        ''' The date and time the response was made, as text.
        ''' </summary>
        Public ReadOnly Property DateTimeOfText As String = Date.Now.ToString("s") Implements IResponsePackage.DateTimeOfText
    End Class

    Public Class PackageStatus
        Public Property Description As StatusType
        Public ReadOnly Property Errors As New List(Of IRecordingError)
    End Class

    Public Class RecordingError
        Implements IRecordingError

        Public Property Message As String Implements IRecordingError.Message
        Public Property PRIADocumentIndex As Integer Implements IRecordingError.PRIADocumentIndex
        Public Property IsRejection As Boolean Implements IRecordingError.IsRejection
    End Class

    Public Class Package
        Public Property Number As String
        Public Property Comments As String
        Public Property MaxPayment As Decimal?
        Public Property Payment As Payment
        Public ReadOnly Property Documents As New List(Of IERecordDocument)
    End Class

    Public Class Payment
        Public Property Amount As Decimal
        Public Property MethodType As String
        Public Property ReferenceId As Integer
    End Class

    Public Class Location
        Public Property StreetAddress As String
        Public Property StreetAddress2 As String
        Public Property City As String
        Public Property State As String
        Public Property County As String
        Public Property Country As String
        Public Property ZipCode As String
    End Class

    Public MustInherit Class AContactParty
        Public Property Id As Integer
        Public Property UnparsedName As String
        Public Property Location As Location
    End Class

    Public Class RequestingParty
        Inherits AContactParty

        Public Property ContactName As String
        Public Property ContactType As String
        Public Property ContactValue As String
    End Class

    Public Class ReceivingParty
        Inherits AContactParty
    End Class

    Public Class SubmittingParty
        Inherits AContactParty

        Public Property Code As String
    End Class

    Public Class ERecordDocument
        Implements IERecordDocument

        Public Property Id As Integer
        Public Property DepartmentFromPackage As Decimal?
        Public Property ExpectedFeesTotal As Decimal?
        Public Property Sequence As Integer Implements IERecordDocument.Sequence
        Public Property InstrumentCode As String Implements IERecordDocument.InstrumentCode
        Public Property Consideration As Decimal? Implements IERecordDocument.Consideration
        Public Property MortgageConsideration As Decimal? Implements IERecordDocument.MortgageConsideration
        Public Property Grantors As List(Of IDocumentParty) Implements IERecordDocument.Grantors
        Public Property Grantees As List(Of IDocumentParty) Implements IERecordDocument.Grantees
        Public Property Legals As ILegal Implements IERecordDocument.Legals
        Public Property ReturnTo As IParty Implements IERecordDocument.ReturnTo
        Public Property RelatedDocuments As List(Of IRelatedDocument) Implements IERecordDocument.RelatedDocuments
        Public Property AssessorNumbers As List(Of IAssessorNumber) Implements IERecordDocument.AssessorNumbers
        Public Property ExpectedFees As List(Of ExpectedFee) Implements IERecordDocument.ExpectedFees
        Public Property PriaFeeInputs As List(Of IDocumentFeeInput) Implements IERecordDocument.PriaFeeInputs
        Public Property RecordingEndorsement As IRecordingEndorsement Implements IERecordDocument.RecordingEndorsement
        Public Property EmbeddedFile As IEmbeddedFile Implements IERecordDocument.EmbeddedFile
        Public Property Taxes As DocumentTaxes Implements IERecordDocument.Taxes
    End Class

    ''' <summary>
    ''' The taxes of a document; Nothing where there is no amount to tax.
    ''' </summary>
    Public Class DocumentTaxes
        Public Property DeedTax As Decimal?
        Public Property MortgageTax As Decimal?
        Public Property PublicTrustTax As Decimal?
    End Class

    Public Class DocumentParty
        Implements IDocumentParty

        Public Property Id As Integer
        Public Property Type As PartyType
        Public Property UparsedName As String
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property LastName As String
        Public Property Location As Location
    End Class

    Public Class Legal
        Implements ILegal

        Public Property Id As Integer
        Public Property Lot As String
        Public Property Block As String
        Public Property SubDivisionId As Integer
        Public Property Range As String
        Public Property Section As String
        Public Property Township As String
        Public Property LegalDescription As String
    End Class

    Public Class RelatedDocument
        Implements IRelatedDocument

        Public Property RelatedBook As String
        Public Property RelatedDocNumber As String
        Public Property RelatedPage As String
        Public Property RelatedStamps As List(Of IRelatedStamp)
    End Class

    Public Class RelatedStamp
        Implements IRelatedStamp

        Public Property DocumentSequence As Integer
        Public Property Left As Double
        Public Property Top As Double
        Public Property PageNumber As Integer
        Public Property StampType As String
    End Class

    Public Class AssessorNumber
        Implements IAssessorNumber

        Public Property Value As String
    End Class

    Public Class ExpectedFee
        Public Property Description As String
        Public Property Amount As Decimal
    End Class

    Public Class DocumentFeeInput
        Implements IDocumentFeeInput

        Public Property Name As String
        Public Property Value As String
        Public Property ValueType As String
    End Class

    Public Class RecordingEndorsement
        Implements IRecordingEndorsement

        Public Property DocSequence As Integer Implements IRecordingEndorsement.DocSequence
        Public Property InstrumentNumber As String Implements IRecordingEndorsement.InstrumentNumber
        Public Property Pages As Integer Implements IRecordingEndorsement.Pages
        Public Property Volume As String Implements IRecordingEndorsement.Volume
        Public Property VolumePage As String Implements IRecordingEndorsement.VolumePage
        Public Property CreatedByName As String Implements IRecordingEndorsement.CreatedByName
        Public Property DateTimeRecordedText As String Implements IRecordingEndorsement.DateTimeRecordedText
        Public Property TotalAmount As Decimal Implements IRecordingEndorsement.TotalAmount
        Public Property ReceiptNumber As String Implements IRecordingEndorsement.ReceiptNumber
        Public ReadOnly Property RecordingFees As New List(Of IFee) Implements IRecordingEndorsement.RecordingFees
    End Class

    Public Class RecordingFee
        Implements IFee

        Public Property Name As String Implements IFee.Name
        Public Property Amount As Decimal Implements IFee.Amount
    End Class

    Public Class EmbeddedFile
        Implements IEmbeddedFile

        Public Property Id As String Implements IEmbeddedFile.Id
        Public Property FileType As String Implements IEmbeddedFile.FileType
        Public Property FileName As String Implements IEmbeddedFile.FileName
        Public Property EncodingType As String Implements IEmbeddedFile.EncodingType
        Public Property Description As String Implements IEmbeddedFile.Description
        Public Property DocumentSequence As Integer Implements IEmbeddedFile.DocumentSequence
        Public Property HasHelperImages As Boolean Implements IEmbeddedFile.HasHelperImages
        Public ReadOnly Property DocumentImages As New List(Of IEmbeddedDocument) Implements IEmbeddedFile.DocumentImages
    End Class

    Public Class EmbeddedDocument
        Implements IEmbeddedDocument

        Public Property DocumentSequence As Integer
        Public Property InstrumentCode As String Implements IEmbeddedDocument.InstrumentCode
        Public Property InstrumentName As String Implements IEmbeddedDocument.InstrumentName
        Public Property EncodedFile As String Implements IEmbeddedDocument.EncodedFile
        Public Property NonRecordable As Boolean Implements IEmbeddedDocument.NonRecordable
        Public Property DocumentType As EmbeddedDocumentType Implements IEmbeddedDocument.DocumentType
        Public Property ePackageId As Integer Implements IEmbeddedDocument.ePackageId
    End Class

    Public Class InstrumentType
        Public Property Code As String
        Public Property Name As String
    End Class

    Public Class Vendor
        Public Property Id As Integer
        Public Property Name As String
    End Class

End Namespace
