' A processor that always holds a request package, substituting a new Domain.ERequestPackage when
' given Nothing.
Imports ERecordingModule

Namespace Version2
Public Class ErrorFilter
    Inherits AProcessor
    Public Sub New(ByVal package As IRequestPackage)
        MyBase.New(package)

        If _requestPackage Is Nothing Then _requestPackage = New Domain.ERequestPackage()
    End Sub

    Public Overrides Sub Process()

    End Sub
End Class
End Namespace
