''' <summary>
''' Base class named by ClienteBP. Each BP keeps its own BancoDeDados, user and permission check,
''' so the base adds nothing to them.
''' </summary>
Public Class ClasseBP

End Class
