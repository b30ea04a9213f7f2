' Builds parts of an e-recording response as XML elements with Visual Basic XML literals, each
' class passing the response package and original request to the ABuilder constructor. The
' embedded-file and document builders call Build on every IBuilder in QueuedSteps, in queue order,
' and nest the results inside their own element, so a tree of builders yields a nested document.
' The document, fees and error builders also read OriginalRequest. ErrorStatusBuilder writes back
' to the request's status, so its Build changes shared request state.
Imports ERecordingModule.TypeDefinition

Namespace Version2
Public Class EmbeddedFileBuilder
    Inherits ABuilder

    ''' <summary>
    ''' Source of every attribute and DOCUMENT child below; assigned only by the constructor.
    ''' </summary>
    Private _embeddedFile As ERecordingModule.IEmbeddedFile
    Public Overrides Function Build() As System.Xml.Linq.XElement
        ' Queued child results are collected first but embedded after the DOCUMENT elements, in
        ' queue order.
        Dim list As List(Of XElement) = New List(Of XElement)
        For Each builder As IBuilder In Me.QueuedSteps
            list.Add(builder.Build())
        Next

        ' Each entry in DocumentImages becomes a DOCUMENT element whose text is its encoded file;
        ' NonRecordable True gives Y and False gives N.
        Return <EMBEDDED_FILE
                   ID=<%= _embeddedFile.Id %>
                   EmbeddedFileType=<%= _embeddedFile.FileType %>
                   EmbeddedFileName=<%= _embeddedFile.FileName %>
                   FileEncodingType=<%= _embeddedFile.EncodingType %>
                   FileDescription=<%= _embeddedFile.Description %>>

                   <%= From embeddedDocument In _embeddedFile.DocumentImages
                       Select <DOCUMENT
                                  _Code=<%= embeddedDocument.InstrumentCode %>
                                  RecordableDocumentType=<%= embeddedDocument.InstrumentName %>
                                  _DocumentNonRecordableIndicator=<%= If(embeddedDocument.NonRecordable, "Y", "N") %>
                                  ><%= embeddedDocument.EncodedFile %></DOCUMENT> 
                   %>
                   <%= list %>
               </EMBEDDED_FILE>

    End Function

    Public Sub New(package As ERecordingModule.IResponsePackage, originalPackage As ERecordingModule.IRequestPackage, embeddedFile As ERecordingModule.IEmbeddedFile)
        MyBase.New(package, originalPackage)
        Me._embeddedFile = embeddedFile
    End Sub
End Class

Public Class DocumentBuilder
    Inherits ABuilder

    Private _document As ERecordingModule.IERecordDocument
    Public Overrides Function Build() As System.Xml.Linq.XElement
        Dim list As List(Of XElement) = New List(Of XElement)
        ' The errors come from the request-wide status with no filter on this document, and only
        ' those flagged IsRejection are emitted, ahead of any queued child elements.
        For Each err As ERecordingModule.IRecordingError In Me.OriginalRequest.Status.Errors
            If err.IsRejection Then
                list.Add(<REJECTION_REASON><%= err.Message %></REJECTION_REASON>)
            End If
        Next

        For Each builder As IBuilder In Me.QueuedSteps
            list.Add(builder.Build())
        Next

        Return <PRIA_DOCUMENT _Code=<%= Me._document.InstrumentCode %>>
                   <%= list %>
               </PRIA_DOCUMENT>
    End Function

    Public Sub New(package As ERecordingModule.IResponsePackage, originalPackage As ERecordingModule.IRequestPackage, document As ERecordingModule.IERecordDocument)
        MyBase.New(package, originalPackage)
        Me._document = document
    End Sub
End Class

Public Class RecordingFeesBuilder
    Inherits ABuilder

    Private _recEndorsement As ERecordingModule.IRecordingEndorsement
    Public Overrides Function Build() As System.Xml.Linq.XElement
        ' Starts from the endorsement's own total; each tax found below is added after
        ' Decimal.Round to two places, which rounds midpoints to even, so a total of 50 with deed
        ' tax 12.345 gives a tax line of 12.34 and a total of 62.34.
        Dim total = _recEndorsement.TotalAmount
        Dim ls As List(Of XElement) = New List(Of XElement)

        ' One fee line per recording fee, always placed before any tax lines.
        For Each fee As ERecordingModule.IFee In _recEndorsement.RecordingFees
            ls.Add(<_RECORDING_FEE
                       RecordingEndorsementFeeAmount=<%= fee.Amount %>
                       RecordingEndorsementFeeDescription=<%= fee.Name %>/>)
        Next

        ' The three tax descriptions are read from stored options on every Build, even when no tax
        ' applies.
        Dim deedTaxDescription = ERecordingModule.Repository.Options.GetValueFromOptions(Utilities.Keys.eRecording.DeedTaxPRIADescription)
        Dim mortgageTaxDescription = ERecordingModule.Repository.Options.GetValueFromOptions(Utilities.Keys.eRecording.MortgageTaxPRIADescription)
        Dim trustTaxDescription = ERecordingModule.Repository.Options.GetValueFromOptions(Utilities.Keys.eRecording.PublicTrustTaxPRIADescription)

        ' The endorsement is matched to a request document by Sequence and only the first match is
        ' used; with no match the output holds just the recording fees and the unchanged
        ' TotalAmount.
        Dim eDocuments = Me.OriginalRequest.Package.Documents.Where(Function(d) d.Sequence = _recEndorsement.DocSequence)
        If eDocuments.Any Then
            Dim eDoc = eDocuments.FirstOrDefault

            ' Each tax that has a value adds one line and raises the total; a tax without a value
            ' adds nothing.
            If eDoc.Taxes.DeedTax.HasValue Then
                ls.Add(<_RECORDING_FEE
                           RecordingEndorsementFeeAmount=<%= Decimal.Round(eDoc.Taxes.DeedTax.Value, 2) %>
                           RecordingEndorsementFeeDescription=<%= deedTaxDescription %>
                           />
                )

                total += Decimal.Round(eDoc.Taxes.DeedTax.Value, 2)
            End If

            If eDoc.Taxes.MortgageTax.HasValue Then
                ls.Add(<_RECORDING_FEE
                           RecordingEndorsementFeeAmount=<%= Decimal.Round(eDoc.Taxes.MortgageTax.Value, 2) %>
                           RecordingEndorsementFeeDescription=<%= mortgageTaxDescription %>
                           />
                )

                total += Decimal.Round(eDoc.Taxes.MortgageTax.Value, 2)
            End If

            If eDoc.Taxes.PublicTrustTax.HasValue Then
                ls.Add(<_RECORDING_FEE
                           RecordingEndorsementFeeAmount=<%= Decimal.Round(eDoc.Taxes.PublicTrustTax.Value, 2) %>
                           RecordingEndorsementFeeDescription=<%= trustTaxDescription %>
                           />
                )

                total += Decimal.Round(eDoc.Taxes.PublicTrustTax.Value, 2)
            End If
        End If

        Return <_FEES _ID=<%= _recEndorsement.ReceiptNumber %> _TotalAmount=<%= total %>>
                   <%= ls %>
               </_FEES>
    End Function

    Public Sub New(package As ERecordingModule.IResponsePackage, originalPackage As ERecordingModule.IRequestPackage, recEndorsement As ERecordingModule.IRecordingEndorsement)
        MyBase.New(package, originalPackage)
        Me._recEndorsement = recEndorsement
    End Sub
End Class

Public Class DocumentTypesBuilder
    Inherits ABuilder

    Public Overrides Function Build() As System.Xml.Linq.XElement
        ' Lists every instrument type from the repository; unlike the other builders it ignores
        ' QueuedSteps and produces the root PRIA_RESPONSE element itself.
        Dim instruments = ERecordingModule.Repository.Instruments.GetInstrumentTypes

        Dim ls As List(Of XElement) = New List(Of XElement)
        For Each instrument In instruments
            ' Embedding an empty string gives the element empty text, so it is written with
            ' separate start and end tags instead of as a self-closing tag.
            ls.Add(<PRIA_DOCUMENT
                       _Code=<%= instrument.Code %>
                       RecordableDocumentType=<%= instrument.Name %>><%= "" %></PRIA_DOCUMENT>
        )
        Next

        ' _Type carries the string form of the response package's ResponseType.
        Return <PRIA_RESPONSE
                   _Type=<%= Me.ResponsePackage.ResponseType.ToString %>>
                   <%= ls %>
               </PRIA_RESPONSE>

    End Function

    Public Sub New(package As ERecordingModule.IResponsePackage, originalRequest As ERecordingModule.IRequestPackage)
        MyBase.New(package, originalRequest)
    End Sub
End Class

Public Class EmptyBuilder
    Inherits ABuilder

    ''' <summary>
    ''' When a parent adds this Nothing to its child list, LINQ to XML skips the null content, so no
    ''' child element appears.
    ''' </summary>
    Public Overrides Function Build() As System.Xml.Linq.XElement
        'DO NOTHING
        Return Nothing
    End Function

    Public Sub New()
        ' New empty packages satisfy the base constructor, so this builder needs no arguments.
        MyBase.New(New ERecordingModule.Domain.EResponsePackage, New ERecordingModule.Domain.ERequestPackage)
    End Sub
End Class

Public Class ErrorStatusBuilder
    Inherits ABuilder

    Public Overrides Function Build() As System.Xml.Linq.XElement
        ' Any status other than ProcessingReject is overwritten with FileReject on the request
        ' itself, so the output description is one of those two values and the change outlasts
        ' this call.
        If Not (Me.OriginalRequest.Status.Description = StatusType.ProcessingReject) Then
            Me.OriginalRequest.Status.Description = StatusType.FileReject
        End If

        ' One RECORDING_ERROR per status error, rejections or not, with _TypeOtherDescription
        ' carrying the error's PRIADocumentIndex.
        Return <STATUS _Description=<%= Me.OriginalRequest.Status.Description %>>
                   <%= From e In Me.OriginalRequest.Status.Errors
                       Select <RECORDING_ERROR
                                  _Description=<%= e.Message %>
                                  _TypeOtherDescription=<%= e.PRIADocumentIndex %>
                                  ><%= "" %></RECORDING_ERROR>
                   %>
               </STATUS>
    End Function

    Public Sub New(package As ERecordingModule.IResponsePackage, originalPackage As ERecordingModule.IRequestPackage)
        MyBase.New(package, originalPackage)
    End Sub
End Class
End Namespace
