Imports ManageExcel
Imports System.Data.OleDb
Imports Relatorios = Relatorios.Alunos.NovaPasta1
Imports InovarAlunos.Commons

Partial Public Class MapIGEFEDGEEC


End Class
