' Maps requesting-party elements from an XML query into RequestingParty objects, storing the first
' on the request package and copying its name into the package's submitter name. The query is
' passed in at construction and only enumerated when Process runs. A missing party or a blank name
' is passed to HandleError.
Imports System.Linq.Expressions
Imports System.Xml
Imports ERecordingModule
Imports ERecordingModule.Domain
Imports PRIA_Conversion.Version2
Imports BrateNoUtilities
Imports Services

Namespace Version2
    Public Class RequestingPartyFilter
        Inherits AProcessor

#Region " Constructor "

        Public Sub New(package As IRequestPackage, query As IQueryable(Of XElement))
            MyBase.New(package)

            'this is the query against the xml.
            _xmlElement = query

        End Sub

#End Region

#Region " Methods "

        Public Overrides Sub Process()

            ' This query is deferred, so Count and FirstOrDefault below each enumerate the XML
            ' separately.
            Dim parties As IQueryable(Of RequestingParty) = From xml In _xmlElement
                Select New RequestingParty() With
                {
                .UnparsedName = xml.@_Name.RemoveCR(" "),
                .Location = xml.ConvertToLocation(),
                .ContactName = xml.<CONTACT_DETAIL>.@_Name.RemoveCR(" "),
                .ContactType = xml.<CONTACT_DETAIL>.<CONTACT_POINT>.@_Type.RemoveCR(" "),
                .ContactValue = xml.<CONTACT_DETAIL>.<CONTACT_POINT>.@_Value.RemoveCR(" ")
                    }

            ' Zero matching elements means the package has no requesting party.
            If parties.Count > 0 Then

                ' When several elements match, only the first is kept and the rest are ignored.
                _requestPackage.RequestingParty = parties.FirstOrDefault()

                If _requestPackage.RequestingParty IsNot Nothing Then
                    ' Both Nothing and an empty name fail this check.
                    If Not String.IsNullOrEmpty(_requestPackage.RequestingParty.UnparsedName) Then
                        _requestPackage.SubmitterName = _requestPackage.RequestingParty.UnparsedName
                    Else
                        HandleError(New Exception("The requesting party must have a name."))
                    End If
                End If

            Else
                HandleError(New Exception("This package must have a requesting party. XML is null or incorrect."))
            End If

        End Sub

#End Region

    End Class
End Namespace
