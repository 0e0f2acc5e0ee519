''' <summary>
''' Holds one record identified by five integer key parts and moves it to and from the database
''' through an ICteMDFeDAL obtained from FabricaDeDados. Every database call uses the BancoDeDados
''' passed to the constructor or to DefinirBDados. The ten data setters raise a change flag only
''' when a value really changes, and _consultar loads the row by key and then clears that flag.
''' _salvar chooses insert or update from NoEdicaoObjeto, or by asking the DAL whether the key
''' exists, and both paths run _validar, which on updates compares the stored checksum with
''' NoCheckSum. _alterar writes only when _registroFoiAlterado, which reloads a clone by key and
''' compares it with this instance, finds a difference.
''' </summary>
Public Class CteMDFeBO

    Private _conexao As System.Data.Common.DbConnection

    Private _cdPessoaEmitente As Integer

    Private _cdPessoaUsuaria As Integer

    Private _cdTipoCTe As Integer

    Private _icSincronizado As Boolean

    Private _noCTe As Integer

    Private _noMDFe As Integer

    Private _hrEmissao As DateTime

    Private _vlFrete As Decimal

    Private _vlTotalCarga As Decimal

    Private _dsChaveCTe As String

    ''' <summary>
    ''' Checksum held by the caller. On an update, _validar requires it to equal the value the DAL
    ''' reports for the same key, otherwise saving fails as out of date. Its setter does not raise
    ''' the change flag.
    ''' </summary>
    Private _noCheckSum As Integer

    ''' <summary>
    ''' Edit mode. Inclusao forces an insert, and Alteracao forces an update plus the checksum
    ''' check. Any other value lets _salvar decide by asking the DAL whether the key exists.
    ''' </summary>
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao

    ''' <summary>
    ''' When True, _validar returns at once, so neither insert nor update runs any validation.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Raised by the ten data setters when a value actually changes and cleared at the end of
    ''' _consultar; it is read through FoiAtualizado. Limpar does not touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdPessoaEmitente() As Integer

        Get
            Return _cdPessoaEmitente
        End Get

        Set(ByVal value As Integer)
            ' The flag is raised only on a real change, so assigning the current value again
            ' leaves FoiAtualizado as it was.
            If _cdPessoaEmitente <> value Then
                _cdPessoaEmitente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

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

    Public Property CdTipoCTe() As Integer

        Get
            Return _cdTipoCTe
        End Get

        Set(ByVal value As Integer)
            If _cdTipoCTe <> value Then
                _cdTipoCTe = value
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

    Public Property NoCTe() As Integer

        Get
            Return _noCTe
        End Get

        Set(ByVal value As Integer)
            If _noCTe <> value Then
                _noCTe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoMDFe() As Integer

        Get
            Return _noMDFe
        End Get

        Set(ByVal value As Integer)
            If _noMDFe <> value Then
                _noMDFe = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrEmissao() As DateTime

        Get
            Return _hrEmissao
        End Get

        Set(ByVal value As DateTime)
            If _hrEmissao <> value Then
                _hrEmissao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlFrete() As Decimal

        Get
            Return _vlFrete
        End Get

        Set(ByVal value As Decimal)
            If _vlFrete <> value Then
                _vlFrete = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlTotalCarga() As Decimal

        Get
            Return _vlTotalCarga
        End Get

        Set(ByVal value As Decimal)
            If _vlTotalCarga <> value Then
                _vlTotalCarga = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsChaveCTe() As String

        Get
            Return _dsChaveCTe
        End Get

        Set(ByVal value As String)
            ' Visual Basic string comparison treats Nothing and "" as equal, so switching between
            ' them is not counted as a change.
            If _dsChaveCTe <> value Then
                _dsChaveCTe = value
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


    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get

        Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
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


    ''' <summary>
    ''' Fields are written directly, so the change flag keeps its current state. The edit mode is
    ''' left as it was.
    ''' </summary>
    Public Sub Limpar()

        _cdPessoaEmitente = 0

        _cdPessoaUsuaria = 0

        _cdTipoCTe = 0

        ' Assigning Nothing to these value-type fields stores their defaults: False, 0, zero
        ' Decimal and the minimum DateTime. _dsChaveCTe becomes a null reference, whereas
        ' _consultar stores String.Empty for a null column.
        _icSincronizado = Nothing

        _noCTe = Nothing

        _noMDFe = Nothing

        _hrEmissao = Nothing

        _vlFrete = Nothing

        _vlTotalCarga = Nothing

        _dsChaveCTe = Nothing

        _noCheckSum = Nothing

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()

        'Verificando se existe parâmetro suficiente para consultar a entidade
        If CdPessoaEmitente = Nothing OrElse CdPessoaUsuaria = Nothing OrElse CdTipoCTe = Nothing OrElse NoCTe = Nothing OrElse NoMDFe = Nothing Then
            Throw New Exception("Erro na consulta da CteMDFe, não foi informado o código para pesquisa")
        End If

        Dim icteMDFeDAL As ICteMDFeDAL = FabricaDeDados.FabricarCteMDFeDAL()

        Dim DBDataReader As System.Data.Common.DbDataReader = Nothing

        Try
            ' The reader is requested for the row matching all five key parts.
            DBDataReader = icteMDFeDAL._consultar(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe, NoMDFe)

            ' Only the first row is read; if none is returned, every field keeps its previous
            ' value. Each column goes through its property setter, so DBNull becomes the type's
            ' default (String.Empty for Ds_ChaveCTe), and the change flag may be raised along the
            ' way.
            If DBDataReader.Read Then

                If (Not DBDataReader.Item("Cd_PessoaEmitente") Is Global.System.DBNull.Value) Then
                    Me.CdPessoaEmitente = CInt(DBDataReader.Item("Cd_PessoaEmitente"))
                Else
                    Me.CdPessoaEmitente = Nothing
                End If

                If (Not DBDataReader.Item("Cd_PessoaUsuaria") Is Global.System.DBNull.Value) Then
                    Me.CdPessoaUsuaria = CInt(DBDataReader.Item("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = Nothing
                End If

                If (Not DBDataReader.Item("Cd_TipoCTe") Is Global.System.DBNull.Value) Then
                    Me.CdTipoCTe = CInt(DBDataReader.Item("Cd_TipoCTe"))
                Else
                    Me.CdTipoCTe = Nothing
                End If

                If (Not DBDataReader.Item("Ic_Sincronizado") Is Global.System.DBNull.Value) Then
                    Me.IcSincronizado = CBool(DBDataReader.Item("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = Nothing
                End If

                If (Not DBDataReader.Item("No_CTe") Is Global.System.DBNull.Value) Then
                    Me.NoCTe = CInt(DBDataReader.Item("No_CTe"))
                Else
                    Me.NoCTe = Nothing
                End If

                If (Not DBDataReader.Item("No_MDFe") Is Global.System.DBNull.Value) Then
                    Me.NoMDFe = CInt(DBDataReader.Item("No_MDFe"))
                Else
                    Me.NoMDFe = Nothing
                End If

                If (Not DBDataReader.Item("Hr_Emissao") Is Global.System.DBNull.Value) Then
                    Me.HrEmissao = CDate(DBDataReader.Item("Hr_Emissao"))
                Else
                    Me.HrEmissao = Nothing
                End If

                If (Not DBDataReader.Item("Vl_Frete") Is Global.System.DBNull.Value) Then
                    Me.VlFrete = CDec(DBDataReader.Item("Vl_Frete"))
                Else
                    Me.VlFrete = Nothing
                End If

                If (Not DBDataReader.Item("Vl_TotalCarga") Is Global.System.DBNull.Value) Then
                    Me.VlTotalCarga = CDec(DBDataReader.Item("Vl_TotalCarga"))
                Else
                    Me.VlTotalCarga = Nothing
                End If

                If (Not DBDataReader.Item("Ds_ChaveCTe") Is Global.System.DBNull.Value) Then
                    Me.DsChaveCTe = CStr(DBDataReader.Item("Ds_ChaveCTe"))
                Else
                    Me.DsChaveCTe = String.Empty
                End If

                If (Not DBDataReader.Item("No_CheckSum") Is Global.System.DBNull.Value) Then
                    Me.NoCheckSum = CInt(DBDataReader.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = Nothing
                End If

            End If

            ' Cleared after the setters above so a freshly loaded object reports FoiAtualizado
            ' False. This also happens when no row was found.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex

        Finally
            ' The reader is still Nothing when the DAL call itself failed, so it is closed only if
            ' it was obtained.
            If DBDataReader IsNot Nothing Then
                DBDataReader.Close()
            End If

        End Try

    End Sub

    Friend Sub _salvar()

        Try

            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()

            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()

            Else
                Dim icteMDFeDAL As ICteMDFeDAL = FabricaDeDados.FabricarCteMDFeDAL()

                ' Neither mode was set, so this updates when a row with this key already exists
                ' and otherwise inserts. On this path NoEdicaoObjeto is not Alteracao, so _validar
                ' skips the checksum comparison.
                If icteMDFeDAL._existe(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe, NoMDFe) Then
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

            Dim icteMDFeDAL As ICteMDFeDAL = FabricaDeDados.FabricarCteMDFeDAL()

            ' Validation runs first, so a failed check throws before anything reaches the DAL.
            _validar()

            icteMDFeDAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    Friend Function _alterar()

        Try

            ' Validation runs before the change check, so an out-of-date checksum fails even when
            ' nothing would be written.
            _validar()

            'Só irá alterar se o mesmo tiver sido modificado
            Dim icteMDFeDAL As ICteMDFeDAL = FabricaDeDados.FabricarCteMDFeDAL()

            ' The change check reloads the row by key, which adds a query to every update.
            If _registroFoiAlterado() Then
                icteMDFeDAL._alterar(BDados, Me)

            End If

        Catch ex As Exception
            Throw ex

        End Try

    End Function

    Friend Sub _excluir()

        Try

            Dim icteMDFeDAL As ICteMDFeDAL = FabricaDeDados.FabricarCteMDFeDAL()

            ' Deletion uses only the five key parts; no validation or checksum check runs.
            icteMDFeDAL._excluir(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe, NoMDFe)

        Catch ex As Exception
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Copies the key and IcSincronizado into a clone, reloads the clone from the database and
    ''' compares the two. Example: this object has IcSincronizado True while the stored row has
    ''' False; the reloaded clone holds False, _objetoEIgual fails and the result is True. If no row
    ''' matches, the clone keeps the copied values and the result is False. Dates, amounts, the key
    ''' string and the checksum take no part in the comparison.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim cteMDFeBOConsulta As CteMDFeBO = Me._clonarObjeto()
        ' Throws when any key part is 0, as described in _consultar.
        cteMDFeBOConsulta._consultar()

        Return Not _objetoEIgual(cteMDFeBOConsulta)

    End Function

    Friend Function _clonarObjeto() As CteMDFeBO

        ' The clone shares this instance's BancoDeDados, so its reload runs against the same
        ' database object.
        Dim cteMDFeBOClonado As New CteMDFeBO(BDados)
        With cteMDFeBOClonado
            .CdPessoaEmitente = Me.CdPessoaEmitente
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .CdTipoCTe = Me.CdTipoCTe
            .IcSincronizado = Me.IcSincronizado
            .NoCTe = Me.NoCTe
            .NoMDFe = Me.NoMDFe
        End With

        Return cteMDFeBOClonado

    End Function

    ''' <summary>
    ''' Compares the five key parts and IcSincronizado in order and returns False at the first
    ''' mismatch.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal CteMDFeBO As CteMDFeBO) As Boolean

        With CteMDFeBO

            If Not .CdPessoaEmitente = Me.CdPessoaEmitente Then
                Return False
            ElseIf Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then
                Return False
            ElseIf Not .CdTipoCTe = Me.CdTipoCTe Then
                Return False
            ElseIf Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            ElseIf Not .NoCTe = Me.NoCTe Then
                Return False
            ElseIf Not .NoMDFe = Me.NoMDFe Then
                Return False
            Else
                Return True
            End If

        End With

    End Function

    Private Function _consultarIdentificadorCteMDFe(ByRef dal As ICteMDFeDAL) As Integer

        ' Delegates to the given DAL, passing only the shared BancoDeDados.
        Return dal._consultarIdentificador(BDados)

    End Function

    Private Sub _validar()

        Dim icteMDFeDAL As ICteMDFeDAL = FabricaDeDados.FabricarCteMDFeDAL()

        ' Errors are collected here and raised together in one ErroValidacaoException at the end.
        Dim listaDeErros As New Generic.List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        If IcSincronizando Then
            Exit Sub
        End If

        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
            Dim noCheckSumBanco As Integer

            ' The checksum stored for this key must equal the one held by the object. Example: if
            ' the object was loaded with NoCheckSum 5 and the DAL now reports 6, then 6 differs
            ' from 5 and the update is rejected.
            noCheckSumBanco = icteMDFeDAL._obterNoCheckSum(BDados, CdPessoaEmitente, CdPessoaUsuaria, CdTipoCTe, NoCTe, NoMDFe)

            If Not noCheckSumBanco = NoCheckSum Then
                listaDeErros.Add(New ExceptionValidacaoVO("CdCteMDFe", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If

        End If

        If existeErro Then

            ' The message names only NoMDFe; the per-field details travel in listaDeErros.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", NoMDFe.ToString), Nothing, listaDeErros)

        End If

    End Sub

End Class
