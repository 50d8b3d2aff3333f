' Stand-in for the suite's InovarMais.Core.Web: the base form and user control of its screens,
' with SendFile, which here writes the file into the downloads folder of the settings
' (appSettings "DownloadsFolder", else ./downloads) and prints its path.
Imports System.Configuration
Imports System.IO

Namespace InovarMais.Core.Web

    Public Class FormBase
        Inherits Gizmox.WebGUI.Forms.Form

        Public Sub SendFile(contents As Byte(), fileName As String, contentType As InovarMais.Core.Shared.DownloadContentType)
            Downloads.Save(contents, fileName)
        End Sub
    End Class

    Public Class UserControlBase
        Inherits Gizmox.WebGUI.Forms.UserControl

        Public Sub SendFile(contents As Byte(), fileName As String, contentType As InovarMais.Core.Shared.DownloadContentType)
            Downloads.Save(contents, fileName)
        End Sub
    End Class

    Friend Module Downloads
        Function Save(contents As Byte(), fileName As String) As String
            Dim folder = If(ConfigurationManager.AppSettings("DownloadsFolder"), "downloads")
            Directory.CreateDirectory(folder)
            Dim path = IO.Path.GetFullPath(IO.Path.Combine(folder, IO.Path.GetFileName(fileName)))
            File.WriteAllBytes(path, contents)
            Console.WriteLine(path)
            Return path
        End Function
    End Module

End Namespace

Namespace InovarMais.Core.Shared

    ''' <summary>How a sent file is offered to the browser.</summary>
    Public Enum DownloadContentType
        Attachment
        Excel
    End Enum

End Namespace
