' Stand-in for the e-recording module's recording merger: the recordings come from the data file
' that plays the e-recording database.
Imports ERecordingModule.Repository

Namespace ERecordingModule.Domain.BrateNo

    Public Class DocumentRecordingMerger

        ''' <summary>
        ''' Each document of the request's package for which a recording is stored gets it as its
        ''' endorsement. Text the store lacks is String.Empty, never Nothing.
        ''' </summary>
        Public Sub Merge(ByVal request As IRequestPackage)
            For Each document In request.Package.Documents
                Dim recording = StoredDocument(request.ePackageId, document.Sequence)?.Element("RECORDING")
                If recording IsNot Nothing Then
                    Dim endorsement As New RecordingEndorsement With {.InstrumentNumber = If(recording.@InstrumentNumber, String.Empty),
                                                                      .Pages = If(CType(recording.Attribute("Pages"), Integer?), 0),
                                                                      .Volume = If(recording.@Volume, String.Empty),
                                                                      .VolumePage = If(recording.@VolumePage, String.Empty),
                                                                      .CreatedByName = If(recording.@OfficersName, String.Empty),
                                                                      .DateTimeRecordedText = If(recording.@RecordedDateTime, String.Empty),
                                                                      .ReceiptNumber = If(recording.@ReceiptNumber, String.Empty)}
                    For Each fee In recording.<FEE>
                        endorsement.RecordingFees.Add(New RecordingFee With {.Name = fee.@Name, .Amount = CDec(fee.Attribute("Amount"))})
                    Next
                    endorsement.TotalAmount = endorsement.RecordingFees.Sum(Function(f) f.Amount)
                    document.RecordingEndorsement = endorsement
                End If
            Next
        End Sub

    End Class

End Namespace
