' ArquivoCNAB240BO holds one record, keyed by the pair CdArquivoCNAB240 and CdPessoaUsuaria, and
' moves it between memory and a data layer obtained from FabricaDeDados. Each data setter raises a
' changed flag, and _consultar clears it after loading a row; FoiAtualizado reports that flag.
' _salvar picks insert or update from NoEdicaoObjeto, or from an existence check when it is
' neither. _incluir fetches a new code when the key is zero, and _alterar writes only when a fresh
' read through a clone differs from memory. Both run _validar first, which rejects an update whose
' stored NoCheckSum no longer matches the one held in memory, unless IcSincronizando is set.
Imports BriviLio.Valor.Comum.Enumerador

#Region " Objeto Estâncial: Caixa "

Public Class ArquivoCNAB240BO

#Region " Atributos "

    Private _conexao As Common.DbConnection
    Private _cdAgencia As Int32
    Private _cdArquivoCNAB240 As Int32
    Private _cdBanco As Int32
    Private _cdConta As Int32
    Private _cdPessoaUsuaria As Int32
    Private _dtGeracaoArquivoCNAB240 As Date
    Private _icSincronizado As Boolean
    Private _noBDFezAtualizacao As Int32
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Set by any data setter that receives a different value, and reset only by _consultar, so an
    ''' object that was just loaded reports False from FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#End Region

#Region " Funcoes e Metodos "

    ''' <summary>
    ''' Only the data access object is stored, so every number starts at 0, including
    ''' NoBDFezAtualizacao, which Limpar and _consultar default to -1 instead.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Propriedades "

    Public Property CdAgencia() As Int32
        Get
            Return _cdAgencia
        End Get
        Set(ByVal value As Int32)
            ' The setter compares first, so assigning the current value leaves the changed flag as
            ' it was; the same pattern repeats in the data properties below.
            If Not _cdAgencia = value Then
                _cdAgencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdArquivoCNAB240() As Int32
        Get
            Return _cdArquivoCNAB240
        End Get
        Set(ByVal value As Int32)
            If Not _cdArquivoCNAB240 = value Then
                _cdArquivoCNAB240 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdBanco() As Int32
        Get
            Return _cdBanco
        End Get
        Set(ByVal value As Int32)
            If Not _cdBanco = value Then
                _cdBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdConta() As Int32
        Get
            Return _cdConta
        End Get
        Set(ByVal value As Int32)
            If Not _cdConta = value Then
                _cdConta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Int32)
            If Not _cdPessoaUsuaria = value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtGeracaoArquivoCNAB240() As Date
        Get
            Return _dtGeracaoArquivoCNAB240
        End Get
        Set(ByVal value As Date)
            ' A Date cannot be Nothing in VB, so clearing it stores Date.MinValue, which compares
            ' here like any other date.
            If _dtGeracaoArquivoCNAB240 <> value Then
                _dtGeracaoArquivoCNAB240 = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoBDFezAtualizacao() As Int32
        Get
            Return _noBDFezAtualizacao
        End Get
        Set(ByVal value As Int32)
            If Not _noBDFezAtualizacao = value Then
                _noBDFezAtualizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties, NoCheckSum, NoEdicaoObjeto and IcSincronizando never raise the
    ''' changed flag; NoCheckSum holds the value loaded by _consultar for the comparison in
    ''' _validar.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As TipoEdicao)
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

