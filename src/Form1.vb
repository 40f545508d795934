' On button click, queries the native upgrade library, offers to run the upgrade if one exists,
' then exits.
Partial Class Form1

    Private HaveNewVersion As Integer

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Mode 1 checks; any return other than 1 counts as up to date.
        HaveNewVersion = lesdk.requestUpgrade(1, "", 0, "")
        If HaveNewVersion = 1 Then
            If MsgBox("检测到软件有新版本，是否在线升级?注意：选择升级前请先退出AutoFTA软件", vbYesNo, "提示") = vbYes Then
                lesdk.requestUpgrade(2, "", 0, "")
            End If
        Else
            MsgBox("软件已是最新版本", vbInformation, "提示")
        End If
        Application.Exit()
    End Sub
End Class
