' Builds a PROPERTY element whose LEGAL_DESCRIPTION lists one parcel identification for each
' assessor number given at construction.
Imports BrateNoCommon.POCO
Imports ERecordingModule
Imports System.Xml.Linq

Namespace Version2.Response
Public Class ParcelNumberBuilder
  Inherits ABuilder


  ''' <summary>
  ''' Holds the caller's list reference, so Build reads whatever the list contains when it is
  ''' called.
  ''' </summary>
  Private ReadOnly _parcels As List(Of AssessorNumber)


#Region " Constructors "
  Public Sub New(ByVal package As IResponsePackage, ByVal originalPackage As IRequestPackage, ByVal parcels As List(Of AssessorNumber))
    MyBase.New(package, originalPackage)
    _parcels = parcels
  End Sub

#End Region

  Public Overrides Function Build() As XElement
    Dim property_node As New XElement(XName.Get("PROPERTY"))
    Dim legal_description = New XElement(XName.Get("LEGAL_DESCRIPTION", ""))
    ' Two parcels yield two PARCEL_IDENTIFICATION elements, while an empty list still leaves an
    ' empty LEGAL_DESCRIPTION.
    For Each parcel In _parcels
      legal_description.Add(New XElement(XName.Get("PARCEL_IDENTIFICATION", ""), New XAttribute(XName.Get("_Identifier", ""), parcel.Number)))
    Next

    property_node.Add(legal_description)

    Return property_node
  End Function


 
End Class
End Namespace
