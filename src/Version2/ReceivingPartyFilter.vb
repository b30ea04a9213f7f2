Imports System.Linq.Expressions
Imports System.Xml
Imports ERecordingModule
Imports ERecordingModule.Domain
Imports PRIA_Conversion.Version2
Imports BrateNoUtilities
Imports Services

Namespace Version2
    ''' <summary>
    ''' Maps each queried XML element to a ReceivingParty and stores the first on the request
    ''' package; if none match, it reports an error through HandleError.
    ''' </summary>
    Public Class ReceivingPartyFilter
        Inherits AProcessor

#Region " Constructor "

        ''' <summary>
        ''' The query is stored unevaluated and only runs when Process reads it.
        ''' </summary>
        Public Sub New(package As IRequestPackage, xmlElement As IQueryable(Of XElement))
            MyBase.New(package)

            'this is the query against the xml.
            _xmlElement = xmlElement

        End Sub

#End Region

#Region " Methods "

        Public Overrides Sub Process()
            ' Each element's _Identifier and _Name attributes go through RemoveCR with a space
            ' argument, and the identifier is then converted to an integer.
            Dim parties As IQueryable(Of ReceivingParty) = From xml In _xmlElement
                Select New ReceivingParty() With
                {
            .Id = xml.@_Identifier.RemoveCR(" ").ToInteger(),
            .UnparsedName = xml.@_Name.RemoveCR(" "),
            .Location = xml.ConvertToLocation()
                }

            ' Count runs the query once, and FirstOrDefault runs it again.
            If parties.Count > 0 Then
                ' Only the first receiving party is used.
                _requestPackage.ReceivingParty = parties.FirstOrDefault
            Else
                ' When no elements match, ReceivingParty on the package is not assigned here.
                HandleError(New Exception("This package must have a receiving party. XML is null or incorrect"))
            End If

        End Sub

#End Region

    End Class
End Namespace
