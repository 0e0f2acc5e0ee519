''' <summary>
''' Classe de Exception que sera utilizada toda vez que um metodo que
''' implemete Singleton for existanciado duas vezes;
''' </summary>
Public Class MaisDeUmInstanciaException : Inherits Exception

    ''' <summary>
    ''' Every exception type here has this same pair of constructors. The second keeps the caught
    ''' exception as InnerException, so its type and stack trace stay available for logging.
    ''' </summary>
    Public Sub New(ByVal mensagem As String)
        MyBase.New(mensagem)
    End Sub

    Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
        MyBase.New(mensagem, innerException)
    End Sub

End Class

''' <summary>
''' Exceção para ser disparada em caso de não existir módulo em uma composição de
''' business process.
''' </summary>
Public Class ContrutorBPSemModuloException : Inherits Exception

    Public Sub New(ByVal mensagem As String)
        MyBase.New(mensagem)
    End Sub

    Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
        MyBase.New(mensagem, innerException)
    End Sub

End Class

''' <summary>
''' Exceção para disparada quando não é nada encontrada a localidade para determinado BD
''' </summary>
Public Class ConstrutorSemLocalidadeBDException : Inherits Exception

    Public Sub New(ByVal mensagem As String)
        MyBase.New(mensagem)
    End Sub

    Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
        MyBase.New(mensagem, innerException)
    End Sub
End Class

''' <summary>
''' Exceção para situação em que o sistema não consegue abrir uma conexçao devido
''' a internet estar sem resposta ou fora.
''' </summary>
Public Class InternetException : Inherits Exception

    Public Sub New(ByVal mensagem As String)
        MyBase.New(mensagem)
    End Sub

    Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
        MyBase.New(mensagem, innerException)
    End Sub

End Class

''' <summary>
''' Exceção para login incorreto
''' </summary>
Public Class LoginException : Inherits Exception

    Public Sub New(ByVal mensagem As String)
        MyBase.New(mensagem)
    End Sub

    Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
        MyBase.New(mensagem, innerException)
    End Sub

End Class

''' <summary>
''' Classe de Exception que deve ser lançada caso existe um construtor 
''' de um objeto sem o parametro de BD;
''' </summary>
Public Class ConstrutorSemBancoDeDadosException : Inherits Exception

    Public Sub New(mensagem As String)
        MyBase.New(mensagem)
    End Sub

    Public Sub New(mensagem As String, innerException As Exception)
        MyBase.New(mensagem, innerException)
    End Sub

End Class

''' <summary>
''' Objeto de exception utilizado para permitir acesso aos dados
''' da exception.
''' </summary>
Public Class ExceptionValidacaoVO

    ''' <summary>
    ''' Names the attribute that failed validation. DsInconsistencia holds the text describing what
    ''' is wrong with it.
    ''' </summary>
    Public NmAtributo As String
    Public DsInconsistencia As String

    Public Sub New(ByVal atributo As String, ByVal inconsistencia As String)
        NmAtributo = atributo
        DsInconsistencia = inconsistencia
    End Sub

End Class

''' <summary>
''' Exceção no retorno da validação dos itens.
''' </summary>
Public Class ErroValidacaoException : Inherits Exception

    ''' <summary>
    ''' Only the three-argument constructor sets this list. The other two leave it Nothing, so
    ''' callers must check for Nothing before iterating.
    ''' </summary>
    Public ListaExceptionVO As List(Of ExceptionValidacaoVO)

    Public Sub New(ByVal mensagem As String)
        MyBase.New(mensagem)
    End Sub

    Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
        MyBase.New(mensagem, innerException)
    End Sub

    Public Sub New(ByVal mensagem As String, ByVal innerException As Exception, ByVal listExceptionVO As List(Of ExceptionValidacaoVO))
        MyBase.New(mensagem, innerException)
        ' The list is stored by reference, not copied, so later changes the caller makes to it
        ' show through this exception.
        Me.ListaExceptionVO = listExceptionVO
    End Sub
End Class

''' <summary>
''' Exceção no retorno da validação dos itens.
''' </summary>
Public Class DadosInvalidosException : Inherits Exception

    Public Sub New(ByVal mensagem As String)
        MyBase.New(mensagem)
    End Sub

    Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
        MyBase.New(mensagem, innerException)
    End Sub
End Class

''' <summary>
''' Exceção para erro de execução de comando SQL.
''' </summary>
Public Class ExecuteSqlException : Inherits Exception

    ''' <summary>
    ''' The DAL builds this message from the failing command text and its parameter values, and
    ''' passes the SqlException as the inner exception.
    ''' </summary>
    Public Sub New(ByVal mensagem As String)
        MyBase.New(mensagem)
    End Sub

    Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
        MyBase.New(mensagem, innerException)
    End Sub

End Class

''' <summary>
''' Classe generica com a tipagem das exceções personalizadas usadas
''' pelo sistema Brivilio Valor
''' </summary>
Public Class ErroGenericoException : Inherits Exception

    Public Sub New(ByVal mensagem As String)
        MyBase.New(mensagem)
    End Sub

    Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
        MyBase.New(mensagem, innerException)
    End Sub

End Class
