' Reads the first submitting-party element from the supplied XML into a Domain.SubmittingParty and
' merges it into the shared request package, then looks up the vendor by the party's code to fill
' in its Id and, when the name is absent, its name. A missing element or an empty code is reported
' through HandleError rather than thrown. Merging keeps an existing SubmittingParty object in
' place, so other holders of that reference see the new values.
Imports System.Linq.Expressions
Imports System.Reflection
Imports System.Xml.Linq
Imports ERecordingModule

Namespace Version2
Public Class SubmittingPartyFilter
    Inherits AProcessor

    Public Overrides Sub Process()
        Dim result = (From xml In _xmlElement
                      Select New Domain.SubmittingParty() With {.UnparsedName = xml.@_Name.RemoveCR(" "),
                                                                .Location = xml.ConvertToLocation,
                                                                .Code = xml.@_Identifier.RemoveCR(" ")
                                                                 }).FirstOrDefault

        If result IsNot Nothing Then
            assignSubmittingParty(result)
            If Not String.IsNullOrEmpty(result.Code) Then
                Dim vendor = Repository.Vendors.GetVendor(_requestPackage.SubmittingParty.Code)
                ' The vendor name is used only when the XML supplied no name.
                If (_requestPackage.SubmittingParty.UnparsedName Is Nothing) Then
                    _requestPackage.SubmittingParty.UnparsedName = vendor.Name
                End If
                _requestPackage.SubmittingParty.Id = vendor.Id
            Else
                HandleError(New Exception("This packages submitting party's code is missing."))
            End If
        Else
            HandleError(New Exception("This package must have a submitting party. XML is null or incorrect"))
        End If
    End Sub

    Public Sub New(ByVal package As IRequestPackage, ByVal xmlElement As IQueryable(Of XElement))
        MyBase.New(package)
        _xmlElement = xmlElement
    End Sub

    ''' <summary>
    ''' Updates an existing party field by field instead of replacing it, leaving its Id untouched.
    ''' </summary>
    Private Sub assignSubmittingParty(ByVal result As Domain.SubmittingParty)
        If _requestPackage.SubmittingParty Is Nothing Then
            _requestPackage.SubmittingParty = result
        Else
            _requestPackage.SubmittingParty.UnparsedName = result.UnparsedName
            _requestPackage.SubmittingParty.Location = result.Location
            _requestPackage.SubmittingParty.Code = result.Code
        End If
    End Sub
End Class
End Namespace
