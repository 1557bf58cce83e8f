' Stand-in for the fax software's two ActiveX controls (send-folder converter and fax monitor): a
' device and its host program are not to be had here. No dialling and no real fax format: the send
' folder is the folder that the environment variable SFW_SEND_FOLDER names, a conversion copies the
' TIFF, and a send is recorded in send.log in the send folder and in the stand-in's monitor window.
Namespace AxStarFax

    Public Class AxSfwDoc
        Inherits Control

        ' "" when the setting is missing or its folder does not exist
        Public Sub GetStarFaxSendFolder(ByRef strPath As String)
            strPath = Environment.GetEnvironmentVariable("SFW_SEND_FOLDER")
            If String.IsNullOrEmpty(strPath) OrElse Not Directory.Exists(strPath) Then strPath = ""
        End Sub

        Public Function ConvertStarFaxFile(strTiff As String, strSfd As String, ByRef intPage As Short,
                                           ByRef intNumPage As Short, ByRef intCurrentPage As Short, intReduction As Short) As Integer
            If Not File.Exists(strTiff) Then Return -1
            File.Copy(strTiff, strSfd, True)
            Return 0
        End Function
    End Class

    Public Class AxSTARFAX
        Inherits Control

        Private mfrmMonitor As Form
        Private mlstSent As ListBox

        ' 0 while the monitor is not running; closing its window stops it.
        Public ReadOnly Property MonStatus As Integer
            Get
                Return If(mfrmMonitor Is Nothing OrElse mfrmMonitor.IsDisposed, 0, 1)
            End Get
        End Property

        Public Function MonExec(intMode As Integer) As Integer
            mlstSent = New ListBox With {.Dock = DockStyle.Fill}
            mfrmMonitor = New Form With {.Text = "FAX monitor (stand-in)", .Size = New Size(520, 240)}
            mfrmMonitor.Controls.Add(mlstSent)
            mfrmMonitor.Show()
            Return 0
        End Function

        Public Function FaxSendEx(strDestName As String, strSfdFile As String, strFaxNo As String, strMemo As String) As Integer
            If Not File.Exists(strSfdFile) Then Return -1
            Dim strLine As String = String.Join(vbTab, Now.ToString("yyyy/MM/dd HH:mm:ss"), strDestName, strFaxNo, strSfdFile)
            File.AppendAllText(Path.Combine(Environment.GetEnvironmentVariable("SFW_SEND_FOLDER"), "send.log"), strLine & vbLf)
            If MonStatus <> 0 Then mlstSent.Items.Add(strLine)
            Return 0
        End Function
    End Class

End Namespace
