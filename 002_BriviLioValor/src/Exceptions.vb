''' <summary>
''' Definição das exceções lançadas pela DLL.
''' </summary>
Public Class ExceptionExclusaoCartaoAutomacao
	Inherits Exception
	''' <summary>
	''' Passes the text straight to System.Exception, so Message returns it unchanged and
	''' InnerException stays Nothing.
	''' </summary>
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	''' <summary>
	''' Keeps the caught cause in InnerException so its type and stack trace survive the rewrap; a
	''' Nothing cause is accepted and leaves InnerException empty.
	''' </summary>
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
End Class
''' <summary>
''' Like every exception class here, it inherits directly from System.Exception rather than from a
''' shared base, so a Catch for one type never catches another and callers needing several must list
''' each or catch Exception.
''' </summary>
Public Class ExceptionAutomacao
	Inherits Exception
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
End Class
Public Class ErroGenericoException
	Inherits Exception
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
End Class
Public Class ConstrutorSemBancoDeDadosException
	Inherits Exception
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
End Class
Public Class ConstrutorSemLocalidadeBDException
	Inherits Exception
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
End Class
Public Class ContrutorBPSemModuloException
	Inherits Exception
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
End Class
''' <summary>
''' Adds no fields or logic; only the type itself tells it apart from the other exceptions when
''' caught.
''' </summary>
Public Class CheckSumException
	Inherits Exception
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
End Class
Public Class ErroValidacaoException
	Inherits Exception
	''' <summary>
	''' Public mutable field set only by the three-argument constructor; after the other
	''' constructors it stays Nothing, so readers must check for Nothing before iterating.
	''' </summary>
	Public ListaExceptionVO As List(Of ExceptionValidacaoVO)
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
	''' <summary>
	''' VB prefers the overload that omits no optional arguments, so New("x") binds to the
	''' one-argument constructor and New("x", ex) to the two-argument one; this one is reached only
	''' when a list is passed, e.g. New("x", Nothing, lista), which leaves InnerException Nothing
	''' and stores lista.
	''' </summary>
	Public Sub New(ByVal mensagem As String, Optional ByVal innerException As Exception = Nothing, Optional ByVal listExceptionVO As List(Of ExceptionValidacaoVO) = Nothing)
		MyBase.New(mensagem, innerException)
		' Stores the caller's list reference, not a copy, so later changes to that list show
		' through the exception.
		ListaExceptionVO = listExceptionVO
	End Sub
End Class
Public Class DadosInvalidosException
	Inherits Exception
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
End Class
Public Class ErroConsultaChequeException
	Inherits Exception
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
End Class
Public Class InternetException
	Inherits Exception
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
End Class
Public Class ExecuteSqlException
	Inherits Exception
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
End Class
Public Class FalhaComunicacaoAutomacaoException
	Inherits Exception
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
End Class
Public Class MaisDeUmInstanciaGabException
	Inherits Exception
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
End Class
''' <summary>
''' Plain data holder, not an exception: pairs an attribute name with a description and is carried
''' in ErroValidacaoException.ListaExceptionVO.
''' </summary>
Public Class ExceptionValidacaoVO
	Public NmAtributo As String
	Public DsInconsistencia As String
	''' <summary>
	''' Assigns both fields as given with no checks, so Nothing or empty strings are kept unchanged.
	''' </summary>
	Public Sub New(ByVal atributo As String, ByVal inconsistencia As String)
		NmAtributo = atributo
		DsInconsistencia = inconsistencia
	End Sub
End Class
Public Class DiferencaLMCException
	Inherits Exception
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
End Class
Public Class MaisDeUmInstanciaException
	Inherits Exception
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
End Class
Public Class LoginException
	Inherits Exception
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
End Class
''' <summary>
''' Same two-constructor pattern as the other exception types; the message and optional cause are
''' the only data it carries.
''' </summary>
Public Class ExceptionSefaz
	Inherits Exception
	Public Sub New(ByVal mensagem As String)
		MyBase.New(mensagem)
	End Sub
	Public Sub New(ByVal mensagem As String, ByVal innerException As Exception)
		MyBase.New(mensagem, innerException)
	End Sub
End Class
