''' <summary>
''' Declares no members, so implementing it adds no obligations to a class.
''' </summary>
Public Interface IEscritaDAL
End Interface
