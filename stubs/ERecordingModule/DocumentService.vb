' Stand-in for the e-recording module's document service and the criteria and records it uses: it
' reads the data file that plays the e-recording database.
Imports BrateNoCommon.Criteria
Imports BrateNoCommon.POCO

Namespace Services

    Public Class DocumentService

        Private ReadOnly _connectionInfo As String

        Public Sub New(ByVal connectionInfo As String)
            _connectionInfo = connectionInfo
        End Sub

        ''' <summary>
        ''' The id stored for the document with that sequence in the package with that number; 0
        ''' when none is stored.
        ''' </summary>
        Public Function GetDocumentIDForEPackageAndSequence(ByVal packageNumber As String, ByVal sequence As Integer) As Integer
            Dim stored = (From doc In XElement.Load(_connectionInfo).<E_PACKAGE>.<DOCUMENT>
                          Where doc.Parent.@Number = packageNumber AndAlso doc.@Sequence = CStr(sequence)).FirstOrDefault()
            Return If(stored Is Nothing, 0, CInt(stored.@Id))
        End Function

        ''' <summary>
        ''' The parcel numbers stored for the documents whose ids the criteria hold.
        ''' </summary>
        Public Function GetAssessorNumbersByDocumentId(ByVal criteria As AssessorNumberCriteria) As List(Of AssessorNumber)
            Return (From doc In XElement.Load(_connectionInfo).<E_PACKAGE>.<DOCUMENT>
                    Where criteria.DocumentIDFilters.Contains(CInt(doc.@Id))
                    From parcel In doc.<PARCEL>
                    Select New AssessorNumber With {.Number = parcel.@Number}).ToList()
        End Function

    End Class

End Namespace

Namespace BrateNoCommon.Criteria

    Public Class AssessorNumberCriteria
        Public Property DocumentIDFilters As List(Of Integer)
    End Class

End Namespace

Namespace BrateNoCommon.POCO

    Public Class AssessorNumber
        Public Property Number As String
    End Class

End Namespace
