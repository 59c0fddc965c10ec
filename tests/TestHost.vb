Imports System.IO

''' <summary>
''' Starts the stand-in ArcMap host on a fresh copy of the sample geodatabase, and drives the add-in's modal
''' forms from a timer on the test's thread while the code under test waits in ShowDialog.
''' </summary>
Friend Module TestHost
    Public Function Start() As ArcMap.HostApplication
        Dim source = Path.Combine(Path.GetDirectoryName(GetType(HostTests).Assembly.Location), "..", "..", "..", "..", "stubs", "data", "Mars.gdb")
        Dim target = Path.Combine(Path.GetTempPath(), "cyvito-" & Guid.NewGuid().ToString("N"), "Mars.gdb")
        Directory.CreateDirectory(target)
        For Each f In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        Return New ArcMap.HostApplication(target)
    End Function

    ''' <summary>Runs the action once on the first open form of type T.</summary>
    Public Function WhenShown(Of T As Form)(ByVal action As Action(Of T)) As IDisposable
        Dim timer As New Timer With {.Interval = 30}
        AddHandler timer.Tick, Sub()
                                   Dim form = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
                                   If form Is Nothing Then Exit Sub
                                   timer.Stop()
                                   action(form)
                               End Sub
        timer.Start()
        Return timer
    End Function

    ''' <summary>Opens a combo box's list as a click would, which runs the form's DropDown handler.</summary>
    Public Sub DropDown(ByVal combo As ComboBox)
        GetType(ComboBox).GetMethod("OnDropDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(combo, {EventArgs.Empty})
    End Sub

    Public Function Items(ByVal combo As ComboBox) As String()
        Return combo.Items.Cast(Of Object)().Select(Function(x) x.ToString()).ToArray()
    End Function
End Module
