' Builds the RESPOND_TO_PARTY element from the requesting party's unparsed name and location, with
' one attribute per address field.
Imports ERecordingModule

Namespace Version2
    Public Class RespondToPartyBuilder
        Inherits ABuilder


        Public Overrides Function Build() As System.Xml.Linq.XElement
            ' The requesting party supplies this element, while RespondingPartyBuilder uses the
            ' receiving party instead.
            Dim p As ERecordingModule.Domain.AContactParty = OriginalRequest.RequestingParty

            ' When there is no requesting party, the builder returns Nothing, and the list that
            ' embeds it gets no child for it.
            If p IsNot Nothing Then
                ' A location field that is Nothing leaves its attribute out. Location itself is
                ' read directly, so a non-null party is expected to have one.
                Dim element As XElement = <RESPOND_TO_PARTY
                                              _Name=<%= p.UnparsedName %>
                                              _StreetAddress=<%= p.Location.StreetAddress %>
                                              _StreetAddress2=<%= p.Location.StreetAddress2 %>
                                              _City=<%= p.Location.City %>
                                              _State=<%= p.Location.State %>
                                              _Country=<%= p.Location.Country %>
                                              _PostalCode=<%= p.Location.ZipCode %>></RESPOND_TO_PARTY>
                Return element
            Else
                Return Nothing
            End If

        End Function


        Public Sub New(ByVal package As IResponsePackage, ByVal originalRequest As IRequestPackage)
            MyBase.New(package, originalRequest)
        End Sub
    End Class
End Namespace
