' Stand-in for the suite's InovarMais.Core data access: SQL runs the program's SQL on MariaDB
' through MySqlConnector, after rewriting the few SQL Server idioms that the program writes.
Imports System.Text.RegularExpressions
Imports MySqlConnector
Imports InovarMais.Core.Shared

Namespace InovarMais.Core.Shared

    ''' <summary>The suite's databases, each with its own connection string.</summary>
    Public Enum BdItem
        Sase
        Efa
        FModulares
        Ident
        Imagens
        Misi
        Pessoal
        Profissional
        Recorrente
        Basico
        Utilizadores
    End Enum

End Namespace

Namespace InovarMais.Core

    Public Class SQL
        Private Shared ReadOnly connectionStrings As New Dictionary(Of BdItem, String)

        Private Shared ReadOnly rewrites As (Pattern As Regex, Replacement As String)() = {
            (New Regex("\bisnull\s*\(", RegexOptions.IgnoreCase), "ifnull("),
            (New Regex("\[dbo\]\.\[(\w+)\]\.\[(\w+)\]", RegexOptions.IgnoreCase), "$1.$2"),
            (New Regex("(\w+)\.dbo\.(\w+)", RegexOptions.IgnoreCase), "$1.$2"),
            (New Regex("\s+collate\s+\w+", RegexOptions.IgnoreCase), ""),
            (New Regex("\bconvert\s*\(\s*n?varchar\s*\(\s*(\d+)\s*\)\s*,\s*([^()]+?)\s*\)", RegexOptions.IgnoreCase), "CAST($2 AS CHAR($1))")}

        Public Shared Sub SetConnectionString(bd As BdItem, connectionString As String)
            connectionStrings(bd) = connectionString
        End Sub

        Public Shared Function GetBdName(bd As BdItem) As String
            Return New MySqlConnectionStringBuilder(connectionStrings(bd)).Database
        End Function

        ''' <summary>Runs a statement and returns what it selects (an empty table for other statements).</summary>
        Public Shared Function Q(bd As BdItem, sqlText As String, ParamArray parameters As MySqlParameter()) As DataTable
            For Each rewrite In rewrites
                sqlText = rewrite.Pattern.Replace(sqlText, rewrite.Replacement)
            Next
            Using connection As New MySqlConnection(connectionStrings(bd)), command As New MySqlCommand(sqlText, connection)
                command.Parameters.AddRange(parameters)
                connection.Open()
                Dim table As New DataTable
                Using reader = command.ExecuteReader()
                    table.Load(reader)
                End Using
                Return table
            End Using
        End Function
    End Class

End Namespace

Namespace InovarMais.Core.Web

    ''' <summary>A screen that the suite's access configuration lists.</summary>
    Public Interface IConfigureAccess
        ReadOnly Property Grupo As String
        ReadOnly Property NomeDescritivo As String
    End Interface

End Namespace

Namespace InovarMais.Core.Web.Style

    ''' <summary>The suite's styling of the web controls: the desktop keeps Windows Forms' look.</summary>
    Public Class Styler
        Public Shared Sub ForceApply(control As System.Windows.Forms.Control)
        End Sub
    End Class

End Namespace
