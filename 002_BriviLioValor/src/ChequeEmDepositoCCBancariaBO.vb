''' <summary>
''' Represents one cheque-in-deposit record whose key is the combination of deposit code, user
''' person code and receipt number, and which also carries a synchronized flag and a checksum
''' number. Callers load it with _consultar, set NoEdicaoObjeto, and call _salvar, which routes to
''' _incluir or _alterar; both run _validar first. In Alteracao mode _validar compares the checksum
''' loaded earlier against the stored one and rejects stale edits. _alterar then writes only if a
''' freshly reloaded copy differs from this object. Key and flag setters raise an updated flag that
''' _consultar clears after loading.
''' </summary>
Public Class ChequeEmDepositoCCBancariaBO
#Region "Propriedades"
    Private _cdDepositoCCBancaria As Integer
    Private _cdPessoaUsuaria As Integer
    Private _icSincronizado As Boolean
    Private _noRecebimento As Integer
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    Private _icFoiAtualizado As Boolean
    Private _idConexaoCarregada As Integer
#End Region

    Friend Sub New(ByRef BDados As BancoDeDados)
        _icFoiAtualizado = False
        _BDados = BDados
    End Sub

    Public Property CdDepositoCCBancaria As Integer
        Get
            Return _cdDepositoCCBancaria
        End Get
        Set(valor As Integer)
            ' Each data setter except NoCheckSum raises the updated flag, and does so only when
            ' the value actually changes.
            If (_cdDepositoCCBancaria <> valor) Then
                _cdDepositoCCBancaria = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(valor As Integer)
            If (_cdPessoaUsuaria <> valor) Then
                _cdPessoaUsuaria = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(valor As Boolean)
            If (_icSincronizado <> valor) Then
                _icSincronizado = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoRecebimento As Integer
        Get
            Return _noRecebimento
        End Get
        Set(valor As Integer)
            If (_noRecebimento <> valor) Then
                _noRecebimento = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(valor As Integer)
            _noCheckSum = valor
        End Set
    End Property

    Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the data fields to defaults but leaves edit mode, the synchronizing flag, the
    ''' database handle and the updated flag as they are.
    ''' </summary>
    Public Sub Limpar()
        _cdDepositoCCBancaria = 0
        _cdPessoaUsuaria = 0
        _icSincronizado = False
        _noRecebimento = 0
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


#Region "CRUD"
    Friend Sub _consultar()
        ' All three key parts are needed; for example deposit 5, user 0 and receipt 3 is rejected
        ' here before the DAL is called.
        If (Me.CdDepositoCCBancaria = 0 OrElse Me.CdPessoaUsuaria = 0 OrElse Me.NoRecebimento = 0) Then
            Throw New Exception("Erro na consulta da ChequeEmDepositoCCBancaria, não foi informado o código para pesquisa")
        End If

        Dim ChequeEmDepositoCCBancariaDAL = FabricaDeDados.FabricarChequeEmDepositoCCBancariaDAL()
        Dim dr As Common.DbDataReader = Nothing
        Try
            dr = ChequeEmDepositoCCBancariaDAL._consultar(BDados, Me.CdDepositoCCBancaria, Me.CdPessoaUsuaria, Me.NoRecebimento)
            If (dr.Read()) Then

                If Not dr("Cd_DepositoCCBancaria") Is DBNull.Value Then
                    Me.CdDepositoCCBancaria = dr("Cd_DepositoCCBancaria")
                Else
                    Me.CdDepositoCCBancaria = 0
                End If

                If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = 0
                End If

                If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = dr("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If

                If Not dr("No_Recebimento") Is DBNull.Value Then
                    Me.NoRecebimento = dr("No_Recebimento")
                Else
                    Me.NoRecebimento = 0
                End If


                ' The checksum loaded here is the value _validar later compares with the stored
                ' one in Alteracao mode, so an object must be read before it can be altered.
                If Not dr("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Cleared last because copying the row through the setters above may have raised the
            ' flag.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' dr stays Nothing if the DAL call throws; otherwise the reader is closed even when a
            ' column conversion fails.
            If (Not dr Is Nothing) Then
                dr.Close()
            End If
        End Try

    End Sub

    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                Me._alterar()
            Else 'Apenas por segurança
                Dim dal As IChequeEmDepositoCCBancariaDAL = FabricaDeDados.FabricarChequeEmDepositoCCBancariaDAL()
                If (dal._existe(BDados, Me.CdDepositoCCBancaria, Me.CdPessoaUsuaria, Me.NoRecebimento)) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim ChequeEmDepositoCCBancariaDAL = FabricaDeDados.FabricarChequeEmDepositoCCBancariaDAL()
            ' Validation runs before the insert, so any validation error stops it before the DAL
            ' is reached.
            Me._validar()
            ChequeEmDepositoCCBancariaDAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Validation comes before the change check, so a stale checksum is rejected even when
            ' no field differs.
            Me._validar()
            Dim ChequeEmDepositoCCBancariaDAL = FabricaDeDados.FabricarChequeEmDepositoCCBancariaDAL()
            If (Me._registroFoiAlterado()) Then
                ChequeEmDepositoCCBancariaDAL._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim ChequeEmDepositoCCBancariaDAL = FabricaDeDados.FabricarChequeEmDepositoCCBancariaDAL()
            ' Deletion uses only the three key parts and performs no validation.
            ChequeEmDepositoCCBancariaDAL._excluir(BDados, Me.CdDepositoCCBancaria, Me.CdPessoaUsuaria, Me.NoRecebimento)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone copies the keys and IcSincronizado; reloading fills it with the stored values,
        ' so the comparison is object against database row.
        Dim objetoConsulta As ChequeEmDepositoCCBancariaBO = Me._clonarObjeto()
        objetoConsulta._consultar()
        Return Not Me._objetoEIgual(objetoConsulta)
    End Function

    Friend Function _clonarObjeto() As ChequeEmDepositoCCBancariaBO
        Dim objetoNovo As New ChequeEmDepositoCCBancariaBO(BDados)
        With objetoNovo
            .CdDepositoCCBancaria = CdDepositoCCBancaria
            .CdPessoaUsuaria = CdPessoaUsuaria
            .IcSincronizado = IcSincronizado
            .NoRecebimento = NoRecebimento
        End With

        Return objetoNovo
    End Function

    Friend Function _objetoEIgual(ByVal ChequeEmDepositoCCBancariaBO As ChequeEmDepositoCCBancariaBO) As Boolean
        ' Only these four fields are compared, so a difference in NoCheckSum alone does not count
        ' as a change.
        With ChequeEmDepositoCCBancariaBO
            If (.CdDepositoCCBancaria <> Me.CdDepositoCCBancaria) Then
                Return False
            ElseIf (.CdPessoaUsuaria <> Me.CdPessoaUsuaria) Then
                Return False
            ElseIf (.IcSincronizado <> Me.IcSincronizado) Then
                Return False
            ElseIf (.NoRecebimento <> Me.NoRecebimento) Then
                Return False
            End If
        End With
        Return True
    End Function


#End Region


#Region "Privado"
    Private Function _consultarIdentificadorChequeEmDepositoCCBancaria(ByRef dal As IChequeEmDepositoCCBancariaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim ChequeEmDepositoCCBancariaDAL = FabricaDeDados.FabricarChequeEmDepositoCCBancariaDAL()
        Dim listaException As New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False


        ' During synchronization every rule below is skipped, including the checksum comparison.
        If (Me.IcSincronizando) Then Return

        ' The checksum comparison runs only when the edit mode is Alteracao; an alter chosen
        ' through the _salvar fallback does not run it. Example: the object was loaded with
        ' checksum 7 and the stored value is now 8, so a validation entry is recorded and the save
        ' is refused.
        If (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao) Then
            Dim noCheckSum = ChequeEmDepositoCCBancariaDAL._obterNoCheckSum(BDados, Me.CdDepositoCCBancaria, Me.CdPessoaUsuaria, Me.NoRecebimento)
            If (noCheckSum <> Me.NoCheckSum) Then
                listaException.Add(New ExceptionValidacaoVO("CdDepositoCCBancaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If


        ' Each missing key part adds its own entry and checking continues, so one exception
        ' reports every failure; all three keys at zero yield three entries.
        If Me.CdPessoaUsuaria = 0 Then
            listaException.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            icErro = True
        End If

        If Me.CdDepositoCCBancaria = 0 Then
            listaException.Add(New ExceptionValidacaoVO("CdDepositoCCBancaria", "Obrigatório"))
            icErro = True
        End If

        If Me.NoRecebimento = 0 Then
            listaException.Add(New ExceptionValidacaoVO("NoRecebimento", "Obrigatório"))
            icErro = True
        End If

        ' A single exception is thrown carrying the whole list, with the deposit code in its
        ' message.
        If icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da DepositoCCBancaria {0}", Me.CdDepositoCCBancaria.ToString), Nothing, listaException)
        End If
    End Sub

#End Region


End Class
