Option Explicit On
'-----------------------------------------------------------------------------------------------
' EXTREMAMENTE IMPORTANTE:
' AO EDITAR ESTE CÓDIGO ATENTE AOS COMENTÁRIOS DA PRÓPRIA CLASSE PARA IDENTIFICAR QUANDO
' DEVERÁ SER ALTERADA OU NÃO NA EDIÇÃO DO PROGRAMA. ESTE CÓDIGO NUNCA DEVE SER EXCLUIDO DO PROGRAMA
'-----------------------------------------------------------------------------------------------
Imports System.Data.Common

Partial Public Class CertificadoBO

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna Cd_PessoaUsuaria na instância _MinhaCertificadoBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _cdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria() As Integer
        '-- Recupera o valor da propriedade privada _cdPessoaUsuaria
        Get
            Return _cdPessoaUsuaria
        End Get
        '-- Atribui o valor a propriedade privada _cdPessoaUsuaria
        Set(ByVal valor As Integer)
            ' The flag is raised only when the value actually differs, so assigning the same value
            ' again does not mark the record as edited.
            If _cdPessoaUsuaria <> valor Then
                _cdPessoaUsuaria = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna Ds_Certificado na instância _MinhaCertificadoBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _dsCertificado As String
    Public Property DsCertificado() As String
        '-- Recupera o valor da propriedade privada _dsCertificado como uma string
        Get
            Return _dsCertificado
        End Get
        '-- Atribui o valor a propriedade privada _dsCertificado
        Set(ByVal valor As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so switching between
            ' them does not raise the flag.
            If _dsCertificado <> valor Then
                _dsCertificado = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna Ds_Token1 na instância _MinhaCertificadoBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _dsToken1 As String
    Public Property DsToken1() As String
        '-- Recupera o valor da propriedade privada _dsToken1 como uma string
        Get
            Return _dsToken1
        End Get
        '-- Atribui o valor a propriedade privada _dsToken1
        Set(ByVal valor As String)
            If _dsToken1 <> valor Then
                _dsToken1 = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna Ds_Token2 na instância _MinhaCertificadoBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _dsToken2 As String
    Public Property DsToken2() As String
        '-- Recupera o valor da propriedade privada _dsToken2 como uma string
        Get
            Return _dsToken2
        End Get
        '-- Atribui o valor a propriedade privada _dsToken2
        Set(ByVal valor As String)
            If _dsToken2 <> valor Then
                _dsToken2 = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna No_VersaoTLS na instância _MinhaCertificadoBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _noVersaoTLS As Integer
    Public Property NoVersaoTLS() As Integer
        '-- Recupera o valor da propriedade privada _noVersaoTLS
        Get
            Return _noVersaoTLS
        End Get
        '-- Atribui o valor a propriedade privada _noVersaoTLS
        Set(ByVal valor As Integer)
            If _noVersaoTLS <> valor Then
                _noVersaoTLS = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna Ic_Sincronizado na instância _MinhaCertificadoBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _icSincronizado As Boolean
    Public Property IcSincronizado() As Boolean
        '-- Recupera o valor da propriedade privada _icSincronizado
        Get
            Return _icSincronizado
        End Get
        '-- Atribui o valor a propriedade privada _icSincronizado
        Set(ByVal valor As Boolean)
            If _icSincronizado <> valor Then
                _icSincronizado = valor
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna No_CheckSum na instância _MinhaCertificadoBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _noCheckSum As Integer
    Public Property NoCheckSum() As Integer
        '-- Recupera o valor da propriedade privada _noCheckSum
        Get
            Return _noCheckSum
        End Get
        '-- Atribui o valor a propriedade privada _noCheckSum
        Set(ByVal valor As Integer)
            ' Never raises _icFoiAtualizado. It holds the value read from the database so _validar
            ' can compare it.
            _noCheckSum = valor
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'USE este método para atribuir o valor da coluna tipo edição na instância _minhaCertificadoBO
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        '-- Recupera o valor da propriedade privada _noEdicaoObjeto
        Get
            Return _noEdicaoObjeto
        End Get
        '-- Atribui o valor a propriedade privada _noEdicaoObjeto
        Set(ByVal valor As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            ' Chooses the path taken by _salvar. The checksum check in _validar runs only when
            ' this is Alterar.
            _noEdicaoObjeto = valor
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Se esta variavel estiver True, o objeto esta sendo atualizado pela sincronização,
    'então não deverá verificar a questão da validação, pois esta
    'verificação é realizada no momento da sincronização
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        '-- Recupera o valor da propriedade privada _icSincronizando
        Get
            Return _icSincronizando
        End Get
        '-- Atribui o valor a propriedade privada _icSincronizando
        Set(ByVal valor As Boolean)
            ' While True, _validar returns before any check, so a save cannot fail on a stale
            ' checksum.
            _icSincronizando = valor
        End Set
    End Property

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Esta variável contém a conexão com o banco de dados atual
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private _conexao As DbConnection
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para consultar a tabela Certificado no banco de dados
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Sub _consultar()

        '-- Valida as colunas chaves informadas 
        If _cdPessoaUsuaria = Nothing OrElse _dsCertificado = String.Empty Then
            ' The key has two parts, and both are required. A user code of 0 equals Nothing, and a
            ' Nothing certificate equals String.Empty, so either one throws.
            Throw (New Exception("Erro na consulta da Certificado, não foi informado o código para pesquisa"))
        End If

        Dim objCertificadoDAL As ICertificadoDAL = FabricaDeDados.FabricarCertificadoDAL()
        Dim dr As DbDataReader = Nothing

        Try

            ' Looks up the row by the composite key: user code plus certificate text.
            dr = objCertificadoDAL._consultar(Me.BDados, Me._cdPessoaUsuaria, Me._dsCertificado)

            ' Only the first row is read, and No_VersaoTLS is not read from it, so NoVersaoTLS
            ' keeps its current value. With no row, every field stays unchanged.
            If dr.Read() Then

                If Not dr.Item("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                    Me.CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria"))
                Else
                    Me.CdPessoaUsuaria = 0
                End If

                If Not dr.Item("Ds_Certificado") Is System.DBNull.Value Then
                    Me.DsCertificado = CStr(dr.Item("Ds_Certificado"))
                Else
                    Me.DsCertificado = String.Empty
                End If

                If Not dr.Item("Ds_Token1") Is System.DBNull.Value Then
                    Me.DsToken1 = CStr(dr.Item("Ds_Token1"))
                Else
                    Me.DsToken1 = String.Empty
                End If

                If Not dr.Item("Ds_Token2") Is System.DBNull.Value Then
                    Me.DsToken2 = CStr(dr.Item("Ds_Token2"))
                Else
                    Me.DsToken2 = String.Empty
                End If

                If Not dr.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                    Me.IcSincronizado = CBool(dr.Item("Ic_Sincronizado"))
                Else
                    Me.IcSincronizado = False
                End If

                ' Keeps the checksum as read, for the stale-record check in _validar. A null
                ' checksum is stored as 0.
                If Not dr.Item("No_CheckSum") Is System.DBNull.Value Then
                    Me.NoCheckSum = CInt(dr.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' Cleared after loading so the values just read do not count as user edits. This also
            ' happens when no row was found.
            Me._icFoiAtualizado = False

        Catch ex As Exception
            Throw (ex)
        Finally
            ' Closes the reader whether the read succeeded or threw. dr is still Nothing if the
            ' data layer failed before returning it.
            If (Not dr Is Nothing) Then
                dr.Close()
            End If
        End Try


    End Sub
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para salvar os dados da instância CertificadoBO no banco de dados
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Sub _salvar()

        Try
            ' Incluir inserts and Alterar updates. Any other mode checks whether the composite key
            ' exists and picks one, with no checksum check.
            If Me._noEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me._noEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                If FabricaDeDados.FabricarCertificadoDAL()._existe(Me.BDados, Me.CdPessoaUsuaria, Me.DsCertificado) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw (ex)
        End Try

    End Sub

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para incluir a tabela Certificado no banco de dados 
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Function _incluir() As Integer

        Try

            Dim objDAL As ICertificadoDAL = FabricaDeDados.FabricarCertificadoDAL()

            ' Raises an error only in Alterar mode with a differing checksum, so a normal insert
            ' passes.
            _validar()

            objDAL._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para alterar a tabela Certificado no banco de dados 
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Function _alterar()

        Try

            ' Checked first, so a stale checksum throws before the row is reloaded for comparison.
            _validar()

            Dim objDAL As ICertificadoDAL = FabricaDeDados.FabricarCertificadoDAL()

            ' The update is sent only when the stored row differs in the fields _objetoEIgual
            ' compares.
            If _registroFoiAlterado() Then
                objDAL._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para excluir a tabela Certificado no banco de dados 
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Sub _excluir()

        Try

            Dim objCertificadoDAL As ICertificadoDAL = FabricaDeDados.FabricarCertificadoDAL()
            ' Deletes by the composite key. Neither the checksum nor IcSincronizando is checked.
            objCertificadoDAL._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.DsCertificado)


        Catch ex As Exception
            Throw (ex)
        End Try

    End Sub

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para verificar se o registro foi alterado em relação ao banco de dados 
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Function _registroFoiAlterado() As Boolean

        ' The clone carries both key parts for the reload. If no row is found, the clone keeps the
        ' copied values and this returns False.
        Dim objCertificadoBO As CertificadoBO = _clonarObjeto()
        objCertificadoBO._consultar()
        Return Not (_objetoEIgual(objCertificadoBO))

    End Function
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para Clonar os dados da instância CertificadoBO para outra instância 
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Function _clonarObjeto() As CertificadoBO

        Dim objCertificadoBO As CertificadoBO

        objCertificadoBO = New CertificadoBO(Me.BDados)
        With objCertificadoBO

            ' NoVersaoTLS, the checksum and the edit mode are not copied. They stay at their
            ' defaults in the clone.
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DsCertificado = Me.DsCertificado
            .DsToken1 = Me.DsToken1
            .DsToken2 = Me.DsToken2
            .IcSincronizado = Me.IcSincronizado
        End With

        Return objCertificadoBO

    End Function
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para comparar os dados da instância CertificadoBO com outra instância 
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Friend Function _objetoEIgual(ByVal CertificadoBO As CertificadoBO) As Boolean

        With CertificadoBO
            ' Only these five fields decide equality. A difference only in NoVersaoTLS or
            ' NoCheckSum counts as equal, so no update is sent for it.
            If (.CdPessoaUsuaria <> Me.CdPessoaUsuaria) Then
                Return False
            ElseIf (.DsCertificado <> Me.DsCertificado) Then
                Return False
            ElseIf (.DsToken1 <> Me.DsToken1) Then
                Return False
            ElseIf (.DsToken2 <> Me.DsToken2) Then
                Return False
            ElseIf (.IcSincronizado <> Me.IcSincronizado) Then
                Return False
            Else
                Return True
            End If
        End With

    End Function
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para consultar o próximo : identitificador
    'Auto NUMERACAO, está função não deve conter verificação de CHECKSUM
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private Function _consultarIdentificadorCertificado(ByRef dal As ICertificadoDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    'Use este método para validar se o registro não está desatualizado em relação ao banco de dados
    '-----------------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub _validar()
        Dim _iCertificadoDAL = FabricaDeDados.FabricarCertificadoDAL()
        Dim _lExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim _icErro As Boolean = False
        ' Synchronization is validated elsewhere, so nothing below runs and no error can be
        ' raised.
        If IcSincronizando Then
            Return
        End If
        If _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' Compares the stored checksum, looked up by the composite key, with the one read by
            ' _consultar. Example: read as 1234 and stored now as 5678 means the update is refused
            ' with an error for "CdCertificado".
            Dim _noCheckSumBanco As Integer = _iCertificadoDAL._obterNoCheckSum(Me.BDados, Me.CdPessoaUsuaria, Me.DsCertificado)
            If (_noCheckSumBanco <> Me._noCheckSum) Then
                _lExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdCertificado", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _icErro = True
            End If
        End If
        If _icErro Then
            ' Thrown once after every check. The message shows only the user code, not the
            ' certificate.
            Throw (New ErroValidacaoException(String.Format("Erro na validação da {0}", Me._cdPessoaUsuaria.ToString), Nothing, _lExceptionValidacaoVO))
        End If
    End Sub

End Class
