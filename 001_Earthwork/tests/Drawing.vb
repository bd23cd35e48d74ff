Imports AcadHost

''' <summary>
''' Test helper: loads the plug-in into the host example once, on the sample drawing, and starts
''' commands as the host does.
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

    ''' <summary>Runs a command and gives back the dialog that it opened.</summary>
    Public Function RunCommand(command As String) As Form
        If Not loaded Then
            Environment.SetEnvironmentVariable("TEMP", Path.GetTempPath())
            Host.Load(Path.Combine(Root, "stubs", "Sample.dwg.xml"), GetType(clsImportSOE).Assembly.Location)
            loaded = True
        End If
        Host.RunCommand(command)
        Application.DoEvents()
        Return Application.OpenForms.Cast(Of Form).Last(Function(f) f.Visible)
    End Function

End Module
