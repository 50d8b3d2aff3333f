' Stand-in for Visual WebGUI's Gizmox.WebGUI.Common.Resources: the handle of an uploaded file.
Namespace Gizmox.WebGUI.Common.Resources

    Public Class HttpPostedFileHandle
        ''' <summary>Where the uploaded file lies on this machine.</summary>
        Public ReadOnly Property FileName As String
        ''' <summary>The file's name as the user chose it.</summary>
        Public ReadOnly Property PostedFileName As String

        Public Sub New(fileName As String, postedFileName As String)
            Me.FileName = fileName
            Me.PostedFileName = postedFileName
        End Sub
    End Class

End Namespace
