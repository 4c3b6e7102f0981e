' Shows a settings dialog whose three check boxes are stored in the registry. Loading fills them
' from the registry; Button1 writes them back and closes, and Button2 closes without saving. The
' confirm flag sits under the program's own machine key, start-with-Windows is a value in the
' machine Run key, and script association is a set of class keys for the .pgac extension. Load and
' save use the same key and value names, so a change to one side must also be made to the other.
Imports Microsoft.Win32

Public Class Form4

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Save the settings
        Dim rgkLocal As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\PGAutoClicker", RegistryKeyPermissionCheck.ReadWriteSubTree)
        ' The Boolean is stored as its text, "True" or "False", which the load converts back into
        ' Checked.
        rgkLocal.SetValue("Confirm", CheckBox3.Checked)
        rgkLocal.Close()
        ' Each Try swallows any failure, such as lacking rights to the machine-wide keys, so the
        ' dialog still closes; the settings write above has no Try.
        Try
            ' Windows registry (start with windows part)
            rgkLocal = Registry.LocalMachine.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Run", RegistryKeyPermissionCheck.ReadWriteSubTree)
            If CheckBox1.Checked = True Then
                ' The path is quoted so spaces don't split it, and the trailing 1 is passed as an
                ' argument when Windows starts the program.
                rgkLocal.SetValue("GALMEZA Auto Clicker", """" & Application.ExecutablePath & """ 1")
            Else
                ' False: a value that is already absent is no error, so the key is still closed.
                rgkLocal.DeleteValue("GALMEZA Auto Clicker", False)
            End If
            rgkLocal.Close()
        Catch ex As Exception
        End Try
        Try
            If CheckBox2.Checked = True Then
                rgkLocal = Registry.ClassesRoot.CreateSubKey(".pgac", RegistryKeyPermissionCheck.ReadWriteSubTree)
                ' The empty name sets the key's default value, pointing the extension at the
                ' PGACScriptFile class that holds the description, icon and commands.
                rgkLocal.SetValue("", "PGACScriptFile")
                rgkLocal.Close()

                rgkLocal = Registry.ClassesRoot.CreateSubKey("PGACScriptFile", RegistryKeyPermissionCheck.ReadWriteSubTree)
                rgkLocal.SetValue("", "GALMEZA Auto Clicker Script")
                rgkLocal.Close()

                rgkLocal = Registry.ClassesRoot.CreateSubKey("PGACScriptFile\DefaultIcon", RegistryKeyPermissionCheck.ReadWriteSubTree)
                rgkLocal.SetValue("", Application.ExecutablePath)
                rgkLocal.Close()

                rgkLocal = Registry.ClassesRoot.CreateSubKey("PGACScriptFile\shell\open\command", RegistryKeyPermissionCheck.ReadWriteSubTree)
                ' Windows replaces %1 with the opened file's path; the quotes keep paths with spaces whole.
                rgkLocal.SetValue("", """" & Application.ExecutablePath & """ ""%1""")
                rgkLocal.Close()

                rgkLocal = Registry.ClassesRoot.CreateSubKey("PGACScriptFile\shell\OpenWithPGAC", RegistryKeyPermissionCheck.ReadWriteSubTree)
                ' The & marks the following letter as the menu access key.
                rgkLocal.SetValue("", "Open With &GALMEZA Auto Clicker")
                rgkLocal.Close()

                rgkLocal = Registry.ClassesRoot.CreateSubKey("PGACScriptFile\shell\OpenWithPGAC\command", RegistryKeyPermissionCheck.ReadWriteSubTree)
                rgkLocal.SetValue("", """" & Application.ExecutablePath & """ ""%1""")
                rgkLocal.Close()
            Else
                ' Both deletions throw if their key is absent, which ends the Try.
                Registry.ClassesRoot.DeleteSubKeyTree("PGACScriptFile")
                Registry.ClassesRoot.DeleteSubKey(".pgac")
            End If
        Catch ex As Exception
        End Try

        Me.Close()
    End Sub

    Private Sub Form4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim rgkLocal As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\PGAutoClicker", RegistryKeyPermissionCheck.ReadWriteSubTree)
        ' A missing value yields "0", which converts to False.
        CheckBox3.Checked = rgkLocal.GetValue("Confirm", "0")
        rgkLocal.Close()
        rgkLocal = Registry.LocalMachine.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Run", RegistryKeyPermissionCheck.ReadWriteSubTree)
        ' "-1" only marks a missing value; any stored command line checks the box.
        If rgkLocal.GetValue("GALMEZA Auto Clicker", "-1") = "-1" Then
            CheckBox1.Checked = False
        Else
            CheckBox1.Checked = True
        End If
        rgkLocal.Close()
        Try
            ' OpenSubKey returns Nothing for a missing key, so Close throws and the Catch clears
            ' the box.
            rgkLocal = Registry.ClassesRoot.OpenSubKey("PGACScriptFile")
            rgkLocal.Close()
            CheckBox2.Checked = True
        Catch ex As Exception
            CheckBox2.Checked = False
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
