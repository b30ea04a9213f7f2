Imports ERecordingModule.Domain
Imports ERecordingModule.TypeDefinition
Imports PRIA_Conversion.Version2
Imports Xunit

''' <summary>
''' Each test builds a request group XML and converts it, then checks what the conversion left on
''' the request package, including the errors it reported in Status.Errors.
''' </summary>
Public Class ConversionTests

    <Fact>
    Public Sub ConvertsARequest()
        Dim request = Convert(RequestGroup())

        ' An empty error list is asserted first, so a failure further down comes from a wrong
        ' value and not from a part the filters rejected.
        Assert.Empty(request.Status.Errors)
        Assert.Equal("2.4.1", request.VersionIdentifier)
        Assert.Equal("Lakeside Closing Co.", request.SubmitterName)
        Assert.Equal("ann@lakeside.example", request.RequestingParty.ContactValue)
        Assert.Equal(27, request.ReceivingParty.Id)
        Assert.Equal("Northstar Title Services", request.SubmittingParty.UnparsedName)
        Assert.Equal(42, request.SubmittingParty.Id)
        Assert.Equal("PKG-2026-0042", request.PackageNumber)
        Assert.Equal("Sale of 118 Elm St", request.Comments)
        Assert.Equal(1452D, request.MaxPayment.Value)
        Assert.Equal(7781, request.Package.Payment.ReferenceId)
        Assert.Equal(2, request.DocumentCount)

        ' Assigning the interface-typed list item to an ERecordDocument variable without a cast
        ' compiles only under Option Strict Off, and it throws InvalidCastException at run time if
        ' the document is of another type.
        Dim deed As ERecordDocument = request.Package.Documents(0)
        Assert.Equal("WD", deed.InstrumentCode)
        Assert.Equal(1, deed.Sequence)
        Assert.Equal(250125D, deed.Consideration.Value)
        Assert.Equal("John Seller", DirectCast(deed.Grantors.Single(), DocumentParty).UparsedName)
        Assert.Equal(PartyType.Grantee, DirectCast(deed.Grantees.Single(), DocumentParty).Type)
        Assert.Equal("4", DirectCast(deed.Legals, Legal).Lot)
        Dim related = DirectCast(deed.RelatedDocuments.Single(), RelatedDocument)
        Assert.Equal("345", related.RelatedPage)
        Assert.Equal(1.5, DirectCast(related.RelatedStamps.Single(), RelatedStamp).Left)
        ' The parcel identification "0" is dropped.
        Assert.Equal("27-117-24-31-0001", DirectCast(deed.AssessorNumbers.Single(), AssessorNumber).Value)
        Assert.Equal(46D, deed.ExpectedFees.Single().Amount)
        Assert.Equal("3", DirectCast(deed.PriaFeeInputs.Single(), DocumentFeeInput).Value)
        Assert.Equal("A-1", deed.RecordingEndorsement.InstrumentNumber)
        Assert.Equal("77", deed.RecordingEndorsement.VolumePage)
        Assert.Equal("F1", deed.EmbeddedFile.Id)
        ' The images are compared in order, so the second one is the one that must read as
        ' NonRecording on the next line.
        Assert.Equal({"RGVlZA==", "Q292ZXI="}, deed.EmbeddedFile.DocumentImages.Select(Function(i) i.EncodedFile))
        Assert.Equal(EmbeddedDocumentType.NonRecording, deed.EmbeddedFile.DocumentImages(1).DocumentType)
        Assert.True(deed.EmbeddedFile.HasHelperImages)
        ' 250125.00 at the deed and public-trust rates of the options, 0.0034 and 0.0001.
        Assert.Equal(850.425D, deed.Taxes.DeedTax.Value)
        Assert.Equal(25.0125D, deed.Taxes.PublicTrustTax.Value)
        ' The deed has no mortgage consideration, and a Nothing Decimal? times a rate stays
        ' Nothing, so its mortgage tax is Nothing instead of 0.
        Assert.Null(deed.Taxes.MortgageTax)
        Assert.Equal(480D, request.Package.Documents(1).Taxes.MortgageTax.Value)
    End Sub

    <Fact>
    Public Sub ConvertsASavedPackagesRequestWithItsStoredTaxesAndImages()
        Dim requestGroup = Requests.RequestGroup()
        ' The saved package stores nothing for a sequence 3.
        requestGroup...<PRIA_DOCUMENT>.Last().SetAttributeValue("RecordableDocumentSequenceIdentifier", "3")
        ' The saved package's id is passed as the second argument, and the last assertion expects
        ' it back as the ePackageId of the second document's image.
        Dim documents = Convert(requestGroup, 1001).Package.Documents

        ' This gives 850, not the computed 850.425, so for a saved package the stored deed tax
        ' takes the place of the calculated one.
        Assert.Equal(850D, documents(0).Taxes.DeedTax.Value)
        Assert.Equal({"U3RvcmVkIGRlZWQgaW1hZ2U=", "U3RvcmVkIGNvdmVyIHNoZWV0"}, documents(0).EmbeddedFile.DocumentImages.Select(Function(i) i.EncodedFile))
        Assert.True(documents(0).EmbeddedFile.HasHelperImages)
        ' With no stored document for sequence 3, each stored?.Attribute is Nothing, and its CType
        ' to Decimal? gives a Nothing tax.
        Assert.Null(documents(1).Taxes.MortgageTax)
        Assert.Equal(1001, documents(1).EmbeddedFile.DocumentImages.Single().ePackageId)
    End Sub

    <Fact>
    Public Sub ReadsANonNumericReceivingPartyIdentifierAsZero()
        Dim requestGroup = Requests.RequestGroup()
        ' The identifier is not numeric, yet the test expects Id 0 and no loss of the documents
        ' rather than a failed conversion.
        requestGroup.<RECEIVING_PARTY>.Single().SetAttributeValue("_Identifier", "R-27")
        Dim request = Convert(requestGroup)

        Assert.Equal(0, request.ReceivingParty.Id)
        Assert.Equal(2, request.DocumentCount)
    End Sub

    <Fact>
    Public Sub ReportsAMissingRequestGroup()
        ' A fresh package reads status OK, because StatusType.OK is 0, so the single error
        ' asserted below is the only thing the filter added.
        Dim request As New ERequestPackage
        ' Passing Nothing as the XML makes the filter go down its missing-request-group path.
        Dim filter As New RequestGroupFilter(request, Nothing)
        filter.Process()

        Assert.Equal("This package must have a request group element. XML is null or incorrect.", request.Status.Errors.Single().Message)
    End Sub

    ''' <summary>
    ''' Removes every element of that name, or sets the attribute of the last one (the mortgage's,
    ''' where it is a document's) to the value, and finds the error with its document index.
    ''' </summary>
    <Theory>
    <InlineData("REQUESTING_PARTY", Nothing, Nothing, "This package must have a requesting party. XML is null or incorrect.", 0)>
    <InlineData("REQUESTING_PARTY", "_Name", Nothing, "The requesting party must have a name.", 0)>
    <InlineData("RECEIVING_PARTY", Nothing, Nothing, "This package must have a receiving party. XML is null or incorrect", 0)>
    <InlineData("SUBMITTING_PARTY", Nothing, Nothing, "This package must have a submitting party. XML is null or incorrect", 0)>
    <InlineData("SUBMITTING_PARTY", "_Identifier", Nothing, "This packages submitting party's code is missing.", 0)>
    <InlineData("PACKAGE", Nothing, Nothing, "This package must have a package element. XML is null or incorrect.", 0)>
    <InlineData("PRIA_DOCUMENT", Nothing, Nothing, "This package must have a Document.", 0)>
    <InlineData("PRIA_DOCUMENT", "_Code", Nothing, "This packages document must have a intsrument/document type.", 0)>
    <InlineData("PRIA_DOCUMENT", "_Code", "XYZ", "The Instrument type XYZ does not exist.", 2)>
    <InlineData("PRIA_DOCUMENT", "RecordableDocumentSequenceIdentifier", Nothing, "This packages document must have a RecordableDocumentSequenceIdentifier.", 0)>
    <InlineData("PRIA_DOCUMENT", "RecordableDocumentSequenceIdentifier", "two", "This packages document must have a RecordableDocumentSequenceIdentifier.", 0)>
    <InlineData("PRIA_DOCUMENT", "RecordableDocumentSequenceIdentifier", "1", "The RecordableDocumentSequenceIdentifier value must be unique for each document.", 0)>
    <InlineData("EMBEDDED_FILE", Nothing, Nothing, "This Package must have an embedded file.", 0)>
    <InlineData("DOCUMENT", Nothing, Nothing, "The Package is missing the embedded document image file (Encoded value).", 0)>
    <InlineData("DOCUMENT", "_DocumentNonRecordableIndicator", "Y", "This Package must have an embedded file that is recordable.", 0)>
    <InlineData("DOCUMENT", "_DocumentNonRecordableIndicator", Nothing, "The Package has an undefined recordable document. Attribute @_DocumentNonRecordableIndicator is missing.", 0)>
    Public Sub ReportsWhatTheRequestLacks(ByVal element As String, ByVal attribute As String, ByVal value As String, ByVal message As String, ByVal index As Integer)
        ' Each case changes a fresh copy of the request group, so the cases do not affect one
        ' another.
        Dim requestGroup = Requests.RequestGroup()
        If attribute Is Nothing Then
            ' Descendants removes elements of that name at any depth, and it removes all of them,
            ' not only the first.
            requestGroup.Descendants(element).Remove()
        Else
            ' Only the last element of the name is changed. For PRIA_DOCUMENT that is the second
            ' document, which is why the unknown code "XYZ" is reported with index 2. Setting a
            ' Nothing value removes the attribute.
            requestGroup.Descendants(element).Last().SetAttributeValue(attribute, value)
        End If

        ' Contains needs only one matching error among possibly several, and the message must
        ' match character for character, including whether it ends with a period.
        Assert.Contains(Convert(requestGroup).Status.Errors, Function(e) e.Message = message AndAlso e.PRIADocumentIndex = index)
    End Sub

End Class
