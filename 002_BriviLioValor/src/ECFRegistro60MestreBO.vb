' Holds one ECF record 60 master row, keyed by user code, movement date and printer number, and
' moves it between memory and storage through an IECFRegistro60MestreDAL obtained from
' FabricaDeDados. Value setters raise a change flag that _consultar clears after loading. _salvar
' picks insert or update from NoEdicaoObjeto, or by asking the DAL whether the key exists. Before
' writing, _validar checks the stored checksum when updating and checks that the key fields are
' filled in. An update is sent only when a fresh copy read from storage differs from this object.
' Every DAL call receives the BancoDeDados held here, which can be swapped with DefinirBDados.
Imports System.Collections.Generic
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common
Public Class ECFRegistro60MestreBO

#Region "CRIAÇÂO DOS CAMPOS DA CLASSE"

    'CAMPOS QUE COMPOE A CLASSE
#Region "VARIÁVEIS"


    ''' <summary>
    ''' _cdPessoaUsuaria, _dtMovimento and _noImpressora together form the key passed to the DAL's
    ''' _consultar, _existe, _excluir and _obterNoCheckSum; a default value in any of them counts as
    ''' missing in _consultar and _validar.
    ''' </summary>
    Private _cdPessoaUsuaria As Integer
    Private _dsModeloECF As String
    Private _dsTransferiu As Char
    Private _dtMovimento As Date
    Private _icSincronizado As Boolean
    Private _noCupomFiscalFinal As Integer
    Private _noCupomFiscalInicial As Integer
    Private _noImpressora As Byte
    Private _noReinicioDaOperacao As Integer
    Private _qtContReducoes As Integer
    Private _vlGTotalFinal As Decimal
    Private _vlGTotalInicial As Decimal
    ''' <summary>
    ''' Loaded by _consultar and compared in _validar with the value now stored, to refuse updates
    ''' to a stale row; its setter never raises the change flag, and _clonarObjeto and _objetoEIgual
    ''' ignore it.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the path in _salvar and, when Alterar, makes _validar run the checksum check; any
    ''' other value makes _salvar ask the DAL whether the key exists.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, skipping both the checksum check and the required-key
    ''' checks.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by any value setter that changes a field and cleared only at the end of _consultar;
    ''' FoiAtualizado reports it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

