' Turns embedded-file XML elements into domain objects for a request package and checks that each
' file has a recordable image. EmbeddedFileFilter reads each element's ID, name, type, encoding
' and description attributes and tags the file with the owning document's sequence. It then passes
' that element's DOCUMENT children to an EmbeddedDocumentFilter. That filter either loads stored
' images for an existing package id or parses the encoded image elements, classifying each as
' recording or non-recording. Both filters report failures through the inherited HandleError.
Imports System.Linq.Expressions
Imports ERecordingModule
Imports System.Linq
Imports ERecordingModule.Domain
Imports ERecordingModule.Repository
Imports PRIA_Conversion.Version2
Imports System.Xml.Linq

Namespace Version2

Public Class EmbeddedFileFilter
    Inherits AProcessor
    Private _document As IERecordDocument

    Public Overrides Sub Process()

        'Build the Query to get only embedded file 
        Dim qFileQuery = From xml In _xmlElement
                        Select New With {.EmbeddedFile = New EmbeddedFile() With {.Id = xml.@ID,
                                                                            .FileName = xml.@EmbeddedFileName.RemoveCR(" "),
                                                                            .FileType = xml.@EmbeddedFileType.RemoveCR(" "),
                                                                            .EncodingType = xml.@FileEncodingType.RemoveCR(" "),
                                                                            .Description = xml.@FileDescription.RemoveCR(" "),
                                                                            .DocumentSequence = _document.Sequence},
                                .DocumentQuery = xml.Elements("DOCUMENT")
                                }
        ' Count runs the query once only to test for emptiness; with no embedded file element the
        ' package is reported through HandleError.
        If qFileQuery.Count > 0 Then
            Dim embeddedFile As IEmbeddedFile = Nothing
            ' Each entry gets its own EmbeddedDocumentFilter, which fills that file's image list
            ' from its DOCUMENT children, but only the file from the last entry is assigned to the
            ' document below.
            For Each entry In qFileQuery
                embeddedFile = entry.EmbeddedFile
                Dim fileFilter As AProcessor = New EmbeddedDocumentFilter(embeddedFile, _requestPackage)
                fileFilter.Process(entry.DocumentQuery.AsQueryable())
            Next
            _document.EmbeddedFile = embeddedFile
        Else
            HandleError(New Exception("This Package must have an embedded file."))
        End If
    End Sub


    Public Sub New(ByVal document As IERecordDocument, ByVal package As IRequestPackage)
        MyBase.New(package)
        ' The document is kept so each parsed file can copy its Sequence and the last file can be
        ' attached back to it.
        _document = document
    End Sub
End Class

Public Class EmbeddedDocumentFilter
    Inherits AProcessor
    Private _embeddedFile As IEmbeddedFile

    Public Overrides Sub Process()
        ' A package id of zero sends the filter straight to the incoming XML instead of the stored
        ' images.
        If _requestPackage.ePackageId = 0 Then
            searchForImagesInOriginalXml()
        Else
            Dim foundImages As IEnumerable(Of IEmbeddedDocument) = Images.RetrieveDocumentsImages(_requestPackage.ePackageId, _embeddedFile.DocumentSequence)
            ' When nothing is stored for this package and sequence, images are parsed from the XML
            ' and stamped with the package id; foundImages is then replaced by an empty list so
            ' the AddRange below adds nothing.
            If foundImages Is Nothing OrElse foundImages.Count <= 0 Then
                'check to see if this is a version 2 document, if it is then there are no images to bring back with these properties.
                searchForImagesInOriginalXml()
                For Each itm As IEmbeddedDocument In _embeddedFile.DocumentImages
                    itm.ePackageId = _requestPackage.ePackageId
                Next
                foundImages = New List(Of IEmbeddedDocument)
            End If
            ' Any stored NonRecording image marks the file as having helper images; the XML path
            ' sets the same flag itself.
            Dim helperImages = From img In foundImages Where img.DocumentType = TypeDefinition.EmbeddedDocumentType.NonRecording
            If helperImages.Count > 0 Then
                _embeddedFile.HasHelperImages = True
            End If
            _embeddedFile.DocumentImages.AddRange(foundImages)
        End If
        ' Whichever path filled the list, at least one Recording image must exist or the package
        ' is reported through HandleError.
        Dim recordableImage As IEmbeddedDocument = _embeddedFile.DocumentImages.Find(Function(docImage) docImage.DocumentType = TypeDefinition.EmbeddedDocumentType.Recording)
        If recordableImage Is Nothing Then
            HandleError(New Exception("This Package must have an embedded file that is recordable."))
        End If
    End Sub

    Private Sub searchForImagesInOriginalXml()
        ' Each element's text becomes the encoded image, and its attributes give the instrument
        ' code and name; the sequence comes from the parent file.
        Dim qDocumentImageQuery = From xml In _xmlElement
         Select New With {.document = New EmbeddedDocument With {.EncodedFile = xml.Value,
                                                             .InstrumentCode = xml.@_Code.RemoveCR(" "),
                                                             .InstrumentName = xml.@RecordableDocumentType.RemoveCR(" "),
                                                             .DocumentSequence = _embeddedFile.DocumentSequence},
                        .nonRecordable = xml.@_DocumentNonRecordableIndicator.RemoveCR("")
         }
        If qDocumentImageQuery.Count > 0 Then
            For Each docImage In qDocumentImageQuery
                ' A missing indicator attribute is reported through HandleError.
                If docImage.nonRecordable Is Nothing Then
                    HandleError(New Exception("The Package has an undefined recordable document. Attribute @_DocumentNonRecordableIndicator is missing."))
                End If
                ' Only the exact value "Y" marks an image non-recordable; "N", "y" or any other
                ' value makes it a Recording image.
                docImage.document.NonRecordable = If(docImage.nonRecordable = "Y", True, False)
                If docImage.document.NonRecordable Then
                    _embeddedFile.HasHelperImages = True
                    docImage.document.DocumentType = TypeDefinition.EmbeddedDocumentType.NonRecording
                Else
                    docImage.document.DocumentType = TypeDefinition.EmbeddedDocumentType.Recording
                End If
                _embeddedFile.DocumentImages.Add(docImage.document)
            Next
        Else
            HandleError(New Exception("The Package is missing the embedded document image file (Encoded value)."))
        End If
    End Sub
    Public Sub New(ByVal embeddedFile As IEmbeddedFile, ByVal package As IRequestPackage)
        MyBase.New(package)
        _embeddedFile = embeddedFile
    End Sub
End Class


Public Class ReinstanceDocFilter
    Inherits AProcessor

    ''' <summary>
    ''' Process performs no work; the constructor only records the package and the element query for
    ''' the base class.
    ''' </summary>
    Public Overrides Sub Process()
    End Sub

    Public Sub New(ByVal package As IRequestPackage, ByVal xmlElement As IQueryable(Of XElement))
        MyBase.New(package)
        _xmlElement = xmlElement
    End Sub
End Class
End Namespace
