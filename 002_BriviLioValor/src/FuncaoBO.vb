' Holds one Funcao record's values in memory and records, through its setters, whether any of them
' changed. _consultar fills the object from the row that the data-access object returns for
' CdFuncao. _salvar picks _incluir or _alterar from NoEdicaoObjeto, or from an existence check
' when the mode is neither. _alterar validates first, then re-reads the stored row into a clone
' and writes only if the values differ. The same BancoDeDados instance given to the constructor or
' DefinirBDados is passed to every data-access call.
Imports BriviLio.Valor.Comum

Public Class FuncaoBO
    Dim _cdFuncao As Integer
    Public Property CdFuncao() As Integer
        Get
            Return Me._cdFuncao
        End Get
        Set(ByVal value As Integer)
            ' The value is compared before it is assigned, so assigning the current value (for
            ' example setting CdFuncao to 5 when it is already 5) leaves _icFoiAtualizado false.
            If Not Me._cdFuncao = value Then
                Me._cdFuncao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Dim _icSincronizado As Boolean
    Public Property IcSincronizado() As Boolean
        Get
            Return Me._icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not Me._icSincronizado = value Then
                Me._icSincronizado = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Dim _nmFuncao As String
    Public Property NmFuncao() As String
        Get
            Return Me._nmFuncao
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and String.Empty as equal, so changing NmFuncao
            ' between those two does not mark the object as updated.
            If Not Me._nmFuncao = value Then
                Me._nmFuncao = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Dim _txAdicionalPericulosidade As Decimal
    Public Property TxAdicionalPericulosidade() As Decimal
        Get
            Return Me._txAdicionalPericulosidade
        End Get
        Set(ByVal value As Decimal)
            If Not Me._txAdicionalPericulosidade = value Then
                Me._txAdicionalPericulosidade = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Dim _vlSalario As Decimal
    Public Property VlSalario() As Decimal
        Get
            Return Me._vlSalario
        End Get
        Set(ByVal value As Decimal)
            If Not Me._vlSalario = value Then
                Me._vlSalario = value
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property
    Dim _noCheckSum As Integer
    Public Property NoCheckSum() As Integer
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Unlike the data fields, NoCheckSum, NoEdicaoObjeto and IcSincronizando do not set
            ' _icFoiAtualizado, so loading a checksum or changing the mode does not count as a
            ' data change.
            Me._noCheckSum = value
        End Set
    End Property
    Dim _noEdicaoObjeto As Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property
    Dim _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(ByVal value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property
    Dim _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    ''' <summary>
    ''' Writes the backing fields directly, bypassing the setters, so _icFoiAtualizado keeps its
    ''' current value. Nothing becomes 0 for the numeric fields and False for the Boolean. The edit
    ''' mode, the synchronizing flag and BDados are left unchanged.
    ''' </summary>
    Public Sub Limpar()

        _cdFuncao = Nothing
        _icSincronizado = Nothing
        _nmFuncao = String.Empty
        _txAdicionalPericulosidade = Nothing
        _vlSalario = Nothing
        _noCheckSum = Nothing
    End Sub
    Private _icFoiAtualizado As Boolean = False
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Friend, so only code in the same assembly can create instances. BDados must be set here or
    ''' through DefinirBDados before any data call.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Dim _idConexaoCarregada As Integer
    Friend Sub _consultar()
        ' On an Integer, Nothing means 0, so a code of 0 is treated as "not informed" and
        ' rejected.
        If Me.CdFuncao = Nothing Then
            Throw New Exception("Erro na consulta da Funcao, não foi informado o código para pesquisa")
        End If
        Dim dal As IFuncaoDAL = FabricaDeDados.FabricarFuncaoDAL()
        Dim drPesquisa As Common.DbDataReader = Nothing
        Try
            drPesquisa = dal._consultar(Me.BDados, Me.CdFuncao)
            ' When no row matches, the fields keep their current values, but the update flag is
            ' still cleared below.
            If drPesquisa.Read Then
                If Not (drPesquisa("Cd_Funcao") Is DBNull.Value) Then
                    Me.CdFuncao = drPesquisa("Cd_Funcao")
                Else
                    Me.CdFuncao = Nothing
                End If
                If Not (drPesquisa("Ic_Sincronizado") Is DBNull.Value) Then
                    Me.IcSincronizado = drPesquisa("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If
                If Not (drPesquisa("Nm_Funcao") Is DBNull.Value) Then
                    Me.NmFuncao = drPesquisa("Nm_Funcao")
                Else
                    Me.NmFuncao = String.Empty
                End If
                If Not (drPesquisa("Tx_AdicionalPericulosidade") Is DBNull.Value) Then
                    Me.TxAdicionalPericulosidade = drPesquisa("Tx_AdicionalPericulosidade")
                Else
                    Me.TxAdicionalPericulosidade = Nothing
                End If
                If Not (drPesquisa("Vl_Salario") Is DBNull.Value) Then
                    Me.VlSalario = drPesquisa("Vl_Salario")
                Else
                    Me.VlSalario = Nothing
                End If
                If Not (drPesquisa("No_CheckSum") Is DBNull.Value) Then
                    Me.NoCheckSum = drPesquisa("No_CheckSum")
                Else
                    Me.NoCheckSum = Nothing
                End If
            End If
            ' The setters raised the flag while the row was loaded, so it is cleared here to mark
            ' the freshly loaded state as unchanged.
            Me._icFoiAtualizado = False
        Catch excecao As Exception
            Throw excecao
        Finally
            ' The reader is closed on both success and failure, so the connection is not left with
            ' an open reader.
            If Not drPesquisa Is Nothing Then
                drPesquisa.Close()
            End If
        End Try
    End Sub
    Friend Sub _salvar()
        Try

            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As IFuncaoDAL = FabricaDeDados.FabricarFuncaoDAL
                ' When the mode is neither Incluir nor Alterar, whether the code already exists
                ' decides between update and insert.
                If dal._existe(Me.BDados, Me.CdFuncao) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch excecao As Exception
            Throw excecao
        Finally
        End Try
    End Sub
    Friend Function _incluir() As Integer
        Try
            Dim dal As IFuncaoDAL = FabricaDeDados.FabricarFuncaoDAL()
            ' Validation runs before the insert, so a failed validation means nothing is written.
            Me._validar()
            dal._incluir(Me.BDados, Me)
        Catch excecao As Exception
            Throw excecao
        Finally

        End Try
    End Function
    Friend Function _alterar()
        Try
            Me._validar()
            Dim dal As IFuncaoDAL = FabricaDeDados.FabricarFuncaoDAL()
            ' The update is skipped when the stored row already holds the same values, which
            ' avoids a write that would change nothing.
            If _registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch excecao As Exception
            Throw excecao
        Finally

        End Try
    End Function
    Friend Sub _excluir()
        Try
            Dim dal As IFuncaoDAL = FabricaDeDados.FabricarFuncaoDAL()
            dal._excluir(Me.BDados, Me.CdFuncao)
        Catch excecao As Exception
            Throw excecao
        Finally
        End Try
    End Sub
#Region "Componentes"
    Friend Function _registroFoiAlterado() As Boolean
        ' The clone keeps this object's code, and _consultar then overwrites its other fields with
        ' the stored values. If no row is found, the clone keeps this object's values, the
        ' comparison finds them equal, and no update is sent.
        Dim objBaseComparar As FuncaoBO = Me._clonarObjeto()
        objBaseComparar._consultar()
        Return Not Me._objetoEIgual(objBaseComparar)
    End Function
    Friend Function _clonarObjeto() As FuncaoBO
        ' The clone shares this object's BancoDeDados, so it reads through the same connection.
        Dim objRetorno As New FuncaoBO(Me.BDados)
        With objRetorno
            .CdFuncao = Me.CdFuncao
            .IcSincronizado = Me.IcSincronizado
            .NmFuncao = Me.NmFuncao
            .TxAdicionalPericulosidade = Me.TxAdicionalPericulosidade
            .VlSalario = Me.VlSalario
        End With
        Return objRetorno
    End Function
    ''' <summary>
    ''' Compares only the five data fields. NoCheckSum and the edit mode are ignored. For example, a
    ''' stored VlSalario of 1000 against 1200 in memory returns False.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal FuncaoBO As FuncaoBO) As Boolean
        Dim objComparar As FuncaoBO = FuncaoBO
        With objComparar
            If .CdFuncao <> Me.CdFuncao Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NmFuncao <> Me.NmFuncao Then Return False
            If .TxAdicionalPericulosidade <> Me.TxAdicionalPericulosidade Then Return False
            If .VlSalario <> Me.VlSalario Then Return False
        End With
        Return True
    End Function
    Private Function _consultarIdentificadorFuncao(ByRef dal As IFuncaoDAL) As Integer
        ' Returns whatever identifier the data-access object supplies for this BancoDeDados.
        Return dal._consultarIdentificador(Me.BDados)
    End Function
    Private Sub _validar()
        Dim dal As IFuncaoDAL = FabricaDeDados.FabricarFuncaoDAL()
        Dim vException As New List(Of ExceptionValidacaoVO)
        Dim boErro As Boolean = False

        'Quando for sincronizando não faz validação
        If Me.IcSincronizando Then
            Exit Sub
        End If

        ' The checksum check applies only in Alterar mode. If the stored checksum is 8 but this
        ' object was loaded with 7, the row was changed after loading and the edit is rejected. An
        ' update reached through the existence check in _salvar skips this check.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            Dim checksum As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdFuncao)
            If Not checksum = Me.NoCheckSum Then
                vException.Add(New ExceptionValidacaoVO("CdFuncao", "Esta alteração não é permitido pois o registro esta desatualizado " & "'" & "Obtenha uma nova pesquisa antes de alteralo" & "'"))
                boErro = True
            End If
        End If

        ' Reported in addition to any checksum error, so one exception can carry both entries.
        If Me.CdFuncao = Nothing Then
            vException.Add(New ExceptionValidacaoVO("CdFuncao", "Obrigatório"))
            boErro = True
        End If

        ' All failures are gathered into vException first and thrown together once, with the code
        ' in the message.
        If boErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Função {0}", Me.CdFuncao.ToString), Nothing, vException)
        End If

    End Sub
#End Region


End Class
