' Holds one E2 row keyed by user code and product code, with product name, unit, stock quantity,
' average cost, a sync flag and two checksum values, and persists it through the data-access
' object from FabricaDeDados.FabricarRegistroE2DAL. The data-property setters raise a dirty flag
' only when a value really changes, and _consultar loads the object from the database and then
' clears that flag. _salvar picks insert or update from NoEdicaoObjeto or, failing that, from an
' existence query on the key pair. Both paths run _validar first, and an update is written only
' when a freshly queried clone differs from the current values.
Option Strict Off
Imports BriviLio.Valor.Comum

Public Class RegistroE2BO

#Region " Propriedades "
    Private _cdPessoaUsuaria As Integer
    Private _cdProduto As Integer
    Private _dsUnidade As String
    Private _nmProduto As String
    Private _noChecksumPAF As Integer
    Private _qtEstoque As Decimal
    Private _vlCustoMedio As Decimal
    Private _icSincronizado As Boolean

    ''' <summary>
    ''' The row version read by _consultar; its setter never marks the object dirty and
    ''' _objetoEIgual ignores it, so it only feeds the stale-data check in _validar.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao

    ''' <summary>
    ''' When True, _validar returns at once, skipping the checksum check and the required-key checks
    ''' alike.
    ''' </summary>
    Private _icSincronizando As Boolean

#End Region

#Region " Propriedades "

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: raised by any data-property setter that changes a value, cleared at the end of
    ''' _consultar, left untouched by Limpar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' ByRef only affects the caller's variable; the object stores the BancoDeDados reference,
    ''' which every DAL call and every clone then reuses.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region " Metodos Publicos "

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal ValorPropriedade As Integer)
            ' An equal value leaves the dirty flag alone, so reassigning an unchanged value is not
            ' counted as an edit; the other data setters follow the same pattern.
            If _cdPessoaUsuaria <> ValorPropriedade Then
                _cdPessoaUsuaria = ValorPropriedade
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdProduto() As Integer
        Get
            Return _cdProduto
        End Get
        Set(ByVal ValorPropriedade As Integer)
            If _cdProduto <> ValorPropriedade Then
                _cdProduto = ValorPropriedade
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsUnidade() As String
        Get
            Return _dsUnidade
        End Get
        Set(ByVal ValorPropriedade As String)
            ' VB string comparison treats Nothing and an empty string as equal, so replacing
            ' Nothing with an empty string does not raise the dirty flag.
            If _dsUnidade <> ValorPropriedade Then
                _dsUnidade = ValorPropriedade
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmProduto() As String
        Get
            Return _nmProduto
        End Get
        Set(ByVal ValorPropriedade As String)
            If _nmProduto <> ValorPropriedade Then
                _nmProduto = ValorPropriedade
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoChecksumPAF() As Integer
        Get
            Return _noChecksumPAF
        End Get
        Set(ByVal ValorPropriedade As Integer)
            If _noChecksumPAF <> ValorPropriedade Then
                _noChecksumPAF = ValorPropriedade
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property QtEstoque() As Decimal
        Get
            Return _qtEstoque
        End Get
        Set(ByVal ValorPropriedade As Decimal)
            If _qtEstoque <> ValorPropriedade Then
                _qtEstoque = ValorPropriedade
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property VlCustoMedio() As Decimal
        Get
            Return _vlCustoMedio
        End Get
        Set(ByVal ValorPropriedade As Decimal)
            If _vlCustoMedio <> ValorPropriedade Then
                _vlCustoMedio = ValorPropriedade
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal ValorPropriedade As Boolean)
            If _icSincronizado <> ValorPropriedade Then
                _icSincronizado = ValorPropriedade
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties above, this setter and the two below assign unconditionally and
    ''' never raise the dirty flag.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal ValorPropriedade As Integer)
            _noCheckSum = ValorPropriedade
        End Set
    End Property
    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal ValorPropriedade As Enumerador.TipoEdicao)
            _noEdicaoObjeto = ValorPropriedade
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal ValorPropriedade As Boolean)
            _icSincronizando = ValorPropriedade
        End Set
    End Property
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Writes the fields directly instead of through the setters, so the dirty flag,
    ''' NoEdicaoObjeto, IcSincronizando and the connection keep their current values; numbers become
    ''' 0 and the flag becomes False.
    ''' </summary>
    Public Sub Limpar()

        _cdPessoaUsuaria = Nothing
        _cdProduto = Nothing
        _dsUnidade = String.Empty
        _nmProduto = String.Empty
        _noChecksumPAF = Nothing
        _qtEstoque = Nothing
        _vlCustoMedio = Nothing
        _noCheckSum = Nothing
        _icSincronizado = Nothing

    End Sub
    Public Function FoiAtualizado() As Boolean

        FoiAtualizado = _icFoiAtualizado

    End Function
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' Both key parts are required; for an Integer, comparing with Nothing is the same as
        ' comparing with 0.
        If Me.CdPessoaUsuaria = 0 OrElse Me.CdProduto = Nothing Then
            Throw New Exception("Erro na consulta da RegistroE2, não foi informado o código para pesquisa")
        End If

        Dim daoRegistroE2 As IRegistroE2DAL = FabricaDeDados.FabricarRegistroE2DAL()
        Dim rdrRegistroE2 As Common.DbDataReader = Nothing

        Try

            rdrRegistroE2 = daoRegistroE2._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.CdProduto)

            ' Only the first row is read; if none comes back, the current values stay as they were
            ' and the dirty flag is still cleared below.
            If rdrRegistroE2.Read() Then
                ' Each DBNull column maps to the type's default: 0, False or an empty string.
                If Not rdrRegistroE2("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(rdrRegistroE2("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If Not rdrRegistroE2("Cd_Produto") Is System.DBNull.Value Then
                    Me.CdProduto = CInt(rdrRegistroE2("Cd_Produto"))
                Else
                    Me.CdProduto = Nothing
                End If
                If Not rdrRegistroE2("Ds_Unidade") Is System.DBNull.Value Then
                    Me.DsUnidade = CStr(rdrRegistroE2("Ds_Unidade"))
                Else
                    Me.DsUnidade = String.Empty
                End If
                If Not rdrRegistroE2("Nm_Produto") Is System.DBNull.Value Then
                    Me.NmProduto = CStr(rdrRegistroE2("Nm_Produto"))
                Else
                    Me.NmProduto = String.Empty
                End If
                If Not rdrRegistroE2("No_ChecksumPAF") Is System.DBNull.Value Then
                    Me.NoChecksumPAF = CInt(rdrRegistroE2("No_ChecksumPAF"))
                Else
                    Me.NoChecksumPAF = Nothing
                End If
                If Not rdrRegistroE2("Qt_Estoque") Is System.DBNull.Value Then
                    Me.QtEstoque = CDec(rdrRegistroE2("Qt_Estoque"))
                Else
                    Me.QtEstoque = Nothing
                End If
                If Not rdrRegistroE2("Vl_CustoMedio") Is System.DBNull.Value Then
                    Me.VlCustoMedio = CDec(rdrRegistroE2("Vl_CustoMedio"))
                Else
                    Me.VlCustoMedio = Nothing
                End If
                If Not rdrRegistroE2("Ic_Sincronizado") Is System.DBNull.Value Then
                    Me.IcSincronizado = CBool(rdrRegistroE2("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = Nothing
                End If

                If Not rdrRegistroE2("No_CheckSum") Is System.DBNull.Value Then
                    Me.NoCheckSum = CInt(rdrRegistroE2("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Loading goes through setters that raise the dirty flag, so it is reset here to mark
            ' the object as matching the stored row.
            _icFoiAtualizado = False
        Catch eExcept As Exception
            Throw eExcept
        Finally

            ' Runs on success and on failure; the reader is still Nothing if the DAL call itself
            ' threw.
            If rdrRegistroE2 IsNot Nothing Then
                rdrRegistroE2.Close()
            End If

        End Try

    End Sub
    Friend Sub _salvar()

        Try

            ' An explicit Incluir or Alterar wins; any other edit mode falls back to an existence
            ' check, and in that case _validar skips the checksum comparison because
            ' NoEdicaoObjeto is not Alterar.
            If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim daoRegistroE2 As IRegistroE2DAL = FabricaDeDados.FabricarRegistroE2DAL()

                If daoRegistroE2._existe(Me.BDados, Me.CdPessoaUsuaria, Me.CdProduto) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If

        Catch eExcept As Exception
            Throw eExcept
        End Try

    End Sub
    Friend Function _incluir() As Integer

        Try
            Dim daoRegistroE2 As IRegistroE2DAL = FabricaDeDados.FabricarRegistroE2DAL()

            ' Validation comes before the insert, so a missing key raises ErroValidacaoException
            ' and nothing is written.
            _validar()

            daoRegistroE2._incluir(Me.BDados, Me)

        Catch eExcept As Exception
            Throw eExcept
        Finally

        End Try

    End Function
    Friend Function _alterar()

        Try

            _validar()

            Dim daoRegistroE2 As IRegistroE2DAL = FabricaDeDados.FabricarRegistroE2DAL()

            ' Saving an object loaded by _consultar without changes finds the stored row identical
            ' and issues no update.
            If _registroFoiAlterado() Then
                daoRegistroE2._alterar(Me.BDados, Me)
            End If

        Catch eExcept As Exception
            Throw eExcept
        Finally

        End Try

    End Function
    Friend Sub _excluir()

        Try
            Dim daoRegistroE2 As IRegistroE2DAL = FabricaDeDados.FabricarRegistroE2DAL()

            daoRegistroE2._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.CdProduto)

        Catch eExcept As Exception
            Throw eExcept
        Finally

        End Try

    End Sub
    Friend Function _registroFoiAlterado() As Boolean

        ' The clone keeps the same key, so _consultar overwrites its fields with the stored row;
        ' if no row exists the clone keeps the copied values, compares equal and no update
        ' follows.
        Dim RegistroE2Alternativa As RegistroE2BO = _clonarObjeto()
        RegistroE2Alternativa._consultar()

        Return (Not _objetoEIgual(RegistroE2Alternativa))

    End Function
    Friend Function _clonarObjeto() As RegistroE2BO

        ' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied, and the clone shares this
        ' object's BancoDeDados.
        Dim RegistroE2NovoObjeto As New RegistroE2BO(Me.BDados)

        With RegistroE2NovoObjeto
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdProduto = Me.CdProduto
            .DsUnidade = Me.DsUnidade
            .NmProduto = Me.NmProduto
            .NoChecksumPAF = Me.NoChecksumPAF
            .QtEstoque = Me.QtEstoque
            .VlCustoMedio = Me.VlCustoMedio
            .IcSincronizado = Me.IcSincronizado

        End With

        Return RegistroE2NovoObjeto

    End Function
    Friend Function _objetoEIgual(RegistroE2BO As RegistroE2BO) As Boolean

        With RegistroE2BO


            ' Checks the eight data properties in order and stops at the first difference;
            ' NoCheckSum takes no part, and the string tests treat Nothing and an empty string as
            ' equal.
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .CdProduto <> Me.CdProduto Then
                Return False
            ElseIf .DsUnidade <> Me.DsUnidade Then
                Return False
            ElseIf .NmProduto <> Me.NmProduto Then
                Return False
            ElseIf .NoChecksumPAF <> Me.NoChecksumPAF Then
                Return False
            ElseIf .QtEstoque <> Me.QtEstoque Then
                Return False
            ElseIf .VlCustoMedio <> Me.VlCustoMedio Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False

            End If

        End With

        Return True

    End Function

    Private Function _consultarIdentificadorRegistroE2(ByRef dal As IRegistroE2DAL) As Integer


        ' Passes only this object's connection to the DAL; no key values are sent.
        Return dal._consultarIdentificador(Me.BDados)

    End Function

#End Region

#Region " Metodos Privados "

#Region " Validar "
    Private Sub _validar()

        Dim dal As IRegistroE2DAL = FabricaDeDados.FabricarRegistroE2DAL()
        Dim lstExcecoesValidacao As New List(Of ExceptionValidacaoVO)
        Dim blnErroValidacao As Boolean = False

        ' Synchronisation bypasses every rule below, including the required keys.
        If Me.IcSincronizando Then Return

        ' Optimistic concurrency: the checksum loaded by _consultar must still match the stored
        ' one. For example, loaded with 7 and later changed by another save to 8, the test 8 <> 7
        ' adds a stale-data error.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            Dim ivlnoChecksum As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.CdProduto)

            If ivlnoChecksum <> Me.NoCheckSum Then
                lstExcecoesValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                blnErroValidacao = True
            End If

        End If

        ' Errors are collected instead of thrown one at a time, so one exception can report the
        ' stale-data error and each missing key together.
        If Me.CdPessoaUsuaria = 0 Then
            lstExcecoesValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            blnErroValidacao = True
        End If
        If Me.CdProduto = Nothing Then
            lstExcecoesValidacao.Add(New ExceptionValidacaoVO("CdProduto", "Obrigatório"))
            blnErroValidacao = True
        End If


        ' The message embeds CdPessoaUsuaria, and the per-field list travels as the exception's
        ' third argument.
        If blnErroValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Registro E2 {0}", Me.CdPessoaUsuaria.ToString()),
                                                Nothing, lstExcecoesValidacao)
        End If

    End Sub
#End Region

#End Region

End Class
