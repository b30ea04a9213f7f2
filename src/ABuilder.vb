Imports ERecordingModule

''' <summary>
''' The base of every builder. A builder writes one element of the response, with the elements of
''' its queued steps inside it.
''' </summary>
Public MustInherit Class ABuilder
    Implements IBuilder

    Private _nextStep As IBuilder

    Public Sub New(ByVal package As IResponsePackage, ByVal originalRequest As IRequestPackage)
        Me.ResponsePackage = package
        Me.OriginalRequest = originalRequest
    End Sub

    Public MustOverride Function Build() As XElement Implements IBuilder.Build

    Public Property QueuedSteps As New List(Of IBuilder) Implements IBuilder.QueuedSteps

    ''' <summary>
    ''' An unset step is an EmptyBuilder, which builds nothing.
    ''' </summary>
    Public Property NextStep As IBuilder Implements IBuilder.NextStep
        Get
            If _nextStep Is Nothing Then _nextStep = New Version2.EmptyBuilder()
            Return _nextStep
        End Get
        Set(ByVal value As IBuilder)
            _nextStep = value
        End Set
    End Property

    Public ReadOnly Property ResponsePackage As IResponsePackage Implements IBuilder.ResponsePackage

    Public ReadOnly Property OriginalRequest As IRequestPackage

End Class
