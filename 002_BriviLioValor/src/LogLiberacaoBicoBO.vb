' Keeps one LogLiberacaoBico record in memory and moves it to and from the database through an
' ILogLiberacaoBicoDAL made by FabricaDeDados, identified by the pair CdPessoaUsuaria and
' NoLiberacao. The tracked setters raise a changed flag, and _consultar clears it after a load.
' _salvar chooses insert or update from NoEdicaoObjeto and falls back to an existence check on the
' key pair. Before either write, _validar checks the checksum in edit mode and requires
' CdPessoaUsuaria, NoLiberacao, CdBico, CdCaixa and CdFuncionario to be nonzero. An update is sent
' only when a reload from the database differs from the values in memory.
Imports BriviLio.Valor.Comum
Public Class LogLiberacaoBicoBO


#Region " Atributos "

    Private _cdBico As Byte
    Private _cdCaixa As Int32
    Private _cdFuncionario As Int32
    Private _cdPessoaUsuaria As Int32
    Private _cdVeiculo As String
    Private _dtLiberacao As DateTime
    Private _icBaixaAutomatica As Boolean
    Private _icSincronizado As Boolean
    Private _noLiberacao As Int32
    Private _noTipoHardware As Int32
    Private _noTipoPagamento As Byte
    Private _noTipoVencimento As Byte
    ''' <summary>
    ''' Checksum loaded with the row and compared with the stored one by _validar in edit mode; it
    ''' is neither change-tracked nor part of the equality check.
    ''' </summary>
    Private _noCheckSum As Int32

    ''' <summary>
    ''' Chooses between insert, update and the existence check in _salvar, and turns on the checksum
    ''' check in _validar.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    ''' <summary>
    ''' Transient switch that makes _validar return immediately; it is not loaded, copied or
    ''' compared, unlike IcSincronizado, which is a stored column.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by the tracked setters on a real change and reset at the end of _consultar; exposed
    ''' through FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Private _idConexaoCarregada As Int32

#End Region


#Region " Propriedades "

    ''' <summary>
    ''' Like the other tracked setters, this raises the flag only when the new value differs. CdBico
    ''' is a Byte, so values are limited to 0 through 255, and 0 is rejected by _validar.
    ''' </summary>
    Public Property CdBico() As Byte
        Get
            Return Me._cdBico
        End Get
        Set(ByVal value As Byte)
            If Me._cdBico <> value Then
                Me._cdBico = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCaixa() As Int32
        Get
            Return Me._cdCaixa
        End Get
        Set(ByVal value As Int32)
            If Me._cdCaixa <> value Then
                Me._cdCaixa = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdFuncionario() As Int32
        Get
            Return Me._cdFuncionario
        End Get
        Set(ByVal value As Int32)
            If Me._cdFuncionario <> value Then
                Me._cdFuncionario = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Int32
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(ByVal value As Int32)
            If Me._cdPessoaUsuaria <> value Then
                Me._cdPessoaUsuaria = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' VB string comparison treats Nothing and an empty string as equal, so switching between them
    ''' does not mark the object as changed.
    ''' </summary>
    Public Property CdVeiculo() As String
        Get
            Return Me._cdVeiculo
        End Get
        Set(ByVal value As String)
            If Me._cdVeiculo <> value Then
                Me._cdVeiculo = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' DateTime comparison is exact to the tick, so any difference in time of day counts as a
    ''' change here and in _objetoEIgual.
    ''' </summary>
    Public Property DtLiberacao() As DateTime
        Get
            Return Me._dtLiberacao
        End Get
        Set(ByVal value As DateTime)
            If Me._dtLiberacao <> value Then
                Me._dtLiberacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcBaixaAutomatica() As Boolean
        Get
            Return Me._icBaixaAutomatica
        End Get
        Set(ByVal value As Boolean)
            If Me._icBaixaAutomatica <> value Then
                Me._icBaixaAutomatica = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' A stored, change-tracked and compared column; it is separate from IcSincronizando, which
    ''' only controls validation.
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Me._icSincronizado <> value Then
                Me._icSincronizado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLiberacao() As Int32
        Get
            Return Me._noLiberacao
        End Get
        Set(ByVal value As Int32)
            If Me._noLiberacao <> value Then
                Me._noLiberacao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoHardware() As Int32
        Get
            Return Me._noTipoHardware
        End Get
        Set(ByVal value As Int32)
            If Me._noTipoHardware <> value Then
                Me._noTipoHardware = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoPagamento() As Byte
        Get
            Return Me._noTipoPagamento
        End Get
        Set(ByVal value As Byte)
            If Me._noTipoPagamento <> value Then
                Me._noTipoPagamento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoTipoVencimento() As Byte
        Get
            Return Me._noTipoVencimento
        End Get
        Set(ByVal value As Byte)
            If Me._noTipoVencimento <> value Then
                Me._noTipoVencimento = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the checksum read by _consultar, which _validar compares with the database value in
    ''' edit mode; setting it never raises the changed flag.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal value As Int32)
            Me._noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' Not change-tracked; its value selects the save path and whether the stale-record check runs.
    ''' </summary>
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(Value As Boolean)
            Me._icSincronizando = Value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property


