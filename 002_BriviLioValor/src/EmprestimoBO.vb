' Holds one loan record in memory and reads, saves and deletes it through a data-access object
' obtained from FabricaDeDados, always keyed by the pair CdEmprestimo and CdPessoaUsuaria. Most
' property setters raise a shared dirty flag when a value really changes, and _consultar clears
' that flag after loading a row. _salvar picks between _incluir and _alterar from the edit mode,
' or from an existence check when the mode is neither. Both paths run _validar before writing.
' _alterar also reloads a copy of the stored row and skips the write when nothing differs.
Imports BriviLio.Valor.Comum
Public Class EmprestimoBO
#Region " Atributos privados "
	''' <summary>
	''' Dirty flag shared by the change-tracking setters; only a value that differs from the stored
	''' field raises it, and only the end of _consultar lowers it again.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False
	Private _idConexaoCarregada As Integer
#End Region

#Region " Construtor "
        ''' <summary>
        ''' The caller's BancoDeDados becomes the connection used by every DAL call made by this
        ''' object and by clones it creates.
        ''' </summary>
        Friend Sub New(ByRef BDados As BancoDeDados)
            _BDados = BDados
        End Sub
#End Region

#Region " Declaração das Propriedades "
	Public Property CdAgencia As Integer
		Get
		    Return _cdAgencia
		End Get
        Set(value As Integer)
            ' Assigning the same value leaves _icFoiAtualizado untouched, so re-setting a property
            ' with its current value does not mark the object as changed; every tracked property
            ' below follows this pattern.
            If _cdAgencia <> value Then
                _cdAgencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _cdAgencia As Integer
	Public Property CdBanco As Integer
		Get
		    Return _cdBanco
		End Get
        Set(value As Integer)
            If _cdBanco <> value Then
                _cdBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _cdBanco As Integer
	Public Property CdConta As Integer
		Get
		    Return _cdConta
		End Get
        Set(value As Integer)
            If _cdConta <> value Then
                _cdConta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _cdConta As Integer
	Public Property CdContaAReceber As Integer
		Get
		    Return _cdContaAReceber
		End Get
        Set(value As Integer)
            If _cdContaAReceber <> value Then
                _cdContaAReceber = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _cdContaAReceber As Integer
	Public Property CdEmprestimo As Integer
		Get
		    Return _cdEmprestimo
		End Get
        Set(value As Integer)
            If _cdEmprestimo <> value Then
                _cdEmprestimo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _cdEmprestimo As Integer
	Public Property CdPessoa As Integer
		Get
		    Return _cdPessoa
		End Get
        Set(value As Integer)
            If _cdPessoa <> value Then
                _cdPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _cdPessoa As Integer
	Public Property CdPessoaUsuaria As Integer
		Get
		    Return _cdPessoaUsuaria
		End Get
        Set(value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _cdPessoaUsuaria As Integer
	Public Property DtEmprestimo As Date
		Get
		    Return _dtEmprestimo
		End Get
        Set(value As Date)
            ' Date comparison is by value, so setting DtEmprestimo to the value it already holds,
            ' including Date.MinValue, does not raise the flag.
            If _dtEmprestimo <> value Then
                _dtEmprestimo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _dtEmprestimo As Date
	Public Property DtVencimento As Date
		Get
		    Return _dtVencimento
		End Get
        Set(value As Date)
            If _dtVencimento <> value Then
                _dtVencimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _dtVencimento As Date
	Public Property IcSincronizado As Boolean
		Get
		    Return _icSincronizado
		End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _icSincronizado As Boolean
	Public Property NoContasAPagar As Integer
		Get
		    Return _noContasAPagar
		End Get
        Set(value As Integer)
            If _noContasAPagar <> value Then
                _noContasAPagar = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _noContasAPagar As Integer
	Public Property NoDestinoRecurso As Integer
		Get
		    Return _noDestinoRecurso
		End Get
        Set(value As Integer)
            If _noDestinoRecurso <> value Then
                _noDestinoRecurso = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _noDestinoRecurso As Integer
	Public Property NoLancamentoCaixaGeral As Integer
		Get
		    Return _noLancamentoCaixaGeral
		End Get
        Set(value As Integer)
            If _noLancamentoCaixaGeral <> value Then
                _noLancamentoCaixaGeral = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _noLancamentoCaixaGeral As Integer
	Public Property NoLanCcBancaria As Integer
		Get
		    Return _noLanCcBancaria
		End Get
        Set(value As Integer)
            If _noLanCcBancaria <> value Then
                _noLanCcBancaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _noLanCcBancaria As Integer
	Public Property NoOperacao As Integer
		Get
		    Return _noOperacao
		End Get
        Set(value As Integer)
            If _noOperacao <> value Then
                _noOperacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _noOperacao As Integer
	Public Property NoOrigemRecurso As Integer
		Get
		    Return _noOrigemRecurso
		End Get
        Set(value As Integer)
            If _noOrigemRecurso <> value Then
                _noOrigemRecurso = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _noOrigemRecurso As Integer
	Public Property VlEmprestimo As Decimal
		Get
		    Return _vlEmprestimo
		End Get
        Set(value As Decimal)
            If _vlEmprestimo <> value Then
                _vlEmprestimo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _vlEmprestimo As Decimal
	Public Property NmPessoa As String
		Get
		    Return _nmPessoa
		End Get
        Set(value As String)
            ' String "<>" here treats Nothing and String.Empty as equal, so switching between them
            ' does not mark the object as changed.
            If _nmPessoa <> value Then
                _nmPessoa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _nmPessoa As String
	Public Property DsOperacao As String
		Get
		    Return _dsOperacao
		End Get
        Set(value As String)
            If _dsOperacao <> value Then
                _dsOperacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _dsOperacao As String
	Public Property DsOrigemRecurso As String
		Get
		    Return _dsOrigemRecurso
		End Get
        Set(value As String)
            If _dsOrigemRecurso <> value Then
                _dsOrigemRecurso = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _dsOrigemRecurso As String
	Public Property DsDestinoRecurso As String
		Get
		    Return _dsDestinoRecurso
		End Get
        Set(value As String)
            If _dsDestinoRecurso <> value Then
                _dsDestinoRecurso = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
	     Private _dsDestinoRecurso As String
	Public Property NoCheckSum As Integer
		Get
		    Return _noCheckSum
		End Get
        Set(value As Integer)
        ' Unlike the data properties, NoCheckSum, NoEdicaoObjeto and IcSincronizando assign
        ' directly and never raise _icFoiAtualizado, so changing them alone does not make
        ' FoiAtualizado return True.
        _noCheckSum = value
        End Set
	End Property
     Private _noCheckSum As Integer
	Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
		Get
		    Return _noEdicaoObjeto
		End Get
        Set(value As Comum.Enumerador.TipoEdicao)
        ' Edit mode read by _salvar to choose insert or update, and by _validar to decide whether
        ' the checksum comparison runs.
        _noEdicaoObjeto = value
        End Set
	End Property
     Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
	Public Property IcSincronizando As Boolean
		Get
		    Return _icSincronizando
		End Get
        Set(value As Boolean)
        ' When True, _validar returns before any check, so both the checksum comparison and the
        ' required-key checks are skipped.
        _icSincronizando = value
        End Set
	End Property
     Private _icSincronizando As Boolean
#End Region
#Region " Declaração dos métodos status e get set da propriedade DataBase "
Private _BDados as BancoDeDados
        Public ReadOnly Property BDados As BancoDeDados
            Get
                Return _BDados
            End Get

        End Property
#End Region

#Region " METODOS "
#Region " Metodos Publicos "

		''' <summary>
		''' Limpa os valores das propriedades do objeto.
		''' </summary>
        Public Sub Limpar()
			' Fields are written directly instead of through the properties, so clearing neither
			' raises nor lowers _icFoiAtualizado; NoCheckSum, NoEdicaoObjeto, IcSincronizando and
			' BDados are also left as they were.
			Me._cdAgencia = 0
			Me._cdBanco = 0
			Me._cdConta = 0
			Me._cdContaAReceber = 0
			Me._cdEmprestimo = 0
			Me._cdPessoa = 0
			Me._cdPessoaUsuaria = 0
			Me._dtEmprestimo = Date.MinValue
			Me._dtVencimento = Date.MinValue
			Me._icSincronizado = False
			Me._noContasAPagar = 0
			Me._noDestinoRecurso = 0
			Me._noLancamentoCaixaGeral = 0
			Me._noLanCcBancaria = 0
			Me._noOperacao = 0
			Me._noOrigemRecurso = 0
			Me._vlEmprestimo = 0
			Me._nmPessoa = String.Empty
			Me._dsOperacao = String.Empty
			Me._dsOrigemRecurso = String.Empty
			Me._dsDestinoRecurso = String.Empty
        End Sub

		''' <summary>
		''' Serve para saber se uma propriedade foi ou não atualizada
		''' </summary>
        Public Function FoiAtualizado() As Boolean
            ' Returns True once any tracked property has changed since construction or since the
            ' last _consultar; Limpar does not reset it.
            Return _icFoiAtualizado
        End Function

		''' <summary>
		''' Serve para definir qual o Banco de dados está sendo utilizado no BO.
		''' </summary>
        Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
            ' Replaces the connection after construction; clones made by _clonarObjeto afterwards
            ' take this new value.
            _BDados = BDados
        End Sub
