' Stand-in for the type definitions of the e-recording module.
Namespace ERecordingModule.TypeDefinition

    Public Enum PartyType
        Grantor
        Grantee
        ReturnTo
    End Enum

    Public Enum EmbeddedDocumentType
        Recording
        NonRecording
    End Enum

    ''' <summary>
    ''' NA is 0, so an unset response type is NA.
    ''' </summary>
    Public Enum ResponseType
        NA
        PRIA_RESPONSE
        PRIA_RECORDED_DOCUMENTS
        PRIA_SUBMISSIONS_LIST
        PRIA_DOCUMENT_TYPE_LIST
    End Enum

    ''' <summary>
    ''' OK is 0, so a new request reads OK.
    ''' </summary>
    Public Enum StatusType
        OK
        REJECTED
        ProcessingReject
        FileReject
    End Enum

End Namespace
