''' <summary>
''' Holds one ParametroSpedPisCofinsCfop row, keyed by the pair CdCfop and CdPessoaUsuaria, and
''' persists it through the DAL obtained from FabricaDeDados, passing the BancoDeDados held in
''' BDados to each DAL call. Property setters raise a shared dirty flag, which _consultar clears
''' after loading a row. _salvar routes to _incluir or _alterar by NoEdicaoObjeto, and asks the DAL
''' whether the key pair exists when the mode is neither. Both paths first run _validar, which
''' compares NoCheckSum with the stored value in Alterar mode unless IcSincronizando is set.
''' _alterar writes only when _registroFoiAlterado finds that a copy reloaded from the database
''' differs in the compared fields.
''' </summary>
Public Class ParametroSpedPisCofinsCfopBO

#Region "Objetos de Acesso a Dados "

    Private _conexao As System.Data.Common.DbConnection

#End Region

#Region " Propriedades "

#Region "Campos da tabela"

    Private _cdCfop As Integer

    ''' <summary>
    ''' Propriedade que representa Cd_Cfop da tabela ParametroSpedPisCofinsCfop.
    ''' </summary>
    Public Property CdCfop() As Integer
        Get
            CdCfop = Me._cdCfop
        End Get
        Set(ByVal Valor As Integer)
            ' The dirty flag is raised only on a real change, so assigning the same code again
            ' leaves FoiAtualizado as it was.
            If Me._cdCfop <> Valor Then
                Me._cdCfop = Valor
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdPessoaUsuaria As Integer

    ''' <summary>
    ''' Propriedade que representa Cd_PessoaUsuaria da tabela ParametroSpedPisCofinsCfop.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            CdPessoaUsuaria = Me._cdPessoaUsuaria
        End Get
        Set(ByVal Valor As Integer)
            If Me._cdPessoaUsuaria <> Valor Then
                Me._cdPessoaUsuaria = Valor
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _dsIdentificacaoContaContabil As String

    ''' <summary>
    ''' Propriedade que representa Ds_IdentificacaoContaContabil da tabela ParametroSpedPisCofinsCfop.
    ''' </summary>
    Public Property DsIdentificacaoContaContabil() As String
        Get
            DsIdentificacaoContaContabil = Me._dsIdentificacaoContaContabil
        End Get
        Set(ByVal Valor As String)
            ' VB string comparison treats Nothing and an empty string as equal, so setting ""
            ' while the field still holds Nothing does not mark the object as updated.
            If Me._dsIdentificacaoContaContabil <> Valor Then
                Me._dsIdentificacaoContaContabil = Valor
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _nmContaContabil As String

    Public Property NmContaContabil() As String
        Get
            NmContaContabil = Me._nmContaContabil
        End Get
        Set(ByVal Valor As String)
            If Me._nmContaContabil <> Valor Then
                Me._nmContaContabil = Valor
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _icSincronizado As Boolean

    ''' <summary>
    ''' Propriedade que representa Ic_Sincronizado da tabela ParametroSpedPisCofinsCfop.
    ''' </summary>
    Public Property IcSincronizado() As Boolean
        Get
            IcSincronizado = Me._icSincronizado
        End Get
        Set(ByVal Valor As Boolean)
            If Me._icSincronizado <> Valor Then
                Me._icSincronizado = Valor
                Me._icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _noCheckSum As Integer

    ''' <summary>
    ''' Propriedade que representa No_CheckSum da tabela ParametroSpedPisCofinsCfop.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            NoCheckSum = Me._noCheckSum
        End Get
        Set(ByVal Valor As Integer)
            ' Unlike the table fields, NoCheckSum is stored without raising the dirty flag, so
            ' loading or copying the checksum never counts as an edit.
            Me._noCheckSum = Valor
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Chooses the path taken by _salvar, and only the Alterar value makes _validar perform the
    ''' checksum comparison.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            NoEdicaoObjeto = Me._noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            Me._noEdicaoObjeto = value
        End Set
    End Property

    ''' <summary>
    ''' When True, _validar returns at once and skips every check, including the checksum
    ''' comparison.
    ''' </summary>
    Private _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        Get
            Return Me._icSincronizando
        End Get
        Set(ByVal value As Boolean)
            Me._icSincronizando = value
        End Set
    End Property

    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            BDados = Me._BDados
        End Get
    End Property

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Instances can only be created inside this assembly, and each one is bound to the
    ''' BancoDeDados that is later passed to every DAL call.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Writes the backing fields directly and bypasses the setters, so FoiAtualizado keeps its
    ''' previous value; assigning Nothing to a Boolean field yields False.
    ''' </summary>
    Public Sub Limpar()
        Me._cdCfop = 0
        Me._cdPessoaUsuaria = 0
        Me._dsIdentificacaoContaContabil = String.Empty
        Me._nmContaContabil = String.Empty
        Me._icSincronizado = Nothing
        Me._noCheckSum = 0
    End Sub

    ''' <summary>
    ''' Set by any setter that changes a table field other than NoCheckSum, and cleared only at the
    ''' end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Public Function FoiAtualizado() As Boolean
        FoiAtualizado = Me._icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

