' Stands in for the municipal enrolment central: the console program that starts it. It reads its
' settings (first argument: central.json), loads its state from the data folder (second argument)
' and answers on http://127.0.0.1:{Porta}/ until it is stopped.
Imports System.Threading

Public Module Programa

    Public Function Main(args As String()) As Integer
        Dim caminhoDefinicoes = If(args.Length > 0, args(0), "central.json")
        Dim pastaDados = If(args.Length > 1, args(1), ".central")
        Json.Configura()

        Dim definicoes As Definicoes
        Try
            definicoes = Json.Le(Of Definicoes)(File.ReadAllText(caminhoDefinicoes))
        Catch ex As Exception
            Console.Error.WriteLine("Central: não consegui ler as definições em " & caminhoDefinicoes & ": " & ex.Message)
            Return 2
        End Try

        Dim servidor As New Servidor(definicoes, pastaDados)
        Dim ouvinte As New HttpListener()
        Dim prefixo = "http://127.0.0.1:" & definicoes.Porta & "/"
        ouvinte.Prefixes.Add(prefixo)
        Try
            ouvinte.Start()
        Catch ex As Exception
            Console.Error.WriteLine("Central: não consegui ouvir em " & prefixo & ": " & ex.Message)
            Return 3
        End Try
        Console.WriteLine("Central a ouvir em " & prefixo & " (dados em " & servidor.CaminhoEstado & ")")

        While ouvinte.IsListening
            Dim contexto As HttpListenerContext
            Try
                contexto = ouvinte.GetContext()
            Catch ex As HttpListenerException
                Exit While
            End Try
            ThreadPool.QueueUserWorkItem(Sub(o) servidor.Atende(DirectCast(o, HttpListenerContext)), contexto)
        End While
        Return 0
    End Function

End Module
