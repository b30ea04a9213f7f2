Imports ERecordingModule
Imports ERecordingModule.Domain
Imports ERecordingModule.TypeDefinition
Imports PRIA_Conversion.Version2

''' <summary>
''' A request for the stand-in's saved e-package, and the caller's part: converting a request and
''' building a response.
''' </summary>
Friend Module Requests

    ''' <summary>
    ''' Two documents: a deed, sequence 1, with every part the filters read, and a mortgage,
    ''' sequence 2.
    ''' </summary>
    Function RequestGroup() As XElement
        ' Each call builds a fresh tree, so a test can edit its own copy (RequestWithAnError and
        ' RoundsTheTaxesIntoTheFeeTotal do) without affecting other tests. The deed carries the
        ' cases the response tests check: a second parcel identifier of 0, which the
        ' recorded-documents response is expected to drop; an embedded file holding one recordable
        ' and one non-recordable DOCUMENT; and a 250125.00 consideration. The mortgage carries
        ' only a code, a loan amount and a one-document file, so it has no volume page or fees of
        ' its own.
        Return <REQUEST_GROUP PRIAVersionIdentifier="2.4.1">
                   <REQUESTING_PARTY _Name="Lakeside Closing Co." _City="Stillwater">
                       <CONTACT_DETAIL _Name="Ann Berg"><CONTACT_POINT _Type="Email" _Value="ann@lakeside.example"/></CONTACT_DETAIL>
                   </REQUESTING_PARTY>
                   <RECEIVING_PARTY _Identifier="27" _Name="County Recorder" _City="Minneapolis"/>
                   <SUBMITTING_PARTY _Identifier="V-0042" _City="Stillwater"/>
                   <REQUEST>
                       <PRIA_REQUEST>
                           <PACKAGE _Identifier="PKG-2026-0042" _Comment="Sale of 118 Elm St">
                               <PRIA_DOCUMENT _Code="WD" RecordableDocumentSequenceIdentifier="1">
                                   <GRANTOR _UnparsedName="John Seller" _City="Stillwater"/>
                                   <GRANTEE _UnparsedName="Mary Buyer"/>
                                   <PARTIES><RETURN_TO_PARTY _UnparsedName="Lakeside Closing Co."/></PARTIES>
                                   <PROPERTY>
                                       <_LEGAL_DESCRIPTION>
                                           <PLATTED_LAND PropertyLotIdentifier="4" PropertyBlockIdentifier="2"/>
                                           <PARCEL_IDENTIFICATION _Identifier="27-117-24-31-0001"/>
                                           <PARCEL_IDENTIFICATION _Identifier="0"/>
                                       </_LEGAL_DESCRIPTION>
                                   </PROPERTY>
                                   <CONSIDERATION _Amount="250125.00"/>
                                   <RECORDABLE_DOCUMENT>
                                       <_ASSOCIATED_DOCUMENT _BookNumber="12" _PageNumber="345">
                                           <REFERENCE_STAMP _Document_Sequence_Identifier="1" _X="1.5" _Y="2" _PageNumber="1" _Type="Book"/>
                                       </_ASSOCIATED_DOCUMENT>
                                   </RECORDABLE_DOCUMENT>
                                   <RECORDING_ENDORSEMENT _InstrumentNumberIdentifier="A-1" _PagesCount="3">
                                       <_VOLUME_PAGE _NumberIdentifier="77"/>
                                       <_FEES _TotalAmount="46.00"><_FEE _Description="Recording Fee" _Amount="46.00"/></_FEES>
                                   </RECORDING_ENDORSEMENT>
                                   <FEE_INPUTS><FEE_INPUT _Name="Pages" _Value="3" _Type="Integer"/></FEE_INPUTS>
                                   <EMBEDDED_FILE ID="F1" EmbeddedFileName="deed.pdf" EmbeddedFileType="PDF" FileEncodingType="Base64">
                                       <DOCUMENT _Code="WD" RecordableDocumentType="Warranty Deed" _DocumentNonRecordableIndicator="N">RGVlZA==</DOCUMENT>
                                       <DOCUMENT _Code="WD" RecordableDocumentType="Cover Sheet" _DocumentNonRecordableIndicator="Y">Q292ZXI=</DOCUMENT>
                                   </EMBEDDED_FILE>
                               </PRIA_DOCUMENT>
                               <PRIA_DOCUMENT _Code="MTG" RecordableDocumentSequenceIdentifier="2">
                                   <MORTGAGE_CONSIDERATION OriginalLoanAmount="200000.00"/>
                                   <EMBEDDED_FILE ID="F2">
                                       <DOCUMENT _Code="MTG" _DocumentNonRecordableIndicator="N">TW9ydGdhZ2U=</DOCUMENT>
                                   </EMBEDDED_FILE>
                               </PRIA_DOCUMENT>
                               <PAYMENT _Amount="1452.00" _MethodType="ACH" _ReferenceIdentifier="7781"/>
                           </PACKAGE>
                       </PRIA_REQUEST>
                   </REQUEST>
               </REQUEST_GROUP>
    End Function

    ''' <summary>
    ''' Runs the request filters over one request group and returns the filled package. The
    ''' ePackageId is set before the filters run. Tests that pass 1001 expect stored values, such as
    ''' another instrument number and image. With the default 0, the response keeps what the request
    ''' itself carried, including its own endorsement.
    ''' </summary>
    Function Convert(ByVal requestGroup As XElement, Optional ByVal ePackageId As Integer = 0) As ERequestPackage
        Dim request As New ERequestPackage With {.ePackageId = ePackageId}
        ' The filter takes a queryable of groups, so the single element is wrapped in a one-item
        ' array. The filter writes into the same request instance that is returned below.
        Dim filter As New RequestGroupFilter(request, {requestGroup}.AsQueryable)
        filter.Process()
        Return request
    End Function

    ''' <summary>
    ''' Builds the response group for a request that has already been converted. The response
    ''' package records the request as OriginalRequest, along with the wanted ResponseType. The
    ''' tests show that this type decides the top-level elements, ranging from a bare STATUS to full
    ''' party and document lists.
    ''' </summary>
    Function Respond(ByVal request As IRequestPackage, ByVal type As ResponseType) As XElement
        Return New ResponseGroupBuilder(New EResponsePackage With {.OriginalRequest = request, .ResponseType = type}).Build()
    End Function

End Module
