Imports ERecordingModule.Domain
Imports ERecordingModule.TypeDefinition
Imports PRIA_Conversion.Version2

''' <summary>
''' Converts a PRIA request file into a request package and prints the response of the given type:
''' Example request.xml [response type] [ePackageId]
''' </summary>
Module Program

    Sub Main(ByVal args As String())
        Dim request As New ERequestPackage With {.ePackageId = If(args.Length > 2, CInt(args(2)), 0)}
        Dim filter As New RequestGroupFilter(request, XDocument.Load(args(0)).Elements.AsQueryable)
        filter.Process()

        For Each recordingError In request.Status.Errors
            Console.Error.WriteLine(recordingError.Message)
        Next

        Dim response As New EResponsePackage With {.OriginalRequest = request,
                                                   .ResponseType = If(args.Length > 1, [Enum].Parse(GetType(ResponseType), args(1)), ResponseType.NA)}
        Console.WriteLine(New ResponseGroupBuilder(response).Build())
    End Sub

End Module
