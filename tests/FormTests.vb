Imports System.IO
Imports Xunit

Public Class FormTests
    ''' <summary>
    ''' App subclasses the generated application class so the test can reach the protected
    ''' OnCreateMainForm without starting a message loop.
    ''' </summary>
    Private Class App
        Inherits LeUpdate.My.MyApplication

        Function CreatedMainForm() As Form
            OnCreateMainForm()
            Return MainForm
        End Function
    End Class

    <Fact>
    Sub StartMakesForm1TheMainForm()
        Assert.IsType(Of LeUpdate.Form1)(New App().CreatedMainForm())
    End Sub

    ' Clicks 检查升级 in an install folder, answers the message box and checks its buttons and the
    ' version then installed.
    <Theory>
    <InlineData("1.9", "1.10", DialogResult.Yes, "No,Yes", "1.10")>
    <InlineData("1.9", "1.10", DialogResult.No, "No,Yes", "1.9")>
    <InlineData("1.10", "1.9", DialogResult.OK, "OK", "1.10")>
    Sub CheckForUpgrade(installed As String, offered As String, answer As DialogResult, buttons As String, nowInstalled As String)
        ' A random folder under the temp path gives each case its own version files.
        Dim root = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(root, "source"))
        File.WriteAllText(Path.Combine(root, "version.txt"), installed)
        File.WriteAllText(Path.Combine(root, "source", "version.txt"), offered)
        Environment.CurrentDirectory = root
        Environment.SetEnvironmentVariable("LEASUP_SOURCE", Path.Combine(root, "source"))
        Dim seen = ""
        ' A Windows Forms timer ticks on the UI thread, so it still fires while PerformClick is
        ' blocked in the message box's modal loop.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                ' Any open form other than Form1 is taken to be the box; until one appears the
                ' tick simply returns.
                Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) Not TypeOf f Is LeUpdate.Form1)
                If box Is Nothing Then Return
                timer.Stop()
                ' Button captions are sorted before joining, so Yes and No always give "No,Yes",
                ' as in the InlineData.
                seen = String.Join(",", box.Controls.OfType(Of Button)().Select(Function(b) b.Text).OrderBy(Function(t) t))
                ' Setting DialogResult closes the modal box and makes the click see that answer.
                box.DialogResult = answer
            End Sub
        Using form As New LeUpdate.Form1()
            form.Show()
            timer.Start()
            form.Button1.PerformClick()
            Application.DoEvents() ' takes the quit that Application.Exit posts, so that a later test's box stays open
        End Using
        Assert.Equal(buttons, seen)
        Assert.Equal(nowInstalled, File.ReadAllText(Path.Combine(root, "version.txt")))
    End Sub
End Class
