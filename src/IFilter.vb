' Declares a chainable request filter that collects its processing errors as exceptions.
Imports ERecordingModule

Public Interface IFilter
  Sub Process()

  Property NextFilter() As IFilter

  Property ProcessErrors() As List(Of Exception)
  ReadOnly Property RequestPackage() As IRequestPackage
    
End Interface
