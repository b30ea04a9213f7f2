' Builds the RECORDING_ENDORSEMENT element for one document's endorsement. Its recording details
' become attributes, followed by an optional _VOLUME_PAGE child and then the output of the queued
' child steps, which include a fees step that Build adds itself.
Imports ERecordingModule

Namespace Version2
    Public Class RecordingEndorsementBuilder
        Inherits ABuilder

#Region "Fields"

        ''' <summary>
        ''' The endorsement is set once in the constructor and feeds both the attributes and the
        ''' RecordingFeesBuilder queued in Build.
        ''' </summary>
        Private _recEndorsement As IRecordingEndorsement

#End Region


        Public Overrides Function Build() As System.Xml.Linq.XElement

            ' The fees step is appended when Build runs, so its output follows any steps a caller
            ' queued earlier.
            QueuedSteps.Add(New RecordingFeesBuilder(ResponsePackage, OriginalRequest, _recEndorsement))


            Dim docList As New List(Of System.Xml.Linq.XElement)
            For Each builder As IBuilder In QueuedSteps
                docList.Add(builder.Build)
            Next
            Try
                ' An empty Volume becomes Nothing, which makes the literal leave out _Volume.
                ' _VOLUME_PAGE is added only when VolumePage is non-empty.
                Dim element As XElement = <RECORDING_ENDORSEMENT
                                              _OfficersName=<%= _recEndorsement.CreatedByName %>
                                              _InstrumentNumberIdentifier=<%= _recEndorsement.InstrumentNumber %>
                                              _PagesCount=<%= _recEndorsement.Pages %>
                                              _Volume=<%= If(String.IsNullOrEmpty(_recEndorsement.Volume), Nothing, _recEndorsement.Volume) %>
                                              _RecordedDateTime=<%= _recEndorsement.DateTimeRecordedText %>>
                                              <%= IIf(Not String.IsNullOrEmpty(_recEndorsement.VolumePage), New XElement("_VOLUME_PAGE", New XAttribute("_NumberIdentifier", _recEndorsement.VolumePage)), String.Empty) %>
                                              <%= docList %>
                                          </RECORDING_ENDORSEMENT>
                Return element
            Catch ex As Exception

            End Try

            ' This is reached only when forming the element throws. The caller then receives
            ' Nothing instead of an element.
            Return Nothing
        End Function


        Public Sub New(ByVal package As IResponsePackage, ByVal originalPackage As IRequestPackage, ByVal endorsement As IRecordingEndorsement)
            MyBase.New(package, originalPackage)
            _recEndorsement = endorsement
        End Sub
    End Class
End Namespace
