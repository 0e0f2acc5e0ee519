' Holds one vale record in memory, tracks whether any setter changed its data, and sends load,
' save and delete through an IValeDAL from FabricaDeDados using the shared BancoDeDados
' connection. Saving chooses insert or update from NoEdicaoObjeto, or asks the DAL whether the key
' already exists when neither is set. Inserting a vale first creates a counter-entry RecebimentoBO
' and stores its number on the vale. Deleting also removes the linked ContaAReceberBO and, in the
' parameterless overload, that receipt. Updates validate, including a checksum comparison, then
' reload a copy from the database so nothing is written when the compared fields are unchanged.
Imports System.Data.Common

Public Class ValeBO
#Region "Instancias das propriedades"
    Private _cdCaixa As Integer
    Private _cdCliente As Integer
    Private _cdContaAReceber As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdVale As Integer
    Private _cdVeiculo As String
    Private _dsCargo As String
    Private _dsVale As String
    Private _dtVale As Date
    Private _icSincronizado As Boolean
    Private _nmMotorista As String
    Private _nmPessoaAutorizou As String
    Private _noRecebimentoContrapartida As Integer
	Private _vlVale As Decimal
    Private _dsAbertura As String
    Private _noSequencial As String
    Private _cdCaixaOrigem As Integer
    Private _nmCliente As String
    Private _nmFuncionarioCaixa As String
    ''' <summary>
    ''' Checksum read by _consultar. Before an update, _validar compares it with the value currently
    ''' in the database to reject edits made on stale data.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Connection passed to every DAL call and to every clone, RecebimentoBO and ContaAReceberBO
    ''' created by this class.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Starts False because Nothing converts to False for Boolean. Data setters set it to True when
    ''' the value differs, and _consultar resets it after loading.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' Friend constructor, so only code in the same assembly can create instances. The connection
    ''' is kept by reference and can be swapped later with DefinirBDados.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region
