' Business object for one ContaPortalCliente record: it holds the record's fields, loads them
' through the DAL obtained from FabricaDeDados, and decides between insert and update when saved.
' Each data property setter raises a dirty flag only when the value really changes, and _consultar
' clears that flag after loading. _salvar routes to _incluir or _alterar, and both run _validar
' before writing. _alterar also re-reads the stored row through a clone, so an unchanged object
' causes no UPDATE. The BancoDeDados given to the constructor is passed to every DAL call and
' handed to each clone.
Imports System.Data.Common

Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class ContaPortalClienteBO

    ''' <summary>
    ''' Backing field for the lazily created SQL Server DAL; it stays Nothing until
    ''' ContaPortalClienteDAL() is first called.
    ''' </summary>
    Dim _ContaPortalClienteDAL As ContaPortalClienteDALSqlServer
    ''' <summary>
    ''' Creates the DAL on the first call and returns that same instance afterwards; the persistence
    ''' methods below obtain their DAL from FabricaDeDados instead.
    ''' </summary>
    Function ContaPortalClienteDAL() As ContaPortalClienteDALSqlServer
        If _ContaPortalClienteDAL Is Nothing Then _ContaPortalClienteDAL = New ContaPortalClienteDALSqlServer()
        Return _ContaPortalClienteDAL
    End Function

#Region "ATRIBUTOS"

    'Atributos privados
    Private _idContaPortalCliente As Int32
    Private _cdClienteNoPosto As Int32
    Private _dsContaPortalCliente As String
    Private _idConexao As Int32
    Private _cdPessoaUsuaria As Int32

    'atributos da tabela
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Selects the path taken by _salvar and whether _validar performs the checksum comparison; its
    ''' setter does not mark the object as changed.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao


    ''' <summary>
    ''' Connection holder handed to every DAL call. It is received ByRef but only the reference is
    ''' stored, so reassigning the caller's variable later does not reach this object.
    ''' </summary>
    Private _BDados As BancoDeDados 'Objeto responsável conexão com BD
    ''' <summary>
    ''' Dirty flag: set by the data setters when a value changes, reset by _consultar and read
    ''' through FoiAtualizado; Limpar does not touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region

