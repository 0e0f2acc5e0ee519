' Represents one CFOP row: numeric code, description, ICMS and PIS/COFINS credit flags, PIS/COFINS
' nature and sync flag. It loads, inserts, updates and deletes that row through an ICFOPDAL from
' FabricaDeDados, on the BancoDeDados it holds. _consultar fills the object by CdCfop and records
' the row's NoCheckSum. _salvar routes to _incluir or _alterar, and both run _validar before
' touching the data layer. On update, _validar rejects the write when the stored checksum no
' longer matches the loaded one, and _alterar then writes only if a freshly loaded copy differs
' from the in-memory fields.
Imports BriviLio.Valor.Comum
Imports System.Data.Common

Public Class CFOPBO
    Private _cdCfop As Integer
    Private _dsCfop As String
    Private _icGeraCreditoIcms As Boolean
    Private _icGeraCreditoPisCofins As Boolean
    Private _icSincronizado As Boolean
    Private _noNaturezaPisCofins As Integer
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Change flag. It starts False, because 0 converts to False. The six data setters set it True
    ''' only when the value changes, _consultar resets it to False, and FoiAtualizado returns it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = 0
    Private _idConexaoCarregada As Integer
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
    Public Property CdCfop() As Integer
        Get
            Return Me._cdCfop
        End Get
        Set(ByVal value As Integer)
            If Me._cdCfop <> value Then
                Me._cdCfop = value
                Me._icFoiAtualizado = 1
            End If
        End Set
    End Property
    Public Property DsCfop() As String
        Get
            Return Me._dsCfop
        End Get
        Set(ByVal value As String)
            If Me._dsCfop <> value Then
                Me._dsCfop = value
                Me._icFoiAtualizado = 1
            End If
        End Set
    End Property
    Public Property IcGeraCreditoIcms() As Boolean
        Get
            Return Me._icGeraCreditoIcms
        End Get
        Set(ByVal value As Boolean)
            If Me._icGeraCreditoIcms <> value Then
                Me._icGeraCreditoIcms = value
                Me._icFoiAtualizado = 1
            End If
        End Set
    End Property
    Public Property IcGeraCreditoPisCofins() As Boolean
        Get
            Return Me._icGeraCreditoPisCofins
        End Get
        Set(ByVal value As Boolean)
            If Me._icGeraCreditoPisCofins <> value Then
                Me._icGeraCreditoPisCofins = value
                Me._icFoiAtualizado = 1
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Me._icSincronizado <> value Then
                Me._icSincronizado = value
                Me._icFoiAtualizado = 1
            End If
        End Set
    End Property
    Public Property NoNaturezaPisCofins() As Integer
        Get
            Return Me._noNaturezaPisCofins
        End Get
        Set(ByVal value As Integer)
            If Me._noNaturezaPisCofins <> value Then
                Me._noNaturezaPisCofins = value
                Me._icFoiAtualizado = 1
            End If
        End Set
    End Property
    ''' <summary>
    ''' Plain setter with no change tracking. The value is the checksum seen at load time, which
    ''' _validar compares with the stored one on update.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal value As Integer)
            Me._noCheckSum = value
        End Set
    End Property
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
        Set(ByVal value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    ''' <summary>
    ''' Assigns the fields directly, so the change flag, the edit mode, the synchronizing marker and
    ''' BDados are left untouched.
    ''' </summary>
    Public Sub Limpar()
        Me._cdCfop = 0
        Me._dsCfop = String.Empty
        Me._icGeraCreditoIcms = 0
        Me._icGeraCreditoPisCofins = 0
        Me._icSincronizado = 0
        Me._noNaturezaPisCofins = 0
        Me._noCheckSum = 0
    End Sub
    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
    Friend Sub _consultar()
        ' A code of 0 counts as not informed, so a CFOP whose code is 0 can never be loaded.
        If Me.CdCfop = 0 Then Throw New Exception("Erro na consulta da CFOP, não foi informado o código para pesquisa")
        Dim Dal As ICFOPDAL = FabricaDeDados.FabricarCFOPDAL()
        Dim Consulta As DbDataReader = Nothing
        Try
            Consulta = Dal._consultar(Me.BDados, Me.CdCfop, Me.CdCfop)
            ' Only the first row is used. DBNull columns map to 0, empty text or False, and with
            ' no row the object keeps its current values.
            If Consulta.Read Then
                If Not Consulta("Cd_Cfop") Is DBNull.Value Then Me.CdCfop = Consulta("Cd_Cfop") Else Me.CdCfop = 0
                If Not Consulta("Ds_Cfop") Is DBNull.Value Then Me.DsCfop = Consulta("Ds_Cfop") Else Me.DsCfop = String.Empty
                If Not Consulta("Ic_GeraCreditoIcms") Is DBNull.Value Then Me.IcGeraCreditoIcms = Consulta("Ic_GeraCreditoIcms") Else Me.IcGeraCreditoIcms = 0
                If Not Consulta("Ic_GeraCreditoPisCofins") Is DBNull.Value Then Me.IcGeraCreditoPisCofins = Consulta("Ic_GeraCreditoPisCofins") Else Me.IcGeraCreditoPisCofins = 0
                If Not Consulta("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = Consulta("Ic_Sincronizado") Else Me.IcSincronizado = 0
                If Not Consulta("No_NaturezaPisCofins") Is DBNull.Value Then Me.NoNaturezaPisCofins = Consulta("No_NaturezaPisCofins") Else Me.NoNaturezaPisCofins = 0
                If Not Consulta("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = Consulta("No_CheckSum") Else Me.NoCheckSum = 0
            End If
            ' Reset after loading, because the setters above raised the flag while copying
            ' columns.
            Me._icFoiAtualizado = 0
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the reader is closed even when Read or a column
            ' conversion throws.
            If Not Consulta Is Nothing Then Consulta.Close()
        End Try
    End Sub
    Friend Sub _salvar()
        Try
            ' An explicit Incluir or Alterar mode wins. Otherwise, an existence check on CdCfop
            ' decides between update and insert.
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim Dal As ICFOPDAL = FabricaDeDados.FabricarCFOPDAL()
                If Dal._existe(Me.BDados, Me.CdCfop) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub
    Friend Function _incluir() As Integer
        Try
            Dim Dal As ICFOPDAL = FabricaDeDados.FabricarCFOPDAL()
            _validar()
            Dal._incluir(Me.BDados, Me)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
    Friend Function _alterar()
        Try
            _validar()
            Dim Dal As ICFOPDAL = FabricaDeDados.FabricarCFOPDAL()
            ' Validation runs first, so a stale or invalid record throws before any read for
            ' comparison. Example: DsCfop loaded as "Venda" and changed in memory to "Venda de
            ' mercadoria". The reloaded copy still holds "Venda", _objetoEIgual returns False, and
            ' the update is sent.
            If _registroFoiAlterado() Then Dal._alterar(Me.BDados, Me)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function
    Friend Sub _excluir()
        Try
            Dim Dal As ICFOPDAL = FabricaDeDados.FabricarCFOPDAL()
            Dal._excluir(Me.BDados, Me.CdCfop)
        Catch Ex As Exception
            Throw Ex
        End Try
    End Sub
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone shares BDados and copies every compared field except the checksum, then
        ' _consultar overwrites it with the stored row. A missing row leaves the clone equal to
        ' this object, so nothing is written.
        Dim Registro As CFOPBO = _clonarObjeto()
        Registro._consultar()
        Return Not _objetoEIgual(Registro)
    End Function
    Friend Function _clonarObjeto() As CFOPBO
        Dim Retorno As New CFOPBO(Me.BDados)
        With Retorno
            .CdCfop = Me.CdCfop
            .DsCfop = Me.DsCfop
            .IcGeraCreditoIcms = Me.IcGeraCreditoIcms
            .IcGeraCreditoPisCofins = Me.IcGeraCreditoPisCofins
            .IcSincronizado = Me.IcSincronizado
            .NoNaturezaPisCofins = Me.NoNaturezaPisCofins
        End With
        Return Retorno
    End Function
    ''' <summary>
    ''' Checks field by field and returns at the first difference. NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando take no part.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal CFOPBO As CFOPBO) As Boolean
        With CFOPBO
            If .CdCfop <> Me.CdCfop Then Return False
            If .DsCfop <> Me.DsCfop Then Return False
            If .IcGeraCreditoIcms <> Me.IcGeraCreditoIcms Then Return False
            If .IcGeraCreditoPisCofins <> Me.IcGeraCreditoPisCofins Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NoNaturezaPisCofins <> Me.NoNaturezaPisCofins Then Return False
        End With
        Return True
    End Function
    Private Function _consultarIdentificadorCFOP(ByRef dal As ICFOPDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    Private Sub _validar()
        Dim Dal As ICFOPDAL = FabricaDeDados.FabricarCFOPDAL()
        Dim Erros As New List(Of ExceptionValidacaoVO)
        Dim Retorno As Integer
        Dim _icErro As Boolean = False
        ' Synchronizing objects skip every check below, including the checksum comparison.
        If Me.IcSincronizando Then Exit Sub
        'Se o objeto estiver sendo alterado, valida se já houve alguma modificação na tabela em relação ao seu SELECT, para assim validar alguns campos antes de enviar ao banco de dados
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' Example: the object was loaded with NoCheckSum 17 and the database now returns 18.
            ' Since 18 <> 17, the out-of-date error is recorded under CdCfop.
            Retorno = CInt(Dal._obterNoCheckSum(Me.BDados, Me.CdCfop))
            If Retorno <> Me.NoCheckSum Then
                Erros.Add(New ExceptionValidacaoVO("CdCfop", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _icErro = True
            End If
        End If
        ' For an Integer, Nothing is 0, so this rejects a zero code.
        If Me.CdCfop = Nothing Then
            Erros.Add(New ExceptionValidacaoVO("CdCfop", "Obrigatório"))
            _icErro = True
        End If
        ' Errors are collected before throwing, so a stale record with code 0 reports both
        ' messages in one exception.
        If _icErro Then Throw New ErroValidacaoException(String.Format("Erro na validação da CFOP {0}", Me.CdCfop.ToString), Nothing, Erros)
    End Sub
End Class