#End Region

#Region " Metodos Friends "

		Friend Sub _consultar()

            ' Both key parts are needed, because the DAL lookup filters on CdEmprestimo together
            ' with CdPessoaUsuaria; a zero in either aborts before any database access.
            If CdEmprestimo = 0 OrElse CdPessoaUsuaria = 0 Then
                Throw New Exception("Erro na consulta da Emprestimo, não foi informado o código para pesquisa")
            End If

            Dim EmprestimoDAL As IEmprestimoDAL
            EmprestimoDAL = FabricaDeDados.FabricarEmprestimoDAL
            Dim Leitor As Common.DbDataReader = Nothing

            Try
                ' Only the two key values carry real filters; the remaining arguments are passed
                ' as Date.MinValue, Nothing, an empty string or Constantes.CdInexistente.
                Leitor = EmprestimoDAL._consultar(BDados, Constantes.CdInexistente, Me.CdEmprestimo, Me.CdPessoaUsuaria, Date.MinValue, Date.MinValue, Date.MinValue, Date.MinValue, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "")
                ' Only the first row is read. If no row matches, every property keeps its previous
                ' value and the method still ends by clearing the dirty flag.
                If Leitor.Read Then

					If Leitor.Item("Cd_Agencia") IsNot DBNull.Value Then
                        ' The reader returns an Object that is converted implicitly to the
                        ' property type, so a column of a different type fails here at run time.
                        Me.CdAgencia = Leitor.Item("Cd_Agencia")
                    Else
                        ' Assigning Nothing to an Integer property stores 0, so a NULL column
                        ' cannot be told apart from a stored zero afterwards; NULL dates become
                        ' Date.MinValue and NULL booleans False in the same way.
                        Me.CdAgencia = Nothing
                    End If
					If Leitor.Item("Cd_Banco") IsNot DBNull.Value Then
                        Me.CdBanco = Leitor.Item("Cd_Banco")
                    Else
                        Me.CdBanco = Nothing
                    End If
					If Leitor.Item("Cd_Conta") IsNot DBNull.Value Then
                        Me.CdConta = Leitor.Item("Cd_Conta")
                    Else
                        Me.CdConta = Nothing
                    End If
					If Leitor.Item("Cd_ContaAReceber") IsNot DBNull.Value Then
                        Me.CdContaAReceber = Leitor.Item("Cd_ContaAReceber")
                    Else
                        Me.CdContaAReceber = Nothing
                    End If
					If Leitor.Item("Cd_Emprestimo") IsNot DBNull.Value Then
                        Me.CdEmprestimo = Leitor.Item("Cd_Emprestimo")
                    Else
                        Me.CdEmprestimo = Nothing
                    End If
					If Leitor.Item("Cd_Pessoa") IsNot DBNull.Value Then
                        Me.CdPessoa = Leitor.Item("Cd_Pessoa")
                    Else
                        Me.CdPessoa = Nothing
                    End If
					If Leitor.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        Me.CdPessoaUsuaria = Leitor.Item("Cd_PessoaUsuaria")
                    Else
                        Me.CdPessoaUsuaria = Nothing
                    End If
					If Leitor.Item("Dt_Emprestimo") IsNot DBNull.Value Then
                        Me.DtEmprestimo = Leitor.Item("Dt_Emprestimo")
                    Else
                        Me.DtEmprestimo = Nothing
                    End If
					If Leitor.Item("Dt_Vencimento") IsNot DBNull.Value Then
                        Me.DtVencimento = Leitor.Item("Dt_Vencimento")
                    Else
                        Me.DtVencimento = Nothing
                    End If
					If Leitor.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        Me.IcSincronizado = Leitor.Item("Ic_Sincronizado")
                    Else
                        Me.IcSincronizado = Nothing
                    End If
					If Leitor.Item("No_ContasAPagar") IsNot DBNull.Value Then
                        Me.NoContasAPagar = Leitor.Item("No_ContasAPagar")
                    Else
                        Me.NoContasAPagar = Nothing
                    End If
					If Leitor.Item("No_DestinoRecurso") IsNot DBNull.Value Then
                        Me.NoDestinoRecurso = Leitor.Item("No_DestinoRecurso")
                    Else
                        Me.NoDestinoRecurso = Nothing
                    End If
					If Leitor.Item("No_LancamentoCaixaGeral") IsNot DBNull.Value Then
                        Me.NoLancamentoCaixaGeral = Leitor.Item("No_LancamentoCaixaGeral")
                    Else
                        Me.NoLancamentoCaixaGeral = Nothing
                    End If
					If Leitor.Item("No_LanCcBancaria") IsNot DBNull.Value Then
                        Me.NoLanCcBancaria = Leitor.Item("No_LanCcBancaria")
                    Else
                        Me.NoLanCcBancaria = Nothing
                    End If
					If Leitor.Item("No_Operacao") IsNot DBNull.Value Then
                        Me.NoOperacao = Leitor.Item("No_Operacao")
                    Else
                        Me.NoOperacao = Nothing
                    End If
					If Leitor.Item("No_OrigemRecurso") IsNot DBNull.Value Then
                        Me.NoOrigemRecurso = Leitor.Item("No_OrigemRecurso")
                    Else
                        Me.NoOrigemRecurso = Nothing
                    End If
					If Leitor.Item("Vl_Emprestimo") IsNot DBNull.Value Then
                        Me.VlEmprestimo = Leitor.Item("Vl_Emprestimo")
                    Else
                        Me.VlEmprestimo = Nothing
                    End If
                    If Leitor.Item("Nm_Pessoa") IsNot DBNull.Value Then
                        ' String columns fall back to String.Empty instead of Nothing, which
                        ' matches what Limpar stores.
                        Me.NmPessoa = Leitor.Item("Nm_Pessoa")
                    Else
                        Me.NmPessoa = String.Empty
                    End If
                    If Leitor.Item("Ds_Operacao") IsNot DBNull.Value Then
                        Me.DsOperacao = Leitor.Item("Ds_Operacao")
                    Else
                        Me.DsOperacao = String.Empty
                    End If
                    If Leitor.Item("Ds_OrigemRecurso") IsNot DBNull.Value Then
                        Me.DsOrigemRecurso = Leitor.Item("Ds_OrigemRecurso")
                    Else
                        Me.DsOrigemRecurso = String.Empty
                    End If
                    If Leitor.Item("Ds_DestinoRecurso") IsNot DBNull.Value Then
                        Me.DsDestinoRecurso = Leitor.Item("Ds_DestinoRecurso")
                    Else
                        Me.DsDestinoRecurso = String.Empty
                    End If
                    If Leitor.Item("No_CheckSum") IsNot DBNull.Value Then
                        ' The stored checksum is kept so that _validar can later compare it with
                        ' the current database value before an update; NULL is loaded as 0.
                        Me.NoCheckSum = Leitor.Item("No_CheckSum")
                    Else
                        Me.NoCheckSum = 0
                    End If
				End If
                ' Loading went through the property setters, which raised the flag; clearing it
                ' here makes a freshly loaded object report no pending change.
                Me._icFoiAtualizado = False
            Catch ex As Exception
                Throw ex
            Finally
				' The reader is closed whether the read succeeded or threw, so the DAL's result
				' set never stays open after this method.
				If Not Leitor Is Nothing Then
                    Leitor.Close()
                End If
            End Try
		End Sub

		Friend Sub _salvar()

            Try
                ' An explicit edit mode wins. With any other mode the database is asked whether
                ' the key pair already exists, and the object is then updated or inserted.
                If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
                    _incluir()
                ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
                    _alterar()
                Else

                    ' In this branch NoEdicaoObjeto is not Alterando, so the checksum comparison
                    ' inside _validar does not run for the resulting update.
                    If FabricaDeDados.FabricarEmprestimoDAL()._existe(BDados, Me.CdEmprestimo, Me.CdPessoaUsuaria) Then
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
                Dim dal = FabricaDeDados.FabricarEmprestimoDAL()
				
				' A new code is fetched from the DAL only when none was set. This has to happen
				' before _validar, which rejects a CdEmprestimo of 0 as required.
				If CdEmprestimo = 0 Then
                    CdEmprestimo = _consultarIdentificadorEmprestimo(dal)
				End If			
                _validar()
                ' The whole object is handed to the DAL, which reads the values it needs from the
                ' properties.
                dal._incluir(BDados, Me)
            Catch ex As Exception
                Throw ex
            End Try
            ' Returns the code used for the insert, which is the generated one when CdEmprestimo
            ' started at 0.
            Return Me.CdEmprestimo
        End Function

		Friend Function _alterar()
            Try
                ' Validation runs before the comparison with the database, so a stale checksum or
                ' a missing key raises an error even when no field actually differs.
                _validar()
                Dim EmprestimoDAL As IEmprestimoDAL = FabricaDeDados.FabricarEmprestimoDAL()
                ' Compares this object with a fresh copy of the stored row. When nothing differs,
                ' Exit Function ends the method without calling the DAL and the return value is
                ' left as Nothing instead of the code.
                If _registroFoiAlterado() Then
                    EmprestimoDAL._alterar(BDados, Me)
                Else
                    Exit Function
                End If
            Catch ex As Exception
                Throw ex
            End Try
            Return Me.CdEmprestimo
        End Function

		Friend Sub _excluir()

            Try
                Dim EmprestimoDAL As IEmprestimoDAL
                EmprestimoDAL = FabricaDeDados.FabricarEmprestimoDAL
                ' Deletion uses only the two key values; no other property, nor the checksum,
                ' takes part.
                EmprestimoDAL._excluir(BDados, Me.CdEmprestimo, Me.CdPessoaUsuaria)
            Catch ex As Exception
                Throw ex
            End Try
		End Sub

        Friend Function _registroFoiAlterado() As Boolean
            ' The clone carries the key pair that _consultar needs; the reload then replaces the
            ' clone's fields with the stored row while this object keeps its in-memory values.
            Dim BO = _clonarObjeto()
            BO._consultar()
            ' Example: VlEmprestimo is 100 in memory and 90 in the database, so the reloaded clone
            ' holds 90, _objetoEIgual returns False and this returns True. If no row is found the
            ' clone keeps the copied values and the result is False.
            Return Not _objetoEIgual(BO)
        End Function

        Friend Function _clonarObjeto() As EmprestimoBO
            ' The clone shares this object's BDados, so its reload runs on the same connection.
            Dim ob = New EmprestimoBO(BDados)
            With ob
				' Only the 17 data properties are copied; the four descriptive strings,
				' NoCheckSum, NoEdicaoObjeto and IcSincronizando are left at their defaults on the
				' clone.
				.CdAgencia = CdAgencia
				.CdBanco = CdBanco
				.CdConta = CdConta
				.CdContaAReceber = CdContaAReceber
				.CdEmprestimo = CdEmprestimo
				.CdPessoa = CdPessoa
				.CdPessoaUsuaria = CdPessoaUsuaria
				.DtEmprestimo = DtEmprestimo
				.DtVencimento = DtVencimento
				.IcSincronizado = IcSincronizado
				.NoContasAPagar = NoContasAPagar
				.NoDestinoRecurso = NoDestinoRecurso
				.NoLancamentoCaixaGeral = NoLancamentoCaixaGeral
				.NoLanCcBancaria = NoLanCcBancaria
				.NoOperacao = NoOperacao
				.NoOrigemRecurso = NoOrigemRecurso
				.VlEmprestimo = VlEmprestimo
            End With
            Return ob
        End Function

        Friend Function _objetoEIgual(ByVal EmprestimoBO As EmprestimoBO) As Boolean
            With EmprestimoBO
				' Checks stop at the first mismatch. The same 17 properties copied by
				' _clonarObjeto are compared, so differences in the descriptive strings or the
				' checksum never count as a change.
				If Not .CdAgencia = CdAgencia Then
                    Return False
                End If
				If Not .CdBanco = CdBanco Then
                    Return False
                End If
				If Not .CdConta = CdConta Then
                    Return False
                End If
				If Not .CdContaAReceber = CdContaAReceber Then
                    Return False
                End If
				If Not .CdEmprestimo = CdEmprestimo Then
                    Return False
                End If
				If Not .CdPessoa = CdPessoa Then
                    Return False
                End If
				If Not .CdPessoaUsuaria = CdPessoaUsuaria Then
                    Return False
                End If
				' Date equality here is exact, so any difference in time of day between memory and
				' the stored row counts as a change.
				If Not .DtEmprestimo = DtEmprestimo Then
                    Return False
                End If
				If Not .DtVencimento = DtVencimento Then
                    Return False
                End If
				If Not .IcSincronizado = IcSincronizado Then
                    Return False
                End If
				If Not .NoContasAPagar = NoContasAPagar Then
                    Return False
                End If
				If Not .NoDestinoRecurso = NoDestinoRecurso Then
                    Return False
                End If
				If Not .NoLancamentoCaixaGeral = NoLancamentoCaixaGeral Then
                    Return False
                End If
				If Not .NoLanCcBancaria = NoLanCcBancaria Then
                    Return False
                End If
				If Not .NoOperacao = NoOperacao Then
                    Return False
                End If
				If Not .NoOrigemRecurso = NoOrigemRecurso Then
                    Return False
                End If
				If Not .VlEmprestimo = VlEmprestimo Then
                    Return False
                End If
            End With
            Return True
        End Function
