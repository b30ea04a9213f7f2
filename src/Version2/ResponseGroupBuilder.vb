' Turns a response package into a RESPONSE_GROUP element by choosing steps for the package's
' response type, queuing them, and building them in order as the group's children. While choosing,
' it stamps the response package with its final type, status, package and ePackage ID, which
' nested builders such as PriaResponseBuilder read later. For recorded documents it also merges
' recording data into the request and looks up document IDs and assessor numbers. No XML exists
' until the final loop, and nested builders run their own queues from inside that loop.
Imports ERecordingModule

Namespace Version2
    Public Class ResponseGroupBuilder
        Inherits ABuilder

        Public Overrides Function Build() As System.Xml.Linq.XElement
            ' A type that matches no case queues nothing here, so the group holds only what
            ' QueuedSteps already contained.
            Select Case ResponsePackage.ResponseType
                Case TypeDefinition.ResponseType.NA
                    ' NA is promoted to a plain PRIA_RESPONSE. The status stays REJECTED if the
                    ' request was rejected and becomes OK for any other description.
                    ResponsePackage.ResponseType = TypeDefinition.ResponseType.PRIA_RESPONSE
                    ResponsePackage.Status = If(OriginalRequest.Status.Description = TypeDefinition.StatusType.REJECTED, OriginalRequest.Status.Description, TypeDefinition.StatusType.OK)

                    ResponsePackage.ePackageId = OriginalRequest.ePackageId
                    ResponsePackage.Package = OriginalRequest.Package


                    ' This PriaResponseBuilder gets no document steps, so its PACKAGE is empty.
                    ' STATUS is a sibling of RESPONSE in the group, not inside it.
                    QueuedSteps.Add(New PriaResponseBuilder(ResponsePackage, OriginalRequest))
                    QueuedSteps.Add(New GetStatusBuilder(ResponsePackage, OriginalRequest))
                Case TypeDefinition.ResponseType.PRIA_RESPONSE
                    ResponsePackage.ResponseType = TypeDefinition.ResponseType.PRIA_RESPONSE
                    ResponsePackage.Package = OriginalRequest.Package
                    ResponsePackage.Status = OriginalRequest.Status.Description

                    Dim PriaResponseBuilder As New PriaResponseBuilder(ResponsePackage, OriginalRequest)
                    ' Each document's DocumentBuilder is nested in the PRIA response, so documents
                    ' land under PACKAGE. With no package, PACKAGE is empty.
                    If OriginalRequest.Package IsNot Nothing Then
                        For Each document As IERecordDocument In OriginalRequest.Package.Documents
                            Dim DocBuilder As New DocumentBuilder(ResponsePackage, OriginalRequest, document)
                            PriaResponseBuilder.QueuedSteps.Add(DocBuilder)
                        Next
                    End If

                    QueuedSteps.Add(PriaResponseBuilder)
                    Dim getStatusBuilder As New GetStatusBuilder(ResponsePackage, OriginalRequest)
                    QueuedSteps.Add(getStatusBuilder)

                Case TypeDefinition.ResponseType.PRIA_RECORDED_DOCUMENTS
                    ResponsePackage.ResponseType = TypeDefinition.ResponseType.PRIA_RECORDED_DOCUMENTS
                    ResponsePackage.Package = OriginalRequest.Package
                    ResponsePackage.ePackageId = OriginalRequest.ePackageId
                    'The package status contains a description for
                    '  the package so no need to look at the Submissions
                    ResponsePackage.Status = OriginalRequest.Status.Description
                    ' With errors, only the status step is queued, and GetStatusBuilder switches
                    ' to its error form. Parties and documents are skipped entirely.
                    If OriginalRequest.Status.Errors.Count > 0 Then
                        QueuedSteps.Add(New GetStatusBuilder(ResponsePackage, OriginalRequest))
                    Else
                        ' Queue order is output order: the responding, respond-to and submitting
                        ' parties come before the PRIA response. A party builder that finds no
                        ' party contributes nothing.
                        QueuedSteps.Add(New RespondingPartyBuilder(ResponsePackage, OriginalRequest))
                        QueuedSteps.Add(New RespondToPartyBuilder(ResponsePackage, OriginalRequest))
                        QueuedSteps.Add(New SubmittingPartyBuilder(ResponsePackage, OriginalRequest))
                        Dim priaResponseBuilder As New PriaResponseBuilder(ResponsePackage, OriginalRequest)
                        If OriginalRequest.Package IsNot Nothing Then
                            Dim documentService As New Services.DocumentService(Repository.ConnectionInfo)
                            Dim mergeEngine As New Domain.BrateNo.DocumentRecordingMerger()
                            ' The merge runs once on the whole request, before the loop reads each
                            ' document's RecordingEndorsement and EmbeddedFile.
                            mergeEngine.Merge(OriginalRequest)

                            For Each document As IERecordDocument In OriginalRequest.Package.Documents
                                ' The endorsement is tagged with its document's sequence before an
                                ' endorsement builder is created for it.
                                document.RecordingEndorsement.DocSequence = document.Sequence

                                Dim DocBuilder As New DocumentBuilder(ResponsePackage, OriginalRequest, document)

                                ' Within each document, this queue order places the endorsement
                                ' first, then the embedded file, then any parcel numbers.
                                DocBuilder.QueuedSteps.Add(New RecordingEndorsementBuilder(ResponsePackage, OriginalRequest, document.RecordingEndorsement))

                                DocBuilder.QueuedSteps.Add(New EmbeddedFileBuilder(ResponsePackage, OriginalRequest, document.EmbeddedFile))
                                ' The database document ID is found from the package number plus
                                ' the embedded file's sequence. That ID is then the only filter
                                ' for the assessor-number lookup.
                                Dim documentId As Integer = documentService.GetDocumentIDForEPackageAndSequence(OriginalRequest.PackageNumber, document.EmbeddedFile.DocumentSequence)
                                Dim parcelNumberCriteria As New BrateNoCommon.Criteria.AssessorNumberCriteria()
                                parcelNumberCriteria.DocumentIDFilters = New List(Of Integer)
                                parcelNumberCriteria.DocumentIDFilters.Add(documentId)
                                Dim parcelNumbers As List(Of BrateNoCommon.POCO.AssessorNumber) = documentService.GetAssessorNumbersByDocumentId(parcelNumberCriteria)

                                ' A ParcelNumberBuilder is queued only when at least one assessor
                                ' number came back, so documents without parcels get no parcel
                                ' step.
                                If parcelNumbers.Any Then
                                    DocBuilder.QueuedSteps.Add(New Response.ParcelNumberBuilder(ResponsePackage, OriginalRequest, parcelNumbers))
                                End If

                                priaResponseBuilder.QueuedSteps.Add(DocBuilder)
                            Next
                        End If

                        QueuedSteps.Add(priaResponseBuilder)
                    End If
                Case TypeDefinition.ResponseType.PRIA_SUBMISSIONS_LIST
                    ResponsePackage.ResponseType = TypeDefinition.ResponseType.PRIA_SUBMISSIONS_LIST
                    ResponsePackage.Package = OriginalRequest.Package
                    ResponsePackage.ePackageId = OriginalRequest.ePackageId
                    'The package status contains a description for
                    '  the package so no need to look at the Submissions
                    ResponsePackage.Status = OriginalRequest.Status.Description
                    ' The error rule matches recorded documents. Without errors, only plain
                    ' document steps are queued, with no parties and no recording details.
                    If OriginalRequest.Status.Errors.Count > 0 Then
                        QueuedSteps.Add(New GetStatusBuilder(ResponsePackage, OriginalRequest))
                    Else

                        Dim priaResponseBuilder As New PriaResponseBuilder(ResponsePackage, OriginalRequest)
                        If OriginalRequest.Package IsNot Nothing Then
                            For Each document As IERecordDocument In OriginalRequest.Package.Documents
                                Dim DocBuilder As New DocumentBuilder(ResponsePackage, OriginalRequest, document)
                                priaResponseBuilder.QueuedSteps.Add(DocBuilder)
                            Next
                        End If

                        QueuedSteps.Add(priaResponseBuilder)
                    End If
                Case TypeDefinition.ResponseType.PRIA_DOCUMENT_TYPE_LIST
                    ResponsePackage.ResponseType = TypeDefinition.ResponseType.PRIA_DOCUMENT_TYPE_LIST
                    ' The document-type list gets only its own builder, with no status, no parties
                    ' and no PRIA response envelope.
                    Dim docTypesBuilder As New DocumentTypesBuilder(ResponsePackage, OriginalRequest)
                    QueuedSteps.Add(docTypesBuilder)
            End Select

            Dim stepList As New List(Of System.Xml.Linq.XElement)
            For Each builder As IBuilder In QueuedSteps
                stepList.Add(builder.Build)
            Next

            ' The version attribute is fixed at 2.4.1 for every response type.
            Dim responseGroup As XElement = <RESPONSE_GROUP PRIAVersionIdentifier="2.4.1"><%= stepList %></RESPONSE_GROUP>
            Return responseGroup
        End Function


        Public Sub New(ByVal package As IResponsePackage)
            ' The original request is taken from the response package, so the package must already
            ' carry it.
            MyBase.New(package, package.OriginalRequest)
        End Sub

    End Class
End Namespace
