' Represents one stored record, identified by the three values CdPessoaUsuaria, CdTipoNF and
' NoNota, and moves it to and from the database through a DAL that FabricaDeDados builds on each
' call. _consultar fills the properties from a data reader. _salvar sends the object to _incluir
' or _alterar according to NoEdicaoObjeto, and asks the DAL whether the key exists when the mode
' is neither Inserir nor Alterar. _alterar first checks NoCheckSum against the stored value. It
' then writes only if a freshly loaded clone differs from this instance. Setters of the four code
' fields set a shared changed flag, which a successful load clears.
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common
Imports System.Data.SqlClient


Public Class DescontoFidelidadeAdministradoraNotaSaidaBO

#Region "Propriedades"
    Private _conexao As DbConnection
    Private _cdDescontoFidelidadeAdministradora As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdTipoNF As Byte
    Private _noNota As Integer
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Changed flag. Only the setters of the four code fields set it, and only when the value
    ''' really changes. _consultar clears it, and it is the only place that does.
    ''' </summary>
    Dim _icFoiAtualizado As Boolean = False

    Public Property CdDescontoFidelidadeAdministradora() As Integer
        Get
            Return _cdDescontoFidelidadeAdministradora
        End Get
        Set(ByVal Valor As Integer)
            ' The comparison keeps repeated assignments from marking the object as changed.
            ' Setting 5 over 5 leaves the flag as it was.
            If _cdDescontoFidelidadeAdministradora <> Valor Then
                _cdDescontoFidelidadeAdministradora = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Valor As Integer)
            If _cdPessoaUsuaria <> Valor Then
                _cdPessoaUsuaria = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdTipoNF() As Byte
        Get
            Return _cdTipoNF
        End Get
        Set(ByVal Valor As Byte)
            If _cdTipoNF <> Valor Then
                _cdTipoNF = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoNota() As Integer
        Get
            Return _noNota
        End Get
        Set(ByVal Valor As Integer)
            If _noNota <> Valor Then
                _noNota = Valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Valor As Integer)
            ' The checksum is not tracked by the changed flag. It holds the value read in
            ' _consultar, and _validar compares it with the stored one.
            _noCheckSum = Valor
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Valor As TipoEdicao)
            _noEdicaoObjeto = Valor
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Valor As Boolean)
            _icSincronizando = Valor
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            BDados = _BDados
        End Get
    End Property

#End Region

