' Holds one E3 row keyed by user code and serial number, with device make, model, type, an
' additional memory description, a stock-update date, a sync flag and two checksum values, and
' persists it through the data-access object from FabricaDeDados.FabricarRegistroE3DAL. The
' data-property setters raise a dirty flag only on a real change, while _consultar fills the
' object and then resets that flag. _salvar routes to insert or update from NoEdicaoObjeto or from
' an existence query on the key pair. Both routes validate first, and an update happens only when
' a re-queried clone shows different stored values.
Option Strict Off
Imports BriviLio.Valor.Comum

Public Class RegistroE3BO

#Region " Propriedades "
    Private _cdPessoaUsuaria As Integer
    Private _dsMarcaECF As String
    Private _dsMFAdicional As String
    Private _dsModeloECF As String
    Private _dsTipoECF As String
    Private _dtAtualizacaoEstoque As Date
    Private _noChecksumPAF As Integer
    Private _noSerie As String
    Private _icSincronizado As Boolean

    ''' <summary>
    ''' The row version loaded by _consultar; it is excluded from dirty tracking and from
    ''' _objetoEIgual and serves only the stale-data test in _validar.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao

    ''' <summary>
    ''' When True, _validar exits immediately, so neither the checksum nor the required keys are
    ''' checked.
    ''' </summary>
    Private _icSincronizando As Boolean

#End Region

#Region " Propriedades "

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: raised by any data-property setter that changes a value, cleared at the end of
    ''' _consultar, not touched by Limpar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

    ''' <summary>
    ''' ByRef only affects the caller's variable; the stored BancoDeDados reference is reused by
    ''' every DAL call and passed to clones.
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
            ' An equal value leaves the dirty flag alone, so reassigning an unchanged value does
            ' not count as an edit; every data setter behaves the same way.
            If _cdPessoaUsuaria <> ValorPropriedade Then
                _cdPessoaUsuaria = ValorPropriedade
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsMarcaECF() As String
        Get
            Return _dsMarcaECF
        End Get
        Set(ByVal ValorPropriedade As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them raises no dirty flag.
            If _dsMarcaECF <> ValorPropriedade Then
                _dsMarcaECF = ValorPropriedade
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsMFAdicional() As String
        Get
            Return _dsMFAdicional
        End Get
        Set(ByVal ValorPropriedade As String)
            If _dsMFAdicional <> ValorPropriedade Then
                _dsMFAdicional = ValorPropriedade
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsModeloECF() As String
        Get
            Return _dsModeloECF
        End Get
        Set(ByVal ValorPropriedade As String)
            If _dsModeloECF <> ValorPropriedade Then
                _dsModeloECF = ValorPropriedade
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTipoECF() As String
        Get
            Return _dsTipoECF
        End Get
        Set(ByVal ValorPropriedade As String)
            If _dsTipoECF <> ValorPropriedade Then
                _dsTipoECF = ValorPropriedade
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtAtualizacaoEstoque() As Date
        Get
            Return _dtAtualizacaoEstoque
        End Get
        Set(ByVal ValorPropriedade As Date)
            ' Date values compare by their full date and time, so any difference in the time part
            ' also marks the object dirty.
            If _dtAtualizacaoEstoque <> ValorPropriedade Then
                _dtAtualizacaoEstoque = ValorPropriedade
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
    ''' <summary>
    ''' Part of the key together with CdPessoaUsuaria; _consultar, _existe, _excluir and the
    ''' checksum lookup all use this pair.
    ''' </summary>
    Public Property NoSerie() As String
        Get
            Return _noSerie
        End Get
        Set(ByVal ValorPropriedade As String)
            If _noSerie <> ValorPropriedade Then
                _noSerie = ValorPropriedade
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
    ''' Assigns the fields directly, bypassing the setters, so the dirty flag, NoEdicaoObjeto,
    ''' IcSincronizando and the connection survive; the date becomes the default Date value and the
    ''' numbers become 0.
    ''' </summary>
    Public Sub Limpar()

        _cdPessoaUsuaria = Nothing
        _dsMarcaECF = String.Empty
        _dsMFAdicional = String.Empty
        _dsModeloECF = String.Empty
        _dsTipoECF = String.Empty
        _dtAtualizacaoEstoque = Nothing
        _noChecksumPAF = Nothing
        _noSerie = String.Empty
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

        ' Both key parts are required; because Nothing and an empty string compare equal, a
        ' NoSerie of Nothing is rejected as well.
        If Me.CdPessoaUsuaria = 0 OrElse Me.NoSerie = String.Empty Then
            Throw New Exception("Erro na consulta da RegistroE3, não foi informado o código para pesquisa")
        End If

        Dim daoRegistroE3 As IRegistroE3DAL = FabricaDeDados.FabricarRegistroE3DAL()
        Dim rdrRegistroE3 As Common.DbDataReader = Nothing

        Try

            rdrRegistroE3 = daoRegistroE3._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.NoSerie)

            ' Only the first row is used; with no row the object keeps its current values, yet the
            ' dirty flag is still cleared after this block.
            If rdrRegistroE3.Read() Then
                ' Each DBNull column maps to a default: 0, False, an empty string or the default
                ' Date value.
                If Not rdrRegistroE3("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(rdrRegistroE3("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If
                If Not rdrRegistroE3("Ds_MarcaECF") Is System.DBNull.Value Then
                    Me.DsMarcaECF = CStr(rdrRegistroE3("Ds_MarcaECF"))
                Else
                    Me.DsMarcaECF = String.Empty
                End If
                If Not rdrRegistroE3("Ds_MFAdicional") Is System.DBNull.Value Then
                    Me.DsMFAdicional = CStr(rdrRegistroE3("Ds_MFAdicional"))
                Else
                    Me.DsMFAdicional = String.Empty
                End If
                If Not rdrRegistroE3("Ds_ModeloECF") Is System.DBNull.Value Then
                    Me.DsModeloECF = CStr(rdrRegistroE3("Ds_ModeloECF"))
                Else
                    Me.DsModeloECF = String.Empty
                End If
                If Not rdrRegistroE3("Ds_TipoECF") Is System.DBNull.Value Then
                    Me.DsTipoECF = CStr(rdrRegistroE3("Ds_TipoECF"))
                Else
                    Me.DsTipoECF = String.Empty
                End If
                If Not rdrRegistroE3("Dt_AtualizacaoEstoque") Is System.DBNull.Value Then
                    Me.DtAtualizacaoEstoque = CDate(rdrRegistroE3("Dt_AtualizacaoEstoque"))
                Else
                    Me.DtAtualizacaoEstoque = Nothing
                End If
                If Not rdrRegistroE3("No_ChecksumPAF") Is System.DBNull.Value Then
                    Me.NoChecksumPAF = CInt(rdrRegistroE3("No_ChecksumPAF"))
                Else
                    Me.NoChecksumPAF = Nothing
                End If
                ' NoSerie is overwritten from the row too, but the query was made with this same
                ' value, so it normally stays unchanged.
                If Not rdrRegistroE3("No_Serie") Is System.DBNull.Value Then
                    Me.NoSerie = CStr(rdrRegistroE3("No_Serie"))
                Else
                    Me.NoSerie = String.Empty
                End If
                If Not rdrRegistroE3("Ic_Sincronizado") Is System.DBNull.Value Then
                    Me.IcSincronizado = CBool(rdrRegistroE3("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = Nothing
                End If

                If Not rdrRegistroE3("No_CheckSum") Is System.DBNull.Value Then
                    Me.NoCheckSum = CInt(rdrRegistroE3("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' The loading assignments went through setters that raise the dirty flag, so it is
            ' reset to mark the object as matching the database.
            _icFoiAtualizado = False
        Catch eExcept As Exception
            Throw eExcept
        Finally

            ' Runs on success and on failure; the reader stays Nothing if the DAL call threw
            ' before returning it.
            If rdrRegistroE3 IsNot Nothing Then
                rdrRegistroE3.Close()
            End If

        End Try

    End Sub
    Friend Sub _salvar()

        Try

            ' An explicit Incluir or Alterar decides directly; any other mode asks the DAL whether
            ' the key pair exists, and in that route _validar skips the checksum test because
            ' NoEdicaoObjeto is not Alterar.
            If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim daoRegistroE3 As IRegistroE3DAL = FabricaDeDados.FabricarRegistroE3DAL()

                If daoRegistroE3._existe(Me.BDados, Me.CdPessoaUsuaria, Me.NoSerie) Then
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
            Dim daoRegistroE3 As IRegistroE3DAL = FabricaDeDados.FabricarRegistroE3DAL()

            ' Validation runs before the insert, so a missing key or serial number stops the write
            ' with ErroValidacaoException.
            _validar()

            daoRegistroE3._incluir(Me.BDados, Me)

        Catch eExcept As Exception
            Throw eExcept
        Finally

        End Try

    End Function
    Friend Function _alterar()

        Try

            _validar()

            Dim daoRegistroE3 As IRegistroE3DAL = FabricaDeDados.FabricarRegistroE3DAL()

            ' An object loaded and saved without changes matches its stored row, so no update is
            ' sent.
            If _registroFoiAlterado() Then
                daoRegistroE3._alterar(Me.BDados, Me)
            End If

        Catch eExcept As Exception
            Throw eExcept
        Finally

        End Try

    End Function
    Friend Sub _excluir()

        Try
            Dim daoRegistroE3 As IRegistroE3DAL = FabricaDeDados.FabricarRegistroE3DAL()

            daoRegistroE3._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.NoSerie)

        Catch eExcept As Exception
            Throw eExcept
        Finally

        End Try

    End Sub
    Friend Function _registroFoiAlterado() As Boolean

        ' The clone carries the key pair, so _consultar replaces its fields with the stored row;
        ' if no row is found the copied values remain, the objects compare equal and nothing is
        ' updated.
        Dim RegistroE3Alternativa As RegistroE3BO = _clonarObjeto()
        RegistroE3Alternativa._consultar()

        Return (Not _objetoEIgual(RegistroE3Alternativa))

    End Function
    Friend Function _clonarObjeto() As RegistroE3BO

        ' NoCheckSum, NoEdicaoObjeto and IcSincronizando are left at their defaults in the clone,
        ' which shares this object's BancoDeDados.
        Dim RegistroE3NovoObjeto As New RegistroE3BO(Me.BDados)

        With RegistroE3NovoObjeto
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsMarcaECF = Me.DsMarcaECF
            .DsMFAdicional = Me.DsMFAdicional
            .DsModeloECF = Me.DsModeloECF
            .DsTipoECF = Me.DsTipoECF
            .DtAtualizacaoEstoque = Me.DtAtualizacaoEstoque
            .NoChecksumPAF = Me.NoChecksumPAF
            .NoSerie = Me.NoSerie
            .IcSincronizado = Me.IcSincronizado

        End With

        Return RegistroE3NovoObjeto

    End Function
    Friend Function _objetoEIgual(RegistroE3BO As RegistroE3BO) As Boolean

        With RegistroE3BO


            ' Checks the nine data properties in order and returns at the first mismatch;
            ' NoCheckSum is not compared, and Nothing and an empty string count as equal.
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .DsMarcaECF <> Me.DsMarcaECF Then
                Return False
            ElseIf .DsMFAdicional <> Me.DsMFAdicional Then
                Return False
            ElseIf .DsModeloECF <> Me.DsModeloECF Then
                Return False
            ElseIf .DsTipoECF <> Me.DsTipoECF Then
                Return False
            ElseIf .DtAtualizacaoEstoque <> Me.DtAtualizacaoEstoque Then
                Return False
            ElseIf .NoChecksumPAF <> Me.NoChecksumPAF Then
                Return False
            ElseIf .NoSerie <> Me.NoSerie Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False

            End If

        End With

        Return True

    End Function

    Private Function _consultarIdentificadorRegistroE3(ByRef dal As IRegistroE3DAL) As Integer


        ' Hands only this object's connection to the DAL; no key values are passed.
        Return dal._consultarIdentificador(Me.BDados)

    End Function

#End Region

#Region " Metodos Privados "

#Region " Validar "
    Private Sub _validar()

        Dim dal As IRegistroE3DAL = FabricaDeDados.FabricarRegistroE3DAL()
        Dim lstExcecoesValidacao As New List(Of ExceptionValidacaoVO)
        Dim blnErroValidacao As Boolean = False

        ' Synchronisation skips every rule below, including the required-key checks.
        If Me.IcSincronizando Then Return

        ' Optimistic concurrency: the checksum loaded earlier must equal the stored one. For
        ' example, loaded as 12 and later saved elsewhere as 13, the test 13 <> 12 records a
        ' stale-data error under CdPessoaUsuaria.
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            Dim ivlnoChecksum As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.NoSerie)

            If ivlnoChecksum <> Me.NoCheckSum Then
                lstExcecoesValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                blnErroValidacao = True
            End If

        End If

        ' Errors accumulate in the list so that a single exception can report the stale-data error
        ' and each missing key together.
        If Me.CdPessoaUsuaria = 0 Then
            lstExcecoesValidacao.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
            blnErroValidacao = True
        End If
        ' A NoSerie of Nothing also fails here, since it compares equal to String.Empty.
        If Me.NoSerie = String.Empty Then
            lstExcecoesValidacao.Add(New ExceptionValidacaoVO("NoSerie", "Obrigatório"))
            blnErroValidacao = True
        End If


        ' The message includes CdPessoaUsuaria, and the collected per-field errors go in the
        ' exception's third argument.
        If blnErroValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Registro E3 {0}", Me.CdPessoaUsuaria.ToString()),
                                                Nothing, lstExcecoesValidacao)
        End If

    End Sub
#End Region

#End Region

End Class
