' Produces the STATUS element of a response, or hands off to ErrorStatusBuilder when the original
' request carries errors.
Imports ERecordingModule

Namespace Version2
    Public Class GetStatusBuilder
        Inherits ABuilder


        Public Overrides Function Build() As System.Xml.Linq.XElement
            ' Even one error selects the error form, so the normal description and NextStep output
            ' are never emitted when errors are present.
            If OriginalRequest.Status.Errors.Count > 0 Then
                Dim errorStatusBuilder As New ErrorStatusBuilder(ResponsePackage, OriginalRequest)
                Return errorStatusBuilder.Build()
            Else
                Dim status As XElement = <STATUS _Description=<%= OriginalRequest.Status.Description.ToString %>><%= NextStep.Build %></STATUS>
                Return status
            End If

        End Function


        Public Sub New(ByVal package As IResponsePackage, ByVal originalRequest As IRequestPackage)

            MyBase.New(package, originalRequest)
        End Sub
    End Class
End Namespace