#End Region

    ''' <summary>
    ''' The connection given here is used by every DAL call this object makes and is handed on to
    ''' clones.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub


#End Region

#Region "CRIAÇÃO DAS PROPRIEDADES"
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return Me._cdPessoaUsuaria
        End Get
        Set(ByVal Value As Integer)
            ' Writes and raises the change flag only when the value differs, so assigning the same
            ' value leaves FoiAtualizado as it was; the other value properties through
            ' VlGTotalInicial follow the same pattern.
            If Not Me._cdPessoaUsuaria = Value Then
                Me._cdPessoaUsuaria = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsModeloECF() As String
        Get
            Return Me._dsModeloECF
        End Get
        Set(ByVal Value As String)
            If Not Me._dsModeloECF = Value Then
                Me._dsModeloECF = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTransferiu() As Char
        Get
            Return Me._dsTransferiu
        End Get
        Set(ByVal Value As Char)
            If Not Me._dsTransferiu = Value Then
                Me._dsTransferiu = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtMovimento() As Date
        Get
            Return Me._dtMovimento
        End Get
        Set(ByVal Value As Date)
            If Not Me._dtMovimento = Value Then
                Me._dtMovimento = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If Not Me._icSincronizado = Value Then
                Me._icSincronizado = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCupomFiscalFinal() As Integer
        Get
            Return Me._noCupomFiscalFinal
        End Get
        Set(ByVal Value As Integer)
            If Not Me._noCupomFiscalFinal = Value Then
                Me._noCupomFiscalFinal = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCupomFiscalInicial() As Integer
        Get
            Return Me._noCupomFiscalInicial
        End Get
        Set(ByVal Value As Integer)
            If Not Me._noCupomFiscalInicial = Value Then
                Me._noCupomFiscalInicial = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoImpressora() As Byte
        Get
            Return Me._noImpressora
        End Get
        Set(ByVal Value As Byte)
            If Not Me._noImpressora = Value Then
                Me._noImpressora = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoReinicioDaOperacao() As Integer
        Get
            Return Me._noReinicioDaOperacao
        End Get
        Set(ByVal Value As Integer)
            If Not Me._noReinicioDaOperacao = Value Then
                Me._noReinicioDaOperacao = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtContReducoes() As Integer
        Get
            Return Me._qtContReducoes
        End Get
        Set(ByVal Value As Integer)
            If Not Me._qtContReducoes = Value Then
                Me._qtContReducoes = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlGTotalFinal() As Decimal
        Get
            Return Me._vlGTotalFinal
        End Get
        Set(ByVal Value As Decimal)
            If Not Me._vlGTotalFinal = Value Then
                Me._vlGTotalFinal = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlGTotalInicial() As Decimal
        Get
            Return Me._vlGTotalInicial
        End Get
        Set(ByVal Value As Decimal)
            If Not Me._vlGTotalInicial = Value Then
                Me._vlGTotalInicial = Value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoCheckSum() As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal Value As Integer)
            ' Plain store with no comparison and no change flag, so reloading the checksum never
            ' marks the object as edited.
            Me._noCheckSum = Value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(ByVal value As TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property
    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(ByVal value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property


#End Region

#Region "CRIAÇÂO DOS METODOS"

    'LIMPAR CAMPOS DA CLASSE
    Public Sub Limpar()

        ' Writes the fields directly instead of through the setters, so the change flag is left as
        ' it was; edit mode, sync state and the connection are not reset either.
        Me._cdPessoaUsuaria = Nothing
        Me._dsModeloECF = String.Empty
        Me._dsTransferiu = String.Empty
        Me._dtMovimento = Nothing
        Me._icSincronizado = Nothing
        Me._noCupomFiscalFinal = Nothing
        Me._noCupomFiscalInicial = Nothing
        Me._noImpressora = Nothing
        Me._noReinicioDaOperacao = Nothing
        Me._qtContReducoes = Nothing
        Me._vlGTotalFinal = Nothing
        Me._vlGTotalInicial = Nothing
        Me._noCheckSum = Nothing

    End Sub

    'VERIFICAR SE A ENTIDADE FOI ALTERADA
    Public Function FoiAtualizado() As Boolean

        ' True once any value property changed since construction or the last _consultar; Limpar
        ' does not clear it.
        Return _icFoiAtualizado

    End Function

    'INSPIRADO NO DESIGN PATTERN STRATEGY
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Replaces the connection used by later DAL calls, including those of clones made
        ' afterwards, since _clonarObjeto passes this object's connection on.
        _BDados = BDados
    End Sub

    'CONSULTAR MESTRE
    Friend Sub _consultar()

        'VALIDAR OS CAMPOS DA CHAVE PRIMÁRIA
        If Me.CdPessoaUsuaria = Nothing OrElse Me.DtMovimento = Nothing OrElse Me.NoImpressora = Nothing Then

            ' Comparing Integer, Date or Byte with Nothing tests the type's default value, so a
            ' user code or printer number of 0, or an unset date, is rejected here as missing.
            Throw New Exception("Erro na consulta da ECFRegistro60Mestre, não foi informado o código para pesquisa")

        Else

            Dim dal As IECFRegistro60MestreDAL = FabricaDeDados.FabricarECFRegistro60MestreDAL

            'ESTABELECER UMA CONEXÃO E EFETUAR A CONSULTA
            Dim dr As DbDataReader = Nothing
            Try
                With dal
                    ' Only the first row is read; if there is none, every property keeps its
                    ' current value and the method still finishes normally.
                    dr = ._consultar(Me.BDados, CdPessoaUsuaria, DtMovimento, NoImpressora)

                    'CARREGAR AS PROPRIEDADES 
                    If dr.Read() Then

                        ' Each column maps DBNull to the property's default; assignments go
                        ' through the setters, so they raise the change flag that is cleared
                        ' below.
                        If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                            Me.CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                        Else
                            Me.CdPessoaUsuaria = Nothing
                        End If
                        If Not dr("Ds_ModeloECF") Is DBNull.Value Then
                            Me.DsModeloECF = CType(dr("Ds_ModeloECF"), String)
                        Else
                            Me.DsModeloECF = String.Empty
                        End If
                        If Not dr("Ds_Transferiu") Is DBNull.Value Then
                            Me.DsTransferiu = CType(dr("Ds_Transferiu"), Char)
                        Else
                            Me.DsTransferiu = String.Empty
                        End If
                        If Not dr("Dt_Movimento") Is DBNull.Value Then
                            Me.DtMovimento = CType(dr("Dt_Movimento"), Date)
                        Else
                            Me.DtMovimento = Nothing
                        End If
                        If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                            Me.IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                        Else
                            Me.IcSincronizado = Nothing
                        End If
                        If Not dr("No_CupomFiscalFinal") Is DBNull.Value Then
                            Me.NoCupomFiscalFinal = CType(dr("No_CupomFiscalFinal"), Integer)
                        Else
                            Me.NoCupomFiscalFinal = Nothing
                        End If
                        If Not dr("No_CupomFiscalInicial") Is DBNull.Value Then
                            Me.NoCupomFiscalInicial = CType(dr("No_CupomFiscalInicial"), Integer)
                        Else
                            Me.NoCupomFiscalInicial = Nothing
                        End If
                        If Not dr("No_Impressora") Is DBNull.Value Then
                            Me.NoImpressora = CType(dr("No_Impressora"), Byte)
                        Else
                            Me.NoImpressora = Nothing
                        End If
                        If Not dr("No_ReinicioDaOperacao") Is DBNull.Value Then
                            Me.NoReinicioDaOperacao = CType(dr("No_ReinicioDaOperacao"), Integer)
                        Else
                            Me.NoReinicioDaOperacao = Nothing
                        End If
                        If Not dr("Qt_ContReducoes") Is DBNull.Value Then
                            Me.QtContReducoes = CType(dr("Qt_ContReducoes"), Integer)
                        Else
                            Me.QtContReducoes = Nothing
                        End If
                        If Not dr("Vl_GTotalFinal") Is DBNull.Value Then
                            Me.VlGTotalFinal = CType(dr("Vl_GTotalFinal"), Decimal)
                        Else
                            Me.VlGTotalFinal = Nothing
                        End If
                        If Not dr("Vl_GTotalInicial") Is DBNull.Value Then
                            Me.VlGTotalInicial = CType(dr("Vl_GTotalInicial"), Decimal)
                        Else
                            Me.VlGTotalInicial = Nothing
                        End If
                        If Not dr("No_CheckSum") Is DBNull.Value Then
                            Me.NoCheckSum = CType(dr("No_CheckSum"), Integer)
                        Else
                            Me.NoCheckSum = Nothing
                        End If

                    End If

                    ' Cleared after loading because the property assignments above raise the flag;
                    ' it is cleared even when no row was found.
                    Me._icFoiAtualizado = False

                End With
            Catch ex As Exception
                Throw ex
            Finally
                ' Runs on success and on failure, so the reader opened by the DAL is always closed
                ' here rather than by the caller.
                If Not dr Is Nothing Then
                    dr.Close()
                End If
            End Try
        End If
    End Sub

    'SALVAR MESTRE - VERIFICAÇÃO SE VAI INSERIR OU ALTERAR
    Friend Sub _salvar()

        Try

            ' Incluir and Alterar go straight to the matching method; any other mode falls through
            ' to the existence check below.
            If NoEdicaoObjeto = TipoEdicao.Incluir Then

                Me._incluir()

            ElseIf NoEdicaoObjeto = TipoEdicao.Alterar Then

                Me._alterar()

            Else

                Dim dal As IECFRegistro60MestreDAL = FabricaDeDados.FabricarECFRegistro60MestreDAL

                ' For example, with mode neither Incluir nor Alterar and a row already stored for
                ' user 12, that date and printer 1, the record is updated; with no such row it is
                ' inserted.
                If dal._existe(Me.BDados, Me.CdPessoaUsuaria, Me.DtMovimento, Me.NoImpressora) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If

            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    'INCLUIR MESTRE

    Friend Function _incluir() As Integer

        Try
            Dim dal As IECFRegistro60MestreDAL = FabricaDeDados.FabricarECFRegistro60MestreDAL

            Me._validar()
            ' _validar runs first, so a missing key field or a stale checksum stops the insert
            ' before the DAL is reached.
            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'ALTERAR MESTRE

    Friend Function _alterar()

        Try

            Me._validar()

            Dim dal As IECFRegistro60MestreDAL = FabricaDeDados.FabricarECFRegistro60MestreDAL

            'SE O REGISTRO FOI ALTERADO
            If Me._registroFoiAlterado() Then
                ' The update is sent only when _registroFoiAlterado finds a difference, so saving
                ' unchanged data costs one read but no write.
                dal._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'EXCLUIR MESTRE
    Friend Sub _excluir()

        Try
            Dim dal As IECFRegistro60MestreDAL = FabricaDeDados.FabricarECFRegistro60MestreDAL
            dal._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.DtMovimento, Me.NoImpressora)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    'VERIFICAR SE O OBJETO FOI ALTERADO
    Friend Function _registroFoiAlterado() As Boolean

        ' The clone carries the same key, so _consultar on it overwrites its values with the
        ' stored row while this object stays untouched; if no row is found the clone keeps this
        ' object's values and compares equal.
        Dim ECFRegistro60MestreBO As ECFRegistro60MestreBO = Me._clonarObjeto()
        ECFRegistro60MestreBO._consultar()

        ' For example, QtContReducoes 5 here and 4 in storage leaves the reloaded clone at 4, the
        ' comparison fails and True is returned.
        Return Not Me._objetoEIgual(ECFRegistro60MestreBO)

    End Function

    'CLONAR O OBJETO
    Friend Function _clonarObjeto() As ECFRegistro60MestreBO

        ' Copies the key and value fields only; NoCheckSum, NoEdicaoObjeto and IcSincronizando
        ' keep their defaults in the copy.
        Dim nvECFRegistro60MestreBO As New ECFRegistro60MestreBO(Me.BDados)
        With nvECFRegistro60MestreBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsModeloECF = Me.DsModeloECF
            .DsTransferiu = Me.DsTransferiu
            .DtMovimento = Me.DtMovimento
            .IcSincronizado = Me.IcSincronizado
            .NoCupomFiscalFinal = Me.NoCupomFiscalFinal
            .NoCupomFiscalInicial = Me.NoCupomFiscalInicial
            .NoImpressora = Me.NoImpressora
            .NoReinicioDaOperacao = Me.NoReinicioDaOperacao
            .QtContReducoes = Me.QtContReducoes
            .VlGTotalFinal = Me.VlGTotalFinal
            .VlGTotalInicial = Me.VlGTotalInicial
        End With
        Return nvECFRegistro60MestreBO
    End Function

    'VERIFICAR SE OS OBJETOS SÃO IGUAIS
    Friend Function _objetoEIgual(ByVal ECFRegistro60MestreBO As ECFRegistro60MestreBO) As Boolean

        Dim obj As ECFRegistro60MestreBO = ECFRegistro60MestreBO
        With obj
            ' Fields are compared one by one with the first difference returning False; for the
            ' String field, VB's equality treats Nothing and an empty string as equal.
            If Not (.CdPessoaUsuaria = Me.CdPessoaUsuaria) Then Return False
            If Not (.DsModeloECF = Me.DsModeloECF) Then Return False
            If Not (.DsTransferiu = Me.DsTransferiu) Then Return False
            If Not (.DtMovimento = Me.DtMovimento) Then Return False
            If Not (.IcSincronizado = Me.IcSincronizado) Then Return False
            If Not (.NoCupomFiscalFinal = Me.NoCupomFiscalFinal) Then Return False
            If Not (.NoCupomFiscalInicial = Me.NoCupomFiscalInicial) Then Return False
            If Not (.NoImpressora = Me.NoImpressora) Then Return False
            If Not (.NoReinicioDaOperacao = Me.NoReinicioDaOperacao) Then Return False
            If Not (.QtContReducoes = Me.QtContReducoes) Then Return False
            If Not (.VlGTotalFinal = Me.VlGTotalFinal) Then Return False
            If Not (.VlGTotalInicial = Me.VlGTotalInicial) Then Return False
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorECFRegistro60Mestre(ByRef dal As IECFRegistro60MestreDAL) As Integer

        With dal

            ' Asks the DAL for an identifier using only this object's connection; no key field is
            ' passed.
            Return ._consultarIdentificador(Me.BDados)

        End With

    End Function

    'VALIDAÇÃO DE INCLUIR E ALTERAR O MESTRE

    Private Sub _validar()

        Dim dal As IECFRegistro60MestreDAL = FabricaDeDados.FabricarECFRegistro60MestreDAL
        Dim exceptionValidacaoVOs As New Generic.List(Of ExceptionValidacaoVO)
        Dim icErroValidacao As Boolean = False

        ' A record being synchronised bypasses all validation, including the checksum check.
        If Me.IcSincronizando Then
            Exit Sub
        End If
        Dim noCheckSumAtual As Integer
        If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
            ' Stale-row guard: if this object was loaded with checksum 7 and storage now holds 8,
            ' the row was changed elsewhere since it was read and the update is refused.
            noCheckSumAtual = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.DtMovimento, Me.NoImpressora)
            If noCheckSumAtual <> Me.NoCheckSum Then
                ' The stale-row error is reported under the NoImpressora field name.
                exceptionValidacaoVOs.Add(New ExceptionValidacaoVO("NoImpressora", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErroValidacao = True
            End If
        End If

        'VALIDAÇÃO DO CAMPO 'CdPessoaUsuaria'

        If Me.CdPessoaUsuaria = Nothing Then
            exceptionValidacaoVOs.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            icErroValidacao = True
        End If


        'VALIDAÇÃO DO CAMPO 'DtMovimento'

        If Me.DtMovimento = Nothing Then
            exceptionValidacaoVOs.Add(New ExceptionValidacaoVO("DtMovimento", "Obrigatório"))
            icErroValidacao = True
        End If


        'VALIDAÇÃO DO CAMPO 'NoImpressora'

        If Me.NoImpressora = Nothing Then
            exceptionValidacaoVOs.Add(New ExceptionValidacaoVO("NoImpressora", "Obrigatório"))
            icErroValidacao = True
        End If


        ' Errors are collected first so that a single exception reports every failed check
        ' together rather than only the first.
        If icErroValidacao Then

            Throw New ErroValidacaoException(String.Format("Erro na validação da ECFRegistro60Mestre {0}", Me.NoImpressora.ToString()), Nothing, exceptionValidacaoVOs)

        End If

    End Sub

#End Region

End Class
