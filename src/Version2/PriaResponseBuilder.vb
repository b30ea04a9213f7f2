' Builds the PRIA_RESPONSE envelope. Every queued step is built in queue order, and the results
' become the children of a PACKAGE element nested inside RESPONSE and RESPONSE_DATA.
Imports ERecordingModule

Namespace Version2
    Public Class PriaResponseBuilder
        Inherits ABuilder


        Public Overrides Function Build() As System.Xml.Linq.XElement
            Dim stepList As New List(Of System.Xml.Linq.XElement)
            ' ResponseGroupBuilder queues one DocumentBuilder per document here. A step that
            ' returns Nothing adds no child when the list is embedded.
            For Each builder As IBuilder In QueuedSteps
                stepList.Add(builder.Build)
            Next

            ' _Type reads ResponseType when Build runs, so it shows whatever ResponseGroupBuilder
            ' assigned beforehand. _Identifier comes from the request's package number.
            Dim wrapper As XElement = <RESPONSE ResponseDateTime=<%= ResponsePackage.DateTimeOfText %>>
                                          <RESPONSE_DATA>
                                              <PRIA_RESPONSE _Type=<%= ResponsePackage.ResponseType.ToString() %>>
                                                  <PACKAGE _Identifier=<%= OriginalRequest.PackageNumber %>>
                                                      <%= stepList %>
                                                  </PACKAGE>
                                              </PRIA_RESPONSE>
                                          </RESPONSE_DATA>
                                      </RESPONSE>

            Return wrapper

        End Function


        Public Sub New(ByVal package As IResponsePackage, ByVal originalPackage As IRequestPackage)
            MyBase.New(package, originalPackage)
        End Sub
    End Class
End Namespace
