Imports ERecordingModule.Domain
Imports ERecordingModule.TypeDefinition
Imports PRIA_Conversion.Version2
Imports Xunit

''' <summary>
''' Each test converts the shared request group and checks the XML of one response type, or of one
''' builder used on its own. The checks compare against the request's content and, where an
''' ePackageId of 1001 is given, against stored values.
''' </summary>
Public Class ResponseTests

    <Fact>
    Public Sub BuildsTheStatusResponse()
        ' Even the NA type yields a PRIA_RESPONSE element with an OK status, but without any
        ' documents.
        Dim response = Respond(Convert(RequestGroup()), ResponseType.NA)

        Assert.Equal("PRIA_RESPONSE", response...<PRIA_RESPONSE>.@_Type)
        Assert.Equal("OK", response.<STATUS>.@_Description)
        Assert.Empty(response...<PRIA_DOCUMENT>)
    End Sub

    <Fact>
    Public Sub BuildsAPriaResponse()
        Dim response = Respond(Convert(RequestGroup()), ResponseType.PRIA_RESPONSE)

        ' Unlike the recorded-documents response, this type has no party elements: only RESPONSE
        ' followed by STATUS, in that order.
        Assert.Equal({"RESPONSE", "STATUS"}, response.Elements.Select(Function(e) e.Name.LocalName))
        Assert.Equal("PKG-2026-0042", response...<PACKAGE>.@_Identifier)
        ' Documents keep the request's sequence order, deed (1) before mortgage (2).
        Assert.Equal({"WD", "MTG"}, response...<PRIA_DOCUMENT>.Select(Function(d) d.@_Code))
        Assert.Equal("OK", response.<STATUS>.@_Description)
    End Sub

    <Fact>
    Public Sub BuildsTheRecordedDocuments()
        ' The id 1001 makes the response use stored data, so the expectations below differ from
        ' the request: instrument A-1 becomes another number, and the image and fees are replaced.
        Dim response = Respond(Convert(RequestGroup(), 1001), ResponseType.PRIA_RECORDED_DOCUMENTS)

        Assert.Equal({"RESPONDING_PARTY", "RESPOND_TO_PARTY", "SUBMITTING_PARTY", "RESPONSE"}, response.Elements.Select(Function(e) e.Name.LocalName))
        Assert.Equal("County Recorder", response.<RESPONDING_PARTY>.@_Name)
        ' The request's SUBMITTING_PARTY has no _Name, so this name must come from the stored
        ' package.
        Assert.Equal("Northstar Title Services", response.<SUBMITTING_PARTY>.@_Name)
        Dim deed = response...<PRIA_DOCUMENT>.First()
        Assert.Equal("A-2026-0012345", deed.<RECORDING_ENDORSEMENT>.@_InstrumentNumberIdentifier)
        ' The stored fees, then the stored deed and public-trust taxes.
        Assert.Equal({"46.00", "5.00", "850.00", "25.00"}, deed...<_RECORDING_FEE>.Select(Function(f) f.@RecordingEndorsementFeeAmount))
        Assert.Equal("State Deed Tax", deed...<_RECORDING_FEE>(2).@RecordingEndorsementFeeDescription)
        ' The total is the sum of all four entries: 46.00 + 5.00 + 850.00 + 25.00 = 926.00.
        Assert.Equal("926.00", deed...<_FEES>.@_TotalAmount)
        Assert.Equal("U3RvcmVkIGRlZWQgaW1hZ2U=", deed.<EMBEDDED_FILE>.<DOCUMENT>.Value)
        ' Of the request's two parcel identifiers, only the non-zero one is expected to remain;
        ' the 0 entry is dropped.
        Assert.Equal({"27-117-24-31-0001"}, deed...<PARCEL_IDENTIFICATION>.Select(Function(p) p.@_Identifier))
        ' The last document, the mortgage, is expected to carry volume page 77, a value the
        ' request gave only on the deed's endorsement.
        Assert.Equal("77", response...<PRIA_DOCUMENT>.Last().<RECORDING_ENDORSEMENT>.<_VOLUME_PAGE>.@_NumberIdentifier)
    End Sub

    <Fact>
    Public Sub BuildsAnEmbeddedFileWithItsQueuedSteps()
        Dim request = Convert(RequestGroup())
        Dim response As New EResponsePackage With {.OriginalRequest = request, .ResponseType = ResponseType.PRIA_DOCUMENT_TYPE_LIST}
        Dim builder As New EmbeddedFileBuilder(response, request, request.Package.Documents(0).EmbeddedFile)
        builder.QueuedSteps.Add(New DocumentTypesBuilder(response, request))

        ' The file's own two DOCUMENT elements come first, including the non-recordable cover
        ' sheet, and the queued step's PRIA_RESPONSE is appended after them.
        Assert.Equal({"DOCUMENT", "DOCUMENT", "PRIA_RESPONSE"}, builder.Build().Elements.Select(Function(e) e.Name.LocalName))
    End Sub

    <Fact>
    Public Sub BuildsTheSubmissionsList()
        Dim response = Respond(Convert(RequestGroup()), ResponseType.PRIA_SUBMISSIONS_LIST)

        Assert.Equal("PRIA_SUBMISSIONS_LIST", response...<PRIA_RESPONSE>.@_Type)
        Assert.Equal({"WD", "MTG"}, response...<PRIA_DOCUMENT>.Select(Function(d) d.@_Code))
        ' This list type carries no STATUS element, unlike the PRIA_RESPONSE type.
        Assert.Empty(response.<STATUS>)
    End Sub

    <Fact>
    Public Sub BuildsTheDocumentTypeList()
        Dim response = Respond(Convert(RequestGroup()), ResponseType.PRIA_DOCUMENT_TYPE_LIST)

        ' SAT is not in the request, so the type list is not drawn only from the submitted
        ' documents.
        Assert.Equal({"WD", "MTG", "SAT"}, response.<PRIA_RESPONSE>.<PRIA_DOCUMENT>.Select(Function(d) d.@_Code))
        ' Reading an attribute on a sequence of elements gives the first element's value, so this
        ' checks only the WD entry.
        Assert.Equal("Warranty Deed", response.<PRIA_RESPONSE>.<PRIA_DOCUMENT>.@RecordableDocumentType)
    End Sub

    <Fact>
    Public Sub BuildsTheRejectionReasons()
        Dim request = Convert(RequestGroup())
        request.Status.Description = StatusType.REJECTED
        request.Status.Errors.Add(New RecordingError With {.Message = "The image is illegible.", .IsRejection = True})
        request.Status.Errors.Add(New RecordingError With {.Message = "The fee is short."})

        Dim reasons = New RejectionReasonBuilder(New EResponsePackage With {.OriginalRequest = request}, request).Build()
        ' The rejection-reason builder lists every status error, rejection or not, in the order
        ' added.
        Assert.Equal({"The image is illegible.", "The fee is short."}, reasons.<REJECTION_REASON>.Select(Function(r) r.Value))
        ' A document lists the rejections only.
        Dim documents = Respond(request, ResponseType.PRIA_RESPONSE)...<PRIA_DOCUMENT>
        Assert.All(documents, Sub(d) Assert.Equal({"The image is illegible."}, d.<REJECTION_REASON>.Select(Function(r) r.Value)))
    End Sub

    ''' <summary>
    ''' The request's mortgage, sequence 2, is of an unknown instrument type.
    ''' </summary>
    Private Function RequestWithAnError() As ERequestPackage
        ' Last() is the mortgage, so the unknown code is expected to be reported against sequence
        ' 2.
        Dim requestGroup = Requests.RequestGroup()
        requestGroup...<PRIA_DOCUMENT>.Last().SetAttributeValue("_Code", "XYZ")
        Return Convert(requestGroup, 1001)
    End Function

    <Theory>
    <InlineData(StatusType.OK, "FileReject")>
    <InlineData(StatusType.ProcessingReject, "ProcessingReject")>
    Public Sub ReportsTheErrorsInTheStatus(ByVal status As StatusType, ByVal description As String)
        Dim request = RequestWithAnError()
        ' When the request has errors, an OK status is reported as FileReject, while
        ' ProcessingReject is kept as given.
        request.Status.Description = status

        Dim statusElement = Respond(request, ResponseType.PRIA_RESPONSE).<STATUS>.Single()
        Assert.Equal(description, statusElement.@_Description)
        Assert.Equal("The Instrument type XYZ does not exist.", statusElement.<RECORDING_ERROR>.@_Description)
        ' _TypeOtherDescription carries the sequence identifier of the failing document, here the
        ' mortgage's 2.
        Assert.Equal("2", statusElement.<RECORDING_ERROR>.@_TypeOtherDescription)
    End Sub

    <Theory>
    <InlineData(ResponseType.PRIA_RECORDED_DOCUMENTS)>
    <InlineData(ResponseType.PRIA_SUBMISSIONS_LIST)>
    Public Sub CutsTheResponseDownToTheErrorStatus(ByVal type As ResponseType)
        Dim response = Respond(RequestWithAnError(), type)

        ' With an error, both types drop every party and document element and return a single
        ' element described as FileReject.
        Assert.Equal("FileReject", response.Elements.Single().@_Description)
    End Sub

    <Fact>
    Public Sub RoundsTheTaxesIntoTheFeeTotal()
        Dim requestGroup = Requests.RequestGroup()
        ' Removing the mortgage leaves one document, so Single finds exactly one _FEES element.
        requestGroup...<PRIA_DOCUMENT>.Last().Remove()
        Dim fees = Respond(Convert(requestGroup), ResponseType.PRIA_RECORDED_DOCUMENTS)...<_FEES>.Single()

        ' The deed's calculated taxes, 850.425 and 25.0125, on the request's own endorsement.
        Assert.Equal({"850.42", "25.01"}, fees.<_RECORDING_FEE>.Select(Function(f) f.@RecordingEndorsementFeeAmount))
        ' The total adds the rounded amounts: 850.42 + 25.01 = 875.43. Rounding the raw sum,
        ' 850.425 + 25.0125 = 875.4375, would give 875.44 instead.
        Assert.Equal("875.43", fees.@_TotalAmount)
    End Sub

End Class
