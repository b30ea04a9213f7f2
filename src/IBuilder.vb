' Declares a chainable builder that yields XML and links a next step and queued steps.
Imports ERecordingModule
Imports System.Xml.Linq

Public Interface IBuilder

  Function Build() As XElement

  Property QueuedSteps() As List(Of IBuilder)

  Property NextStep() As IBuilder

  ReadOnly Property ResponsePackage() As IResponsePackage

End Interface
