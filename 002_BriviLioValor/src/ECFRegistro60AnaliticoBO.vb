' Represents one analytic ECF record-60 row, identified by the four key values CdPessoaUsuaria,
' DsTipoRegistro, DtMovimento and NoImpressora, and moves it to and from the database through the
' DAL built by FabricaDeDados. Data property setters raise a dirty flag only when the value
' actually changes. _consultar loads a row by key and then clears that flag. _salvar picks insert
' or update from NoEdicaoObjeto, falling back to an existence check when neither is set. Before an
' update, a clone re-read from the database decides whether anything differs. _validar enforces
' the required keys and, for explicit alterations, a checksum match against the stored row.
Imports BriviLio.ValorNFe
Imports BriviLio.Valor.Comum
Imports System.Transactions
Public Class ECFRegistro60AnaliticoBO

    ''' <summary>
    ''' CdPessoaUsuaria, DsTipoRegistro, DtMovimento and NoImpressora together form the key passed
    ''' to every DAL lookup, existence check and delete.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    Private _dsTipoRegistro As String
    Private _dsTransferiu As Char
    Private _dtMovimento As Date
    Private _icSincronizado As Boolean
    Private _noImpressora As Byte
    Private _vlCancelamentos As Decimal
    Private _vlDescontos As Decimal
    Private _vlPorAliquota As Decimal
    ''' <summary>
    ''' Holds the checksum read with the row; in explicit alterations _validar compares it with the
    ''' stored value to reject stale edits.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Set by the data property setters when a value changes and cleared after a load; NoCheckSum,
    ''' NoEdicaoObjeto and IcSincronizando never touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

#Region "Construtor"

    ''' <summary>
    ''' Friend, so only code in this assembly can create instances; the object keeps and uses the
    ''' given database object for all DAL calls.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Acessores"

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTipoRegistro() As String
        Get
            Return _dsTipoRegistro
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so switching between
            ' them does not mark the object as updated.
            If _dsTipoRegistro <> value Then
                _dsTipoRegistro = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTransferiu() As Char
        Get
            Return _dsTransferiu
        End Get
        Set(ByVal value As Char)
            If _dsTransferiu <> value Then
                _dsTransferiu = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtMovimento() As Date
        Get
            Return _dtMovimento
        End Get
        Set(ByVal value As Date)
            If _dtMovimento <> value Then
                _dtMovimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoImpressora() As Byte
        Get
            Return _noImpressora
        End Get
        Set(ByVal value As Byte)
            If _noImpressora <> value Then
                _noImpressora = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlCancelamentos() As Decimal
        Get
            Return _vlCancelamentos
        End Get
        Set(ByVal value As Decimal)
            If _vlCancelamentos <> value Then
                _vlCancelamentos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlDescontos() As Decimal
        Get
            Return _vlDescontos
        End Get
        Set(ByVal value As Decimal)
            If _vlDescontos <> value Then
                _vlDescontos = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlPorAliquota() As Decimal
        Get
            Return _vlPorAliquota
        End Get
        Set(ByVal value As Decimal)
            If _vlPorAliquota <> value Then
                _vlPorAliquota = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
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

