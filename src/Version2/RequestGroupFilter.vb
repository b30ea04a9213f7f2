Namespace Version2
''' <summary>
''' Only the first REQUEST GROUP in the input is read; any further groups are ignored.
''' </summary>
Public Class RequestGroupFilter : Inherits AProcessor

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RequestGroupFilter" /> class that handles sorting all the elements within a REQUEST GROUP.
    ''' </summary>
    ''' <param name="package">The package being handled.</param>
    ''' <param name="xmlElement">The XML element that is being used to collect data from.</param>
    Public Sub New(ByVal package As ERecordingModule.IRequestPackage, ByVal xmlElement As IQueryable(Of XElement))
        MyBase.New(package)
        _xmlElement = xmlElement
    End Sub

    ''' <summary>
    ''' Proccesses the filtering of data out of a Request Group element into the package.
    ''' </summary>
    Public Overrides Sub Process()
        ' Checking for Nothing first keeps Count from being called on a null query; an empty query
        ' is reported the same way as a missing one.
        If _xmlElement IsNot Nothing AndAlso _xmlElement.Count > 0 Then

            ' This portion handles the actual filtering.
            Dim request = (From reqGroup In _xmlElement
                           Select Version = reqGroup.@PRIAVersionIdentifier.RemoveCR(" "),
                                  RequestDateTime = reqGroup.Elements(XName.Get("REQUEST", "")).@RequestDateTime,
                                  ReqPartyQuery = reqGroup.Elements(XName.Get("REQUESTING_PARTY", "")),
                                  RecPartyQuery = reqGroup.Elements(XName.Get("RECEIVING_PARTY", "")),
                                  SbmtPartyQuery = reqGroup.Elements(XName.Get("SUBMITTING_PARTY", "")),
                                  RequestQuery = reqGroup.Elements(XName.Get("REQUEST", "")).Elements(XName.Get("PRIA_REQUEST", "")).Elements(XName.Get("PACKAGE", ""))
                          ).FirstOrDefault

            ' Absent child elements give empty sequences rather than Nothing, so all four filters
            ' are queued even when a party or PACKAGE is missing.
            If request IsNot Nothing Then

                ' This portion assigns values to the package at hand.
                _requestPackage.VersionIdentifier = request.Version

                ' This portion adds the data retrieved from the Request Group to the queue.
                _nextStepQueue.Add(New RequestingPartyFilter(_requestPackage, request.ReqPartyQuery.AsQueryable))
                _nextStepQueue.Add(New ReceivingPartyFilter(_requestPackage, request.RecPartyQuery.AsQueryable))
                _nextStepQueue.Add(New SubmittingPartyFilter(_requestPackage, request.SbmtPartyQuery.AsQueryable))
                _nextStepQueue.Add(New PackageFilter(_requestPackage, request.RequestQuery.AsQueryable))

                ' This portion processes all the child elements.
                For Each filter As AProcessor In _nextStepQueue
                    ' Filters run in the order queued, all writing to the same package:
                    ' requesting, receiving and submitting parties, then packages.
                    filter.Process()
                Next

            Else
                HandleError(New Exception("The REQUEST element XML for this package is null or incorrect."))
            End If
        Else
            HandleError(New Exception("This package must have a request group element. XML is null or incorrect."))
        End If
    End Sub

End Class
End Namespace
