Imports System.Windows.Forms
Imports Xunit

Public Class ProgramTests
    ''' <summary>
    ''' Starts the program as its users do, with mono under the X display, and waits for its window.
    ''' </summary>
    <Fact>
    Public Sub TheProgramOpensForm1()
        Using program = Process.Start("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TestThePirate.exe") & """")
            Try
                Dim opened = False
                ' Forty tries 250 ms apart give the window about ten seconds to appear.
                For i = 1 To 40
                    ' A program that exits fails the test at once rather than after the whole
                    ' wait.
                    Assert.False(program.HasExited, "the program ended at its start")
                    Dim look = Process.Start(New ProcessStartInfo("xwininfo", "-name Form1") With {.UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True})
                    look.WaitForExit()
                    ' A zero exit code from xwininfo is taken as the window being found.
                    opened = look.ExitCode = 0
                    If opened Then Exit For
                    Threading.Thread.Sleep(250)
                Next
                Assert.True(opened)
            Finally
                ' Kill runs even when an assertion fails, so no program is left running after the
                ' test.
                program.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub GetPropertiesListsTheWindowsPropertiesAndWritesTheirCode()
        Using form As New TestThePirate.Form1
            form.Show()
            ' Find searches nested controls because its second argument is True, so the button is
            ' found wherever it sits.
            CType(form.Controls.Find("Button1", True)(0), Button).PerformClick()
            Dim list = CType(form.Controls.Find("ListBox1", True)(0), ListBox)
            Dim names = list.Items.Cast(Of String)().ToList()
            Assert.Equal(form.GetType().GetProperties().Select(Function(p) p.Name), names)
            Dim code = form.Controls.Find("TextBox1", True)(0).Text
            Assert.Contains("Public Property Text As String", code)
            ' The two spaces around the count match the format of the generated header line.
            Assert.Contains("Found  " & names.Count & "  properties.", code)
        End Using
    End Sub
End Class
