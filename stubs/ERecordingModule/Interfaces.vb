' Stand-in for the interfaces of the e-recording module: only the members that PRIA Conversion
' calls through them.
Imports ERecordingModule.Domain
Imports ERecordingModule.TypeDefinition

Namespace ERecordingModule

    Public Interface IRequestPackage
        Property ePackageId As Integer
        Property VersionIdentifier As String
        Property SubmitterName As String
        Property RequestingParty As RequestingParty
        Property ReceivingParty As ReceivingParty
        Property SubmittingParty As SubmittingParty
        Property Package As Package
        Property PackageNumber As String
        Property Comments As String
        Property MaxPayment As Decimal?
        Property DocumentCount As Integer
        ReadOnly Property Status As PackageStatus
    End Interface

    Public Interface IResponsePackage
        Property OriginalRequest As IRequestPackage
        Property ResponseType As ResponseType
        Property Status As StatusType
        Property ePackageId As Integer
        Property Package As Package
        ReadOnly Property DateTimeOfText As String
    End Interface

    Public Interface IERecordDocument
        Property Sequence As Integer
        Property InstrumentCode As String
        Property Consideration As Decimal?
        Property MortgageConsideration As Decimal?
        Property Grantors As List(Of IDocumentParty)
        Property Grantees As List(Of IDocumentParty)
        Property Legals As ILegal
        Property ReturnTo As IParty
        Property RelatedDocuments As List(Of IRelatedDocument)
        Property AssessorNumbers As List(Of IAssessorNumber)
        Property ExpectedFees As List(Of ExpectedFee)
        Property PriaFeeInputs As List(Of IDocumentFeeInput)
        Property RecordingEndorsement As IRecordingEndorsement
        Property EmbeddedFile As IEmbeddedFile
        Property Taxes As DocumentTaxes
    End Interface

    Public Interface IEmbeddedFile
        Property Id As String
        Property FileType As String
        Property FileName As String
        Property EncodingType As String
        Property Description As String
        Property DocumentSequence As Integer
        Property HasHelperImages As Boolean
        ReadOnly Property DocumentImages As List(Of IEmbeddedDocument)
    End Interface

    Public Interface IEmbeddedDocument
        Property InstrumentCode As String
        Property InstrumentName As String
        Property EncodedFile As String
        Property NonRecordable As Boolean
        Property DocumentType As EmbeddedDocumentType
        Property ePackageId As Integer
    End Interface

    Public Interface IRecordingEndorsement
        Property DocSequence As Integer
        Property InstrumentNumber As String
        Property Pages As Integer
        Property Volume As String
        Property VolumePage As String
        Property CreatedByName As String
        Property DateTimeRecordedText As String
        Property TotalAmount As Decimal
        Property ReceiptNumber As String
        ReadOnly Property RecordingFees As List(Of IFee)
    End Interface

    Public Interface IFee
        Property Name As String
        Property Amount As Decimal
    End Interface

    Public Interface IRecordingError
        Property Message As String
        Property PRIADocumentIndex As Integer
        Property IsRejection As Boolean
    End Interface

    Public Interface IParty
    End Interface

    Public Interface IDocumentParty
        Inherits IParty
    End Interface

    Public Interface ILegal
    End Interface

    Public Interface IRelatedDocument
    End Interface

    Public Interface IRelatedStamp
    End Interface

    Public Interface IAssessorNumber
    End Interface

    Public Interface IDocumentFeeInput
    End Interface

End Namespace
