' Turns each document element of an incoming recording package into a document record and appends
' it to the request package. Each element is checked for an instrument code, a known instrument
' type and a unique integer sequence, then filled with parties, legal description, related
' documents, assessor numbers, fees and fee inputs. Endorsement and embedded-file sub-processors
' then run on it, and its taxes are set. Problems go through HandleError and the loop keeps going,
' so one bad element does not stop the rest. The constructor must supply the package and the
' elements before Process is called.
Imports ERecordingModule
Imports ERecordingModule.Domain
Imports ERecordingModule.Repository
Imports ERecordingModule.TypeDefinition
Imports PRIA_Conversion.Extensions

Namespace Version2
    Public Class DocumentFilter
        Inherits AProcessor

        ''' <summary>
        ''' The document elements Process reads; it is set only by the constructor.
        ''' </summary>
        Dim _xmlElement As IQueryable(Of XElement)

        Public Overrides Sub Process()
            ' Deferred query: each record is built from one element's attributes, and the raw
            ' child elements are kept beside it for the conversions further down.
            Dim documents = From docs In _xmlElement
                 Select New With {.Document = New ERecordDocument With {.Id = docs.@_ID.RemoveCR("").ToInteger, _
                                            .InstrumentCode = docs.@_Code.RemoveCR(" "), _
                                            .Consideration = docs.<CONSIDERATION>.@_Amount.RemoveCR("").ToNullableDecimal, _
                                            .MortgageConsideration = docs.<MORTGAGE_CONSIDERATION>.@OriginalLoanAmount.RemoveCR("").ToNullableDecimal, _
                                            .DepartmentFromPackage = (docs.@_UniqueIdentifier.RemoveCR("")).ToNullableDecimal, _
                                            .ExpectedFeesTotal = docs.<RECORDING_ENDORSEMENT>.<_FEES>.@_TotalAmount.RemoveCR(" ").ToNullableDecimal}, _
                                            .Sequence = docs.@RecordableDocumentSequenceIdentifier.RemoveCR(""), _
                                            .ReturnTo = docs.<PARTIES>.<RETURN_TO_PARTY>, _
                                            .Grantees = docs.<GRANTEE>, _
                                            .Grantors = docs.<GRANTOR>, _
                                            .Legals = docs.<PROPERTY>.<_LEGAL_DESCRIPTION>, _
                                            .RelatedDocs = docs.<RECORDABLE_DOCUMENT>.<_ASSOCIATED_DOCUMENT>, _
                                            .RecordingEndorsement = docs.<RECORDING_ENDORSEMENT>, _
                                            .EmbeddedFiles = docs.<EMBEDDED_FILE>, _
                                            .AssessorNumbers = docs.<PROPERTY>.<_LEGAL_DESCRIPTION>.<PARCEL_IDENTIFICATION>, _
                                            .IndividualFees = docs.<RECORDING_ENDORSEMENT>.<_FEES>.<_FEE>, _
                                            .FeeInputs = docs.<FEE_INPUTS>.<FEE_INPUT> _
                                          }

            ' Enumerating for Count and again in the For Each runs the projection twice, so the
            ' records added below come from the loop's pass.
            Dim retRecords As Boolean = documents.Count > 0
            If retRecords Then
                Dim usedSequences = New List(Of Integer)
                For Each document In documents
                    ' An empty instrument code skips the whole document; it is reported in the
                    ' final Else and never added.
                    retRecords = Not String.IsNullOrEmpty(document.Document.InstrumentCode)
                    If retRecords Then
                        Dim insttype = Instruments.FindInstrumentTypeByCode(document.Document.InstrumentCode)
                        ' An unknown instrument type is only reported, and the document is still
                        ' processed and added.
                        retRecords = insttype Is Nothing
                        If retRecords Then
                            ' The sequence is set here so the error can carry it; an empty
                            ' identifier becomes 0.
                            document.Document.Sequence = If(Not String.IsNullOrEmpty(document.Sequence), document.Sequence.ToInteger, 0)
                            HandleError(New Exception(String.Format("The Instrument type {0} does not exist.", document.Document.InstrumentCode)), document.Document.Sequence)
                        End If
                        Dim tmpDoc As IERecordDocument = document.Document
                        ' A missing, non-numeric or duplicate sequence is reported, and the
                        ' document is still added without taking that number.
                        retRecords = Not document.Sequence.IsInteger()
                        If retRecords Then
                            HandleError(New Exception("This packages document must have a RecordableDocumentSequenceIdentifier."))
                        Else
                            retRecords = isCurrentSequenceUsed(CInt(document.Sequence), usedSequences)
                            If retRecords Then
                                HandleError(New Exception("The RecordableDocumentSequenceIdentifier value must be unique for each document."))
                            Else
                                tmpDoc.Sequence = CInt(document.Sequence)
                                usedSequences.Add(tmpDoc.Sequence)
                            End If
                        End If

                        ' Only the first legal description element is converted, and
                        ' FirstOrDefault yields Nothing when there is none.
                        tmpDoc.Grantors = document.Grantors.ConvertToParties(PartyType.Grantor)
                        tmpDoc.Grantees = document.Grantees.ConvertToParties(PartyType.Grantee)
                        tmpDoc.Legals = document.Legals.FirstOrDefault().ConvertToLegal()
                        tmpDoc.ReturnTo = document.ReturnTo.ConvertToParty(PartyType.ReturnTo)
                        tmpDoc.RelatedDocuments = document.RelatedDocs.ConvertToRelated
                        tmpDoc.AssessorNumbers = document.AssessorNumbers.ConvertToAssessor
                        tmpDoc.ExpectedFees = document.IndividualFees.ConvertToExpectedFees
                        tmpDoc.PriaFeeInputs = document.FeeInputs.ConvertToFeeInputs

                        ' The sub-processors receive the same record and package, so they can add
                        ' to the record before it is stored.
                        Dim rEndorsement As AProcessor = New RecordEndorsementFilter(tmpDoc, _requestPackage)
                        rEndorsement.Process(document.RecordingEndorsement.AsQueryable)

                        Dim embedFiles As AProcessor = New EmbeddedFileFilter(tmpDoc, _requestPackage)
                        embedFiles.Process(document.EmbeddedFiles.AsQueryable)

                        ' A package id of 0 means the taxes are calculated; any other id means
                        ' they are retrieved for that package.
                        If _requestPackage.ePackageId = 0 Then
                            Taxes.CalculateTaxes(tmpDoc)
                        Else
                            Taxes.RetrieveTaxes(tmpDoc, _requestPackage.ePackageId)
                        End If
                        _requestPackage.Package.Documents.Add(tmpDoc)
                    Else
                        HandleError(New Exception("This packages document must have a intsrument/document type."))
                    End If
                Next
                ' This counts every document in the package, including any that were there before
                ' this call.
                _requestPackage.DocumentCount = _requestPackage.Package.Documents.Count
            Else
                HandleError(New Exception("This package must have a Document."))
            End If
        End Sub

        ''' <summary>
        ''' Linear search through the sequences taken so far in this Process call; FindIndex returns
        ''' -1 when there is no match, so used {1, 2} and 2 give 1 and the result is True.
        ''' </summary>
        Private Function isCurrentSequenceUsed(ByVal currentsequence As Integer, ByVal usedSequences As List(Of Integer)) As Boolean
            Dim foundAt As Integer = usedSequences.FindIndex(Function(i) i = currentsequence)
            Return foundAt > -1
        End Function

        ''' <summary>
        ''' The package goes to the base processor, which provides the _requestPackage that Process
        ''' fills.
        ''' </summary>
        Public Sub New(ByVal package As IRequestPackage, ByVal xmlElement As IQueryable(Of XElement))
            MyBase.New(package)
            _xmlElement = xmlElement
        End Sub

    End Class
End Namespace