#End Region

#Region " Métodos "

    ''' <summary>
    ''' Assigns the fields directly, bypassing the setters, so FoiAtualizado keeps its previous
    ''' value. The date goes to DateTime.MinValue, every number to 0, and CdVeiculo to empty; the
    ''' mode fields and database handle are left as they are.
    ''' </summary>
    Public Sub Limpar()
        Me._cdBico = 0
        Me._cdCaixa = 0
        Me._cdFuncionario = 0
        Me._cdPessoaUsuaria = 0
        Me._cdVeiculo = String.Empty
        Me._dtLiberacao = Nothing
        Me._icBaixaAutomatica = False
        Me._icSincronizado = False
        Me._noLiberacao = 0
        Me._noTipoHardware = 0
        Me._noTipoPagamento = 0
        Me._noTipoVencimento = 0
        Me._noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    ''' <summary>
    ''' Swaps the handle used by every later DAL call on this object; the ByRef parameter is only
    ''' read.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

    ''' <summary>
    ''' Only code in the same assembly can construct this object, and it must supply the handle the
    ''' DAL methods will use.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub


    '''' <summary>
    '''' Método para consultar o LogLiberacaoBicoBO
    '''' </summary>
    Friend Sub _consultar()

        Dim ILogLiberacaoBicoDAL As ILogLiberacaoBicoDAL
        Dim dr As Common.DbDataReader = Nothing

        ' Both key parts must be nonzero, since Nothing for Int32 means 0. Example:
        ' CdPessoaUsuaria 5 with NoLiberacao 0 throws before the DAL is even created.
        If Me.CdPessoaUsuaria = Nothing OrElse Me.NoLiberacao = Nothing Then
            Throw New Exception("Erro na consulta da LogLiberacaoBico, não foi informado o código para pesquisa")
        End If

        ILogLiberacaoBicoDAL = FabricaDeDados.FabricarLogLiberacaoBicoDAL()

        Try

            ' The DAL receives both key parts and returns a reader that this method must close.
            dr = ILogLiberacaoBicoDAL._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.NoLiberacao)

            ' Only the first row is used; if the query returns nothing, every field keeps its
            ' current value.
            If dr.Read Then
                If dr("Cd_Bico") IsNot System.DBNull.Value Then
                    Me.CdBico = dr("Cd_Bico")
                Else
                    ' Nothing for a Byte is 0, so a null Cd_Bico loads as 0, and a later save with
                    ' that value fails the required CdBico check in _validar.
                    Me.CdBico = Nothing
                End If

                If dr("Cd_Caixa") IsNot System.DBNull.Value Then
                    Me.CdCaixa = dr("Cd_Caixa")
                Else
                    Me.CdCaixa = Nothing
                End If

                If dr("Cd_Funcionario") IsNot System.DBNull.Value Then
                    Me.CdFuncionario = dr("Cd_Funcionario")
                Else
                    Me.CdFuncionario = Nothing
                End If

                If dr("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                    Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                If dr("Cd_Veiculo") IsNot System.DBNull.Value Then
                    Me.CdVeiculo = dr("Cd_Veiculo")
                Else
                    Me.CdVeiculo = String.Empty
                End If

                If dr("Dt_Liberacao") IsNot System.DBNull.Value Then
                    Me.DtLiberacao = dr("Dt_Liberacao")
                Else
                    ' A null Dt_Liberacao becomes DateTime.MinValue.
                    Me.DtLiberacao = Nothing
                End If

                If dr("Ic_BaixaAutomatica") IsNot System.DBNull.Value Then
                    Me.IcBaixaAutomatica = dr("Ic_BaixaAutomatica")
                Else
                    ' Nothing for a Boolean is False, so a null flag column loads as False.
                    Me.IcBaixaAutomatica = Nothing
                End If

                If dr("Ic_Sincronizado") IsNot System.DBNull.Value Then
                    Me.IcSincronizado = dr("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If

                If dr("No_Liberacao") IsNot System.DBNull.Value Then
                    Me.NoLiberacao = dr("No_Liberacao")
                Else
                    Me.NoLiberacao = Nothing
                End If

                If dr("No_TipoHardware") IsNot System.DBNull.Value Then
                    Me.NoTipoHardware = dr("No_TipoHardware")
                Else
                    Me.NoTipoHardware = Nothing
                End If

                If dr("No_TipoPagamento") IsNot System.DBNull.Value Then
                    Me.NoTipoPagamento = dr("No_TipoPagamento")
                Else
                    Me.NoTipoPagamento = Nothing
                End If

                If dr("No_TipoVencimento") IsNot System.DBNull.Value Then
                    Me.NoTipoVencimento = dr("No_TipoVencimento")
                Else
                    Me.NoTipoVencimento = Nothing
                End If

                If dr("No_CheckSum") IsNot System.DBNull.Value Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    ' A null checksum loads as 0, so an edit passes the stale check only if the
                    ' DAL also reports 0 for this record.
                    Me.NoCheckSum = 0
                End If


            End If

            ' Cleared after the load, whether or not a row was found, because the setters above
            ' raised it while copying the row.
            Me._icFoiAtualizado = False

        Catch erro As Exception
            Throw erro
        Finally
            ' Closes the reader after a success or a failure, so the connection is not left with
            ' an open reader.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Incluir inserts and Editar updates; for any other mode the DAL is asked whether the pair
    ''' CdPessoaUsuaria and NoLiberacao exists, which decides between update and insert.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Editar Then
                Me._alterar()
            Else
                Dim dal As ILogLiberacaoBicoDAL = FabricaDeDados.FabricarLogLiberacaoBicoDAL()
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.NoLiberacao) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch erro As Exception
            Throw erro
        End Try
    End Sub

    ''' <summary>
    ''' Validation also runs for inserts, so the required-field checks apply here; the checksum
    ''' check does not, because it runs only in Editar mode. The whole object is passed to the DAL.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim dal As ILogLiberacaoBicoDAL = FabricaDeDados.FabricarLogLiberacaoBicoDAL()
            Me._validar()

            dal._incluir(Me.BDados, Me)

        Catch erro As Exception
            Throw erro
        End Try
    End Function

    ''' <summary>
    ''' Validates, then writes only if _registroFoiAlterado shows that the stored row differs from
    ''' this object, which adds one read before each update.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim dal As ILogLiberacaoBicoDAL = FabricaDeDados.FabricarLogLiberacaoBicoDAL()
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If

        Catch erro As Exception
            Throw erro
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the key pair alone, without validation or a checksum check.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As ILogLiberacaoBicoDAL = FabricaDeDados.FabricarLogLiberacaoBicoDAL()
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.NoLiberacao)
        Catch erro As Exception
            Throw erro
        End Try
    End Sub

    ''' <summary>
    ''' Reloads a clone rather than this object, so pending edits survive; the clone carries the
    ''' same key pair. If no stored row is found, the clone keeps the copied values and the result
    ''' is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objeto As LogLiberacaoBicoBO
        objeto = Me._clonarObjeto()

        objeto._consultar()

        Return Not Me._objetoEIgual(objeto)

    End Function

    ''' <summary>
    ''' Copies the twelve data fields through the setters; NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando are left at their defaults on the clone.
    ''' </summary>
    Friend Function _clonarObjeto() As LogLiberacaoBicoBO
        Dim retorno As New LogLiberacaoBicoBO(Me.BDados)

        With retorno
            .CdBico = Me.CdBico
            .CdCaixa = Me.CdCaixa
            .CdFuncionario = Me.CdFuncionario
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdVeiculo = Me.CdVeiculo
            .DtLiberacao = Me.DtLiberacao
            .IcBaixaAutomatica = Me.IcBaixaAutomatica
            .IcSincronizado = Me.IcSincronizado
            .NoLiberacao = Me.NoLiberacao
            .NoTipoHardware = Me.NoTipoHardware
            .NoTipoPagamento = Me.NoTipoPagamento
            .NoTipoVencimento = Me.NoTipoVencimento
        End With

        Return retorno
    End Function

    ''' <summary>
    ''' Compares the same twelve fields the clone copies and returns False at the first difference;
    ''' NoCheckSum is ignored. Example: everything equal except NoTipoPagamento 1 versus 2 gives
    ''' False.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal LogLiberacaoBicoBO As LogLiberacaoBicoBO) As Boolean

        Dim bd = LogLiberacaoBicoBO

        If bd.CdBico <> Me.CdBico Then Return False
        If bd.CdCaixa <> Me.CdCaixa Then Return False
        If bd.CdFuncionario <> Me.CdFuncionario Then Return False
        If bd.CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
        If bd.CdVeiculo <> Me.CdVeiculo Then Return False
        If bd.DtLiberacao <> Me.DtLiberacao Then Return False
        If bd.IcBaixaAutomatica <> Me.IcBaixaAutomatica Then Return False
        If bd.IcSincronizado <> Me.IcSincronizado Then Return False
        If bd.NoLiberacao <> Me.NoLiberacao Then Return False
        If bd.NoTipoHardware <> Me.NoTipoHardware Then Return False
        If bd.NoTipoPagamento <> Me.NoTipoPagamento Then Return False
        If bd.NoTipoVencimento <> Me.NoTipoVencimento Then Return False

        Return True

    End Function

    ''   <summary>
    ''Método utilizado para consultar o Identificador da LogLiberacaoBicoBO
    ''   </summary>
    ''  <param name="dal"></param>
    Private Function _consultarIdentificadorLogLiberacaoBico(ByRef dal As ILogLiberacaoBicoDAL) As Int32
        ' Asks the DAL for an identifier using only the database handle; neither key part is
        ' passed.
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Gathers every failing check into one list before throwing, so the caller sees all problems
    ''' at once instead of only the first.
    ''' </summary>
    Private Sub _validar()
        Dim dal As ILogLiberacaoBicoDAL = FabricaDeDados.FabricarLogLiberacaoBicoDAL()
        Dim validacoes As New List(Of ExceptionValidacaoVO)
        Dim icFoiAlterado As Boolean = False

        ' During synchronization every check below is skipped, including the required-field
        ' checks.
        If Me.IcSincronizando Then
            Return
        End If

        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Editar Then

            ' Optimistic concurrency: the checksum stored for the key pair must match the one
            ' loaded earlier. Example: loaded 40 but now stored 41, so a stale-record entry is
            ' added under NoLiberacao.
            Dim NoCheckSumBanco = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.NoLiberacao)

            If NoCheckSumBanco <> Me.NoCheckSum Then
                validacoes.Add(New ExceptionValidacaoVO("NoLiberacao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icFoiAlterado = True
            End If

        End If

        ' Zero counts as missing because Nothing for an Int32 or Byte is 0. Example: CdBico 0 and
        ' CdCaixa 0 with the other fields set adds two Obrigatório entries.
        If Me.CdPessoaUsuaria = Nothing Then
            validacoes.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            icFoiAlterado = True
        End If

        If Me.NoLiberacao = Nothing Then
            validacoes.Add(New ExceptionValidacaoVO("NoLiberacao", "Obrigatório"))
            icFoiAlterado = True
        End If

        If Me.CdBico = Nothing Then
            validacoes.Add(New ExceptionValidacaoVO("CdBico", "Obrigatório"))
            icFoiAlterado = True
        End If

        If Me.CdCaixa = Nothing Then
            validacoes.Add(New ExceptionValidacaoVO("CdCaixa", "Obrigatório"))
            icFoiAlterado = True
        End If

        If Me.CdFuncionario = Nothing Then
            validacoes.Add(New ExceptionValidacaoVO("CdFuncionario", "Obrigatório"))
            icFoiAlterado = True
        End If

        ' All entries go into one ErroValidacaoException whose message carries NoLiberacao; here
        ' icFoiAlterado means only that at least one check failed.
        If icFoiAlterado Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da LogLiberacaoBico {0}", Me.NoLiberacao.ToString), Nothing, validacoes)
        End If

    End Sub

End Class
