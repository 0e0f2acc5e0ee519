' Exposes query, save, insert, change and delete operations for sales-summary records of type
' ResumoDeVendaEDIBO, built on a data-access object obtained from FabricaDeDados. Every public
' method opens the shared BancoDeDados connection, runs _acessoPermitido for its operation name,
' does its work and closes the connection in a Finally block. Reads turn each DbDataReader row
' into a new ResumoDeVendaEDIBO bound to the same BancoDeDados, replacing database nulls with zero
' or Date.MinValue. Both save overloads and both delete overloads reopen the connection inside a
' new TransactionScope, so their writes commit together or not at all. The Friend _consultar and
' _obter variants never open or close the connection, leaving that to their caller.
Imports System
Imports System.Data.Common
Imports System.Collections.Generic
Imports BriviLio.Valor.Comum
Imports System.Transactions

''' <summary>
''' One instance holds one BancoDeDados and one user, and all its methods share them, so successive
''' calls on the same instance open and close the same database object in turn.
''' </summary>
Public Class ResumoDeVendaEDIBP
	
	''' <summary>
	''' Shared by every method and handed to each record object built or saved here; each public
	''' method opens it and closes it again, rather than keeping it open between calls.
	''' </summary>
	Private _BDados As BancoDeDados
	''' <summary>
	''' The caller's identity, turned into a user and a group by _acessoPermitido on every
	''' permission check.
	''' </summary>
	Private _usuarioVO As UsuarioVO
	Public Sub New(ByVal UsuarioVO As UsuarioVO)
		' Builds the database object from the factory once per instance; no connection is opened
		' here, only in the individual methods.
		_BDados = FabricaDeDados.BancoDeDadosBriviLio("")
		_usuarioVO = UsuarioVO
	End Sub

	''' <summary>
	''' Gives callers the same database object that the methods open, close and pass to the records.
	''' </summary>
	Public ReadOnly Property BDados() As BancoDeDados
		Get
			Return _BDados
		End Get
	End Property
	Public ReadOnly Property usuarioVO() As UsuarioVO
		Get
			Return _usuarioVO
		End Get
	End Property
	

	''' <summary>
	''' Subscribers receive a single string argument.
	''' </summary>
	Public Event AndamentoResumoDeVendaEDI(ByVal DsAndamento As String)

    ''' <summary>
    ''' Opens the connection, checks the "Consultar" permission, asks the DAL for a reader filtered
    ''' by the ten arguments and turns every row into a record in the returned list. The defaults,
    ''' an empty date string and zeros, go to the DAL unchanged, so the DAL decides how they filter.
    ''' Because the list is created before the query, a query with no rows returns an empty list,
    ''' never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal DtCredito As String = "", Optional ByVal IdAdministradoraCartao As Int32 = 0, Optional ByVal IdArquivoEDI As Int32 = 0, Optional ByVal IdResumoDeVenda As Int32 = 0, Optional ByVal NoAgencia As Int32 = 0, Optional ByVal NoBanco As Int32 = 0, Optional ByVal NoConta As Int32 = 0, Optional ByVal NoEstabelecimento As Int32 = 0, Optional ByVal NoResumoDeVenda As Int32 = 0, Optional ByVal NoTipoResumoVenda As Int32 = 0) As List(Of ResumoDeVendaEDIBO)
		Dim objDAL As IResumoDeVendaEDIDAL = FabricaDeDados.FabricarResumoDeVendaEDIDAL()
		' Declared before Try and set to Nothing so the Finally block can tell whether a reader
		' was ever obtained.
		Dim oDRConsulta As System.Data.Common.DbDataReader = Nothing
		Dim lstRetorno As New List(Of ResumoDeVendaEDIBO)
		Try
			BDados.AbrirConexao()
			' The check runs after the connection is opened because _acessoPermitido loads the
			' user and group through BDados.
			If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

			oDRConsulta = objDAL._consultar(BDados,DtCredito,IdAdministradoraCartao,IdArquivoEDI,IdResumoDeVenda,NoAgencia,NoBanco,NoConta,NoEstabelecimento,NoResumoDeVenda,NoTipoResumoVenda)
			' Each Read moves to the next row; the loop ends once the reader is exhausted.
			Do While (oDRConsulta.Read())
				' Each record is constructed with this instance's BancoDeDados.
				Dim objTemp As New ResumoDeVendaEDIBO(BDados)
				With objTemp
					' Every column follows the same rule: DBNull becomes Date.MinValue for dates
					' and 0 for numbers. A row with DtCredito and VlBruto both null therefore
					' yields DtCredito = Date.MinValue and VlBruto = 0 rather than an exception.
					If Not oDRConsulta("DtCredito") Is DBNull.Value Then
						' CDate throws InvalidCastException if the column holds a value that
						' cannot be converted to a date.
						.DtCredito = CType(CDate(oDRConsulta("DtCredito")), Date)
					Else
						.DtCredito = Date.MinValue
					End If
                    If Not oDRConsulta("DtResumoVenda") Is DBNull.Value Then
                        .DtResumoVenda = CType(CDate(oDRConsulta("DtResumoVenda")), Date)
                    Else
                        .DtResumoVenda = Date.MinValue
                    End If
                    If Not oDRConsulta("IdAdministradoraCartao") Is DBNull.Value Then
						.IdAdministradoraCartao = CType(CInt(oDRConsulta("IdAdministradoraCartao")), Int32)
					Else
						.IdAdministradoraCartao = 0
					End If
					If Not oDRConsulta("IdArquivoEDI") Is DBNull.Value Then
						.IdArquivoEDI = CType(CInt(oDRConsulta("IdArquivoEDI")), Int32)
					Else
						.IdArquivoEDI = 0
					End If
					If Not oDRConsulta("IdBandeira") Is DBNull.Value Then
						.IdBandeira = CType(CInt(oDRConsulta("IdBandeira")), Int32)
					Else
						' Unlike the other columns this assigns Nothing, which Visual Basic
						' converts to the default value of the property's type.
						.IdBandeira = Nothing
					End If
					If Not oDRConsulta("IdResumoDeVenda") Is DBNull.Value Then
						.IdResumoDeVenda = CType(CInt(oDRConsulta("IdResumoDeVenda")), Int32)
					Else
						.IdResumoDeVenda = 0
					End If
					If Not oDRConsulta("NoAgencia") Is DBNull.Value Then
						.NoAgencia = CType(CInt(oDRConsulta("NoAgencia")), Int32)
					Else
						.NoAgencia = 0
					End If
					If Not oDRConsulta("NoBanco") Is DBNull.Value Then
						.NoBanco = CType(CInt(oDRConsulta("NoBanco")), Int32)
					Else
						.NoBanco = 0
					End If
					If Not oDRConsulta("NoConta") Is DBNull.Value Then
						.NoConta = CType(CInt(oDRConsulta("NoConta")), Int32)
					Else
						.NoConta = 0
					End If
					If Not oDRConsulta("NoEstabelecimento") Is DBNull.Value Then
						.NoEstabelecimento = CType(CInt(oDRConsulta("NoEstabelecimento")), Int32)
					Else
						.NoEstabelecimento = 0
					End If
					If Not oDRConsulta("NoResumoDeVenda") Is DBNull.Value Then
						.NoResumoDeVenda = CType(CInt(oDRConsulta("NoResumoDeVenda")), Int32)
					Else
						.NoResumoDeVenda = 0
					End If
					If Not oDRConsulta("NoTipoResumoVenda") Is DBNull.Value Then
						.NoTipoResumoVenda = CType(CInt(oDRConsulta("NoTipoResumoVenda")), Int32)
					Else
						.NoTipoResumoVenda = 0
					End If
					If Not oDRConsulta("QtComprovanteVendaAceito") Is DBNull.Value Then
						.QtComprovanteVendaAceito = CType(CInt(oDRConsulta("QtComprovanteVendaAceito")), Int32)
					Else
						.QtComprovanteVendaAceito = 0
					End If
					If Not oDRConsulta("QtComprovanteVendaRejeitado") Is DBNull.Value Then
						.QtComprovanteVendaRejeitado = CType(CInt(oDRConsulta("QtComprovanteVendaRejeitado")), Int32)
					Else
						.QtComprovanteVendaRejeitado = 0
					End If
					If Not oDRConsulta("VlBruto") Is DBNull.Value Then
						.VlBruto = CType(CDec(oDRConsulta("VlBruto")), Decimal)
					Else
						.VlBruto = 0
					End If
					If Not oDRConsulta("VlDesconto") Is DBNull.Value Then
						.VlDesconto = CType(CDec(oDRConsulta("VlDesconto")), Decimal)
					Else
						.VlDesconto = 0
					End If
					If Not oDRConsulta("VlGorjeta") Is DBNull.Value Then
						.VlGorjeta = CType(CDec(oDRConsulta("VlGorjeta")), Decimal)
					Else
						.VlGorjeta = 0
					End If
					If Not oDRConsulta("VlLiquido") Is DBNull.Value Then
						.VlLiquido = CType(CDec(oDRConsulta("VlLiquido")), Decimal)
					Else
						.VlLiquido = 0
					End If
					If Not oDRConsulta("VlRejeitado") Is DBNull.Value Then
						.VlRejeitado = CType(CDec(oDRConsulta("VlRejeitado")), Decimal)
					Else
						.VlRejeitado = 0
					End If
					If Not oDRConsulta("VlTaxaServico") Is DBNull.Value Then
						.VlTaxaServico = CType(CDec(oDRConsulta("VlTaxaServico")), Decimal)
					Else
						.VlTaxaServico = 0
					End If
					' The column name has an underscore and the property name does not; a rename
					' on either side must keep this mapping.
					If Not oDRConsulta("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = CType(CInt(oDRConsulta("No_CheckSum")), Int32)
					Else
						.NoCheckSum = 0
					End If


				End With
				lstRetorno.Add(objTemp)
			Loop
		Catch ex As Exception
			' Any failure, including the permission exception, reaches the caller only after the
			' Finally block has run.
			Throw ex
		Finally
			' Closes the connection first and then the reader; oDRConsulta is still Nothing when
			' the check or the DAL call threw, which is why it is tested.
			BDados.FecharConexao()
			If Not oDRConsulta Is Nothing Then oDRConsulta.Close()
		End Try
		' Reached only when no exception was thrown.
		Return lstRetorno
	End Function
	''' <summary>
	''' Same flow as Consultar but without filter arguments: the DAL's _obter receives only BDados,
	''' and only the first row is read. If the reader has no rows the method returns Nothing, so
	''' callers must test for it. Any further rows are ignored.
	''' </summary>
	Public Function Obter() As ResumoDeVendaEDIBO
		Dim objDAL As IResumoDeVendaEDIDAL = FabricaDeDados.FabricarResumoDeVendaEDIDAL()
		Dim oDRConsulta As System.Data.Common.DbDataReader = Nothing
		Dim objRetorno As ResumoDeVendaEDIBO = Nothing
		Try
			Dim objTemp As ResumoDeVendaEDIBO
			BDados.AbrirConexao()
			If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			oDRConsulta = objDAL._obter(BDados)
			' An If rather than a loop, so at most one record is built.
			If oDRConsulta.Read() Then
				objTemp = New ResumoDeVendaEDIBO(BDados)
				With objTemp
					' This column mapping is the same as in Consultar, _consultar and _obter; a
					' change to one reader must be copied to all four.
					If Not oDRConsulta("DtCredito") Is DBNull.Value Then
						.DtCredito = CType(CDate(oDRConsulta("DtCredito")), Date)
					Else
						.DtCredito = Date.MinValue
					End If
                    If Not oDRConsulta("DtResumoVenda") Is DBNull.Value Then
                        .DtResumoVenda = CType(CDate(oDRConsulta("DtResumoVenda")), Date)
                    Else
                        .DtResumoVenda = Date.MinValue
                    End If
                    If Not oDRConsulta("IdAdministradoraCartao") Is DBNull.Value Then
						.IdAdministradoraCartao = CType(CInt(oDRConsulta("IdAdministradoraCartao")), Int32)
					Else
						.IdAdministradoraCartao = 0
					End If
					If Not oDRConsulta("IdArquivoEDI") Is DBNull.Value Then
						.IdArquivoEDI = CType(CInt(oDRConsulta("IdArquivoEDI")), Int32)
					Else
						.IdArquivoEDI = 0
					End If
					If Not oDRConsulta("IdBandeira") Is DBNull.Value Then
						.IdBandeira = CType(CInt(oDRConsulta("IdBandeira")), Int32)
					Else
						.IdBandeira = Nothing
					End If
					If Not oDRConsulta("IdResumoDeVenda") Is DBNull.Value Then
						.IdResumoDeVenda = CType(CInt(oDRConsulta("IdResumoDeVenda")), Int32)
					Else
						.IdResumoDeVenda = 0
					End If
					If Not oDRConsulta("NoAgencia") Is DBNull.Value Then
						.NoAgencia = CType(CInt(oDRConsulta("NoAgencia")), Int32)
					Else
						.NoAgencia = 0
					End If
					If Not oDRConsulta("NoBanco") Is DBNull.Value Then
						.NoBanco = CType(CInt(oDRConsulta("NoBanco")), Int32)
					Else
						.NoBanco = 0
					End If
					If Not oDRConsulta("NoConta") Is DBNull.Value Then
						.NoConta = CType(CInt(oDRConsulta("NoConta")), Int32)
					Else
						.NoConta = 0
					End If
					If Not oDRConsulta("NoEstabelecimento") Is DBNull.Value Then
						.NoEstabelecimento = CType(CInt(oDRConsulta("NoEstabelecimento")), Int32)
					Else
						.NoEstabelecimento = 0
					End If
					If Not oDRConsulta("NoResumoDeVenda") Is DBNull.Value Then
						.NoResumoDeVenda = CType(CInt(oDRConsulta("NoResumoDeVenda")), Int32)
					Else
						.NoResumoDeVenda = 0
					End If
					If Not oDRConsulta("NoTipoResumoVenda") Is DBNull.Value Then
						.NoTipoResumoVenda = CType(CInt(oDRConsulta("NoTipoResumoVenda")), Int32)
					Else
						.NoTipoResumoVenda = 0
					End If
					If Not oDRConsulta("QtComprovanteVendaAceito") Is DBNull.Value Then
						.QtComprovanteVendaAceito = CType(CInt(oDRConsulta("QtComprovanteVendaAceito")), Int32)
					Else
						.QtComprovanteVendaAceito = 0
					End If
					If Not oDRConsulta("QtComprovanteVendaRejeitado") Is DBNull.Value Then
						.QtComprovanteVendaRejeitado = CType(CInt(oDRConsulta("QtComprovanteVendaRejeitado")), Int32)
					Else
						.QtComprovanteVendaRejeitado = 0
					End If
					If Not oDRConsulta("VlBruto") Is DBNull.Value Then
						.VlBruto = CType(CDec(oDRConsulta("VlBruto")), Decimal)
					Else
						.VlBruto = 0
					End If
					If Not oDRConsulta("VlDesconto") Is DBNull.Value Then
						.VlDesconto = CType(CDec(oDRConsulta("VlDesconto")), Decimal)
					Else
						.VlDesconto = 0
					End If
					If Not oDRConsulta("VlGorjeta") Is DBNull.Value Then
						.VlGorjeta = CType(CDec(oDRConsulta("VlGorjeta")), Decimal)
					Else
						.VlGorjeta = 0
					End If
					If Not oDRConsulta("VlLiquido") Is DBNull.Value Then
						.VlLiquido = CType(CDec(oDRConsulta("VlLiquido")), Decimal)
					Else
						.VlLiquido = 0
					End If
					If Not oDRConsulta("VlRejeitado") Is DBNull.Value Then
						.VlRejeitado = CType(CDec(oDRConsulta("VlRejeitado")), Decimal)
					Else
						.VlRejeitado = 0
					End If
					If Not oDRConsulta("VlTaxaServico") Is DBNull.Value Then
						.VlTaxaServico = CType(CDec(oDRConsulta("VlTaxaServico")), Decimal)
					Else
						.VlTaxaServico = 0
					End If
					If Not oDRConsulta("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = CType(CInt(oDRConsulta("No_CheckSum")), Int32)
					Else
						.NoCheckSum = 0
					End If


				End With
				' objRetorno is assigned only after every column has been mapped, so a conversion
				' error never leaves a half-filled record to return.
				objRetorno = objTemp
			End If
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
			If Not oDRConsulta Is Nothing Then oDRConsulta.Close()
		End Try
		Return objRetorno
	End Function
    ''' <summary>
    ''' Same query and mapping as Consultar, but BDados is never opened or closed here, so the
    ''' connection state is the caller's responsibility. The Finally block closes only the reader.
    ''' </summary>
    Friend Function _consultar(Optional ByVal DtCredito As String = "", Optional ByVal IdAdministradoraCartao As Int32 = 0, Optional ByVal IdArquivoEDI As Int32 = 0, Optional ByVal IdResumoDeVenda As Int32 = 0, Optional ByVal NoAgencia As Int32 = 0, Optional ByVal NoBanco As Int32 = 0, Optional ByVal NoConta As Int32 = 0, Optional ByVal NoEstabelecimento As Int32 = 0, Optional ByVal NoResumoDeVenda As Int32 = 0, Optional ByVal NoTipoResumoVenda As Int32 = 0) As List(Of ResumoDeVendaEDIBO)
		Dim objDAL As IResumoDeVendaEDIDAL = FabricaDeDados.FabricarResumoDeVendaEDIDAL()
		Dim oDRConsulta As System.Data.Common.DbDataReader = Nothing
		Dim lstRetorno As New List(Of ResumoDeVendaEDIBO)
		Try
			' The permission check also goes through BDados, so it depends on the connection the
			' caller prepared.
			If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

			oDRConsulta = objDAL._consultar(BDados,DtCredito,IdAdministradoraCartao,IdArquivoEDI,IdResumoDeVenda,NoAgencia,NoBanco,NoConta,NoEstabelecimento,NoResumoDeVenda,NoTipoResumoVenda)
			Do While (oDRConsulta.Read())
				Dim objTemp As New ResumoDeVendaEDIBO(BDados)
				With objTemp
					If Not oDRConsulta("DtCredito") Is DBNull.Value Then
						.DtCredito = CType(CDate(oDRConsulta("DtCredito")), Date)
					Else
						.DtCredito = Date.MinValue
					End If
                    If Not oDRConsulta("DtResumoVenda") Is DBNull.Value Then
                        .DtResumoVenda = CType(CDate(oDRConsulta("DtResumoVenda")), Date)
                    Else
                        .DtResumoVenda = Date.MinValue
                    End If
                    If Not oDRConsulta("IdAdministradoraCartao") Is DBNull.Value Then
						.IdAdministradoraCartao = CType(CInt(oDRConsulta("IdAdministradoraCartao")), Int32)
					Else
						.IdAdministradoraCartao = 0
					End If
					If Not oDRConsulta("IdArquivoEDI") Is DBNull.Value Then
						.IdArquivoEDI = CType(CInt(oDRConsulta("IdArquivoEDI")), Int32)
					Else
						.IdArquivoEDI = 0
					End If
					If Not oDRConsulta("IdBandeira") Is DBNull.Value Then
						.IdBandeira = CType(CInt(oDRConsulta("IdBandeira")), Int32)
					Else
						.IdBandeira = Nothing
					End If
					If Not oDRConsulta("IdResumoDeVenda") Is DBNull.Value Then
						.IdResumoDeVenda = CType(CInt(oDRConsulta("IdResumoDeVenda")), Int32)
					Else
						.IdResumoDeVenda = 0
					End If
					If Not oDRConsulta("NoAgencia") Is DBNull.Value Then
						.NoAgencia = CType(CInt(oDRConsulta("NoAgencia")), Int32)
					Else
						.NoAgencia = 0
					End If
					If Not oDRConsulta("NoBanco") Is DBNull.Value Then
						.NoBanco = CType(CInt(oDRConsulta("NoBanco")), Int32)
					Else
						.NoBanco = 0
					End If
					If Not oDRConsulta("NoConta") Is DBNull.Value Then
						.NoConta = CType(CInt(oDRConsulta("NoConta")), Int32)
					Else
						.NoConta = 0
					End If
					If Not oDRConsulta("NoEstabelecimento") Is DBNull.Value Then
						.NoEstabelecimento = CType(CInt(oDRConsulta("NoEstabelecimento")), Int32)
					Else
						.NoEstabelecimento = 0
					End If
					If Not oDRConsulta("NoResumoDeVenda") Is DBNull.Value Then
						.NoResumoDeVenda = CType(CInt(oDRConsulta("NoResumoDeVenda")), Int32)
					Else
						.NoResumoDeVenda = 0
					End If
					If Not oDRConsulta("NoTipoResumoVenda") Is DBNull.Value Then
						.NoTipoResumoVenda = CType(CInt(oDRConsulta("NoTipoResumoVenda")), Int32)
					Else
						.NoTipoResumoVenda = 0
					End If
					If Not oDRConsulta("QtComprovanteVendaAceito") Is DBNull.Value Then
						.QtComprovanteVendaAceito = CType(CInt(oDRConsulta("QtComprovanteVendaAceito")), Int32)
					Else
						.QtComprovanteVendaAceito = 0
					End If
					If Not oDRConsulta("QtComprovanteVendaRejeitado") Is DBNull.Value Then
						.QtComprovanteVendaRejeitado = CType(CInt(oDRConsulta("QtComprovanteVendaRejeitado")), Int32)
					Else
						.QtComprovanteVendaRejeitado = 0
					End If
					If Not oDRConsulta("VlBruto") Is DBNull.Value Then
						.VlBruto = CType(CDec(oDRConsulta("VlBruto")), Decimal)
					Else
						.VlBruto = 0
					End If
					If Not oDRConsulta("VlDesconto") Is DBNull.Value Then
						.VlDesconto = CType(CDec(oDRConsulta("VlDesconto")), Decimal)
					Else
						.VlDesconto = 0
					End If
					If Not oDRConsulta("VlGorjeta") Is DBNull.Value Then
						.VlGorjeta = CType(CDec(oDRConsulta("VlGorjeta")), Decimal)
					Else
						.VlGorjeta = 0
					End If
					If Not oDRConsulta("VlLiquido") Is DBNull.Value Then
						.VlLiquido = CType(CDec(oDRConsulta("VlLiquido")), Decimal)
					Else
						.VlLiquido = 0
					End If
					If Not oDRConsulta("VlRejeitado") Is DBNull.Value Then
						.VlRejeitado = CType(CDec(oDRConsulta("VlRejeitado")), Decimal)
					Else
						.VlRejeitado = 0
					End If
					If Not oDRConsulta("VlTaxaServico") Is DBNull.Value Then
						.VlTaxaServico = CType(CDec(oDRConsulta("VlTaxaServico")), Decimal)
					Else
						.VlTaxaServico = 0
					End If
					If Not oDRConsulta("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = CType(CInt(oDRConsulta("No_CheckSum")), Int32)
					Else
						.NoCheckSum = 0
					End If


				End With
				lstRetorno.Add(objTemp)
			Loop
		Catch ex As Exception
			Throw ex
		Finally
			' Only the reader is closed; the connection stays as the caller left it.
			If Not oDRConsulta Is Nothing Then oDRConsulta.Close()
		End Try
		Return lstRetorno
	End Function
	''' <summary>
	''' Single-record counterpart of _consultar: it reads at most the first row, returns Nothing
	''' when there is none and leaves the connection untouched.
	''' </summary>
	Friend Function _obter() As ResumoDeVendaEDIBO
		Dim objDAL As IResumoDeVendaEDIDAL = FabricaDeDados.FabricarResumoDeVendaEDIDAL()
		Dim oDRConsulta As System.Data.Common.DbDataReader = Nothing
		Dim objRetorno As ResumoDeVendaEDIBO = Nothing
		Try
			Dim objTemp As ResumoDeVendaEDIBO
			If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
			oDRConsulta = objDAL._obter(BDados)
			If oDRConsulta.Read() Then
				objTemp = New ResumoDeVendaEDIBO(BDados)
				With objTemp
					If Not oDRConsulta("DtCredito") Is DBNull.Value Then
						.DtCredito = CType(CDate(oDRConsulta("DtCredito")), Date)
					Else
						.DtCredito = Date.MinValue
					End If
                    If Not oDRConsulta("DtResumoVenda") Is DBNull.Value Then
                        .DtResumoVenda = CType(CDate(oDRConsulta("DtResumoVenda")), Date)
                    Else
                        .DtResumoVenda = Date.MinValue
                    End If
                    If Not oDRConsulta("IdAdministradoraCartao") Is DBNull.Value Then
						.IdAdministradoraCartao = CType(CInt(oDRConsulta("IdAdministradoraCartao")), Int32)
					Else
						.IdAdministradoraCartao = 0
					End If
					If Not oDRConsulta("IdArquivoEDI") Is DBNull.Value Then
						.IdArquivoEDI = CType(CInt(oDRConsulta("IdArquivoEDI")), Int32)
					Else
						.IdArquivoEDI = 0
					End If
					If Not oDRConsulta("IdBandeira") Is DBNull.Value Then
						.IdBandeira = CType(CInt(oDRConsulta("IdBandeira")), Int32)
					Else
						.IdBandeira = Nothing
					End If
					If Not oDRConsulta("IdResumoDeVenda") Is DBNull.Value Then
						.IdResumoDeVenda = CType(CInt(oDRConsulta("IdResumoDeVenda")), Int32)
					Else
						.IdResumoDeVenda = 0
					End If
					If Not oDRConsulta("NoAgencia") Is DBNull.Value Then
						.NoAgencia = CType(CInt(oDRConsulta("NoAgencia")), Int32)
					Else
						.NoAgencia = 0
					End If
					If Not oDRConsulta("NoBanco") Is DBNull.Value Then
						.NoBanco = CType(CInt(oDRConsulta("NoBanco")), Int32)
					Else
						.NoBanco = 0
					End If
					If Not oDRConsulta("NoConta") Is DBNull.Value Then
						.NoConta = CType(CInt(oDRConsulta("NoConta")), Int32)
					Else
						.NoConta = 0
					End If
					If Not oDRConsulta("NoEstabelecimento") Is DBNull.Value Then
						.NoEstabelecimento = CType(CInt(oDRConsulta("NoEstabelecimento")), Int32)
					Else
						.NoEstabelecimento = 0
					End If
					If Not oDRConsulta("NoResumoDeVenda") Is DBNull.Value Then
						.NoResumoDeVenda = CType(CInt(oDRConsulta("NoResumoDeVenda")), Int32)
					Else
						.NoResumoDeVenda = 0
					End If
					If Not oDRConsulta("NoTipoResumoVenda") Is DBNull.Value Then
						.NoTipoResumoVenda = CType(CInt(oDRConsulta("NoTipoResumoVenda")), Int32)
					Else
						.NoTipoResumoVenda = 0
					End If
					If Not oDRConsulta("QtComprovanteVendaAceito") Is DBNull.Value Then
						.QtComprovanteVendaAceito = CType(CInt(oDRConsulta("QtComprovanteVendaAceito")), Int32)
					Else
						.QtComprovanteVendaAceito = 0
					End If
					If Not oDRConsulta("QtComprovanteVendaRejeitado") Is DBNull.Value Then
						.QtComprovanteVendaRejeitado = CType(CInt(oDRConsulta("QtComprovanteVendaRejeitado")), Int32)
					Else
						.QtComprovanteVendaRejeitado = 0
					End If
					If Not oDRConsulta("VlBruto") Is DBNull.Value Then
						.VlBruto = CType(CDec(oDRConsulta("VlBruto")), Decimal)
					Else
						.VlBruto = 0
					End If
					If Not oDRConsulta("VlDesconto") Is DBNull.Value Then
						.VlDesconto = CType(CDec(oDRConsulta("VlDesconto")), Decimal)
					Else
						.VlDesconto = 0
					End If
					If Not oDRConsulta("VlGorjeta") Is DBNull.Value Then
						.VlGorjeta = CType(CDec(oDRConsulta("VlGorjeta")), Decimal)
					Else
						.VlGorjeta = 0
					End If
					If Not oDRConsulta("VlLiquido") Is DBNull.Value Then
						.VlLiquido = CType(CDec(oDRConsulta("VlLiquido")), Decimal)
					Else
						.VlLiquido = 0
					End If
					If Not oDRConsulta("VlRejeitado") Is DBNull.Value Then
						.VlRejeitado = CType(CDec(oDRConsulta("VlRejeitado")), Decimal)
					Else
						.VlRejeitado = 0
					End If
					If Not oDRConsulta("VlTaxaServico") Is DBNull.Value Then
						.VlTaxaServico = CType(CDec(oDRConsulta("VlTaxaServico")), Decimal)
					Else
						.VlTaxaServico = 0
					End If
					If Not oDRConsulta("No_CheckSum") Is DBNull.Value Then
						.NoCheckSum = CType(CInt(oDRConsulta("No_CheckSum")), Int32)
					Else
						.NoCheckSum = 0
					End If


				End With
				objRetorno = objTemp
			End If
		Catch ex As Exception
			Throw ex
		Finally
			If Not oDRConsulta Is Nothing Then oDRConsulta.Close()
		End Try
		Return objRetorno
	End Function
	''' <summary>
	''' Saves every record in the list whose FoiAtualizado flag is set, all inside one new
	''' transaction.
	''' </summary>
	Public Sub Salvar(ByRef ResumoDeVendaEDIBO As List(Of ResumoDeVendaEDIBO))
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			' The connection used for the check is closed here so that the connection used for the
			' writes is opened only after the TransactionScope exists, under the new ambient
			' transaction.
			BDados.FecharConexao()
			' RequiresNew starts a new transaction even when the caller already has an ambient
			' one, so these writes commit or roll back independently of the caller's transaction.
			Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				For Each objResumoDeVendaEDIBO As ResumoDeVendaEDIBO In ResumoDeVendaEDIBO
					' An unmodified record is skipped before DefinirBDados is called, so that
					' record is not rebound to this instance's BancoDeDados.
					If objResumoDeVendaEDIBO.FoiAtualizado Then ' Atualizar apenas objetos modificados
						' Binding before _salvar makes the record write through the database
						' object opened inside the scope.
						objResumoDeVendaEDIBO.DefinirBDados(BDados)
						objResumoDeVendaEDIBO._salvar()
					End If
				Next
				' Complete is reached only if every _salvar succeeded; if any call throws, the
				' scope is disposed without Complete and the earlier saves in this call are rolled
				' back as well. An empty list still completes an empty scope.
				ts.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			' Runs after the Using block has disposed the scope, closing the connection reopened
			' inside it; it also runs when the permission check threw.
			BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Saves one record in its own new transaction, without looking at FoiAtualizado.
	''' </summary>
	Public Sub Salvar(ByRef ResumoDeVendaEDIBO As ResumoDeVendaEDIBO)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			BDados.FecharConexao()
			Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				ResumoDeVendaEDIBO.DefinirBDados(BDados)
				ResumoDeVendaEDIBO._salvar()
				ts.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Returns a blank record bound to BDados after an "Alterar" check, not an "Incluir" check;
	''' nothing is written. The Finally block runs after the return value is built, so the
	''' connection is closed again before the caller receives the record.
	''' </summary>
	Public Function Novo() As ResumoDeVendaEDIBO
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			Return (New ResumoDeVendaEDIBO(BDados))
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Binds the record to BDados and returns the Int32 produced by its _incluir. Unlike Salvar and
	''' Excluir, this method creates no TransactionScope, so the insert runs in whatever transaction
	''' context the caller has.
	''' </summary>
	Public Function Incluir(ByRef ResumoDeVendaEDI As ResumoDeVendaEDIBO) As Int32
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
			' Rebinding ensures the insert goes through this instance's database object, whichever
			' BancoDeDados the record was created with.
			ResumoDeVendaEDI.DefinirBDados(BDados)
			Return ResumoDeVendaEDI._incluir
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Function
	''' <summary>
	''' Updates one record after an "Alterar" check. Like Incluir, it creates no transaction scope
	''' of its own and ignores FoiAtualizado.
	''' </summary>
	Public Sub Alterar(ByRef ResumoDeVendaEDI As ResumoDeVendaEDIBO)
		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
			ResumoDeVendaEDI.DefinirBDados(BDados)
			ResumoDeVendaEDI._alterar()
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Deletes every record in the list inside one new transaction, with no FoiAtualizado filter. A
	''' failure on any record rolls back the deletions already made in this call.
	''' </summary>
	Public Sub Excluir(ByRef ResumoDeVendaEDIBO As List(Of ResumoDeVendaEDIBO), Optional ByVal IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()
			If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			BDados.FecharConexao()
			Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				For Each objResumoDeVendaEDIBO As ResumoDeVendaEDIBO In ResumoDeVendaEDIBO
					' Each record is rebound to the database object opened inside the scope before
					' its _excluir runs.
					objResumoDeVendaEDIBO.DefinirBDados(BDados)
					objResumoDeVendaEDIBO._excluir()
				Next
				ts.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
	''' <summary>
	''' Single-record delete, using the same order of check, close, and reopen inside the scope as
	''' the list overload.
	''' </summary>
	Public Sub Excluir(ByRef ResumoDeVendaEDIBO As ResumoDeVendaEDIBO, Optional ByVal IcSincronizando As Boolean = False)
		Try
			BDados.AbrirConexao()

			If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			BDados.FecharConexao()
			Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				ResumoDeVendaEDIBO.DefinirBDados(BDados)
				ResumoDeVendaEDIBO._excluir()
				ts.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub
    ''' <summary>
    ''' Loads the user for _usuarioVO through Contexto, and then that user's group, before the
    ''' operation name is examined. If _obterUsuario returns Nothing, reading IdGrupoUsuario throws
    ''' NullReferenceException before any name is checked.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        Dim objUsuarioBO As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        Dim objGrupoUsuarioBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, objUsuarioBO.IdGrupoUsuario)

        ' The result depends only on the name: each of the five listed names yields True, so the
        ' method returns True or throws and never returns False.
        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Imprimir"
                acessoPermitido = True
            Case Else
                ' Any name outside the five cases, for example "Apagar", is treated as an error
                ' and raises an exception carrying that name, rather than being reported as a
                ' denial.
                Throw New ErroGenericoException("O usuário não tem permissão para modulo  : " & dsMetodo & " procure o suporte técnico")
        End Select
        Return acessoPermitido
    End Function

End Class
