' Holds one error record of the daily closing progress, identified by the three values
' CdPessoaUsuaria, NoErro and NoSequencia, and moves it to and from the database through a DAL
' that FabricaDeDados builds on each call. _consultar fills the properties from a data reader.
' _salvar picks _incluir or _alterar from NoEdicaoObjeto or, failing that, from whether the row
' already exists. Both write paths run _validar first, which on edits compares NoCheckSum with the
' stored checksum. _alterar writes only when _registroFoiAlterado, after reloading a clone from
' the database, finds it different from this object.
Imports System.Collections.Generic
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador

Public Class ErroAndamentoFechamentoDiarioBO    

#Region "Atributos"

    Private _conexao As System.Data.Common.DbConnection

    Private _cdPessoaUsuaria As Integer
    Private _dsErro As String
    Private _noErro As Integer
    Private _noSequencia As Integer
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean


    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Change flag reported by FoiAtualizado. The setters of CdPessoaUsuaria, DsErro, NoErro and
    ''' NoSequencia raise it when they receive a different value, and only the end of _consultar
    ''' lowers it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region

#Region "Construtores"

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            ' Only a real change raises the flag, so assigning the current value again leaves
            ' FoiAtualizado as it was.
            If _cdPessoaUsuaria <> value _
            Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsErro() As String
        Get
            Return _dsErro
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so setting "" on a
            ' fresh object, whose field is Nothing, neither stores it nor raises the flag.
            If _dsErro <> value _
            Then
                _dsErro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoErro() As Integer
        Get
            Return _noErro
        End Get
        Set(ByVal value As Integer)
            If _noErro <> value _
            Then
                _noErro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoSequencia() As Integer
        Get
            Return _noSequencia
        End Get
        Set(ByVal value As Integer)
            If _noSequencia <> value _
            Then
                _noSequencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' The setter does not raise the change flag. The value read by _consultar is used only by
    ''' _validar, to detect that the stored row changed after it was read.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property


    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property


#End Region

#Region "Métodos"

    ''' <summary>
    ''' Writes the fields directly, bypassing the setters, so the change flag, NoEdicaoObjeto and
    ''' IcSincronizando keep their current values.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = 0
        _dsErro = String.Empty
        _noErro = 0
        _noSequencia = 0
        _noCheckSum = 0

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

#End Region

#Region "Metodos da BDados"

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region


