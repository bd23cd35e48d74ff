Imports AcadHost

''' <summary>
''' Test helper: loads the plug-in into the host example once, on the sample drawing, starts
''' commands as the host does, and answers the message boxes they show.
''' </summary>
Public Module Drawing

    Private loaded As Boolean

    Public ReadOnly Property Root As String
        Get
            Dim dir = New DirectoryInfo(Path.GetDirectoryName(GetType(Drawing).Assembly.Location))
            Do Until File.Exists(Path.Combine(dir.FullName, "stubs", "Sample.dwg.xml"))
                dir = dir.Parent
            Loop
            Return dir.FullName
        End Get
    End Property

    Public Function DataFile(name As String) As String
        Return Path.Combine(Path.GetDirectoryName(GetType(Drawing).Assembly.Location), "Data", name)
    End Function

    ''' <summary>A new empty folder for a test's output.</summary>
    Public Function NewFolder() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "ewk-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>Opens the sample drawing in the host and loads the plug-in, once.</summary>
    Public Sub Load()
        If loaded Then Return
        Environment.SetEnvironmentVariable("TEMP", Path.GetTempPath())
        Host.Load(Path.Combine(Root, "stubs", "Sample.dwg.xml"), GetType(clsImportSOE).Assembly.Location)
        loaded = True
    End Sub

    ''' <summary>The Civil 3D COM document of the active drawing, as the plug-in reaches it.</summary>
    Public Function CivilDocument() As Autodesk.AECC.Interop.UiLand.IAeccDocument
        Load()
        Dim comApp As Autodesk.AutoCAD.Interop.IAcadApplication = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        Dim civil As Autodesk.AECC.Interop.UiLand.IAeccApplication = comApp.GetInterfaceObject("AeccXUiLand.AeccApplication.9.0")
        Return civil.ActiveDocument
    End Function

    ''' <summary>Runs a command and gives back the dialog that it opened.</summary>
    Public Function RunCommand(command As String) As Form
        Load()
        Host.RunCommand(command)
        Application.DoEvents()
        Return Application.OpenForms.Cast(Of Form).Last(Function(f) f.Visible)
    End Function

    ''' <summary>Runs an action, closing each message box it shows; gives back their texts.</summary>
    Public Function Messages(action As Action) As List(Of String)
        Dim seen As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name.Contains("MessageBox")).ToList()
                    Dim text = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    seen.Add(If(text Is Nothing, box.Text, CStr(text.GetValue(box))))
                    box.Close()
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return seen
    End Function

    ''' <summary>Fills the EarthworkExpress dialog with reports and an output file, clicks Create
    ''' and gives back the messages shown; the dialog is cancelled if it is still open.</summary>
    Public Function Express(output As String, reports As String(), Optional factor As String = "1") As List(Of String)
        Dim dlg = RunCommand("EarthworkExpress")
        Find(Of ListBox)(dlg, "listXML").Items.AddRange(reports.Select(AddressOf DataFile).ToArray())
        Find(Of TextBox)(dlg, "txtReportFileName").Text = output
        Find(Of TextBox)(dlg, "txtCut").Text = factor
        Find(Of CheckBox)(dlg, "ckAutoOpen").Checked = False
        Find(Of RadioButton)(dlg, "radSeparate").Checked = True
        Dim shown = Messages(Sub() Find(Of Button)(dlg, "btnCreate").PerformClick())
        Cancel(dlg)
        Return shown
    End Function

    ''' <summary>Cancels a dialog that is still open, which ends its command.</summary>
    Public Sub Cancel(dlg As Form)
        If Not dlg.IsDisposed Then Find(Of Button)(dlg, "btnCancel").PerformClick()
    End Sub

    ''' <summary>A control of a dialog by its name.</summary>
    Public Function Find(Of T As Control)(dlg As Form, name As String) As T
        Return CType(dlg.Controls.Find(name, True).Single(), T)
    End Function

End Module
