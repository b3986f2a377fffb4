Imports VOL.Enumeracao

''' <summary>
''' Contexto do banco (EF Core com PostgreSQL). Há um por thread, compartilhado por todos os objetos
''' Dal: o que um Dal lê e altera é gravado pelo SubmitChanges de outro.
''' </summary>
Public Class EvimailDataContext
    Inherits DbContext

    <ThreadStatic> Private Shared oAtual As EvimailDataContext
    Private Shared blnCriado As Boolean

    Shared Sub New()
        'Datas gravadas como timestamp sem fuso, como vêm da aplicação
        AppContext.SetSwitch("Npgsql.EnableLegacyTimestampBehavior", True)
    End Sub

    ''' <summary>
    ''' O contexto da thread corrente; no primeiro uso cria o banco, se vazio, com as linhas fixas.
    ''' </summary>
    Public Shared ReadOnly Property Atual As EvimailDataContext
        Get
            If oAtual Is Nothing Then
                oAtual = New EvimailDataContext()
                SyncLock GetType(EvimailDataContext)
                    If Not blnCriado Then
                        oAtual.Database.EnsureCreated()
                        blnCriado = True
                    End If
                End SyncLock
            End If
            Return oAtual
        End Get
    End Property

    Protected Overrides Sub OnConfiguring(optionsBuilder As DbContextOptionsBuilder)
        optionsBuilder.UseNpgsql(System.Configuration.ConfigurationManager.ConnectionStrings("Evimail").ConnectionString).UseLazyLoadingProxies()
    End Sub

    Protected Overrides Sub OnModelCreating(modelBuilder As ModelBuilder)
        For Each tipo In GetType(Usuario).Assembly.GetTypes().Where(Function(t) t.Namespace = GetType(Usuario).Namespace AndAlso Not t.Name.StartsWith("proc"))
            modelBuilder.Entity(tipo)
        Next
        modelBuilder.Entity(Of Permissao).HasKey("CodUsuarioManutencao", "CodManutencao")
        modelBuilder.Entity(Of Usuario).HasOne(Function(o) o.UsuarioPF).WithOne().HasForeignKey(Of UsuarioPF)("CodUsuario")
        modelBuilder.Entity(Of Usuario).HasOne(Function(o) o.UsuarioPJ).WithOne().HasForeignKey(Of UsuarioPJ)("CodUsuario")
        modelBuilder.Entity(Of Usuario).HasOne(Function(o) o.ConfirmacaoCadastro).WithOne().HasForeignKey(Of ConfirmacaoCadastro)("CodUsuario")
        modelBuilder.Entity(Of Email).HasOne(Function(o) o.EmailConteudo).WithOne().HasForeignKey(Of EmailConteudo)("CodEmail")

        modelBuilder.Entity(Of TiposServico).HasData(
            New TiposServico With {.CodTipoServico = EnumTipoServico.Periodo, .Descricao = "Periodo"},
            New TiposServico With {.CodTipoServico = EnumTipoServico.CreditoEmail, .Descricao = "CreditoEmail"})
        modelBuilder.Entity(Of TiposTelefone).HasData(
            New TiposTelefone With {.CodTipoTelefone = 1, .Descricao = "Residencial"},
            New TiposTelefone With {.CodTipoTelefone = 2, .Descricao = "Comercial"},
            New TiposTelefone With {.CodTipoTelefone = 3, .Descricao = "Celular"})
    End Sub

End Class
