Imports ERecordingModule

''' <summary>
''' The base of every filter. A filter reads its part of the request XML into the request package,
''' and queues and runs the filters of the parts below it.
''' </summary>
Public MustInherit Class AProcessor
    Implements IFilter

    Protected _requestPackage As IRequestPackage
    Protected _xmlElement As IQueryable(Of XElement)
    Protected _nextStepQueue As New List(Of AProcessor)

    Public Sub New(ByVal package As IRequestPackage)
        _requestPackage = package
    End Sub

    Public MustOverride Sub Process() Implements IFilter.Process

    ''' <summary>
    ''' Runs the filter over the given XML in place of the one it was made with.
    ''' </summary>
    Public Sub Process(ByVal xmlElement As IQueryable(Of XElement))
        _xmlElement = xmlElement
        Process()
    End Sub

    Protected Sub HandleError(ByVal ex As Exception)
        HandleError(ex, 0)
    End Sub

    ''' <summary>
    ''' Keeps the exception and reports it in the request's status, where every builder reads it.
    ''' </summary>
    Protected Sub HandleError(ByVal ex As Exception, ByVal sequence As Integer)
        ProcessErrors.Add(ex)
        _requestPackage.Status.Errors.Add(New Domain.RecordingError() With {.Message = ex.Message, .PRIADocumentIndex = sequence})
    End Sub

    Public Property NextFilter As IFilter Implements IFilter.NextFilter

    Public Property ProcessErrors As New List(Of Exception) Implements IFilter.ProcessErrors

    Public ReadOnly Property RequestPackage As IRequestPackage Implements IFilter.RequestPackage
        Get
            Return _requestPackage
        End Get
    End Property

End Class