#Region " Funcoes e Metodos "

    ''' <summary>
    ''' Writes the fields directly, bypassing the setters, so the changed flag keeps its prior
    ''' value; Nothing yields False for the Boolean and 0 for NoCheckSum, while NoBDFezAtualizacao
    ''' gets the same -1 default that _consultar uses.
    ''' </summary>
    Public Sub Limpar()
        _cdAgencia = 0
        _cdArquivoCNAB240 = 0
        _cdBanco = 0
        _cdConta = 0
        _cdPessoaUsuaria = 0
        _dtGeracaoArquivoCNAB240 = Nothing
        _icSincronizado = Nothing
        _noBDFezAtualizacao = -1
        _noCheckSum = Nothing

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Metodos de Acesso a Dados "

    Friend Sub _consultar()
        ' Both key parts are required; a zero in either one throws before any data access.
        If CdArquivoCNAB240 = 0 OrElse CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da ArquivoCNAB240, não foi informado o código para pesquisa")

        Dim dal As IArquivoCNAB240DAL = FabricaDeDados.FabricarArquivoCNAB240DAL()

        Dim dr As Common.DbDataReader = Nothing
        Try
            With dal
                ' The reader stays open until the Finally block closes it, on success or failure
                ' alike.
                dr = ._consultar(BDados, CdArquivoCNAB240, CdPessoaUsuaria)

                ' With no matching row nothing is overwritten and the object keeps its prior
                ' values, yet the changed flag is still cleared below.
                If dr.Read() Then
                    If Not dr("Cd_Agencia") Is DBNull.Value Then
                        ' Each column goes through its property setter, which raises the changed
                        ' flag; a DBNull column maps to 0, Nothing, False or -1, matching the
                        ' defaults Limpar uses.
                        CdAgencia = dr("Cd_Agencia")
                    Else
                        CdAgencia = 0
                    End If
                    If Not dr("Cd_ArquivoCNAB240") Is DBNull.Value Then
                        CdArquivoCNAB240 = dr("Cd_ArquivoCNAB240")
                    Else
                        CdArquivoCNAB240 = 0
                    End If
                    If Not dr("Cd_Banco") Is DBNull.Value Then
                        CdBanco = dr("Cd_Banco")
                    Else
                        CdBanco = 0
                    End If
                    If Not dr("Cd_Conta") Is DBNull.Value Then
                        CdConta = dr("Cd_Conta")
                    Else
                        CdConta = 0
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        CdPessoaUsuaria = 0
                    End If
                    If Not dr("Dt_GeracaoArquivoCNAB240") Is DBNull.Value Then
                        DtGeracaoArquivoCNAB240 = dr("Dt_GeracaoArquivoCNAB240")
                    Else
                        DtGeracaoArquivoCNAB240 = Nothing
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        IcSincronizado = False
                    End If
                    If Not dr("No_BDFezAtualizacao") Is DBNull.Value Then
                        NoBDFezAtualizacao = dr("No_BDFezAtualizacao")
                    Else
                        NoBDFezAtualizacao = -1
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        NoCheckSum = dr("No_CheckSum")
                    Else
                        NoCheckSum = 0
                    End If

                End If
                ' Clearing the flag after the setters have run makes a just-loaded object report
                ' no pending change.
                _icFoiAtualizado = False
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' INCLUSAO and ALTERACAO are followed as given; any other value asks the data layer
            ' whether the key pair exists, and on that path _validar skips its checksum rule
            ' because NoEdicaoObjeto is not ALTERACAO.
            If NoEdicaoObjeto = TipoEdicao.INCLUSAO Then
                _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.ALTERACAO Then
                _alterar()
            Else
                If FabricaDeDados.FabricarArquivoCNAB240DAL()._existe(BDados, CdArquivoCNAB240, CdPessoaUsuaria) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Int32
        Try
            Dim dal As IArquivoCNAB240DAL = FabricaDeDados.FabricarArquivoCNAB240DAL()

            'consultar novo codigo.
            If Me.CdArquivoCNAB240 = 0 Then
                ' A zero code means there is no key yet, so a new identifier is requested before
                ' validation; a nonzero code from the caller is kept, and the method returns
                ' whichever code is now held.
                Me.CdArquivoCNAB240 = _consultarIdentificadorArquivoCNAB240(dal)
            End If

            'realizar validações.
            _validar()

            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

        Return Me.CdArquivoCNAB240
    End Function

    Friend Function _alterar()
        Try
            'realizar validações.
            _validar()

            Dim dal As IArquivoCNAB240DAL = FabricaDeDados.FabricarArquivoCNAB240DAL()

            'verifica se foi alterado
            If Not _registroFoiAlterado() Then Return Me.CdArquivoCNAB240

            dal._alterar(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

        Return Me.CdArquivoCNAB240
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As IArquivoCNAB240DAL = FabricaDeDados.FabricarArquivoCNAB240DAL()
            ' Deletion uses both key parts, the same pair that _consultar and _existe receive.
            dal._excluir(BDados, CdArquivoCNAB240, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region " Metodos de Apoio "

    Friend Function _registroFoiAlterado() As Boolean
        ' A copy is reloaded instead of this object so the edits in memory survive the read.
        ' Example: CdBanco changed here from 1 to 2; the clone reads 1, the comparison fails and
        ' True is returned. With no stored row, the clone keeps its copied values and compares
        ' equal, giving False.
        Dim obj As ArquivoCNAB240BO = _clonarObjeto()
        obj._consultar()
        Return Not _objetoEIgual(obj)
    End Function

    Friend Function _clonarObjeto() As ArquivoCNAB240BO

        ' The clone shares the same BancoDeDados and copies the data fields, but not NoCheckSum,
        ' NoEdicaoObjeto or IcSincronizando.
        Dim obj As New ArquivoCNAB240BO(BDados)
        With obj
            .CdAgencia = CdAgencia
            .CdArquivoCNAB240 = CdArquivoCNAB240
            .CdBanco = CdBanco
            .CdConta = CdConta
            .CdPessoaUsuaria = CdPessoaUsuaria
            .DtGeracaoArquivoCNAB240 = DtGeracaoArquivoCNAB240
            .IcSincronizado = IcSincronizado
            .NoBDFezAtualizacao = NoBDFezAtualizacao
        End With

        Return obj
    End Function

    Friend Function _objetoEIgual(ByVal ArquivoCNAB240BO As ArquivoCNAB240BO) As Boolean
        With ArquivoCNAB240BO
            ' Seven fields are compared; NoBDFezAtualizacao and NoCheckSum are not, so a
            ' difference only in them counts as unchanged.
            If Not .CdAgencia = CdAgencia Then Return False
            If Not .CdArquivoCNAB240 = CdArquivoCNAB240 Then Return False
            If Not .CdBanco = CdBanco Then Return False
            If Not .CdConta = CdConta Then Return False
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
            If Not .DtGeracaoArquivoCNAB240 = DtGeracaoArquivoCNAB240 Then Return False
            If Not .IcSincronizado = IcSincronizado Then Return False

        End With

        Return True
    End Function

    Private Function _consultarIdentificadorArquivoCNAB240(ByRef dal As IArquivoCNAB240DAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Failures are collected into a list and thrown together as one ErroValidacaoException; the
    ''' checksum is the only rule here.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IArquivoCNAB240DAL = FabricaDeDados.FabricarArquivoCNAB240DAL()
        Dim exsValidacoes As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim icEhErroValidacao As Boolean = False

        ' An object that is synchronizing skips every rule, including the checksum.
        If IcSincronizando Then
            Return
        End If

        'VALIDACAO CHECKSUM
        If Me.NoEdicaoObjeto = TipoEdicao.ALTERACAO AndAlso dal._obterNoCheckSum(BDados, CdArquivoCNAB240, CdPessoaUsuaria) <> Me.NoCheckSum Then
            exsValidacoes.Add(New ExceptionValidacaoVO("CdArquivoCNAB240", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
            icEhErroValidacao = True
        End If

        If icEhErroValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdArquivoCNAB240.ToString()), Nothing, exsValidacoes)
        End If

    End Sub

#End Region

End Class

#End Region
