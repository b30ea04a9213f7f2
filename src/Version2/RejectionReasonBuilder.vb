' Turns the original request's status errors into a PRIA_DOCUMENT element of rejection reasons,
' and returns Nothing when no error was recorded.
Imports ERecordingModule
Imports System.Xml.Linq

Namespace Version2
Public Class RejectionReasonBuilder
  Inherits ABuilder

  Public Overrides Function Build() As System.Xml.Linq.XElement
    If Me.OriginalRequest.Status.Errors.Count > 0 Then
      Dim pria_document As New XElement(XName.Get("PRIA_DOCUMENT"))
      ' Each error message becomes one REJECTION_REASON child in list order, so two errors give
      ' two children.
      pria_document.Add(From e In Me.OriginalRequest.Status.Errors Select (New XElement(XName.Get("REJECTION_REASON", ""), e.Message)))
      Return pria_document
    Else
      Return Nothing
    End If


  End Function

#Region " Constructors "
  Public Sub New(ByVal package As IResponsePackage, ByVal originalPackage As IRequestPackage)
    MyBase.New(package, originalPackage)
  End Sub
#End Region
End Class
End Namespace