#Region "Construtor"

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos Públicos"

    Public Property IdContaPortalCliente() As Int32
        Get
            Return _idContaPortalCliente
        End Get
        Set(ByVal Value As Int32)
            ' The flag is raised only on a real change, so assigning 5 over an existing 5 leaves
            ' FoiAtualizado as it was.
            If _idContaPortalCliente <> Value Then
                _idContaPortalCliente = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdClienteNoPosto() As Int32
        Get
            Return _cdClienteNoPosto
        End Get
        Set(ByVal Value As Int32)
            If _cdClienteNoPosto <> Value Then
                _cdClienteNoPosto = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsContaPortalCliente() As String
        Get
            Return _dsContaPortalCliente
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so replacing
            ' Nothing with "" does not mark the object as changed.
            If _dsContaPortalCliente <> Value Then
                _dsContaPortalCliente = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdConexao() As Int32
        Get
            Return _idConexao
        End Get
        Set(ByVal Value As Int32)
            If _idConexao <> Value Then
                _idConexao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Int32)
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties, this setter never raises the dirty flag, so loading or assigning
    ''' a checksum does not count as an edit.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Int32)
            _noCheckSum = Value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property

    Public Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
        Set(value As BancoDeDados)
            _BDados = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the fields directly, bypassing the setters, so the dirty flag keeps its value. The
    ''' Int32 fields become 0, the default Nothing gives that type, while NoCheckSum, NoEdicaoObjeto
    ''' and BDados are left as they are.
    ''' </summary>
    Public Sub Limpar()

        _idContaPortalCliente = Nothing
        _cdClienteNoPosto = Nothing
        _dsContaPortalCliente = String.Empty
        _idConexao = Nothing
        _cdPessoaUsuaria = Nothing

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Métodos Friend"

    'Consultar
    Friend Sub _consultar()

        ' For an Int32, comparing with Nothing means comparing with 0, so an object whose key was
        ' never set cannot be loaded.
        If Me.IdContaPortalCliente = Nothing Then Throw New Exception("Erro na consulta da ContaPortalCliente, não foi informado o código para pesquisa")

        Dim dal As IContaPortalClienteDAL = FabricaDeDados.FabricarContaPortalClienteDAL()

        Dim rd As DbDataReader = Nothing
        Try

            ' Only the key is supplied; the other filter arguments are zero or empty. The
            ' properties are filled through their setters, which raise the dirty flag along the
            ' way.
            rd = dal._consultar(Me.BDados, Me.IdContaPortalCliente, 0, "", 0, 0)
            ' When no row matches, nothing is overwritten and the current values stay, yet the
            ' flag is still cleared below.
            If rd.Read Then

                'Atribui dados nas propriedades
                If rd("IdContaPortalCliente") IsNot DBNull.Value Then
                    Me.IdContaPortalCliente = CType(rd("IdContaPortalCliente"), Int32)
                Else
                    ' A NULL key column is stored as 0, the same value the checks elsewhere treat
                    ' as missing.
                    Me.IdContaPortalCliente = Nothing
                End If

                If rd("CdClienteNoPosto") IsNot DBNull.Value Then
                    Me.CdClienteNoPosto = CType(rd("CdClienteNoPosto"), Int32)
                Else
                    Me.CdClienteNoPosto = Nothing
                End If

                If rd("DsContaPortalCliente") IsNot DBNull.Value Then
                    Me.DsContaPortalCliente = CType(rd("DsContaPortalCliente"), String)
                Else
                    Me.DsContaPortalCliente = String.Empty
                End If

                If rd("IdConexao") IsNot DBNull.Value Then
                    Me.IdConexao = CType(rd("IdConexao"), Int32)
                Else
                    Me.IdConexao = Nothing
                End If

                If rd("CdPessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = CType(rd("CdPessoaUsuaria"), Int32)
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                ' This checksum is what _validar later compares with the database value when the
                ' object is saved in Alterar mode.
                If rd("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CType(rd("No_CheckSum"), Int32)
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If

            'Toda vez que uma propriedade do objeto for alterada a
            'variável _icFoiAtualizado passará a ter o valor True
            'Já que objeto acabou de ser carregado, garantimos que 
            'não há alterações ainda pois o usuário não teve acesso ao objeto
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on success and on failure alike.
            If rd IsNot Nothing Then rd.Close()
        End Try

    End Sub 'Fim _consultar

    Friend Sub _salvar()
        Try
            ' An explicit Incluir or Alterar wins; any other mode asks the DAL whether a row with
            ' this key exists and then updates or inserts.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then 'Inclui regitro
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then 'Altera regitro
                Me._alterar()
            ElseIf FabricaDeDados.FabricarContaPortalClienteDAL()._existe(Me.BDados, Me.IdContaPortalCliente) Then 'Altera regitro
                Me._alterar()
            Else
                Me._incluir()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub 'Fim _salvar

    'Incluir
    Friend Function _incluir() As Int32

        Try

            Dim adal As IContaPortalClienteDAL = FabricaDeDados.FabricarContaPortalClienteDAL()
            ' A key of 0 means none was assigned, so the next identifier is fetched from the DAL
            ' first; a non-zero key supplied by the caller is inserted as is.
            If Me.IdContaPortalCliente = Nothing Then
                Me.IdContaPortalCliente = Me._consultarIdentificadorContaPortalCliente(adal)
            End If

            ' Validation runs after the key is assigned, so the required-key check passes whenever
            ' the DAL returned a non-zero identifier.
            Me._validar() 'Valida objeto antes de incluir

            adal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

    End Function 'Fim Incluir

    'Alterar
    Friend Function _alterar()

        Try
            ' Validation, including the checksum comparison in Alterar mode, happens before the
            ' extra read in _registroFoiAlterado, so a rejected object never triggers that read.
            Me._validar() 'Valida objeto antes de alterar

            Dim adal As IContaPortalClienteDAL = FabricaDeDados.FabricarContaPortalClienteDAL()

            'Verifica se o objeto foi alterado antes de realizar a alteração
            'Caso não tenha sido alterado não vai no banco
            If Me._registroFoiAlterado() Then
                adal._alterar(Me.BDados, Me)
            End If

            ' Returns Nothing whether or not the update was sent.
            Return Nothing

        Catch ex As Exception
            Throw ex
        End Try

    End Function 'Fim Alterar

    'Excluir
    Friend Sub _excluir()

        Try

            Dim adal As IContaPortalClienteDAL = FabricaDeDados.FabricarContaPortalClienteDAL()
            ' Deletes by key alone; no validation or checksum comparison precedes the call.
            adal._excluir(Me.BDados, Me.IdContaPortalCliente)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub 'Fim Excluir

    'Verifica se o registro foi alterado
    Friend Function _registroFoiAlterado() As Boolean

        ' The clone starts with this object's values and is then reloaded from the database, so it
        ' ends up holding the stored row. If no row is found it keeps the copied values, compares
        ' equal and no update is sent.
        Dim objBD As ContaPortalClienteBO = Me._clonarObjeto()
        objBD._consultar()
        Return Not Me._objetoEIgual(objBD)

    End Function 'Fim _registroFoiAlterado

    ''' <summary>
    ''' Copies the five data properties through their setters; NoCheckSum and NoEdicaoObjeto are not
    ''' copied, and the clone shares this object's BDados.
    ''' </summary>
    Friend Function _clonarObjeto() As ContaPortalClienteBO

        Dim objClone As New ContaPortalClienteBO(Me.BDados)
        With objClone

            .IdContaPortalCliente = Me.IdContaPortalCliente
            .CdClienteNoPosto = Me.CdClienteNoPosto
            .DsContaPortalCliente = Me.DsContaPortalCliente
            .IdConexao = Me.IdConexao
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
        End With

        Return objClone

    End Function 'Fim _clonarObjeto

    'Verifica se o objeto passado é igual ao atual
    Friend Function _objetoEIgual(ByVal ContaPortalClienteBO As ContaPortalClienteBO) As Boolean

        ' Compares the same five fields the clone copies and stops at the first difference.
        ' NoCheckSum is not compared, so two objects that differ only in checksum count as equal.
        With ContaPortalClienteBO
            If .IdContaPortalCliente <> Me.IdContaPortalCliente Then
                Return False
            ElseIf .CdClienteNoPosto <> Me.CdClienteNoPosto Then
                Return False
            ElseIf .DsContaPortalCliente <> Me.DsContaPortalCliente Then
                Return False
            ElseIf .IdConexao <> Me.IdConexao Then
                Return False
            ElseIf .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            End If
        End With
        Return True

    End Function

#End Region

#Region "Métodos Privados"

    'Consulta a próxima chave válida para inlusão
    Private Function _consultarIdentificadorContaPortalCliente(ByRef dal As ContaPortalClienteDALSqlServer) As Int32
        ' Asks the DAL for the next key to use on insert; _incluir calls it only when the current
        ' key is 0.
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    'Validações do negócio, aqui serão validadas obrigatoriedade de campos e etc.
    Private Sub _validar()

        Dim adal As IContaPortalClienteDAL = FabricaDeDados.FabricarContaPortalClienteDAL()

        ' Failures are collected rather than thrown one at a time, so a single exception reports
        ' every missing field. CdPessoaUsuaria is not required.
        Dim listaExceptions As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            ' Reads the stored checksum for this key and compares it with the one loaded by
            ' _consultar; any difference refuses the update.
            Dim noCheckSum As Int32 = adal._obterNoCheckSum(Me.BDados, Me.IdContaPortalCliente)
            If Not noCheckSum = Me.NoCheckSum Then
                listaExceptions.Add(New ExceptionValidacaoVO("IdContaPortalCliente", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If

        If Me.IdContaPortalCliente = Nothing Then
            listaExceptions.Add(New ExceptionValidacaoVO("IdContaPortalCliente", "Obrigatório"))
            icErro = True
        End If

        ' Nothing also counts as empty here, because VB string equality treats Nothing and "" as
        ' the same.
        If Me.DsContaPortalCliente = String.Empty Then
            listaExceptions.Add(New ExceptionValidacaoVO("DsContaPortalCliente", "Obrigatório"))
            icErro = True
        End If

        If Me.IdConexao = Nothing Then
            listaExceptions.Add(New ExceptionValidacaoVO("IdConexao", "Obrigatório"))
            icErro = True
        End If

        If Me.CdClienteNoPosto = Nothing Then
            listaExceptions.Add(New ExceptionValidacaoVO("CdClienteNoPosto", "Obrigatório"))
            icErro = True
        End If

        If icErro Then
            ' The message embeds the key, for example "Erro na validação da 0" when the key is
            ' missing, and carries the collected list.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdContaPortalCliente.ToString()), Nothing, listaExceptions)
        End If

    End Sub 'Fim _validar

#End Region

End Class 'Fim ContaPortalClienteBO
