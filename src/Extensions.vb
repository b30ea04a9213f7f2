' Turns LINQ to XML elements and attributes into the module's domain objects (locations, parties,
' legal data, fees, related documents with their stamps, assessor numbers, fee inputs), and holds
' string-to-number and string-to-date helpers. Most text values first go through RemoveCR, which
' turns null or empty text into Nothing. Numeric fields are usually read as RemoveCR("") and then
' ToInteger or ToDecimal, so a missing or unreadable attribute becomes 0 instead of an error.
' ConvertToParty builds on ConvertToParties, and ConvertToRelated builds on
' ConvertToRelatedStamps. ToQueryable parses raw XML text or bytes into a queryable over the
' document's root element.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Linq.Expressions
Imports ERecordingModule
Imports ERecordingModule.TypeDefinition
Imports ERecordingModule.Domain


Module Extensions


    <System.Runtime.CompilerServices.Extension()> _
    Public Function IsInteger(ByVal value As String) As Boolean
        ' Null or empty text returns False. The literal 0 passed as the out argument only receives
        ' the parsed number, which is thrown away. For example, "12" gives True, while "1.5" and
        ' "abc" give False.
        If String.IsNullOrEmpty(value) Then
            Return False
        End If

        Return Int32.TryParse(value, 0)
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ConvertToLocation(ByVal element As XElement) As Location
        ' The VB attribute axis returns Nothing for an absent attribute, and RemoveCR keeps that
        ' as Nothing, so missing parts of the address stay unset.
        Dim locationClass = New Location()

        locationClass.City = RemoveCR(element.@_City)
        locationClass.State = RemoveCR(element.@_State)
        locationClass.County = RemoveCR(element.@_County)
        locationClass.Country = RemoveCR(element.@_Country)
        locationClass.ZipCode = RemoveCR(element.@_PostalCode)
        locationClass.StreetAddress = RemoveCR(element.@_StreetAddress)
        locationClass.StreetAddress2 = RemoveCR(element.@_StreetAddress2)

        Return locationClass
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ConvertToParties(ByVal elements As IEnumerable(Of XElement), ByVal type As PartyType) As List(Of IDocumentParty)
        Dim result As New List(Of IDocumentParty)

        ' Select runs lazily and makes new objects each time it is enumerated. The single loop
        ' below is what creates the instances that receive Type. A missing or non-numeric _ID ends
        ' as 0.
        Dim parties = elements.Select(Function(p) New DocumentParty() With {
            .UparsedName = RemoveCR(p.@_UnparsedName),
            .Id = p.@_ID.RemoveCR("").ToInteger(),
            .FirstName = RemoveCR(p.@_FirstName),
            .LastName = RemoveCR(p.@_LastName),
            .MiddleName = RemoveCR(p.@_MiddleName),
            .Location = p.ConvertToLocation()
        })

        ' Type has to be set here on the enumerated instance. Enumerating parties again would
        ' create fresh objects without it.
        For Each party In parties
            party.Type = type
            result.Add(party)
        Next

        Return result
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ConvertToParty(ByVal elements As IEnumerable(Of XElement), ByVal type As PartyType) As IParty
        ' The whole sequence is converted, but only the first party is returned. Empty input
        ' returns Nothing.
        Dim ListOfDocumentParties = elements.ConvertToParties(type)

        If ListOfDocumentParties.Count > 0 Then
            Return ListOfDocumentParties(0)
        End If

        Return Nothing
    End Function


    <System.Runtime.CompilerServices.Extension()> _
    Public Function ConvertToLegal(ByVal value As XElement) As ILegal
        ' Nothing input gives an empty Legal rather than Nothing. Each child-axis read takes the
        ' attribute from the first matching child, and gives Nothing when there is no such child.
        If (value IsNot Nothing) Then
            Dim legalClass = New Legal()

            legalClass.Id = value.@_ID.RemoveCR("").ToInteger()
            legalClass.Lot = value.<PLATTED_LAND>.@PropertyLotIdentifier.RemoveCR("")
            legalClass.Block = value.<PLATTED_LAND>.@PropertyBlockIdentifier.RemoveCR("")
            ' A missing or non-numeric subdivision identifier becomes 0 through ToInteger.
            legalClass.SubDivisionId = value.<PLATTED_LAND>.@PropertySubdivisionIdentifier.RemoveCR("").ToInteger()
            legalClass.Range = value.<UNPLATTED_LAND>.@PropertyRangeIdentifier.RemoveCR("")
            legalClass.Section = value.<UNPLATTED_LAND>.@PropertySectionIdentifier.RemoveCR("")
            legalClass.Township = value.<UNPLATTED_LAND>.@PropertyTownshipIdentifier.RemoveCR("")
            legalClass.LegalDescription = value.<UNPLATTED_LAND>.@QuarterSectionIdentifier.RemoveCR("")

            Return legalClass
        End If

        Return New Legal()
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ConvertToRecordingFee(ByVal value As IEnumerable(Of XElement)) As List(Of IFee)
        Dim result As New List(Of IFee)

        ' The child axis selects the _RECORDING_FEE children of every element passed in, so
        ' callers pass the parent elements. A missing or unparseable amount becomes 0.
        Dim convertedFees = value.<_RECORDING_FEE>.Select(Function(f) New RecordingFee() With {
            .Amount = f.@RecordingEndorsementFeeAmount.RemoveCR("").ToDecimal(),
            .Name = RemoveCR(f.@RecordingEndorsementFeeDescription)
        })

        For Each fee In convertedFees
            result.Add(fee)
        Next

        Return result
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ConvertToRelated(ByVal xmlElement As IEnumerable(Of XElement)) As List(Of IRelatedDocument)
        ' An anonymous pair keeps each RelatedDocument next to its REFERENCE_STAMP children, so
        ' the loop can attach the converted stamps. Passing "" to RemoveCR deletes line breaks.
        ' For example, "12" + NewLine + "3" becomes "123".
        Dim relatedDocs = xmlElement.Select(Function(docs) New With {
            .Related = New RelatedDocument() With {
            .RelatedBook = RemoveCR(docs.@_BookNumber, ""),
            .RelatedDocNumber = RemoveCR(docs.@_Number, ""),
            .RelatedPage = RemoveCR(docs.@_PageNumber, "")
            },
            .RelatedStamps = docs.<REFERENCE_STAMP>
        })

        Dim result As New List(Of IRelatedDocument)

        For Each doc In relatedDocs
            Dim classResult = doc.Related
            classResult.RelatedStamps = ConvertToRelatedStamps(doc.RelatedStamps)

            result.Add(classResult)
        Next

        Return result
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ConvertToRelatedStamps(ByVal xmlElement As IEnumerable(Of XElement)) As List(Of IRelatedStamp)
        ' CInt and CDbl are used directly instead of the TryParse helpers. Non-numeric text throws
        ' InvalidCastException when the loop below enumerates the sequence. CInt rounds fractional
        ' text half to even, so "2.5" becomes 2.
        Dim relatedStamps = xmlElement.Select(Function(stamps) New RelatedStamp() With {
            .DocumentSequence = CInt(stamps.@_Document_Sequence_Identifier.RemoveCR("")),
            .Left = CDbl(stamps.@_X.RemoveCR("")),
            .Top = CDbl(stamps.@_Y.RemoveCR("")),
            .PageNumber = CInt(stamps.@_PageNumber.RemoveCR("")),
            .StampType = RemoveCR(stamps.@_Type, "")
        })

        Dim result As New List(Of IRelatedStamp)

        For Each stamp In relatedStamps
            result.Add(stamp)
        Next

        Return result
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ConvertToAssessor(ByVal xmlElement As IEnumerable(Of XElement)) As List(Of IAssessorNumber)
        ' The identifier is kept raw, without RemoveCR, so any line breaks in it are preserved.
        Dim assessors = xmlElement.Select(Function(xml) New AssessorNumber() With {
            .Value = xml.@_Identifier
        })

        Dim result As New List(Of IAssessorNumber)

        For Each assessor In assessors
            ' String.Concat with "" turns Nothing into "", so Trim cannot fail on a missing
            ' attribute. Blank, whitespace-only and exactly "0" values are dropped, while "00" is
            ' kept.
            If ((String.Concat(assessor.Value, "").Trim() <> "") And (String.Concat(assessor.Value, "").Trim() <> "0")) Then
                result.Add(assessor)
            End If
        Next

        Return result
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ConvertToExpectedFees(ByVal xmlElement As IEnumerable(Of XElement)) As List(Of ExpectedFee)
        ' The amount goes through CDec, so non-numeric text throws InvalidCastException during the
        ' loop. The description is copied without RemoveCR.
        Dim fees = xmlElement.Select(Function(xml) New ExpectedFee() With {
            .Description = xml.@_Description,
            .Amount = CDec(xml.@_Amount)
        })

        Dim result As New List(Of ExpectedFee)

        For Each fee In fees
            result.Add(fee)
        Next

        Return result
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ConvertToFeeInputs(ByVal xmlElement As IEnumerable(Of XElement)) As List(Of IDocumentFeeInput)
        ' Name, value and type are copied raw. Line breaks stay in place, and missing attributes
        ' stay Nothing.
        Dim inputs = xmlElement.Select(Function(xml) New DocumentFeeInput() With {
            .Name = xml.@_Name,
            .Value = xml.@_Value,
            .ValueType = xml.@_Type
        })

        Dim result As New List(Of IDocumentFeeInput)

        For Each singleInput In inputs
            result.Add(singleInput)
        Next

        Return result
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ConvertToDate(ByVal value As String) As Nullable(Of Date)
        ' Empty and unparseable text both give a null Nullable(Of Date), not Date.MinValue.
        ' Parsing follows the current culture.
        If String.IsNullOrEmpty(value) Then
            Return Nothing
        End If

        Dim result As Date
        If Date.TryParse(value, result) Then
            Return result
        End If

        Return Nothing
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ToDecimal(ByVal value As String) As Decimal
        Dim result As Decimal

        ' Both empty and unparseable text return 0. Callers that must tell those apart from a real
        ' zero use ToNullableDecimal instead.
        If String.IsNullOrEmpty(value) Then
            Return 0
        End If

        If Decimal.TryParse(value, result) Then
            Return result
        End If

        Return 0
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ToNullableDecimal(ByVal value As String) As Nullable(Of Decimal)
        Dim result As Decimal

        ' This mirrors ToDecimal, but returns Nothing instead of 0 for empty or unparseable text.
        If String.IsNullOrEmpty(value) Then
            Return Nothing
        End If

        If Decimal.TryParse(value, result) Then
            Return result
        End If

        Return Nothing
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ToInteger(ByVal value As String) As Integer
        Dim result = 0

        ' Integer.TryParse rejects fractions and overflow. Both "12.0" and "3000000000" therefore
        ' return 0.
        If String.IsNullOrEmpty(value) Then
            Return 0
        End If

        If Integer.TryParse(value, result) Then
            Return result
        End If

        Return 0
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ToQueryable(ByVal xmlString As String) As IQueryable(Of XElement)

        ' Empty input is replaced by a one-element placeholder document, so the caller gets a
        ' one-item sequence instead of a parse error.
        If String.IsNullOrEmpty(xmlString) Then
            xmlString = "<DUMMY_XML>This xml is from the Exstensions object because there was no initial XML</DUMMY_XML>"
        End If

        Try

            ' The XDocument is fully loaded before the Using block disposes the stream, so the
            ' returned elements do not depend on it.
            Using ms As New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(xmlString))
                Dim reader As XmlReader = XmlReader.Create(ms)

                Dim xdoc As XDocument = XDocument.Load(reader)

                ' Elements on the document yields only the root element. The identity lambda gives
                ' the query an expression-tree Select over that single element.
                Dim xe As IQueryable(Of XElement) = xdoc.Elements.AsQueryable()
                Dim param As ParameterExpression = Expression.Parameter(GetType(XElement), "xml")
                Return xe.Select(Expression.Lambda(Of Func(Of XElement, XElement))(param, param))
            End Using
        Catch
            ' A bare Throw rethrows parse errors, such as XmlException, with their original stack.
            Throw
        End Try
    End Function


    <System.Runtime.CompilerServices.Extension()> _
    Public Function ToQueryable(ByVal xmlByteArray As Byte()) As IQueryable(Of XElement)

        ' This overload does no empty check, so a null or empty array fails inside MemoryStream or
        ' XDocument.Load. That exception is rethrown.
        Try

            Dim ms As New IO.MemoryStream(xmlByteArray)

            Dim reader As XmlReader = XmlReader.Create(ms)

            Dim xdoc As XDocument = XDocument.Load(reader)

            Dim xe As IQueryable(Of XElement) = xdoc.Elements.AsQueryable()
            Dim param As ParameterExpression = Expression.Parameter(GetType(XElement), "xml")
            Return xe.Select(Expression.Lambda(Of Func(Of XElement, XElement))(param, param))

        Catch
            Throw
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function RemoveCR(ByVal value As String, Optional replacement As String = " ") As String
        ' Empty text comes back as Nothing, not "".
        If String.IsNullOrEmpty(value) Then
            Return Nothing
        End If

        ' Only the whole Environment.NewLine sequence is replaced. With the default, "a" + NewLine
        ' + "b" becomes "a b".
        Return value.Replace(Environment.NewLine, replacement)
    End Function

End Module
