''' <summary>
''' Numbers the two client kinds: Server is 1 and Desktop is 2.
''' </summary>
Public Enum ClientType
  Server = 1
  Desktop = 2

End Enum
