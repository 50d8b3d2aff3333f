' Prepares the form when it loads: it registers connection strings for each database item, then
' adds a menu docked along the top.
Imports InovarMais.Core
Imports InovarMais.Core.Shared
Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Runs before the menu is created and populated, so every connection string is already
        ' registered when PopulateForm is called.
        SetConnectionString()

        Dim menu As New MenuCM With {.Dock = Gizmox.WebGUI.Forms.DockStyle.Top}
        menu.PopulateForm(1, 1105, 2018, 172250, False, "asdasd")

        Me.Controls.Add(menu)

    End Sub

    ''' <summary>
    ''' Ten database items take their strings from the SubSonic provider helpers, and only the users
    ''' database takes its string from the EnsinoBasico configuration.
    ''' </summary>
    Private Sub SetConnectionString()
        SQL.SetConnectionString(BdItem.Sase, InovarDal.SubSonicHelper.ConnString.SubsonicProviderHelpers.Sase)
        SQL.SetConnectionString(BdItem.Efa, InovarDal.SubSonicHelper.ConnString.SubsonicProviderHelpers.Efa)
        SQL.SetConnectionString(BdItem.FModulares, InovarDal.SubSonicHelper.ConnString.SubsonicProviderHelpers.FModulares)
        SQL.SetConnectionString(BdItem.Ident, InovarDal.SubSonicHelper.ConnString.SubsonicProviderHelpers.Ident)
        SQL.SetConnectionString(BdItem.Imagens, InovarDal.SubSonicHelper.ConnString.SubsonicProviderHelpers.Imagens)
        SQL.SetConnectionString(BdItem.Misi, InovarDal.SubSonicHelper.ConnString.SubsonicProviderHelpers.Misi)
        SQL.SetConnectionString(BdItem.Pessoal, InovarDal.SubSonicHelper.ConnString.SubsonicProviderHelpers.Pessoal)
        SQL.SetConnectionString(BdItem.Profissional, InovarDal.SubSonicHelper.ConnString.SubsonicProviderHelpers.Profissional)
        SQL.SetConnectionString(BdItem.Recorrente, InovarDal.SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente)
        SQL.SetConnectionString(BdItem.Basico, InovarDal.SubSonicHelper.ConnString.SubsonicProviderHelpers.Basico)
        SQL.SetConnectionString(BdItem.Utilizadores, EnsinoBasico.Vars.Config.UtilizadoresCnnStr)
    End Sub

End Class
