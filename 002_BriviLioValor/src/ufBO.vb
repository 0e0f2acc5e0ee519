''' <summary>
''' Represents one UF record keyed by CdUF and moves it between memory and storage through the DAL
''' from FabricaDeDados. _consultar reads the first matching row into the properties and clears the
''' dirty flag. _salvar chooses _incluir or _alterar from NoEdicaoObjeto or from an existence check.
''' Both writes run _validar, which requires a nonzero CdUF and, in Alterar mode, a checksum
''' matching the stored one. _alterar writes only when a clone re-read from storage differs from
''' this object.
''' </summary>
Public Class UFBO
    Private _cdUF As Int32
    Private _cdUfIBGE As Int32
    Private _dsPerfilPAF As String
    Private _dsSiglaUF As String
    Private _icSincronizado As Boolean
    Private _nmUF As String
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag raised by the six data setters on an actual change and cleared by _consultar;
    ''' FoiAtualizado exposes it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Private _idConexaoCarregada As Integer


    ''' <summary>
    ''' Friend constructor; the handle given here is passed to every DAL call and to clones.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Public Property CdUF() As Int32
        Get
            Return Me._cdUF
        End Get
        Set(ByVal value As Int32)
            ' The setter assigns and raises the dirty flag only on a real change, so writing back
            ' the current value leaves FoiAtualizado as it was.
            If Me._cdUF <> value Then
                Me._cdUF = value

                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdUfIBGE() As Int32
        Get
            Return Me._cdUfIBGE
        End Get
        Set(ByVal value As Int32)
            If Me._cdUfIBGE <> value Then
                Me._cdUfIBGE = value

                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsPerfilPAF() As String
        Get
            Return Me._dsPerfilPAF
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so replacing Nothing
            ' with an empty string does not mark the object as changed.
            If Me._dsPerfilPAF <> value Then
                Me._dsPerfilPAF = value

                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSiglaUF() As String
        Get
            Return Me._dsSiglaUF
        End Get
        Set(ByVal value As String)
            If Me._dsSiglaUF <> value Then
                Me._dsSiglaUF = value

                Me._icFoiAtualizado = True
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

                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmUF() As String
        Get
            Return Me._nmUF
        End Get
        Set(ByVal value As String)
            If Me._nmUF <> value Then
                Me._nmUF = value

                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Int32
        Get
            Return Me._noCheckSum
        End Get
        Set(ByVal value As Int32)
            ' Set without the change test, so checksum updates never raise the dirty flag.
            Me._noCheckSum = value
        End Set
    End Property

    ''' <summary>
    ''' AVISO: Esta propriedade é apenas para uso interno do VALOR.
    ''' </summary>
    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return Me._noEdicaoObjeto
        End Get
        Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' AVISO: Esta propriedade é apenas para uso interno do VALOR.
    ''' </summary>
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
    ''' A função Limpar permite voltar os valores dos atributos do objeto ao seus valores padrão. 
    ''' </summary>
    Public Sub Limpar()
        ' Resets fields directly, bypassing the setters, so FoiAtualizado keeps its previous
        ' result and the edit mode, sync flag and handle are kept.
        Me._cdUF = 0
        Me._cdUfIBGE = 0
        Me._dsPerfilPAF = String.Empty
        Me._dsSiglaUF = String.Empty
        Me._icSincronizado = False
        Me._nmUF = String.Empty
        Me._noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' CdUF is the only key; zero is rejected here before any database call.
        If Me.CdUF = 0 Then
            Throw New Exception("Erro na consulta da UF, não foi informado o código para pesquisa")
        End If

        Dim iUFDAL As IUFDAL
        iUFDAL = FabricaDeDados.FabricarUFDAL()

        Dim dtbLeitor As System.Data.Common.DbDataReader = Nothing

        Try
            ' Only CdUF drives this lookup; the remaining arguments are passed as 0 and empty
            ' strings.
            dtbLeitor = iUFDAL._consultar(Me.BDados, Me.CdUF, 0, "", "")
            ' First row only; if none matches, the properties stay as they were but the flag is
            ' still cleared.
            If dtbLeitor.Read() Then
                ' DBNull columns become 0, String.Empty or False instead of being converted.
                If dtbLeitor("Cd_UF") IsNot System.DBNull.Value Then
                    Me.CdUF = dtbLeitor("Cd_UF")
                Else
                    Me.CdUF = 0
                End If

                If dtbLeitor("Cd_UfIBGE") IsNot System.DBNull.Value Then
                    Me.CdUfIBGE = dtbLeitor("Cd_UfIBGE")
                Else
                    Me.CdUfIBGE = 0
                End If

                If dtbLeitor("Ds_PerfilPAF") IsNot System.DBNull.Value Then
                    Me.DsPerfilPAF = dtbLeitor("Ds_PerfilPAF")
                Else
                    Me.DsPerfilPAF = String.Empty
                End If

                If dtbLeitor("Ds_SiglaUF") IsNot System.DBNull.Value Then
                    Me.DsSiglaUF = dtbLeitor("Ds_SiglaUF")
                Else
                    Me.DsSiglaUF = String.Empty
                End If

                If dtbLeitor("Ic_Sincronizado") IsNot System.DBNull.Value Then
                    Me.IcSincronizado = dtbLeitor("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If

                If dtbLeitor("Nm_UF") IsNot System.DBNull.Value Then
                    Me.NmUF = dtbLeitor("Nm_UF")
                Else
                    Me.NmUF = String.Empty
                End If

                If dtbLeitor("No_CheckSum") IsNot System.DBNull.Value Then
                    Me.NoCheckSum = dtbLeitor("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Cleared after the setters above have raised it, so a freshly loaded UF reports no
            ' edits.
            Me._icFoiAtualizado = False

        Catch ex As Exception
            Throw ex

        Finally
            ' The Finally block closes the reader even when reading a column throws.
            If dtbLeitor IsNot Nothing Then dtbLeitor.Close()

        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' The explicit modes go straight to the matching write; any other mode is decided by
            ' whether CdUF already exists.
            If Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                Dim iUFDAL As IUFDAL
                iUFDAL = FabricaDeDados.FabricarUFDAL()

                ' Upsert on CdUF: update when the row exists, insert otherwise. The checksum test
                ' in _validar is skipped on this route because the mode is not Alterar, but the
                ' CdUF check still applies.
                If iUFDAL._existe(Me.BDados, Me.CdUF) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Int32
        Try
            Dim iUFDAL As IUFDAL
            iUFDAL = FabricaDeDados.FabricarUFDAL()

            ' _validar throws here when CdUF is 0, so no insert is attempted without a key.
            Me._validar()

            iUFDAL._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            ' Validation precedes the read-back comparison, so a stale checksum or a zero CdUF
            ' aborts before the extra query.
            Me._validar()

            Dim iUFDAL As IUFDAL
            iUFDAL = FabricaDeDados.FabricarUFDAL()

            ' No DAL update is issued when the stored row already matches this object.
            If Me._registroFoiAlterado() Then
                iUFDAL._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim iUFDAL As IUFDAL
            iUFDAL = FabricaDeDados.FabricarUFDAL()

            ' Removes by CdUF without running validation.
            iUFDAL._excluir(Me.BDados, Me.CdUF)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone keeps this object's key and handle, then _consultar replaces its fields with
        ' the stored values.
        Dim objUFBO As UFBO = Me._clonarObjeto()
        objUFBO._consultar()

        ' Example: NmUF was edited in memory while the stored row still has the old name, so the
        ' reloaded clone differs and True is returned, letting the update run. With no matching
        ' row the clone keeps the copied values and the result is False.
        Return Not Me._objetoEIgual(objUFBO)
    End Function

    Friend Function _clonarObjeto() As UFBO
        ' Copies the six data fields; NoCheckSum and the edit mode stay at their defaults on the
        ' copy.
        Dim objUFBO As New UFBO(Me.BDados)
        With objUFBO
            .CdUF = Me.CdUF
            .CdUfIBGE = Me.CdUfIBGE
            .DsPerfilPAF = Me.DsPerfilPAF
            .DsSiglaUF = Me.DsSiglaUF
            .IcSincronizado = Me.IcSincronizado
            .NmUF = Me.NmUF

        End With

        Return objUFBO
    End Function

    ''' <summary>
    ''' Compares the same six fields that _clonarObjeto copies; NoCheckSum is not part of equality.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal UFBO As UFBO) As Boolean
        With UFBO
            If .CdUF <> Me.CdUF Then Return False
            If .CdUfIBGE <> Me.CdUfIBGE Then Return False
            If .DsPerfilPAF <> Me.DsPerfilPAF Then Return False
            If .DsSiglaUF <> Me.DsSiglaUF Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NmUF <> Me.NmUF Then Return False

        End With

        Return True
    End Function

    Private Function _consultarIdentificadorUF(ByRef dal As IUFDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim iUFDAL As IUFDAL
        iUFDAL = FabricaDeDados.FabricarUFDAL()

        Dim listValidacao As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False

        ' During synchronisation every rule, including the CdUF requirement, is skipped.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        ' Concurrency test for updates: a loaded NoCheckSum of 3 against a stored 4 adds a CdUF
        ' error and the update is refused.
        If Me.NoEdicaoObjeto = Valor.Comum.Enumerador.TipoEdicao.Alterar Then
            'Erro quando o registro não está com o no_checksum atualizado
            If iUFDAL._obterNoCheckSum(Me.BDados, Me.CdUF) <> Me.NoCheckSum Then
                listValidacao.Add(New ExceptionValidacaoVO("CdUF", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If

        End If

        ' Checked after the checksum test so both problems can be reported together. With CdUF 0
        ' in Alterar mode, the checksum lookup also runs with key 0.
        If Me.CdUF = 0 Then
            listValidacao.Add(New ExceptionValidacaoVO("CdUF", "Obrigatório"))
            existeErro = True
        End If

        If existeErro Then
            ' A single ErroValidacaoException carries every collected entry, with the CdUF value
            ' in its message.
            Throw New ErroValidacaoException(String.Format("Erro na validação da UF {0}", Me.CdUF.ToString), Nothing, listValidacao)
        End If
    End Sub

End Class
