Option Explicit On
Option Strict On
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class BackupsBP
    Private _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio
    Private _usuarioVO As UsuarioVO

    Sub New(ByVal UsuarioVO As UsuarioVO)
        _usuarioVO = UsuarioVO
    End Sub
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#Region "Metodos Basicos"

    Public Event AndamentoBackups(ByVal DsAndamento As String)

    ''' <summary>
    ''' Consulta quais os backups que tem que ser feitos para o Dispositivo informado
    ''' </summary>
    ''' <param name="IdBackup">Se informado Row com todas as configurações que foram feitas para um Dispositivo no Cadastro de Dispositivos.</param>
    ''' <param name="IdCliente">Se informado Rows com todas as configurações do Backup do Cliente informado.</param>
    ''' <param name="IdDispositivo">Se informado Row com todas as configurações que foram feitas para o Dispositivo com o ID informado no Cadastro de Dispositivos.</param>
    ''' <returns>List com Objetos BackupsBO</returns>
    ''' <remarks>
    ''' Ao informar os paramentros serão acresentar ao SQL Query um WHERE para retornar apenas informações para os paramentros informados.
    ''' </remarks>
    Public Function Consultar(Optional ByVal IdBackup As Integer = 0, Optional ByVal IdCliente As Integer = 0, Optional ByVal IdDispositivo As Integer = 0) As List(Of BackupsBO)
        Dim daoBackups As IBackupsDAL = FabricaDeDados.FabricarBackupsDAL
        Dim drBackups As DbDataReader = Nothing
        Dim lstBackupsBO As New List(Of BackupsBO)
        Try
            BDados.AbrirConexao()
            'realiza a verificação de acesso ao método para o usuário
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Depois chamamos o método de consulta no DAL passando os parametros
            'que ele necessita para executar a SQL que trará os dados.

            drBackups = daoBackups._consultar(BDados, IdBackup, IdCliente, IdDispositivo)
            'Iteramos o DataReader e guardaremos em uma Lista de objetos
            'do tipo de BussinesObject que foram declarados no Model
            'em seguida montamos o objeto BO com os dados da tabela na base
            Do While drBackups.Read
                Dim BackupsBO As New BackupsBO(BDados)
                With BackupsBO

                    'caminho do arquivo de backup na mídia externa 1
                    If drBackups.Item("DsCaminhoBackupEspelho1") IsNot DBNull.Value Then .DsCaminhoBackupEspelho1 = CType(drBackups.Item("DsCaminhoBackupEspelho1"), String) Else .DsCaminhoBackupEspelho1 = String.Empty
                    'caminho do arquivo de backup na mídia externa 2
                    If drBackups.Item("DsCaminhoBackupEspelho2") IsNot DBNull.Value Then .DsCaminhoBackupEspelho2 = CType(drBackups.Item("DsCaminhoBackupEspelho2"), String) Else .DsCaminhoBackupEspelho2 = String.Empty
                    'Caminho do arquivo de backup local
                    If drBackups.Item("DsCaminhoBackupLocal") IsNot DBNull.Value Then .DsCaminhoBackupLocal = CType(drBackups.Item("DsCaminhoBackupLocal"), String) Else .DsCaminhoBackupLocal = String.Empty
                    'caminho do arquivo de backup para a Nuvem
                    If drBackups.Item("DsCaminhoBackupNuvem") IsNot DBNull.Value Then .DsCaminhoBackupNuvem = CType(drBackups.Item("DsCaminhoBackupNuvem"), String) Else .DsCaminhoBackupNuvem = String.Empty
                    'Identificador da linha de backup para o cliente e o dispositivo selecionado
                    If drBackups.Item("IdBackup") IsNot DBNull.Value Then .IdBackup = CType(drBackups.Item("IdBackup"), Integer) Else .IdBackup = Nothing
                    'Identificador único do cliente
                    If drBackups.Item("IdCliente") IsNot DBNull.Value Then .IdCliente = CType(drBackups.Item("IdCliente"), Integer) Else .IdCliente = Nothing
                    'Identificador único do dispositivo a se fazer o backup
                    If drBackups.Item("IdDispositivo") IsNot DBNull.Value Then .IdDispositivo = CType(drBackups.Item("IdDispositivo"), Integer) Else .IdDispositivo = Nothing
                    'nome do banco de dados para o dispositivo selecionado
                    If drBackups.Item("NmBD") IsNot DBNull.Value Then .NmBD = CType(drBackups.Item("NmBD"), String) Else .NmBD = String.Empty
                    'Nome da instância do banco de dados para o dispositivo selecionado
                    If drBackups.Item("NmEstanciaBD") IsNot DBNull.Value Then .NmEstanciaBD = CType(drBackups.Item("NmEstanciaBD"), String) Else .NmEstanciaBD = String.Empty
                    'Número do plano de backup
                    If drBackups.Item("NoPlanoDeBackup") IsNot DBNull.Value Then .NoPlanoDeBackup = CType(drBackups.Item("NoPlanoDeBackup"), Integer) Else .NoPlanoDeBackup = Nothing
                    'Nome do dispositivo selecionado
                    If drBackups.Item("NmDispositivo") IsNot DBNull.Value Then .NmDispositivo = CType(drBackups.Item("NmDispositivo"), String) Else .NmDispositivo = String.Empty
                    'Número de série do dispositivo selecionado
                    If drBackups.Item("DsSerie") IsNot DBNull.Value Then .DsSerie = CType(drBackups.Item("DsSerie"), String) Else .DsSerie = String.Empty
                    'Apelido do Dispositivo
                    If drBackups.Item("NmApelido") IsNot DBNull.Value Then .NmApelido = CType(drBackups.Item("NmApelido"), String) Else .NmApelido = String.Empty
                    'Porta do Hospedado
                    If drBackups.Item("NoPortaHospedado") IsNot DBNull.Value Then .NoPortaHospedado = CType(drBackups.Item("NoPortaHospedado"), String) Else .NoPortaHospedado = String.Empty
                    'No Checksum
                    If drBackups.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drBackups.Item("No_CheckSum"), Integer) Else .NoCheckSum = 0


                End With
                lstBackupsBO.Add(BackupsBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not drBackups Is Nothing Then drBackups.Close()
        End Try

        Return lstBackupsBO
    End Function

    ''' <summary>
    ''' Obter um registro de Backups Usando a PK
    ''' </summary>
    ''' <param name="IdBackup"></param>
    ''' <returns>Retornar Objeto de BackupsBO</returns>
    ''' <remarks>
    '''  Obter é diferente de consulta pois trás apenas um objeto enquanto consultar pode trazer "n" objetos!
    ''' </remarks>
    Public Function Obter(ByRef IdBackup As Integer) As BackupsBO
        'Se não foi passado um valor válido já joga uma exceção
        If IdBackup = 0 Then Throw New Exception("Erro na consulta da Backups, não foi informado o código para pesquisa")


        Dim daoBackups As IBackupsDAL = FabricaDeDados.FabricarBackupsDAL
        Dim drBackups As DbDataReader = Nothing
        Dim BackupsBO As BackupsBO = Nothing

        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drBackups = daoBackups._obter(BDados, IdBackup)
            'Ao informar o código já sabemos que irá retornar apenas uma row
            If drBackups.Read Then
                BackupsBO = New BackupsBO(BDados)

                With BackupsBO
                    'caminho do arquivo de backup na mídia externa 1
                    If drBackups.Item("DsCaminhoBackupEspelho1") IsNot DBNull.Value Then .DsCaminhoBackupEspelho1 = CType(drBackups.Item("DsCaminhoBackupEspelho1"), String) Else .DsCaminhoBackupEspelho1 = String.Empty
                    'caminho do arquivo de backup na mídia externa 2
                    If drBackups.Item("DsCaminhoBackupEspelho2") IsNot DBNull.Value Then .DsCaminhoBackupEspelho2 = CType(drBackups.Item("DsCaminhoBackupEspelho2"), String) Else .DsCaminhoBackupEspelho2 = String.Empty
                    'Caminho do arquivo de backup local
                    If drBackups.Item("DsCaminhoBackupLocal") IsNot DBNull.Value Then .DsCaminhoBackupLocal = CType(drBackups.Item("DsCaminhoBackupLocal"), String) Else .DsCaminhoBackupLocal = String.Empty
                    'caminho do arquivo de backup para a Nuvem
                    If drBackups.Item("DsCaminhoBackupNuvem") IsNot DBNull.Value Then .DsCaminhoBackupNuvem = CType(drBackups.Item("DsCaminhoBackupNuvem"), String) Else .DsCaminhoBackupNuvem = String.Empty
                    'Identificador da linha de backup para o cliente e o dispositivo selecionado
                    If drBackups.Item("IdBackup") IsNot DBNull.Value Then .IdBackup = CType(drBackups.Item("IdBackup"), Integer) Else .IdBackup = Nothing
                    'Identificador único do cliente
                    If drBackups.Item("IdCliente") IsNot DBNull.Value Then .IdCliente = CType(drBackups.Item("IdCliente"), Integer) Else .IdCliente = Nothing
                    'Identificador único do dispositivo a se fazer o backup
                    If drBackups.Item("IdDispositivo") IsNot DBNull.Value Then .IdDispositivo = CType(drBackups.Item("IdDispositivo"), Integer) Else .IdDispositivo = Nothing
                    'nome do banco de dados para o dispositivo selecionado
                    If drBackups.Item("NmBD") IsNot DBNull.Value Then .NmBD = CType(drBackups.Item("NmBD"), String) Else .NmBD = String.Empty
                    'Nome da instância do banco de dados para o dispositivo selecionado
                    If drBackups.Item("NmEstanciaBD") IsNot DBNull.Value Then .NmEstanciaBD = CType(drBackups.Item("NmEstanciaBD"), String) Else .NmEstanciaBD = String.Empty
                    'Número do plano de backup
                    If drBackups.Item("NoPlanoDeBackup") IsNot DBNull.Value Then .NoPlanoDeBackup = CType(drBackups.Item("NoPlanoDeBackup"), Integer) Else .NoPlanoDeBackup = Nothing
                    'Nome do dispositivo selecionado
                    If drBackups.Item("NmDispositivo") IsNot DBNull.Value Then .NmDispositivo = CType(drBackups.Item("NmDispositivo"), String) Else .NmDispositivo = String.Empty
                    'Número de série do dispositivo selecionado
                    If drBackups.Item("DsSerie") IsNot DBNull.Value Then .DsSerie = CType(drBackups.Item("DsSerie"), String) Else .DsSerie = String.Empty
                    'Apelido do Dispositivo
                    If drBackups.Item("NmApelido") IsNot DBNull.Value Then .NmApelido = CType(drBackups.Item("NmApelido"), String) Else .NmApelido = String.Empty
                    'Porta do Hospedado
                    If drBackups.Item("NoPortaHospedado") IsNot DBNull.Value Then .NoPortaHospedado = CType(drBackups.Item("NoPortaHospedado"), String) Else .NoPortaHospedado = String.Empty
                    'No Checksum
                    If drBackups.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drBackups.Item("No_CheckSum"), Integer) Else .NoCheckSum = 0

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not drBackups Is Nothing Then drBackups.Close()
        End Try

        Return BackupsBO
    End Function

    ''' <summary>
    ''' Consulta quais os backups que tem que ser feitos para o Dispositivo informado
    ''' </summary>
    ''' <param name="IdBackup">Se informado Row com todas as configurações que foram feitas para um Dispositivo no Cadastro de Dispositivos.</param>
    ''' <param name="IdCliente">Se informado Rows com todas as configurações do Backup do Cliente informado.</param>
    ''' <param name="IdDispositivo">Se informado Row com todas as configurações que foram feitas para o Dispositivo com o ID informado no Cadastro de Dispositivos.</param>
    ''' <returns>List com Objetos BackupsBO</returns>
    ''' <remarks>
    ''' Ao informar os paramentros serão acresentar ao SQL Query um WHERE para retornar apenas informações para os paramentros informados.
    ''' 
    ''' ESTE MÉTODO NÃO ABRE E FECHA CONEXÂO COM O BANCO DE DADOS 
    ''' </remarks>
    Friend Function _consultar(Optional ByVal IdBackup As Integer = 0, Optional ByVal IdCliente As Integer = 0, Optional ByVal IdDispositivo As Integer = 0) As List(Of BackupsBO)
        Dim daoBackups As IBackupsDAL = FabricaDeDados.FabricarBackupsDAL
        Dim drBackups As DbDataReader = Nothing
        Dim lstBackupsBO As New List(Of BackupsBO)
        Try
            'realiza a verificação de acesso ao método para o usuário
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Depois chamamos o método de consulta no DAL passando os parametros
            'que ele necessita para executar a SQL que trará os dados.

            drBackups = daoBackups._consultar(BDados, IdBackup, IdCliente, IdDispositivo)
            'Iteramos o DataReader e guardaremos em uma Lista de objetos
            'do tipo de BussinesObject que foram declarados no Model
            'em seguida montamos o objeto BO com os dados da tabela na base
            Do While drBackups.Read
                Dim BackupsBO As New BackupsBO(BDados)
                With BackupsBO

                    'caminho do arquivo de backup na mídia externa 1
                    If drBackups.Item("DsCaminhoBackupEspelho1") IsNot DBNull.Value Then .DsCaminhoBackupEspelho1 = CType(drBackups.Item("DsCaminhoBackupEspelho1"), String) Else .DsCaminhoBackupEspelho1 = String.Empty
                    'caminho do arquivo de backup na mídia externa 2
                    If drBackups.Item("DsCaminhoBackupEspelho2") IsNot DBNull.Value Then .DsCaminhoBackupEspelho2 = CType(drBackups.Item("DsCaminhoBackupEspelho2"), String) Else .DsCaminhoBackupEspelho2 = String.Empty
                    'Caminho do arquivo de backup local
                    If drBackups.Item("DsCaminhoBackupLocal") IsNot DBNull.Value Then .DsCaminhoBackupLocal = CType(drBackups.Item("DsCaminhoBackupLocal"), String) Else .DsCaminhoBackupLocal = String.Empty
                    'caminho do arquivo de backup para a Nuvem
                    If drBackups.Item("DsCaminhoBackupNuvem") IsNot DBNull.Value Then .DsCaminhoBackupNuvem = CType(drBackups.Item("DsCaminhoBackupNuvem"), String) Else .DsCaminhoBackupNuvem = String.Empty
                    'Identificador da linha de backup para o cliente e o dispositivo selecionado
                    If drBackups.Item("IdBackup") IsNot DBNull.Value Then .IdBackup = CType(drBackups.Item("IdBackup"), Integer) Else .IdBackup = Nothing
                    'Identificador único do cliente
                    If drBackups.Item("IdCliente") IsNot DBNull.Value Then .IdCliente = CType(drBackups.Item("IdCliente"), Integer) Else .IdCliente = Nothing
                    'Identificador único do dispositivo a se fazer o backup
                    If drBackups.Item("IdDispositivo") IsNot DBNull.Value Then .IdDispositivo = CType(drBackups.Item("IdDispositivo"), Integer) Else .IdDispositivo = Nothing
                    'nome do banco de dados para o dispositivo selecionado
                    If drBackups.Item("NmBD") IsNot DBNull.Value Then .NmBD = CType(drBackups.Item("NmBD"), String) Else .NmBD = String.Empty
                    'Nome da instância do banco de dados para o dispositivo selecionado
                    If drBackups.Item("NmEstanciaBD") IsNot DBNull.Value Then .NmEstanciaBD = CType(drBackups.Item("NmEstanciaBD"), String) Else .NmEstanciaBD = String.Empty
                    'Número do plano de backup
                    If drBackups.Item("NoPlanoDeBackup") IsNot DBNull.Value Then .NoPlanoDeBackup = CType(drBackups.Item("NoPlanoDeBackup"), Integer) Else .NoPlanoDeBackup = Nothing
                    'Nome do dispositivo selecionado
                    If drBackups.Item("NmDispositivo") IsNot DBNull.Value Then .NmDispositivo = CType(drBackups.Item("NmDispositivo"), String) Else .NmDispositivo = String.Empty
                    'Número de série do dispositivo selecionado
                    If drBackups.Item("DsSerie") IsNot DBNull.Value Then .DsSerie = CType(drBackups.Item("DsSerie"), String) Else .DsSerie = String.Empty
                    'Apelido do Dispositivo
                    If drBackups.Item("NmApelido") IsNot DBNull.Value Then .NmApelido = CType(drBackups.Item("NmApelido"), String) Else .NmApelido = String.Empty
                    'Porta do Hospedado
                    If drBackups.Item("NoPortaHospedado") IsNot DBNull.Value Then .NoPortaHospedado = CType(drBackups.Item("NoPortaHospedado"), String) Else .NoPortaHospedado = String.Empty
                    'No Checksum
                    If drBackups.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drBackups.Item("No_CheckSum"), Integer) Else .NoCheckSum = 0


                End With
                lstBackupsBO.Add(BackupsBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If Not drBackups Is Nothing Then drBackups.Close()
        End Try

        Return lstBackupsBO
    End Function

    ''' <summary>
    ''' Obter um registro de Backups Usando a PK.
    ''' </summary>
    ''' <param name="IdBackup"></param>
    ''' <returns>Retornar Objeto de BackupsBO</returns>
    ''' <remarks>
    '''  Obter é diferente de consulta pois trás apenas um objeto enquanto consultar pode trazer "n" objetos!
    ''' 
    ''' ESTE MÉTODO NÃO ABRE E FECHA CONEXÂO COM O BANCO DE DADOS 
    ''' </remarks>
    Friend Function _obter(ByRef IdBackup As Integer) As BackupsBO
        'Se não foi passado um valor válido já joga uma exceção
        If IdBackup = 0 Then Throw New Exception("Erro na consulta da Backups, não foi informado o código para pesquisa")


        Dim daoBackups As IBackupsDAL = FabricaDeDados.FabricarBackupsDAL
        Dim drBackups As DbDataReader = Nothing
        Dim BackupsBO As BackupsBO = Nothing

        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drBackups = daoBackups._obter(BDados, IdBackup)
            'Ao informar o código já sabemos que irá retornar apenas uma row
            If drBackups.Read Then
                BackupsBO = New BackupsBO(BDados)

                With BackupsBO
                    'caminho do arquivo de backup na mídia externa 1
                    If drBackups.Item("DsCaminhoBackupEspelho1") IsNot DBNull.Value Then .DsCaminhoBackupEspelho1 = CType(drBackups.Item("DsCaminhoBackupEspelho1"), String) Else .DsCaminhoBackupEspelho1 = String.Empty
                    'caminho do arquivo de backup na mídia externa 2
                    If drBackups.Item("DsCaminhoBackupEspelho2") IsNot DBNull.Value Then .DsCaminhoBackupEspelho2 = CType(drBackups.Item("DsCaminhoBackupEspelho2"), String) Else .DsCaminhoBackupEspelho2 = String.Empty
                    'Caminho do arquivo de backup local
                    If drBackups.Item("DsCaminhoBackupLocal") IsNot DBNull.Value Then .DsCaminhoBackupLocal = CType(drBackups.Item("DsCaminhoBackupLocal"), String) Else .DsCaminhoBackupLocal = String.Empty
                    'caminho do arquivo de backup para a Nuvem
                    If drBackups.Item("DsCaminhoBackupNuvem") IsNot DBNull.Value Then .DsCaminhoBackupNuvem = CType(drBackups.Item("DsCaminhoBackupNuvem"), String) Else .DsCaminhoBackupNuvem = String.Empty
                    'Identificador da linha de backup para o cliente e o dispositivo selecionado
                    If drBackups.Item("IdBackup") IsNot DBNull.Value Then .IdBackup = CType(drBackups.Item("IdBackup"), Integer) Else .IdBackup = Nothing
                    'Identificador único do cliente
                    If drBackups.Item("IdCliente") IsNot DBNull.Value Then .IdCliente = CType(drBackups.Item("IdCliente"), Integer) Else .IdCliente = Nothing
                    'Identificador único do dispositivo a se fazer o backup
                    If drBackups.Item("IdDispositivo") IsNot DBNull.Value Then .IdDispositivo = CType(drBackups.Item("IdDispositivo"), Integer) Else .IdDispositivo = Nothing
                    'nome do banco de dados para o dispositivo selecionado
                    If drBackups.Item("NmBD") IsNot DBNull.Value Then .NmBD = CType(drBackups.Item("NmBD"), String) Else .NmBD = String.Empty
                    'Nome da instância do banco de dados para o dispositivo selecionado
                    If drBackups.Item("NmEstanciaBD") IsNot DBNull.Value Then .NmEstanciaBD = CType(drBackups.Item("NmEstanciaBD"), String) Else .NmEstanciaBD = String.Empty
                    'Número do plano de backup
                    If drBackups.Item("NoPlanoDeBackup") IsNot DBNull.Value Then .NoPlanoDeBackup = CType(drBackups.Item("NoPlanoDeBackup"), Integer) Else .NoPlanoDeBackup = Nothing
                    'Nome do dispositivo selecionado
                    If drBackups.Item("NmDispositivo") IsNot DBNull.Value Then .NmDispositivo = CType(drBackups.Item("NmDispositivo"), String) Else .NmDispositivo = String.Empty
                    'Número de série do dispositivo selecionado
                    If drBackups.Item("DsSerie") IsNot DBNull.Value Then .DsSerie = CType(drBackups.Item("DsSerie"), String) Else .DsSerie = String.Empty
                    'Apelido do Dispositivo
                    If drBackups.Item("NmApelido") IsNot DBNull.Value Then .NmApelido = CType(drBackups.Item("NmApelido"), String) Else .NmApelido = String.Empty
                    'Porta do Hospedado
                    If drBackups.Item("NoPortaHospedado") IsNot DBNull.Value Then .NoPortaHospedado = CType(drBackups.Item("NoPortaHospedado"), String) Else .NoPortaHospedado = String.Empty
                    'No Checksum
                    If drBackups.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drBackups.Item("No_CheckSum"), Integer) Else .NoCheckSum = 0

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not drBackups Is Nothing Then drBackups.Close()
        End Try

        Return BackupsBO
    End Function

    ''' <summary>
    ''' Grava ou atualiza uma coleção de Backups no banco de dados
    ''' </summary>
    ''' <param name="BackupsBO">Lista de Objeto de BackupsBO</param>
    ''' <remarks>
    ''' Esta modelo abre uma conexão com o banco de dados, inicia uma transação,
    ''' tanto para inserção ou uma alteração é verificado se o objeto foi 
    ''' alterado através do EntidadeBaseBO.FoiAtualizado() se o
    ''' objeto foi atualizado, chamamos o metodo salvar que irá
    ''' gravar em banco os dados conforme as regras estabelecidas.
    '''
    ''' Este método pode ser expandido para manipular um conjunto de objetos
    ''' do BO para gravar todos ao mesmo tempo por isso passamos por referencia
    ''' uma lista de objetos.
    ''' </remarks>
    Public Sub Salvar(ByRef BackupsBO As List(Of BackupsBO))
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            Using setEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                'para cada objeto da lista
                For Each objBackupsBO As BackupsBO In BackupsBO
                    'verifica se foi atualizado no objeto
                    If objBackupsBO.FoiAtualizado Then
                        'e seta o banco de dados a ser usado caso seja diferente
                        'do inicial do objeto ( caso contrario haverá loop recursivos )
                        objBackupsBO.DefinirBDados(BDados)
                        'por fim chama o Salvar do objeto caso ele tenha sido modificado
                        objBackupsBO._salvar()
                    End If
                Next

                'Tudo OK então commita a transação
                setEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'Por fim fecha a conexão no banco
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Grava ou Atualiza um BackupsBO no banco de dados
    ''' </summary>
    ''' <param name="BackupsBO">Objeto do BackupsBO</param>
    ''' <remarks>
    ''' Esta modelo abre uma conexão com o banco de dados, inicia uma transação,
    ''' tanto para inserção ou uma alteração é verificado se o objeto foi 
    ''' alterado através do EntidadeBaseBO.FoiAtualizado() se o
    ''' objeto foi atualizado, chamamos o metodo salvar que irá
    ''' gravar em banco os dados conforme as regras estabelecidas
    '''
    ''' Este método pode ser expandido para manipular um  objetos
    ''' do BO para gravar  
    ''' </remarks>
    Public Sub Salvar(ByRef BackupsBO As BackupsBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            Using setEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                BackupsBO.DefinirBDados(BDados)
                BackupsBO._salvar()
                setEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Cria um Novo Objeto Backups
    ''' </summary>
    ''' <remarks>
    ''' Usado para criação de grids de entrada de dados e afins, não acessa banco de dados
    ''' </remarks>
    Public Function Novo() As BackupsBO
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New BackupsBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function Incluir(ByRef Backups As BackupsBO) As Integer
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            Backups.DefinirBDados(BDados)
            Return Backups._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Sub Alterar(ByRef Backups As BackupsBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Backups.DefinirBDados(BDados)
            Backups._alterar()
            Exit Sub
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui um objeto 
    ''' </summary>
    ''' <param name="BackupsBO">Objeto de BackupsBO</param>
    ''' <remarks>
    ''' Este modelo abre uma transação, seta o BDados do próprio objeto
    ''' para o da conexão atual e chama o _Excluir interno do BO
    ''' 
    ''' Por padrão para todo objeto do BO que tenha dependências em filhos e pais
    ''' que devam ser apagados em casacata é chamado um método estático para
    ''' excluir esses sub objetos chamando o objeto filho ou pai correspondente
    ''' e injetando o BDados por referência.
    ''' </remarks>
    Public Sub Excluir(ByRef BackupsBO As List(Of BackupsBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using setEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each objBackupsBO As BackupsBO In BackupsBO
                    objBackupsBO.DefinirBDados(BDados)
                    objBackupsBO._excluir()
                Next
                setEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Sub Excluir(ByRef BackupsBO As BackupsBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using setEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                BackupsBO.DefinirBDados(BDados)
                BackupsBO._excluir()
                setEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Imprimir"

    ''' <summary>Função que verifica se o acesso a determinado método é permitido</summary>
    ''' <param name="dsMetodo">String com o nome do método que o usuário quer acessar.</param>
    ''' <returns>Booliano, True ou False</returns>
    '''	<remarks>
    ''' Verifica a permissão  do usuário para determinado modo, re 
    ''' laciona todos os métodos possíveis e retorna verdadeiro ou falso caso o usuário
    ''' tenha permissão ao método que ele deseja acessar
    '''</remarks>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        _acessoPermitido = False
        Dim objUsuario As UsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        Dim objGrupoUsuario As GrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, objUsuario.IdGrupoUsuario)

        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True

            Case "Incluir"
                _acessoPermitido = True

            Case "Alterar"
                _acessoPermitido = True

            Case "Excluir"
                _acessoPermitido = True

            Case "Imprimir"
                _acessoPermitido = True

            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select
    End Function

#End Region


    ''' <summary>
    ''' Consulta quais os backups que tem que ser feitos para o Dispositivo informado
    ''' </summary>
    ''' <param name="NmApelido">se informado será usado para consultar o backup pelo Apelido do dispositivo.</param>
    ''' <param name="NmDispositivo">Se informado irá retornar apenas a configuração para o Dispositivo informado com base no Número de Série decadastro de Dispositivos.</param>
    ''' <returns>List com Objetos BackupsBO</returns>
    Public Function Consultar(Optional ByVal NmApelido As String = "", Optional ByVal NmDispositivo As String = "") As List(Of BackupsBO)
        Dim daoBackups As IBackupsDAL = FabricaDeDados.FabricarBackupsDAL
        Dim drBackups As DbDataReader = Nothing
        Dim lstBackupsBO As New List(Of BackupsBO)
        Try
            BDados.AbrirConexao()
            'realiza a verificação de acesso ao método para o usuário
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Depois chamamos o método de consulta no DAL passando os parametros
            'que ele necessita para executar a SQL que trará os dados.
            drBackups = daoBackups._consultar(BDados, NmApelido, NmDispositivo)
            'Iteramos o DataReader e guardaremos em uma Lista de objetos
            'do tipo de BussinesObject que foram declarados no Model
            'em seguida montamos o objeto BO com os dados da tabela na base
            Do While drBackups.Read
                Dim BackupsBO As New BackupsBO(BDados)
                With BackupsBO
                    'Identificador da linha de backup para o cliente e o dispositivo selecionado
                    If drBackups.Item("IdBackup") IsNot DBNull.Value Then .IdBackup = CType(drBackups.Item("IdBackup"), Integer) Else .IdBackup = Nothing
                    'caminho do arquivo de backup na mídia externa 1
                    If drBackups.Item("DsCaminhoBackupEspelho1") IsNot DBNull.Value Then .DsCaminhoBackupEspelho1 = CType(drBackups.Item("DsCaminhoBackupEspelho1"), String) Else .DsCaminhoBackupEspelho1 = String.Empty
                    'caminho do arquivo de backup na mídia externa 2
                    If drBackups.Item("DsCaminhoBackupEspelho2") IsNot DBNull.Value Then .DsCaminhoBackupEspelho2 = CType(drBackups.Item("DsCaminhoBackupEspelho2"), String) Else .DsCaminhoBackupEspelho2 = String.Empty
                    'Caminho do arquivo de backup local
                    If drBackups.Item("DsCaminhoBackupLocal") IsNot DBNull.Value Then .DsCaminhoBackupLocal = CType(drBackups.Item("DsCaminhoBackupLocal"), String) Else .DsCaminhoBackupLocal = String.Empty
                    'caminho do arquivo de backup para a Nuvem
                    If drBackups.Item("DsCaminhoBackupNuvem") IsNot DBNull.Value Then .DsCaminhoBackupNuvem = CType(drBackups.Item("DsCaminhoBackupNuvem"), String) Else .DsCaminhoBackupNuvem = String.Empty
                    'Identificador único do cliente
                    If drBackups.Item("IdCliente") IsNot DBNull.Value Then .IdCliente = CType(drBackups.Item("IdCliente"), Integer) Else .IdCliente = Nothing
                    'Apelido do Dispositivo
                    If drBackups.Item("NmApelido") IsNot DBNull.Value Then .NmApelido = CType(drBackups.Item("NmApelido"), String) Else .NmApelido = String.Empty
                    'Identificador único do dispositivo a se fazer o backup
                    If drBackups.Item("IdDispositivo") IsNot DBNull.Value Then .IdDispositivo = CType(drBackups.Item("IdDispositivo"), Integer) Else .IdDispositivo = Nothing
                    'nome do banco de dados para o dispositivo selecionado
                    If drBackups.Item("NmBD") IsNot DBNull.Value Then .NmBD = CType(drBackups.Item("NmBD"), String) Else .NmBD = String.Empty
                    'Nome da instância do banco de dados para o dispositivo selecionado
                    If drBackups.Item("NmEstanciaBD") IsNot DBNull.Value Then .NmEstanciaBD = CType(drBackups.Item("NmEstanciaBD"), String) Else .NmEstanciaBD = String.Empty
                    'Número do plano de backup
                    If drBackups.Item("NoPlanoDeBackup") IsNot DBNull.Value Then .NoPlanoDeBackup = CType(drBackups.Item("NoPlanoDeBackup"), Integer) Else .NoPlanoDeBackup = Nothing
                    'Nome do dispositivo selecionado
                    If drBackups.Item("NmDispositivo") IsNot DBNull.Value Then .NmDispositivo = CType(drBackups.Item("NmDispositivo"), String) Else .NmDispositivo = String.Empty
                    'Número de série do dispositivo selecionado
                    If drBackups.Item("DsSerie") IsNot DBNull.Value Then .DsSerie = CType(drBackups.Item("DsSerie"), String) Else .DsSerie = String.Empty
                    'Apelido do Dispositivo
                    If drBackups.Item("NmApelido") IsNot DBNull.Value Then .NmApelido = CType(drBackups.Item("NmApelido"), String) Else .NmApelido = String.Empty
                    'Porta do Hospedado
                    If drBackups.Item("NoPortaHospedado") IsNot DBNull.Value Then .NoPortaHospedado = CType(drBackups.Item("NoPortaHospedado"), String) Else .NoPortaHospedado = String.Empty
                    'No Checksum
                    If drBackups.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drBackups.Item("No_CheckSum"), Integer) Else .NoCheckSum = 0

                End With

                lstBackupsBO.Add(BackupsBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not drBackups Is Nothing Then drBackups.Close()
        End Try

        Return lstBackupsBO
    End Function


    ''' <summary>
    ''' Retorna a visão do BackupVO para a Aplicação IComCliente 
    ''' </summary>
    ''' <param name="IdBackup"></param>
    ''' <param name="IdCliente"></param>
    ''' <param name="IdDispositivo"></param>
    ''' <param name="NmDispositivo"></param>
    ''' <param name="DsSerie"></param>
    ''' <returns>A Visão de Backup que se usa para transportação de dados</returns>
    Public Function ObterConfiguracaoBackup(Optional ByVal IdBackup As Integer = 0, Optional ByVal IdCliente As Integer = 0, Optional ByVal IdDispositivo As Integer = 0, Optional ByVal NmDispositivo As String = "",
            Optional ByVal DsSerie As String = "") As List(Of BackupVO)


        Dim daoBackups As IBackupsDAL = FabricaDeDados.FabricarBackupsDAL
        Dim drBackups As DbDataReader = Nothing

        Dim lstBackupVO As New List(Of BackupVO)

        Try
            BDados.AbrirConexao()

            drBackups = daoBackups._obterConfiguracaoBackup(BDados, IdBackup, IdCliente, IdDispositivo, NmDispositivo, DsSerie)

            Do While drBackups.Read

                Dim ovoBackup As New BackupVO

                With ovoBackup
                    'Identificador da linha de backup para o cliente e o dispositivo selecionado
                    If drBackups.Item("IdBackup") IsNot DBNull.Value Then .IdBackup = CType(drBackups.Item("IdBackup"), Integer) Else .IdBackup = 0
                    'caminho do arquivo de backup na mídia externa 1
                    If drBackups.Item("DsCaminhoBackupEspelho1") IsNot DBNull.Value Then .DsCaminhoBackupEspelho1 = CType(drBackups.Item("DsCaminhoBackupEspelho1"), String) Else .DsCaminhoBackupEspelho1 = String.Empty
                    'caminho do arquivo de backup na mídia externa 2
                    If drBackups.Item("DsCaminhoBackupEspelho2") IsNot DBNull.Value Then .DsCaminhoBackupEspelho2 = CType(drBackups.Item("DsCaminhoBackupEspelho2"), String) Else .DsCaminhoBackupEspelho2 = String.Empty
                    'Caminho do arquivo de backup local
                    If drBackups.Item("DsCaminhoBackupLocal") IsNot DBNull.Value Then .DsCaminhoBackupLocal = CType(drBackups.Item("DsCaminhoBackupLocal"), String) Else .DsCaminhoBackupLocal = String.Empty
                    'caminho do arquivo de backup para a Nuvem
                    If drBackups.Item("DsCaminhoBackupNuvem") IsNot DBNull.Value Then .DsCaminhoBackupNuvem = CType(drBackups.Item("DsCaminhoBackupNuvem"), String) Else .DsCaminhoBackupNuvem = String.Empty
                    'Número de série do dispositivo selecionado
                    If drBackups.Item("DsSerie") IsNot DBNull.Value Then .DsSerie = CType(drBackups.Item("DsSerie"), String) Else .DsSerie = String.Empty
                    'Identificador único do cliente
                    If drBackups.Item("IdCliente") IsNot DBNull.Value Then .IdCliente = CType(drBackups.Item("IdCliente"), Integer) Else .IdCliente = 0
                    'Apelido do Dispositivo
                    If drBackups.Item("NmApelido") IsNot DBNull.Value Then .NmApelido = CType(drBackups.Item("NmApelido"), String) Else .NmApelido = String.Empty
                    'nome do banco de dados para o dispositivo selecionado
                    If drBackups.Item("NmBD") IsNot DBNull.Value Then .NmBD = CType(drBackups.Item("NmBD"), String) Else .NmBD = String.Empty
                    'Nome do dispositivo selecionado
                    If drBackups.Item("NmDispositivo") IsNot DBNull.Value Then .NmDispositivo = CType(drBackups.Item("NmDispositivo"), String) Else .NmDispositivo = String.Empty
                    'Nome da instância do banco de dados para o dispositivo selecionado
                    If drBackups.Item("NmEstanciaBD") IsNot DBNull.Value Then .NmEstanciaBD = CType(drBackups.Item("NmEstanciaBD"), String) Else .NmEstanciaBD = String.Empty
                    'Número do plano de backup
                    If drBackups.Item("NoPlanoDeBackup") IsNot DBNull.Value Then .NoPlanoDeBackup = CType(drBackups.Item("NoPlanoDeBackup"), Integer) Else .NoPlanoDeBackup = 0
                    'Porta do Hospedado
                    If drBackups.Item("NoPortaHospedado") IsNot DBNull.Value Then .NoPortaHospedado = CType(drBackups.Item("NoPortaHospedado"), Integer) Else .NoPortaHospedado = 0
                End With

                lstBackupVO.Add(ovoBackup)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not drBackups Is Nothing Then drBackups.Close()
        End Try

        Return lstBackupVO
    End Function

    ''' <summary>
    ''' Importa os dados do arquivo Local para a Tabela Backups, Complementando os campos de idDispositivo e idCliente
    ''' </summary>
    ''' <param name="IdBackup"></param>
    ''' <param name="IdCliente"></param>
    ''' <param name="IdDispositivo"></param>
    ''' <param name="NoPlanoDeBackup"></param>
    ''' <param name="DsCaminhoBackupLocal"></param>
    ''' <param name="DsCaminhoBackupEspelho1"></param>
    ''' <param name="DsCaminhoBackupEspelho2"></param>
    ''' <param name="NmEstanciaBD"></param>
    ''' <param name="NmBD"></param>
    ''' <param name="DsSerie"></param>
    ''' <param name="NmDispositivo"></param>
    Public Sub InserirDadosNaTabelaBackupComBaseNoArquivoLocal(ByVal IdBackup As Integer, ByVal IdCliente As Integer, ByVal IdDispositivo As Integer, ByVal NoPlanoDeBackup As Integer,
                    ByVal DsCaminhoBackupLocal As String, ByVal DsCaminhoBackupEspelho1 As String, ByVal DsCaminhoBackupEspelho2 As String,
                    ByVal NmEstanciaBD As String, ByVal NmBD As String, ByVal DsSerie As String, ByVal NmDispositivo As String)

        Dim daoBackups As IBackupsDAL = FabricaDeDados.FabricarBackupsDAL
        Try
            BDados.AbrirConexao()
            daoBackups._inserirDadosNaTabelaBackupComBaseNoArquivoLocal(Me.BDados, IdBackup, IdCliente, IdDispositivo, NoPlanoDeBackup, DsCaminhoBackupLocal, DsCaminhoBackupEspelho1, DsCaminhoBackupEspelho2,
                                NmEstanciaBD, NmBD, DsSerie, NmDispositivo)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

End Class
