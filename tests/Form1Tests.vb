Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports Xunit

' Runs the update job through Form1 against the box stand-in (stubs/vpnbox) whose folder VPNBOX_DIR names.
Public Class Form1Tests
    Private ReadOnly box As String = Environment.GetEnvironmentVariable("VPNBOX_DIR")

    ''' <summary>
    ''' Shared by both update tests: shows the form, enters the loopback address, clicks, and
    ''' requires the completion text in Label2 before the caller checks any files.
    ''' </summary>
    Private Sub RunUpdate()
        Using form As New Form1()
            form.Show()
            form.TextBox1.Text = "127.0.0.1"
            form.Button1.PerformClick()
            Assert.Equal("完了しました", form.Label2.Text)
        End Using
    End Sub

    <Fact>
    Public Sub UpdateWritesThePageAndKeepsAChangedPassword()
        RunUpdate()
        ' The page is read as shift_jis so the Japanese title compares correctly; index 54 is the
        ' 55th line.
        Dim page = File.ReadAllLines(Path.Combine(box, "var/www/index.php"), Encoding.GetEncoding("shift_jis"))
        Assert.Equal(442, page.Length)
        Assert.Equal("<title>VPNサーバーBOX2</title>", page(54))
        Assert.False(File.Exists(Path.Combine(box, "var/www/updatefile1.txt")))
        Assert.False(File.Exists(Path.Combine(box, "var/www/updatefile2.txt")))
        Assert.Equal("admin", File.ReadAllText(Path.Combine(box, "etc/ServerPassword")))

        ' A password changed on the settings page stays for the next update.
        Dim ssh As New Tamir.SharpSsh.SshExec("127.0.0.1", "root", "<ROOT_PASSWORD>")
        ' Changes the password over SSH directly, outside Form1, so the second update must keep
        ' "changed" rather than restoring "admin".
        ssh.Connect()
        ssh.RunCommand("echo -n changed > /etc/ServerPassword")
        ssh.Close()
        RunUpdate()
        Assert.Equal("changed", File.ReadAllText(Path.Combine(box, "etc/ServerPassword")))
    End Sub

    <Fact>
    Public Sub AddressWithoutBoxShowsMessageAndClearsFields()
        Dim shown As Boolean
        ' The click blocks while a second form is open, so this timer closes it every 500 ms and
        ' records that it appeared.
        Using form As New Form1(), closer As New Timer With {.Interval = 500}
            AddHandler closer.Tick, Sub()
                                        If Application.OpenForms.Count > 1 Then shown = True : Application.OpenForms(1).Close()
                                    End Sub
            form.Show()
            closer.Start()
            ' No box answers on this address.
            form.TextBox1.Text = "127.0.0.2"
            form.Button1.PerformClick()
            Assert.True(shown)
            Assert.Equal("", form.TextBox1.Text)
            Assert.Equal("", form.Label2.Text)
        End Using
    End Sub
End Class