#Region "Metodos de persistência com o banco de dados"
    Friend Sub _consultar()

        ' All three key parts must be non-zero. For example, CdPessoaUsuaria 7, NoErro 3 and
        ' NoSequencia 0 throws here before any DAL is created.
        If (CdPessoaUsuaria = 0 OrElse NoErro = 0) OrElse NoSequencia = 0 _
        Then
            Throw New Exception("Erro na consulta da ErroAndamentoFechamentoDiario, não foi informado o código para pesquisa")
        End If

        Dim _dal As IErroAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarErroAndamentoFechamentoDiarioDAL()

        Dim oDr As System.Data.Common.DbDataReader = Nothing

        Try

            oDr = _dal._consultar(BDados, CdPessoaUsuaria, NoErro, NoSequencia)

            ' When no row matches, the properties keep the key values already set and the other
            ' fields stay untouched, with no error raised.
            If oDr.Read() _
            Then
                ' A DBNull column becomes 0 or String.Empty. Every assignment passes through its
                ' setter and may raise the change flag.
                If Not oDr("Cd_PessoaUsuaria") Is DBNull.Value _
                Then
                    CdPessoaUsuaria = oDr("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If

                If Not oDr("Ds_Erro") Is DBNull.Value _
                Then
                    DsErro = oDr("Ds_Erro")
                Else
                    DsErro = String.Empty
                End If

                If Not oDr("No_Erro") Is DBNull.Value _
                Then
                    NoErro = oDr("No_Erro")
                Else
                    NoErro = 0
                End If

                If Not oDr("No_Sequencia") Is DBNull.Value _
                Then
                    NoSequencia = oDr("No_Sequencia")
                Else
                    NoSequencia = 0
                End If


                If Not oDr("No_CheckSum") Is DBNull.Value _
                Then
                    NoCheckSum = oDr("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If


            End If

            ' Lowered after all columns are copied, so an object just loaded reports FoiAtualizado
            ' False, even when no row was found.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex

        Finally
            ' oDr stays Nothing if the DAL call itself failed, so the reader is closed only when
            ' one was obtained, on both the success and the error path.
            If Not oDr Is Nothing _
            Then
                oDr.Close()

            End If
        End Try

    End Sub

    Friend Sub _salvar()

        Try

            ' An explicit Incluir or Alterar skips the existence check, and any other edit mode
            ' asks the database.
            If NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluir _
            Then
                _incluir()

            ElseIf NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar _
            Then
                _alterar()

            Else

                'Tenta buscar dados da ErroAndamentoFechamentoDiarioBO pois é possível que o objeto nao tenha sido carregado.
                'E tambem para saber se é inclusão ou alteração.

                Dim _dal As IErroAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarErroAndamentoFechamentoDiarioDAL()

                ' Existence is tested by the three key values, so a row with the same key is
                ' updated rather than inserted twice. In this path NoEdicaoObjeto is not Alterar,
                ' so _validar makes no checksum test.
                If _dal._existe(BDados, CdPessoaUsuaria, NoErro, NoSequencia) _
                Then
                    _alterar()

                Else
                    _incluir()
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Validation runs before the insert, so an ErroValidacaoException from _validar leaves the
    ''' database untouched.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try
            Dim _dal As IErroAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarErroAndamentoFechamentoDiarioDAL()

            'Valida o objeto
            _validar()

            _dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    Friend Function _alterar()

        Try
            'Valida o objeto
            _validar()

            Dim _dal As IErroAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarErroAndamentoFechamentoDiarioDAL()


            ' When the stored row already holds the same data, the update is skipped and no write
            ' reaches the DAL.
            If _registroFoiAlterado _
            Then
                _dal._alterar(BDados, Me)

            End If

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    Friend Sub _excluir()

        Try

            Dim _dal As IErroAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarErroAndamentoFechamentoDiarioDAL()

            _dal._excluir(BDados, CdPessoaUsuaria, NoErro, NoSequencia)


        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' The clone carries the same key, so _consultar overwrites its data columns with the stored
    ''' values. If no row exists, the clone keeps the in-memory values and compares equal, so the
    ''' result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        'Carrega objeto original do banco
        Dim objOriginal As ErroAndamentoFechamentoDiarioBO = _clonarObjeto()

        objOriginal._consultar()

        Return Not _objetoEIgual(objOriginal)

    End Function


#End Region


#Region "Metodos privados da classe"
    ''' <summary>
    ''' Copies only the four compared properties. NoCheckSum, NoEdicaoObjeto and IcSincronizando
    ''' start at their defaults, and the clone shares this object's BDados.
    ''' </summary>
    Friend Function _clonarObjeto() As ErroAndamentoFechamentoDiarioBO

        Dim obj As New ErroAndamentoFechamentoDiarioBO(BDados)

        With obj
            .CdPessoaUsuaria = CdPessoaUsuaria
            .DsErro = DsErro
            .NoErro = NoErro
            .NoSequencia = NoSequencia            
        End With

        Return obj

    End Function

    ''' <summary>
    ''' NoCheckSum is not compared, so records that differ only in their checksum count as equal.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ErroAndamentoFechamentoDiarioBO As ErroAndamentoFechamentoDiarioBO) As Boolean

        With ErroAndamentoFechamentoDiarioBO
            If .CdPessoaUsuaria <> CdPessoaUsuaria _
            Then
                Return False
            End If

            If .DsErro <> DsErro _
            Then
                Return False
            End If

            If .NoErro <> NoErro _
            Then
                Return False
            End If

            If .NoSequencia <> NoSequencia _
            Then
                Return False
            End If            
        End With

        Return True

    End Function

    Private Function _consultarIdentificadorErroAndamentoFechamentoDiario(ByRef dal As IErroAndamentoFechamentoDiarioDAL) As Integer

        Return dal._consultarIdentificador(BDados)

    End Function

    Private Sub _validar()

        Dim _dal As IErroAndamentoFechamentoDiarioDAL = FabricaDeDados.FabricarErroAndamentoFechamentoDiarioDAL()

        Dim _exceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim _retorno As Boolean = False

        ' During synchronisation every check is skipped, including the checksum test.
        If IcSincronizando Then Return


        If (NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar) _
        Then

            ' Example: a row loaded with checksum 5 and changed elsewhere to 6 gives 6 <> 5. That
            ' adds one validation entry and leads to the exception below.
            If (_dal._obterNoCheckSum(BDados, CdPessoaUsuaria, NoErro, NoSequencia) <> NoCheckSum) _
            Then
                _exceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdErroAndamentoFechamentoDiario", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _retorno = True
            End If
        End If

        If _retorno _
        Then
            ' All collected entries are thrown together in one ErroValidacaoException, whose
            ' message carries CdPessoaUsuaria.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdPessoaUsuaria.ToString), Nothing, _exceptionValidacaoVO)
        End If

    End Sub

#End Region

End Class
