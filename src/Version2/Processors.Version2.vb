' Two processors read attributes from XML elements and copy the first result onto the request: a
' payment onto the package, or a recording endorsement onto a given document. Each builds objects
' with a LINQ query over the stored elements, cleans text with RemoveCR, converts numbers with
' ToDecimal or ToInteger, then keeps the first item.
Imports System.Xml
Imports System.Xml.Linq

Imports BrateNo.Common

Imports ERecordingModule
Imports ERecordingModule.Constants
Imports PRIA_Conversion.Version2.ObjectLoaders
Imports PRIA_Conversion.Version2.Filters
Imports ERecordingModule.Domain
Imports BrateNo.Utilities


Namespace Version2


    Public Class PaymentFilter : Inherits AProcessor

        Public Overrides Sub Process()

            Dim payments = From xml In _xmlElement Select New Payment With {
            .Amount = ToDecimal(RemoveCR(xml.@<_Amount>, "")),
            .MethodType = RemoveCR(xml.@<_MethodType>, " "),
            .ReferenceId = ToInteger(RemoveCR(xml.@<_ReferenceIdentifier>, ""))}

            ' Only the first payment is kept; with no elements the package's existing Payment is
            ' left unchanged.
            Dim pay = payments.FirstOrDefault
            If pay IsNot Nothing Then
                _requestPackage.Package.Payment = pay

            End If

        End Sub

        Public Sub New(package As IRequestPackage, xmlElement As IQueryable(Of XElement))
            MyBase.New(package)
            _xmlElement = xmlElement
        End Sub

    End Class

    Public Class RecordEndorsementFilter : Inherits AProcessor
        Private _document As IERecordDocument

        Public Overrides Sub Process()


            Dim endorsements = From xml In _xmlElement Select New RecordingEndorsement With {
            .InstrumentNumber = RemoveCR(xml.@<_InstrumentNumberIdentifier>, " "),
            .Pages = ToInteger(RemoveCR(xml.@<_PagesCount>, "")),
            .Volume = RemoveCR(xml.@<_Volume>, ""),
            .VolumePage = RemoveCR(xml.<_VOLUME_PAGE>.@<_NumberIdentifier>, "")
            }


            ' Count runs the query and FirstOrDefault runs it again; with no elements nothing is
            ' assigned and no error is raised.
            If endorsements.Count > 0 Then

                Dim endorsement = endorsements.FirstOrDefault
                If _document IsNot Nothing Then
                    _document.RecordingEndorsement = endorsement
                Else
                    ' A missing document is reported through HandleError only when an endorsement
                    ' exists.
                    HandleError(New Exception("The Document object is null."))
                End If


            End If


        End Sub

        Public Sub New(document As IERecordDocument, requestPackage As IRequestPackage)
            MyBase.New(requestPackage)
            _document = document
        End Sub

    End Class

End Namespace