#End Region
#End Region

#Region " Metodos Privados "

        Private Function _consultarIdentificadorEmprestimo(ByRef dal As IEmprestimoDAL) As Integer
			' Delegates to the DAL passed in, so the identifier comes from the same DAL instance
			' that _incluir then uses for the insert.
			Return dal._consultarIdentificador(BDados)
        End Function

		Private Sub _validar()

            Dim objDal As IEmprestimoDAL = FabricaDeDados.FabricarEmprestimoDAL()

            ' Errors are collected in a list instead of being thrown one by one, so a single
            ' exception can report every failed rule at once.
            Dim ListaErros As New List(Of ExceptionValidacaoVO)
            Dim Erro As Boolean = False

			'************* Validações Customizadas *************
			
            If Me.IcSincronizando Then
                ' While synchronizing, validation is skipped entirely, so records with a zero key
                ' or an outdated checksum can reach the DAL.
                Exit Sub
            End If	

			Dim noCheckSumAtual As Integer
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then

                ' Optimistic concurrency check: the checksum loaded by _consultar must match the
                ' one now in the database. Example: loaded 7, another update stored 8, so 8
                ' differs from 7 and the update is refused.
                noCheckSumAtual = objDal._obterNoCheckSum(Me.BDados, Me.CdEmprestimo, Me.CdPessoaUsuaria)
                If Not noCheckSumAtual = Me.NoCheckSum Then
                    ListaErros.Add(
                         New ExceptionValidacaoVO(
                           " CdEmprestimo ",
                           "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    Erro = True
                End If
            End If	
			
			'************* Validações as propriedades *************
			
			If CdPessoaUsuaria = 0 Then
					' Both key parts are required. With CdPessoaUsuaria 0 and CdEmprestimo 0 the
					' list ends up with two entries, and with a stale checksum as well it holds
					' three.
					ListaErros.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
					Erro = True
			End If
			
			If CdEmprestimo = 0 Then
					ListaErros.Add(New ExceptionValidacaoVO(" CdEmprestimo ", "Obrigatório"))
					Erro = True
			End If

            If Erro Then
                ' One exception carries the whole list; the message includes CdEmprestimo, which
                ' reads "0" when that key was missing.
                Throw New ErroValidacaoException(String.Format("Erro na validação da Emprestimo {0}", CdEmprestimo.ToString), Nothing, ListaErros)
            End If

		End Sub
#End Region
End Class