#Region "Métodos"

    ''' <summary>
    ''' The constructor is Friend, so only code in this assembly creates instances. Clones receive
    ''' the same BDados reference.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Fields are written directly rather than through the setters, so _icFoiAtualizado keeps its
    ''' value. NoEdicaoObjeto, IcSincronizando and BDados are not reset.
    ''' </summary>
    Public Sub Limpar()
        _cdDescontoFidelidadeAdministradora = 0
        _cdPessoaUsuaria = 0
        _cdTipoNF = 0
        _noNota = 0
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Precondition: CdPessoaUsuaria, CdTipoNF and NoNota must all be nonzero. With CdTipoNF =
        ' 0, for example, this throws before the DAL is reached.
        If (Not (CdPessoaUsuaria <> 0 AndAlso CdTipoNF <> 0)) OrElse NoNota = 0 Then Throw New Exception("Erro na consulta da DescontoFidelidadeAdministradoraNotaSaida, não foi informado o código para pesquisa")
        Dim objDal As IDescontoFidelidadeAdministradoraNotaSaidaDAL
        objDal = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraNotaSaidaDAL()
        Dim _dr As DbDataReader = Nothing
        Try
            ' The first argument is passed as 0, so the lookup depends on the key triple.
            _dr = objDal._consultar(BDados, 0, CdPessoaUsuaria, CdTipoNF, NoNota)
            ' Only the first row is read. If there is no row, the properties keep their current
            ' values, but the flag is still cleared below.
            If _dr.Read() Then
                ' A NULL column becomes 0. These assignments go through the setters and may set
                ' the changed flag.
                If Not _dr("Cd_DescontoFidelidadeAdministradora") Is DBNull.Value Then
                    CdDescontoFidelidadeAdministradora = _dr("Cd_DescontoFidelidadeAdministradora")
                Else
                    CdDescontoFidelidadeAdministradora = 0
                End If

                If Not _dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = _dr("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If

                If Not _dr("Cd_TipoNF") Is DBNull.Value Then
                    CdTipoNF = _dr("Cd_TipoNF")
                Else
                    CdTipoNF = 0
                End If

                If Not _dr("No_Nota") Is DBNull.Value Then
                    NoNota = _dr("No_Nota")
                Else
                    NoNota = 0
                End If

                If Not _dr("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = _dr("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If
            ' Clearing the flag after the field assignments makes a freshly loaded object report
            ' FoiAtualizado as False.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the load succeeds or throws.
            If (_dr IsNot Nothing) Then
                _dr.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' Inserir always inserts and Alterar always updates. Any other mode checks whether the
            ' key triple exists, then updates if it does and inserts if it does not.
            If NoEdicaoObjeto = TipoEdicao.Inserir Then
                _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim objDal As IDescontoFidelidadeAdministradoraNotaSaidaDAL
                objDal = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraNotaSaidaDAL()
                If objDal._existe(BDados, CdPessoaUsuaria, CdTipoNF, NoNota) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim objDal As IDescontoFidelidadeAdministradoraNotaSaidaDAL
            objDal = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraNotaSaidaDAL()
            ' Validation runs before the insert. Its checksum check applies only in Alterar mode,
            ' so an insert chosen by the existence check skips it.
            _validar()
            objDal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Validation runs first, so a stale checksum throws before the comparison read and
            ' before any write.
            _validar()
            Dim objDal As IDescontoFidelidadeAdministradoraNotaSaidaDAL
            objDal = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraNotaSaidaDAL()
            ' This costs an extra read. The update is sent only when the stored row differs on the
            ' four compared fields.
            If (_registroFoiAlterado()) Then
                objDal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim objDal As IDescontoFidelidadeAdministradoraNotaSaidaDAL
            objDal = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraNotaSaidaDAL()
            ' The delete is keyed by the triple and runs no validation.
            objDal._excluir(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone reloads the stored row for the same key. If nothing is found, the clone keeps
        ' this object's values and compares equal, so the result is False. For example, if this
        ' object holds discount code 7 and the stored row holds 3, the result is True.
        Dim objTemp As DescontoFidelidadeAdministradoraNotaSaidaBO = Me._clonarObjeto()
        objTemp._consultar()
        Return Not (Me._objetoEIgual(objTemp))
    End Function

    Friend Function _clonarObjeto() As DescontoFidelidadeAdministradoraNotaSaidaBO
        ' Only the four code fields are copied. The checksum, the edit mode and the synchronizing
        ' flag keep their defaults in the clone.
        Dim objNovo As New DescontoFidelidadeAdministradoraNotaSaidaBO(BDados)
        With Me
            objNovo.CdDescontoFidelidadeAdministradora = .CdDescontoFidelidadeAdministradora
            objNovo.CdPessoaUsuaria = .CdPessoaUsuaria
            objNovo.CdTipoNF = .CdTipoNF
            objNovo.NoNota = .NoNota
        End With
        Return objNovo
    End Function

    ''' <summary>
    ''' Only the four code fields are compared. NoCheckSum plays no part in equality.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal DescontoFidelidadeAdministradoraNotaSaidaBO As DescontoFidelidadeAdministradoraNotaSaidaBO) As Boolean
        With DescontoFidelidadeAdministradoraNotaSaidaBO
            If Not (.CdDescontoFidelidadeAdministradora = Me.CdDescontoFidelidadeAdministradora) Then Return False
            If Not (.CdPessoaUsuaria = Me.CdPessoaUsuaria) Then Return False
            If Not (.CdTipoNF = Me.CdTipoNF) Then Return False
            If Not (.NoNota = Me.NoNota) Then Return False
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorDescontoFidelidadeAdministradoraNotaSaida(ByRef dal As IDescontoFidelidadeAdministradoraNotaSaidaDAL) As Integer
        ' Delegates to the DAL's _consultarIdentificador using this object's BDados.
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim _dalValidacao As IDescontoFidelidadeAdministradoraNotaSaidaDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraNotaSaidaDAL()
        Dim _listaDeException As New List(Of ExceptionValidacaoVO)
        Dim _houveErro As Boolean = False
        Dim _noNotaCorrente As Integer

        ' While synchronizing, all validation is skipped, including the checksum check.
        If (Me.IcSincronizando = True) Then Exit Sub

        If NoEdicaoObjeto = TipoEdicao.Alterar Then
            ' Despite its name, the variable holds the stored checksum for the key triple. If
            ' NoCheckSum was loaded as 12 and the stored value is now 13, the change is rejected.
            _noNotaCorrente = _dalValidacao._obterNoCheckSum(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
            If _noNotaCorrente <> NoCheckSum Then
                _listaDeException.Add(New ExceptionValidacaoVO("CdDescontoFidelidadeAdministradoraNotaSaida", "Esta alteração não é permitido pois o registro esta desatualizado '" +
                                                               "Obtenha uma nova pesquisa antes de alteralo'"))
                _houveErro = True
            End If
        End If

        If _houveErro = True Then
            ' The collected errors are thrown together as one ErroValidacaoException. Its message
            ' includes the discount code.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdDescontoFidelidadeAdministradora.ToString()), Nothing, _listaDeException)
        End If

    End Sub

#End Region

End Class
