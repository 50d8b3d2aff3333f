' Stand-in for the suite's InovarDal.SubSonicHelper: the connection string of each database,
' from the settings (connectionStrings by the database's name, else the one named "Inovar").
Imports System.Configuration

Namespace InovarDal.SubSonicHelper.ConnString

    Public Class SubsonicProviderHelpers

        Public Shared Function Read(name As String) As String
            Dim setting = If(ConfigurationManager.ConnectionStrings(name), ConfigurationManager.ConnectionStrings("Inovar"))
            Return setting?.ConnectionString
        End Function

        Public Shared ReadOnly Property Sase As String = Read("Sase")
        Public Shared ReadOnly Property Efa As String = Read("Efa")
        Public Shared ReadOnly Property FModulares As String = Read("FModulares")
        Public Shared ReadOnly Property Ident As String = Read("Ident")
        Public Shared ReadOnly Property Imagens As String = Read("Imagens")
        Public Shared ReadOnly Property Misi As String = Read("Misi")
        Public Shared ReadOnly Property Pessoal As String = Read("Pessoal")
        Public Shared ReadOnly Property Profissional As String = Read("Profissional")
        Public Shared ReadOnly Property Recorrente As String = Read("Recorrente")
        Public Shared ReadOnly Property Basico As String = Read("Basico")

    End Class

End Namespace