#End Region

#Region "Métodos Friend"

#Region "1Consultar - Montar"

    Friend Sub _consultar()
        ' Proceeds only when CdCfop and CdPessoaUsuaria are both nonzero and
        ' DsIdentificacaoContaContabil is not empty. For example, CdCfop 12 with CdPessoaUsuaria 3
        ' and an empty description still throws, even though only the two codes are sent to the
        ' DAL.
        If Not (CdCfop <> 0 AndAlso CdPessoaUsuaria <> 0) OrElse DsIdentificacaoContaContabil = String.Empty Then
            Throw New System.Exception("Erro na consulta da ParametroSpedPisCofinsCfop, não foi informado o código para pesquisa")
        End If

        Dim Dal As IParametroSpedPisCofinsCfopDAL = FabricaDeDados.FabricarParametroSpedPisCofinsCfopDAL
        Dim Reader As System.Data.Common.DbDataReader = Nothing
        Try
            Reader = Dal._consultar(Me.BDados, Me.CdCfop, Me.CdPessoaUsuaria)
            ' Only the first row is read. When no row matches, the properties keep the values they
            ' already had, and the dirty flag is still cleared afterwards.
            If (Reader.Read) Then
                'Alimenta a parte
                If Not Reader.Item("Cd_Cfop") Is System.DBNull.Value Then
                    Me.CdCfop = Reader.Item("Cd_Cfop")
                Else
                    Me.CdCfop = 0
                End If
                If Not Reader.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                    Me.CdPessoaUsuaria = Reader.Item("Cd_PessoaUsuaria")
                Else
                    Me.CdPessoaUsuaria = 0
                End If
                If Not Reader.Item("Nm_ContaContabil") Is System.DBNull.Value Then
                    Me.NmContaContabil = Reader.Item("Nm_ContaContabil")
                Else
                    Me.NmContaContabil = String.Empty
                End If
                If Not Reader.Item("Ds_IdentificacaoContaContabil") Is System.DBNull.Value Then
                    Me.DsIdentificacaoContaContabil = Reader.Item("Ds_IdentificacaoContaContabil")
                Else
                    Me.DsIdentificacaoContaContabil = String.Empty
                End If
                If Not Reader.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                    Me.IcSincronizado = Reader.Item("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = False
                End If
                If Not Reader.Item("No_CheckSum") Is System.DBNull.Value Then
                    Me.NoCheckSum = Reader.Item("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Cleared here so that values loaded through the setters do not count as edits made by
            ' the caller.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on success and on error; Reader stays Nothing if the DAL call
            ' throws before returning one.
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try
    End Sub

#End Region

#Region "2Salvar"

    Friend Sub _salvar()
        Try
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                Call Me._incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                Call Me._alterar()
            Else
                ' With a mode other than Incluir or Alterar, whether the key pair exists in the
                ' database decides between update and insert. NoEdicaoObjeto is not Alterar in
                ' this branch, so _validar skips the checksum comparison on either path.
                Dim dal As IParametroSpedPisCofinsCfopDAL = FabricaDeDados.FabricarParametroSpedPisCofinsCfopDAL
                If dal._existe(Me.BDados, Me.CdCfop, Me.CdPessoaUsuaria) Then
                    Call Me._alterar()
                Else
                    Call Me._incluir()

                End If
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "3Incluir"

    Friend Function _incluir() As Integer
        Try
            Dim dal As IParametroSpedPisCofinsCfopDAL = FabricaDeDados.FabricarParametroSpedPisCofinsCfopDAL
            ' Validation runs before the insert, so a validation error leaves the database
            ' untouched.
            Me._validar()
            dal._incluir(Me.BDados, Me)

        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "4Alterar - Refinanciar"

    Friend Function _alterar()
        Try
            Me._validar()
            Dim dal As IParametroSpedPisCofinsCfopDAL = FabricaDeDados.FabricarParametroSpedPisCofinsCfopDAL
            ' The update is sent only when the stored row differs in CdCfop, CdPessoaUsuaria,
            ' DsIdentificacaoContaContabil or IcSincronizado, which are the fields _objetoEIgual
            ' compares.
            If Me._registroFoiAlterado Then
                dal._alterar(Me.BDados, Me)
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "5Excluir"

    Friend Sub _excluir()
        Try
            Dim Dal As IParametroSpedPisCofinsCfopDAL = FabricaDeDados.FabricarParametroSpedPisCofinsCfopDAL
            Dal._excluir(Me.BDados, Me.CdCfop, Me.CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region " Registro Foi Alterado "

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone carries the key pair and the description, so its own _consultar passes the key
        ' check and then overwrites the clone with the stored row. If no row is found, the clone
        ' keeps this object's values, the comparison is equal and the method returns False.
        Dim ParametroSpedPisCofinsCfopBOOriginal As ParametroSpedPisCofinsCfopBO = Me._clonarObjeto
        ParametroSpedPisCofinsCfopBOOriginal._consultar()

        Return Not Me._objetoEIgual(ParametroSpedPisCofinsCfopBOOriginal)
    End Function

#End Region

#Region "Clonar"

    ''' <summary>
    ''' Copies four fields; NmContaContabil and NoCheckSum stay at their defaults on the new
    ''' instance until _consultar fills them.
    ''' </summary>
    Friend Function _clonarObjeto() As ParametroSpedPisCofinsCfopBO
        Dim ParametroSpedPisCofinsCfop As New ParametroSpedPisCofinsCfopBO(Me.BDados)
        With ParametroSpedPisCofinsCfop
            .CdCfop = Me.CdCfop
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsIdentificacaoContaContabil = Me.DsIdentificacaoContaContabil
            .IcSincronizado = Me.IcSincronizado
        End With
        Return ParametroSpedPisCofinsCfop
    End Function

#End Region

#Region "Objeto é igual"

    ''' <summary>
    ''' Compares field by field and returns False at the first difference; the string field uses VB
    ''' comparison, so Nothing and an empty string match.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ParametroSpedPisCofinsCfopBO As ParametroSpedPisCofinsCfopBO) As Boolean
        With ParametroSpedPisCofinsCfopBO
            If .CdCfop <> Me.CdCfop Then
                Return False
            ElseIf .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .DsIdentificacaoContaContabil <> Me.DsIdentificacaoContaContabil Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            End If
            Return True
        End With
    End Function

#End Region

#End Region

#Region "Métodos Privados"

#Region "Consultar Identificador"

    Private Function _consultarIdentificadorParametroSpedPisCofinsCfop(ByRef dal As IParametroSpedPisCofinsCfopDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

#End Region

#Region "Validações de Negócio"

    Private Sub _validar()
        Dim dal As IParametroSpedPisCofinsCfopDAL = FabricaDeDados.FabricarParametroSpedPisCofinsCfopDAL
        Dim ListaException As New System.Collections.Generic.List(Of ExceptionValidacaoVO)
        Dim ContemErro As Boolean = False
        ' Returns before any check while synchronising, so a stale checksum blocks neither insert
        ' nor update on that path.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' Optimistic concurrency check: the NoCheckSum loaded by _consultar must equal the
            ' value now stored. For example, loaded 7 and stored 8 means the row was written in
            ' between, and the error asks for a fresh query before changing it.
            Dim No_CheckSumBanco As Integer = dal._obterNoCheckSum(Me.BDados, Me.CdCfop, Me.CdPessoaUsuaria)
            If No_CheckSumBanco <> Me.NoCheckSum Then
                ListaException.Add(New ExceptionValidacaoVO("CdParametroSpedPisCofinsCfop", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                ContemErro = True
            End If
        End If

        If ContemErro Then
            ' All collected ExceptionValidacaoVO items travel inside ErroValidacaoException, and
            ' the message embeds CdPessoaUsuaria.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString), Nothing, ListaException)
        End If
    End Sub

#End Region

#End Region

End Class