#Region "Métodos Públicos"

    ''' <summary>
    ''' Writes the fields directly, bypassing the setters, so the dirty flag, edit mode and
    ''' synchronisation flag keep their current values.
    ''' </summary>
    Public Sub Limpar()
        _cdPessoaUsuaria = Nothing
        _dsTipoRegistro = String.Empty
        _dsTransferiu = String.Empty
        _dtMovimento = Nothing
        _icSincronizado = Nothing
        _noImpressora = Nothing
        _vlCancelamentos = Nothing
        _vlDescontos = Nothing
        _vlPorAliquota = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database object that later DAL calls and clones will use.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos Friend"
    Friend Sub _consultar()
        ' Nothing is the type default here, so a key of 0, Date.MinValue or an empty or Nothing
        ' string counts as missing; for example NoImpressora = 0 makes the lookup throw.
        If Me.CdPessoaUsuaria = Nothing OrElse Me.DsTipoRegistro = String.Empty OrElse Me.DtMovimento = Nothing OrElse Me.NoImpressora = Nothing Then
            Throw New Exception("Erro na consulta da ECFRegistro60Analitico, não foi informado o código para pesquisa")
        End If

        Dim ECFRegistro60AnaliticoDal As IECFRegistro60AnaliticoDAL = FabricaDeDados.FabricarECFRegistro60AnaliticoDAL()

        Dim reader As Common.DbDataReader = Nothing

        Try
            reader = ECFRegistro60AnaliticoDal._consultar(BDados, Me.CdPessoaUsuaria, Me.DsTipoRegistro, Me.DtMovimento, Me.NoImpressora)
            ' Only the first row is read; if none comes back, every property keeps its previous
            ' value.
            If reader.Read() Then
                If reader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    ' Values go through the setters with implicit conversion from the reader's
                    ' Object, so the dirty flag rises here and is reset below.
                    CdPessoaUsuaria = reader.Item("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If
                If reader.Item("Ds_TipoRegistro") IsNot DBNull.Value Then
                    DsTipoRegistro = reader.Item("Ds_TipoRegistro")
                Else
                    DsTipoRegistro = String.Empty
                End If
                If reader.Item("Ds_Transferiu") IsNot DBNull.Value Then
                    DsTransferiu = reader.Item("Ds_Transferiu")
                Else
                    DsTransferiu = String.Empty
                End If
                If reader.Item("Dt_Movimento") IsNot DBNull.Value Then
                    DtMovimento = reader.Item("Dt_Movimento")
                Else
                    DtMovimento = Nothing
                End If
                If reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = reader.Item("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If
                If reader.Item("No_Impressora") IsNot DBNull.Value Then
                    NoImpressora = reader.Item("No_Impressora")
                Else
                    NoImpressora = Nothing
                End If
                If reader.Item("Vl_Cancelamentos") IsNot DBNull.Value Then
                    VlCancelamentos = reader.Item("Vl_Cancelamentos")
                Else
                    VlCancelamentos = Nothing
                End If
                If reader.Item("Vl_Descontos") IsNot DBNull.Value Then
                    VlDescontos = reader.Item("Vl_Descontos")
                Else
                    VlDescontos = Nothing
                End If
                If reader.Item("Vl_PorAliquota") IsNot DBNull.Value Then
                    VlPorAliquota = reader.Item("Vl_PorAliquota")
                Else
                    VlPorAliquota = Nothing
                End If
                If reader.Item("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = reader.Item("No_CheckSum")
                Else
                    NoCheckSum = Nothing
                End If
            End If
            ' Clears the flag even when no row was found, so a loaded object always reports no
            ' pending changes.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' Explicit edit modes go straight to the matching operation; any other mode asks the
            ' database whether the key already exists.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                ' On this path NoEdicaoObjeto is not Alteracao, so the _validar called by _alterar
                ' skips the checksum staleness check.
                Dim ECFRegistro60AnaliticoDal As IECFRegistro60AnaliticoDAL = FabricaDeDados.FabricarECFRegistro60AnaliticoDAL()
                If ECFRegistro60AnaliticoDal._existe(BDados, Me.CdPessoaUsuaria, Me.DsTipoRegistro, Me.DtMovimento, Me.NoImpressora) Then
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
            Dim ECFRegistro60AnaliticoDal As IECFRegistro60AnaliticoDAL = FabricaDeDados.FabricarECFRegistro60AnaliticoDAL()
            _validar()
            ECFRegistro60AnaliticoDal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            _validar()
            Dim ECFRegistro60AnaliticoDal As IECFRegistro60AnaliticoDAL = FabricaDeDados.FabricarECFRegistro60AnaliticoDAL()
            ' The DAL update runs only when the stored row differs from this object, which avoids
            ' a write when nothing changed.
            If _registroFoiAlterado() Then
                ECFRegistro60AnaliticoDal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim ECFRegistro60AnaliticoDal As IECFRegistro60AnaliticoDAL = FabricaDeDados.FabricarECFRegistro60AnaliticoDAL()
            ' Deletion uses only the four key values; no validation or checksum check is done
            ' first.
            ECFRegistro60AnaliticoDal._excluir(BDados, Me.CdPessoaUsuaria, Me.DsTipoRegistro, Me.DtMovimento, Me.NoImpressora)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone copies the nine data values and then reloads itself from the database by key.
        ' If the row is missing, the copied values stay, the comparison finds them equal, and the
        ' method returns False.
        Dim clone As ECFRegistro60AnaliticoBO = _clonarObjeto()
        clone._consultar()
        Return Not _objetoEIgual(clone)
    End Function

    Friend Function _clonarObjeto() As ECFRegistro60AnaliticoBO
        ' The clone shares this object's database object, so its lookup runs on the same
        ' connection or transaction context.
        Dim clone As New ECFRegistro60AnaliticoBO(BDados)

        With clone
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsTipoRegistro = Me.DsTipoRegistro
            .DsTransferiu = Me.DsTransferiu
            .DtMovimento = Me.DtMovimento
            .IcSincronizado = Me.IcSincronizado
            .NoImpressora = Me.NoImpressora
            .VlCancelamentos = Me.VlCancelamentos
            .VlDescontos = Me.VlDescontos
            ' NoCheckSum is not copied; it is also not part of the equality test below, so a
            ' checksum-only difference never triggers an update.
            .VlPorAliquota = Me.VlPorAliquota
        End With

        Return clone

    End Function

    Friend Function _objetoEIgual(ByVal ECFRegistro60AnaliticoBO As ECFRegistro60AnaliticoBO) As Boolean
        With ECFRegistro60AnaliticoBO
            ' Stops at the first of the nine data fields that differs; the edit mode and
            ' synchronisation flags are not compared.
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .DsTipoRegistro <> Me.DsTipoRegistro Then Return False
            If .DsTransferiu <> Me.DsTransferiu Then Return False
            If .DtMovimento <> Me.DtMovimento Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NoImpressora <> Me.NoImpressora Then Return False
            If .VlCancelamentos <> Me.VlCancelamentos Then Return False
            If .VlDescontos <> Me.VlDescontos Then Return False
            If .VlPorAliquota <> Me.VlPorAliquota Then Return False
        End With
        Return True
    End Function

#End Region

#Region "Métodos Privados"

    Private Function _consultarIdentificadorECFRegistro60Analitico(ByRef dal As IECFRegistro60AnaliticoDAL) As Integer
        ' Delegates straight to the DAL with the current database object; no key values are
        ' passed.
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim dal As IECFRegistro60AnaliticoDAL = FabricaDeDados.FabricarECFRegistro60AnaliticoDAL

        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim HouveErro As Boolean = False
        ' Objects being synchronised skip every check, including the required keys and the
        ' checksum test.
        If IcSincronizando Then
            Return
        End If

        If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao) Then
            ' Fetches the checksum currently stored for this key. For example, stored 7 against a
            ' loaded 5 means the row changed since it was read, so the edit is rejected.
            Dim existemOutrasPessoas As Integer = dal._obterNoCheckSum(BDados, Me.CdPessoaUsuaria, Me.DsTipoRegistro, Me.DtMovimento, Me.NoImpressora)
            If Not (existemOutrasPessoas = NoCheckSum) Then
                ' The staleness error is reported under the NoImpressora field name.
                erros.Add(New ExceptionValidacaoVO("NoImpressora", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                HouveErro = True
            End If
        End If

        ' Same zero-as-missing rule as in _consultar; all failing checks are collected before
        ' anything is thrown.
        If Me.CdPessoaUsuaria = Nothing Then
            erros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            HouveErro = True
        End If
        If Me.DsTipoRegistro = String.Empty Then
            erros.Add(New ExceptionValidacaoVO("DsTipoRegistro", "Obrigatório"))
            HouveErro = True
        End If
        If Me.DtMovimento = Nothing Then
            erros.Add(New ExceptionValidacaoVO("DtMovimento", "Obrigatório"))
            HouveErro = True
        End If
        If Me.NoImpressora = Nothing Then
            erros.Add(New ExceptionValidacaoVO("NoImpressora", "Obrigatório"))
            HouveErro = True
        End If

        ' Throws one validation exception that carries every collected field error, with the
        ' printer number in the message.
        If HouveErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da ECFRegistro60Analitico {0}", NoImpressora.ToString()), Nothing, erros)
        End If

    End Sub

#End Region
End Class
