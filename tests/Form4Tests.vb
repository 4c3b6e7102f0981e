Imports Microsoft.Win32
Imports Xunit

' Drives the Options window as a user would; MONO_REGISTRY_PATH keeps the registry in a temp folder.
Public Class Form4Tests
    ''' <summary>
    ''' Run key under LocalMachine; the constructor clears it and RunValues reads it, so both must
    ''' use the same path.
    ''' </summary>
    Private Const RunKey As String = "Software\Microsoft\Windows\CurrentVersion\Run"

    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so every test starts with no stored options, Run
    ''' values or file association; the False argument keeps each delete from throwing when the key
    ''' is already absent.
    ''' </summary>
    Public Sub New()
        Registry.LocalMachine.DeleteSubKeyTree("Software\PGAutoClicker", False)
        Registry.LocalMachine.DeleteSubKeyTree(RunKey, False)
        Registry.ClassesRoot.DeleteSubKeyTree("PGACScriptFile", False)
        Registry.ClassesRoot.DeleteSubKeyTree(".pgac", False)
    End Sub

    ''' <summary>
    ''' Sets all three boxes to one state without pressing a button, so nothing is stored until Save
    ''' or Cancel.
    ''' </summary>
    Private Function Open(ByVal tick As Boolean) As Form4
        Dim form As New Form4
        form.Show()
        For Each name As String In {"CheckBox1", "CheckBox2", "CheckBox3"}
            CType(form.Controls(name), CheckBox).Checked = tick
        Next
        Return form
    End Function

    ''' <summary>
    ''' Button1 acts as OK; the form is returned so callers can check that it closed, through
    ''' IsDisposed.
    ''' </summary>
    Private Function Save(ByVal tick As Boolean) As Form4
        Dim form As Form4 = Open(tick)
        CType(form.Controls("Button1"), Button).PerformClick()
        Return form
    End Function

    ''' <summary>
    ''' A fresh form shows the ticks it loads at show time, so this reports what is stored, in
    ''' CheckBox1 to CheckBox3 order.
    ''' </summary>
    Private Function Boxes() As Boolean()
        Dim form As New Form4
        form.Show()
        Return {CType(form.Controls("CheckBox1"), CheckBox).Checked, CType(form.Controls("CheckBox2"), CheckBox).Checked, CType(form.Controls("CheckBox3"), CheckBox).Checked}
    End Function

    Private Function Confirm() As Object
        Return Registry.LocalMachine.OpenSubKey("Software\PGAutoClicker").GetValue("Confirm")
    End Function

    ' The values under Run, whatever their names.
    Private Function RunValues() As Object()
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey(RunKey)
        ' Only the values are compared, so the tests do not depend on the name OK gives the Run
        ' entry.
        Return Array.ConvertAll(key.GetValueNames(), Function(name) key.GetValue(name))
    End Function

    <Fact>
    Public Sub OpeningShowsWhatIsStored()
        ' The registry is empty at first, so all boxes start unticked.
        Assert.Equal({False, False, False}, Boxes())
        Save(True)
        Assert.Equal({True, True, True}, Boxes())
    End Sub

    <Fact>
    Public Sub OkWithAllTickedStoresThemAndCloses()
        Assert.True(Save(True).IsDisposed)
        Assert.Equal("True", Confirm())
        ' Exactly one Run value: the quoted executable path followed by " 1".
        Assert.Equal({"""" & Application.ExecutablePath & """ 1"}, RunValues())
        Assert.Equal("PGACScriptFile", Registry.ClassesRoot.OpenSubKey(".pgac").GetValue(""))
        ' Both verbs must hold the same command, with the script path passed as a quoted %1.
        For Each verb As String In {"open", "OpenWithPGAC"}
            Assert.Equal("""" & Application.ExecutablePath & """ ""%1""", Registry.ClassesRoot.OpenSubKey("PGACScriptFile\shell\" & verb & "\command").GetValue(""))
        Next
    End Sub

    <Fact>
    Public Sub OkWithBoxesClearedRemovesThemAndCloses()
        ' Storing everything first gives the cleared save something to remove.
        Save(True)
        Assert.True(Save(False).IsDisposed)
        Assert.Equal("False", Confirm())
        Assert.Empty(RunValues())
        Assert.Null(Registry.ClassesRoot.OpenSubKey("PGACScriptFile"))
        Assert.Null(Registry.ClassesRoot.OpenSubKey(".pgac"))
    End Sub

    <Fact>
    Public Sub CancelClosesAndStoresNothing()
        Dim form As Form4 = Open(True)
        CType(form.Controls("Button2"), Button).PerformClick()
        Assert.True(form.IsDisposed)
        Assert.Null(Confirm())
        Assert.Empty(RunValues())
        Assert.Null(Registry.ClassesRoot.OpenSubKey("PGACScriptFile"))
    End Sub

    ' DeleteSubKeyTree throws on a registry that holds no association; OK goes on.
    <Fact>
    Public Sub OkWithNothingToRemoveStillStoresConfirmAndCloses()
        ' No earlier save, so the association keys are absent when OK tries to remove them.
        Assert.True(Save(False).IsDisposed)
        Assert.Equal("False", Confirm())
    End Sub
End Class