#Region "Propriedades"
    ''' <summary>
    ''' Every data property from here through NmFuncionarioCaixa raises the change flag only when
    ''' the new value differs. Assigning the current value again leaves FoiAtualizado as it was.
    ''' </summary>
    Public Property CdCaixa As Integer
    	Get
    		Return _cdCaixa
    	End Get
    	Set(ByVal value As Integer)
            If Not _cdCaixa = value Then
        		_cdCaixa = value
                _icFoiAtualizado = True
            End If
    	End Set
    End Property

    Public Property CdCliente As Integer
    	Get
    		Return _cdCliente
    	End Get
    	Set(ByVal value As Integer)
            If Not _cdCliente = value Then
        		_cdCliente = value
                _icFoiAtualizado = True
            End If
    	End Set
    End Property

    Public Property CdContaAReceber As Integer
    	Get
    		Return _cdContaAReceber
    	End Get
    	Set(ByVal value As Integer)
            If Not _cdContaAReceber = value Then
        		_cdContaAReceber = value
                _icFoiAtualizado = True
            End If
    	End Set
    End Property

    Public Property CdPessoaUsuaria As Integer
    	Get
    		Return _cdPessoaUsuaria
    	End Get
    	Set(ByVal value As Integer)
            If Not _cdPessoaUsuaria = value Then
        		_cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
    	End Set
    End Property

    Public Property CdVale As Integer
    	Get
    		Return _cdVale
    	End Get
    	Set(ByVal value As Integer)
            If Not _cdVale = value Then
        		_cdVale = value
                _icFoiAtualizado = True
            End If
    	End Set
    End Property

    Public Property CdVeiculo As String
    	Get
    		Return _cdVeiculo
    	End Get
    	Set(ByVal value As String)
            ' VB string equality treats Nothing and String.Empty as equal, so changing one to the
            ' other does not raise the change flag.
            If Not _cdVeiculo = value Then
        		_cdVeiculo = value
                _icFoiAtualizado = True
            End If
    	End Set
    End Property

    Public Property DsCargo As String
    	Get
    		Return _dsCargo
    	End Get
    	Set(ByVal value As String)
            If Not _dsCargo = value Then
        		_dsCargo = value
                _icFoiAtualizado = True
            End If
    	End Set
    End Property

    Public Property DsVale As String
    	Get
    		Return _dsVale
    	End Get
    	Set(ByVal value As String)
            If Not _dsVale = value Then
        		_dsVale = value
                _icFoiAtualizado = True
            End If
    	End Set
    End Property

    Public Property DtVale As Date
    	Get
    		Return _dtVale
    	End Get
    	Set(ByVal value As Date)
            If Not _dtVale = value Then
        		_dtVale = value
                _icFoiAtualizado = True
            End If
    	End Set
    End Property

    Public Property IcSincronizado As Boolean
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

    Public Property NmMotorista As String
    	Get
    		Return _nmMotorista
    	End Get
    	Set(ByVal value As String)
            If Not _nmMotorista = value Then
        		_nmMotorista = value
                _icFoiAtualizado = True
            End If
    	End Set
    End Property

    Public Property NmPessoaAutorizou As String
    	Get
    		Return _nmPessoaAutorizou
    	End Get
    	Set(ByVal value As String)
            If Not _nmPessoaAutorizou = value Then
        		_nmPessoaAutorizou = value
                _icFoiAtualizado = True
            End If
    	End Set
    End Property

    Public Property NoRecebimentoContrapartida As Integer
    	Get
    		Return _noRecebimentoContrapartida
    	End Get
    	Set(ByVal value As Integer)
            If Not _noRecebimentoContrapartida = value Then
        		_noRecebimentoContrapartida = value
                _icFoiAtualizado = True
            End If
    	End Set
    End Property

    Public Property VlVale As Decimal
    	Get
    		Return _vlVale
    	End Get
    	Set(ByVal value As Decimal)
            If Not _vlVale = value Then
        		_vlVale = value
                _icFoiAtualizado = True
            End If
    	End Set
    End Property

    Public Property DsAbertura As String
    	Get
    		Return _dsAbertura
    	End Get
    	Set(ByVal value As String)
            If Not _dsAbertura = value Then
        		_dsAbertura = value
                _icFoiAtualizado = True
            End If
    	End Set
    End Property


    Public Property NoSequencial As String
    	Get
    		Return _noSequencial
    	End Get
    	Set(ByVal value As String)
            If Not _noSequencial = value Then
        		_noSequencial = value
                _icFoiAtualizado = True
            End If
    	End Set
    End Property

    Public Property CdCaixaOrigem As Integer
    	Get
    		Return _cdCaixaOrigem
    	End Get
    	Set(ByVal value As Integer)
            If Not _cdCaixaOrigem = value Then
        		_cdCaixaOrigem = value
                _icFoiAtualizado = True
            End If
    	End Set
    End Property


    Public Property NmCliente As String
        Get
            Return _nmCliente
        End Get
        Set(ByVal value As String)
            If Not _nmCliente = value Then
                _nmCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmFuncionarioCaixa As String
        Get
            Return _nmFuncionarioCaixa
        End Get
        Set(ByVal value As String)
            If Not _nmFuncionarioCaixa = value Then
                _nmFuncionarioCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties, NoCheckSum, NoEdicaoObjeto and IcSincronizando do not raise the
    ''' change flag when set.
    ''' </summary>
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' When True, _incluir skips creating the counter-entry receipt and _validar returns without
    ''' checking anything, including the checksum.
    ''' </summary>
    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets the data fields directly rather than through the setters, so the change flag,
    ''' NoEdicaoObjeto, IcSincronizando and the connection are left as they were. Numbers and dates
    ''' return to their defaults and strings become String.Empty.
    ''' </summary>
    Public Sub Limpar()
        _cdCaixa = Nothing
        _cdCliente = Nothing
        _cdContaAReceber = Nothing
        _cdPessoaUsuaria = Nothing
        _cdVale = Nothing
        _cdVeiculo = String.Empty
        _dsCargo = String.Empty
        _dsVale = String.Empty
        _dtVale = Nothing
        _icSincronizado = Nothing
        _nmMotorista = String.Empty
        _nmPessoaAutorizou = String.Empty
        _noRecebimentoContrapartida = Nothing
        _vlVale = Nothing
        _dsAbertura = String.Empty
        _noSequencial = String.Empty
        _cdCaixaOrigem = Nothing
        _nmCliente = String.Empty
        _nmFuncionarioCaixa = String.Empty
        _noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Returns True only if a setter changed a value since construction or since the last
    ''' _consultar, which resets it.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

    ''' <summary>
    ''' Loads the record identified by CdPessoaUsuaria and CdVale into this object. Because it
    ''' assigns through the setters, the change flag is cleared afterwards, even when no row was
    ''' found.
    ''' </summary>
    Friend Sub _consultar()
        ' For an Integer, comparing with Nothing means comparing with 0, so a key of 0 counts as
        ' missing and throws before any database access.
        If CdPessoaUsuaria = Nothing OrElse CdVale = Nothing Then Throw New Exception("Erro na consulta da Vale, não foi informado o código para pesquisa")
        Dim dalVale As IValeDAL = FabricaDeDados.FabricarValeDAL()
        Dim dtr As DbDataReader = Nothing
        Try
            dtr = dalVale._consultar(BDados, CdPessoaUsuaria, CdVale, 0, "")
            ' Only the first row is read. If there is no row, every property keeps its current
            ' value, and _registroFoiAlterado relies on that.
            If dtr.Read Then
                ' Each column maps to its property. A DBNull becomes 0, the default Date, False or
                ' String.Empty, and other values are converted implicitly from Object to the
                ' property type.
                If Not IsDBNull(dtr.Item("Cd_Caixa")) Then
                	CdCaixa = dtr.Item("Cd_Caixa")
                Else
                	CdCaixa = Nothing
                End If
                If Not IsDBNull(dtr.Item("Cd_Cliente")) Then
                	CdCliente = dtr.Item("Cd_Cliente")
                Else
                	CdCliente = Nothing
                End If
                If Not IsDBNull(dtr.Item("Cd_ContaAReceber")) Then
                	CdContaAReceber = dtr.Item("Cd_ContaAReceber")
                Else
                	CdContaAReceber = Nothing
                End If
                If Not IsDBNull(dtr.Item("Cd_PessoaUsuaria")) Then
                	CdPessoaUsuaria = dtr.Item("Cd_PessoaUsuaria")
                Else
                	CdPessoaUsuaria = Nothing
                End If
                If Not IsDBNull(dtr.Item("Cd_Vale")) Then
                	CdVale = dtr.Item("Cd_Vale")
                Else
                	CdVale = Nothing
                End If
                If Not IsDBNull(dtr.Item("Cd_Veiculo")) Then
                	CdVeiculo = dtr.Item("Cd_Veiculo")
                Else
                	CdVeiculo = String.Empty
                End If
                If Not IsDBNull(dtr.Item("Ds_Cargo")) Then
                	DsCargo = dtr.Item("Ds_Cargo")
                Else
                	DsCargo = String.Empty
                End If
                If Not IsDBNull(dtr.Item("Ds_Vale")) Then
                	DsVale = dtr.Item("Ds_Vale")
                Else
                	DsVale = String.Empty
                End If
                If Not IsDBNull(dtr.Item("Dt_Vale")) Then
                	DtVale = dtr.Item("Dt_Vale")
                Else
                	DtVale = Nothing
                End If
                If Not IsDBNull(dtr.Item("Ic_Sincronizado")) Then
                	IcSincronizado = dtr.Item("Ic_Sincronizado")
                Else
                	IcSincronizado = Nothing
                End If
                If Not IsDBNull(dtr.Item("Nm_Motorista")) Then
                	NmMotorista = dtr.Item("Nm_Motorista")
                Else
                	NmMotorista = String.Empty
                End If
                If Not IsDBNull(dtr.Item("Nm_PessoaAutorizou")) Then
                	NmPessoaAutorizou = dtr.Item("Nm_PessoaAutorizou")
                Else
                	NmPessoaAutorizou = String.Empty
                End If
                If Not IsDBNull(dtr.Item("No_RecebimentoContrapartida")) Then
                	NoRecebimentoContrapartida = dtr.Item("No_RecebimentoContrapartida")
                Else
                	NoRecebimentoContrapartida = Nothing
                End If
                If Not IsDBNull(dtr.Item("Vl_Vale")) Then
                	VlVale = dtr.Item("Vl_Vale")
                Else
                	VlVale = Nothing
                End If
                If Not IsDBNull(dtr.Item("Ds_Abertura")) Then
                	DsAbertura = dtr.Item("Ds_Abertura")
                Else
                	DsAbertura = String.Empty
                End If
                If Not IsDBNull(dtr.Item("No_Sequencial")) Then
                	NoSequencial = dtr.Item("No_Sequencial")
                Else
                	NoSequencial = String.Empty
                End If
                If Not IsDBNull(dtr.Item("Cd_CaixaOrigem")) Then
                	CdCaixaOrigem = dtr.Item("Cd_CaixaOrigem")
                Else
                	CdCaixaOrigem = Nothing
                End If
                If Not IsDBNull(dtr.Item("Nm_Cliente")) Then
                    NmCliente = dtr.Item("Nm_Cliente")
                Else
                    NmCliente = String.Empty
                End If
                If Not IsDBNull(dtr.Item("Nm_FuncionarioCaixa")) Then
                    NmFuncionarioCaixa = dtr.Item("Nm_FuncionarioCaixa")
                Else
                    NmFuncionarioCaixa = String.Empty
                End If
                If Not IsDBNull(dtr.Item("No_CheckSum")) Then
                	NoCheckSum = dtr.Item("No_CheckSum")
                Else
                    NoCheckSum = Nothing
                End If
            End If
            'Objeto atualizado com as propriedades do banco de dados
            _icFoiAtualizado = Nothing
        Catch ex As Exception
               Throw ex
        Finally
            ' Runs on success and on failure. The null check covers the case where the DAL call
            ' throws before a reader is assigned.
            If dtr IsNot Nothing Then dtr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Inclusao always inserts and Alteracao always updates, without checking the database first.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                ' Only when the edit type is neither value does the DAL's existence check on the
                ' key pair decide between update and insert.
                Dim dalVale As IValeDAL = FabricaDeDados.FabricarValeDAL()
                If dalVale._existe(BDados, CdPessoaUsuaria, CdVale) Then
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
    ''' Returns the vale key, which is generated by the DAL when it was 0 on entry.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim dalVale As IValeDAL = FabricaDeDados.FabricarValeDAL()

            ' The key must be set before the receipt and validation steps, because _validar
            ' rejects a CdVale of 0.
            If CdVale = Nothing Then CdVale = _consultarIdentificadorVale(dalVale)
            If Not IcSincronizando Then
                ' The receipt is created before _validar because validation requires
                ' NoRecebimentoContrapartida to be nonzero. During synchronization the number is
                ' expected to arrive already filled in.
                If NoRecebimentoContrapartida = Nothing Then IncluirRecebimento()
            End If
            _validar()
            dalVale._incluir(BDados, Me)
       Catch ex As Exception
                Throw ex
        End Try
        Return CdVale
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object. Validation runs before the database
    ''' comparison, so a stale checksum or a missing field throws even when nothing changed.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim dalVale As IValeDAL = FabricaDeDados.FabricarValeDAL()
            ' This comparison costs one extra database read per update, made through a clone.
            If _registroFoiAlterado() Then
                dalVale._alterar(BDados, Me)
            Else
                ' Leaving here returns Nothing instead of CdVale, so callers can tell that no
                ' update was sent.
                Exit Function
            End If
        Catch ex As Exception
               Throw ex
        End Try
        Return CdVale
    End Function

    ''' <summary>
    ''' Deletes the vale row first, then its linked account receivable, then its counter-entry
    ''' receipt. Each of the last two steps does nothing when its key is 0.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dalVale As IValeDAL = FabricaDeDados.FabricarValeDAL()

            dalVale._excluir(BDados, CdPessoaUsuaria, CdVale)
            _excluirContaAReceber()
            _excluirRecebimento()
        Catch ex As Exception
               Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds a copy of this object, reloads the copy from the database, and reports whether any of
    ''' the 15 compared fields differ. For example, if VlVale is 120 here and 100 in the database,
    ''' the result is True. If the row no longer exists, the copy keeps the copied values, compares
    ''' equal, and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim vobjVale As ValeBO = _clonarObjeto()
        vobjVale._consultar()
        Return Not _objetoEIgual(vobjVale)
    End Function

    ''' <summary>
    ''' Copies only the 15 fields that _objetoEIgual compares. DsAbertura, NoSequencial, NmCliente,
    ''' NmFuncionarioCaixa, NoCheckSum and the edit and synchronization settings are not copied. The
    ''' copy shares the same connection.
    ''' </summary>
    Friend Function _clonarObjeto() As ValeBO
        Dim vobjVale As New ValeBO(BDados)
        With vobjVale
            .CdCaixa = CdCaixa
            .CdCliente = CdCliente
            .CdContaAReceber = CdContaAReceber
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdVale = CdVale
            .CdVeiculo = CdVeiculo
            .DsCargo = DsCargo
            .DsVale = DsVale
            .DtVale = DtVale
            .IcSincronizado = IcSincronizado
            .NmMotorista = NmMotorista
            .NmPessoaAutorizou = NmPessoaAutorizou
            .NoRecebimentoContrapartida = NoRecebimentoContrapartida
            .VlVale = VlVale
            .CdCaixaOrigem = CdCaixaOrigem
        End With
        Return vobjVale
    End Function

    ''' <summary>
    ''' Field-by-field equality over the 15 fields set in _clonarObjeto. It stops at the first
    ''' difference, and changes to the other fields never count.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ValeBO As ValeBO) As Boolean
        With ValeBO
            If Not .CdCaixa = CdCaixa Then Return False
            If Not .CdCliente = CdCliente Then Return False
            If Not .CdContaAReceber = CdContaAReceber Then Return False
            If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
            If Not .CdVale = CdVale Then Return False
            ' String comparisons here also treat Nothing and String.Empty as equal.
            If Not .CdVeiculo = CdVeiculo Then Return False
            If Not .DsCargo = DsCargo Then Return False
            If Not .DsVale = DsVale Then Return False
            If Not .DtVale = DtVale Then Return False
            If Not .IcSincronizado = IcSincronizado Then Return False
            If Not .NmMotorista = NmMotorista Then Return False
            If Not .NmPessoaAutorizou = NmPessoaAutorizou Then Return False
            If Not .NoRecebimentoContrapartida = NoRecebimentoContrapartida Then Return False
            If Not .VlVale = VlVale Then Return False
            If Not .CdCaixaOrigem = CdCaixaOrigem Then Return False
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorVale(ByRef dal As IValeDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Collects every failed rule into one list and throws a single ErroValidacaoException that
    ''' carries all of them, rather than stopping at the first failure.
    ''' </summary>
    Private Sub _validar()
        Dim dalVale As IValeDAL = FabricaDeDados.FabricarValeDAL()
        Dim vColErros As New List(Of ExceptionValidacaoVO)
        Dim vicErro As Boolean = Nothing
        ' The DAL object and error list are created before this early exit, but nothing is checked
        ' while synchronizing.
        If IcSincronizando Then Exit Sub
        If NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alteracao Then
            ' Optimistic concurrency check, applied only to Alteracao. For example, if the object
            ' was loaded with checksum 7 and the database now holds 8, the update is rejected.
            ' This local variable hides the field of the same name.
            Dim _noCheckSum As Integer = dalVale._obterNoCheckSum(BDados, CdPessoaUsuaria, CdVale)
            If _noCheckSum <> Me.NoCheckSum Then
                vColErros.Add(New ExceptionValidacaoVO("CdVale", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'")) : vicErro = True
            End If
        End If
        ' Required numeric fields fail when they are 0, because Nothing converts to 0 for Integer.
        If CdPessoaUsuaria = Nothing Then vColErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório")) : vicErro = True
        If CdVale = Nothing Then vColErros.Add(New ExceptionValidacaoVO("CdVale", "Obrigatório")) : vicErro = True
        If CdCliente = Nothing Then vColErros.Add(New ExceptionValidacaoVO("CdCliente", "Obrigatório")) : vicErro = True
        If CdCaixa = Nothing Then vColErros.Add(New ExceptionValidacaoVO("CdCaixa", "Obrigatório")) : vicErro = True
		If NoRecebimentoContrapartida = Nothing Then vColErros.Add(New ExceptionValidacaoVO("NoRecebimentoContrapartida", "Obrigatório")) : vicErro = True
		' A VlVale of exactly 0 is treated as missing. Negative values pass this check.
		If VlVale = Nothing Then vColErros.Add(New ExceptionValidacaoVO("VlVale", "Obrigatório")) : vicErro = True
		If NmPessoaAutorizou = String.Empty Then vColErros.Add(New ExceptionValidacaoVO("NmPessoaAutorizou", "Obrigatório")) : vicErro = True
        If DsVale = String.Empty Then vColErros.Add(New ExceptionValidacaoVO("DsVale", "Obrigatório")) : vicErro = True
        ' Compares against the default Date value, so an unset or DBNull-loaded date fails.
        If DtVale = Nothing Then vColErros.Add(New ExceptionValidacaoVO("DtVale", "Obrigatório")) : vicErro = True
        ' CdVale is formatted into the message, so a missing key shows as 0.
        If vicErro Then Throw New ErroValidacaoException(String.Format("Erro na validação da Vale {0}", CdVale.ToString), Nothing, vColErros)
    End Sub

    ''' <summary>
    ''' Unless called from synchronization, it first asks the DAL whether the linked account
    ''' receivable may be removed and throws its message when it is not empty. Unlike the
    ''' parameterless overload, it does not delete the counter-entry receipt.
    ''' </summary>
    Friend Sub _excluir(ByVal IcSincronizador As Boolean)
        Try
            Dim dalVale As IValeDAL = FabricaDeDados.FabricarValeDAL()
            Dim vstMensagem As String

            ' The DAL check is skipped when there is no linked account (key 0) or when
            ' IcSincronizador is True.
            If CdContaAReceber <> Nothing AndAlso Not IcSincronizador Then
                vstMensagem = dalVale._validarAlteracaoExclusaoDaContaAReceber(BDados, CdPessoaUsuaria, CdContaAReceber)
                If vstMensagem <> String.Empty Then Throw New Exception(vstMensagem.ToString)
            End If

            ' The vale row is deleted before its account receivable, the same order as the other
            ' overload.
            dalVale._excluir(BDados, CdPessoaUsuaria, CdVale)
            _excluirContaAReceber()

        Catch ex As Exception
               Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Creates the counter-entry receipt for this vale and returns its number, which is also stored
    ''' in NoRecebimentoContrapartida.
    ''' </summary>
    Friend Function IncluirRecebimento() As Integer
        Dim vobjRecebimento As New RecebimentoBO(BDados)
        With vobjRecebimento
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoRecebimento = Nothing
            .TpDocDebito = 30
            .CdTipoRecebimento = 5 'Cd_TipoRecebimento de contrapartida de vales
            .NmIdDocumentoRec = "VALE"
            ' The receipt carries the vale amount with its sign reversed. For example, a VlVale of
            ' 50 gives VlRecebimento and VlAmortizacao of -50.
            .VlRecebimento = VlVale * -1
            .VlAmortizacao = VlVale * -1
            ' Both receipt dates take the vale date, and the receipt uses the same cash register
            ' and user as the vale.
            .DtRecebimento = DtVale
            .DtLancamento = DtVale
            .CdCaixa = CdCaixa
            .NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Inclusao
            ' The number returned by RecebimentoBO._incluir is assigned through the setter, so the
            ' vale's change flag is raised when the number differs.
            NoRecebimentoContrapartida = ._incluir()
        End With
        Return NoRecebimentoContrapartida
    End Function

    ''' <summary>
    ''' Loads the receipt referenced by NoRecebimentoContrapartida and then deletes it. Nothing
    ''' happens when either the user key or the receipt number is 0.
    ''' </summary>
    Friend Sub _excluirRecebimento()
        Dim vobjRecebimento As New RecebimentoBO(BDados)

        If Not CdPessoaUsuaria = Nothing AndAlso Not NoRecebimentoContrapartida = Nothing Then
            With vobjRecebimento
                .DefinirBDados(BDados)
                .CdPessoaUsuaria = CdPessoaUsuaria
                .NoRecebimento = NoRecebimentoContrapartida
                ._consultar()
                ._excluir()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Loads the linked account receivable by CdPessoaUsuaria and CdContaAReceber and then deletes
    ''' it. Nothing happens when either key is 0.
    ''' </summary>
    Friend Sub _excluirContaAReceber()
        Dim vobjContaAReceber As New ContaAReceberBO(BDados)

        If Not CdPessoaUsuaria = Nothing AndAlso Not CdContaAReceber = Nothing Then
            With vobjContaAReceber
                .DefinirBDados(BDados)
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdContaAReceber = CdContaAReceber
                ._consultar()
                ._excluir()
            End With
        End If
    End Sub
End Class
