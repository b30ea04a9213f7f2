' Reads the package element from the supplied XML, copies its identifier, comment and payment
' amount onto the shared request package, then builds a DocumentFilter and a PaymentFilter over
' that element's PRIA_DOCUMENT and PAYMENT children and runs them in queue order. Both child
' filters receive the same request package, so their work lands on the object filled here. Without
' a package element, HandleError is called and no child runs.
Imports System.Xml.Linq
Imports ERecordingModule

Namespace Version2
Public Class PackageFilter
    Inherits AProcessor

    Public Overrides Sub Process()
        Dim result = (From xml In _xmlElement
                      Select New With {.Package = New Domain.Package() With {.Number = xml.@_Identifier.RemoveCR(" "),
                                                                             .Comments = xml.@_Comment.RemoveCR(" "),
                                                                             .MaxPayment = xml.<PAYMENT>.@_Amount.RemoveCR(" ").ToNullableDecimal},
                                       .DocumentQuery = xml.<PRIA_DOCUMENT>,
                                       .PaymentQuery = xml.<PAYMENT>}
                      )

        ' Only the first package element is used; any further ones are ignored.
        If result.Count > 0 Then
            Dim firstResult = result.FirstOrDefault
            _requestPackage.Package = firstResult.Package
            _requestPackage.PackageNumber = firstResult.Package.Number
            _requestPackage.Comments = firstResult.Package.Comments
            _requestPackage.MaxPayment = firstResult.Package.MaxPayment

            ' Documents are queued before payments, so they are processed first.
            _nextStepQueue.Add(New DocumentFilter(_requestPackage, firstResult.DocumentQuery.AsQueryable))
            _nextStepQueue.Add(New PaymentFilter(_requestPackage, firstResult.PaymentQuery.AsQueryable))

            For Each processor In _nextStepQueue
                processor.Process()
            Next
        Else
            HandleError(New Exception("This package must have a package element. XML is null or incorrect."))
        End If
    End Sub

    Public Sub New(ByVal package As IRequestPackage, ByVal xmlElement As IQueryable(Of XElement))
        MyBase.New(package)
        _xmlElement = xmlElement
    End Sub
End Class
End Namespace
