' Stand-in for the suite's EnsinoBasico.Vars: the settings of the basic-education module that the
' program reads, here the connection string of the Utilizadores (users) database, taken from the
' settings as InovarDal.SubSonicHelper takes the others: connectionStrings "Utilizadores", else
' the one named "Inovar" (Nothing when neither is set).
Imports System.Configuration

Namespace EnsinoBasico

    Public Class Vars

        Public Class Config

            Public Shared ReadOnly Property UtilizadoresCnnStr As String
                Get
                    Dim setting = If(ConfigurationManager.ConnectionStrings("Utilizadores"), ConfigurationManager.ConnectionStrings("Inovar"))
                    Return setting?.ConnectionString
                End Get
            End Property

        End Class

    End Class

End Namespace
