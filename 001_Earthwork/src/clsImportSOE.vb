Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' Registers the three earthwork commands. All of them use the same attach-then-start sequence and
''' differ only in the start routine they call.
''' </summary>
Public Class clsImportSOE
    Implements IDisposable, IExtensionApplication

    Private Const ACAD_PROG_ID As String = "AutoCAD.Application"
    Private Const AECC_PROG_ID As String = "AeccXUiLand.AeccApplication.9.0"

    Private disposedValue As Boolean = False        ' To detect redundant calls

    <CommandMethod("EarthworkSummary")> _
    Public Sub EarthworkSummary()
        ' Both flags are reset at the start of every command, so a state left by an earlier run
        ' never carries over.
        IsAppRunning = False
        IsClosing = False

        ' set global references to the acad and autocad applications
        Try
            ' Takes the running AutoCAD's COM application object from the managed API. The Civil 3D
            ' object is then requested from it by ProgID.
            acadApp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
            aeccApp = acadApp.GetInterfaceObject(AECC_PROG_ID)

            ' if we returned without error then acad and autocad is running
            IsAppRunning = SetActiveDocument()

            ' When SetActiveDocument returns False, the command ends silently without a message
            ' and the start routine is never called.
            If IsAppRunning = True Then
                ' do the thing
                EarthworkSummary_Start()
                Exit Sub
            End If

        Catch ex As System.Exception
            ' Exceptions raised inside the start routine are also caught here and shown under this
            ' title.
            MsgBox("Exception: " & ex.Message, MsgBoxStyle.Critical, "Staring EarthworkSummary")
            IsAppRunning = False
            Exit Sub
        End Try
    End Sub

    <CommandMethod("EarthworkDetail")> _
    Public Sub EarthworkDetail()
        IsAppRunning = False
        IsClosing = False

        ' set global references to the acad and autocad applications
        Try
            acadApp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
            aeccApp = acadApp.GetInterfaceObject(AECC_PROG_ID)

            ' if we returned without error then acad and autocad is running
            IsAppRunning = SetActiveDocument()

            If IsAppRunning = True Then
                ' do the thing
                EarthworkDetail_Start()
                Exit Sub
            End If

        Catch ex As System.Exception
            MsgBox("Exception: " & ex.Message, MsgBoxStyle.Critical, "Staring EarthworkDetail")
            IsAppRunning = False
            Exit Sub
        End Try
    End Sub

    <CommandMethod("EarthworkExpress")> _
    Public Sub EarthworkExpress()
        IsAppRunning = False
        IsClosing = False

        ' set global references to the acad and autocad applications
        Try
            acadApp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
            aeccApp = acadApp.GetInterfaceObject(AECC_PROG_ID)

            ' if we returned without error then acad and autocad is running
            IsAppRunning = SetActiveDocument()

            If IsAppRunning = True Then
                ' do the thing
                EarthworkExpress_Start()
                Exit Sub
            End If

        Catch ex As System.Exception
            MsgBox("Exception: " & ex.Message, MsgBoxStyle.Critical, "Staring EarthworkExpress")
            IsAppRunning = False
            Exit Sub
        End Try
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The disposedValue guard makes repeated Dispose calls do nothing after the first one.
        If Not Me.disposedValue Then
            If Not IsClosing Then
                MacroEnd()
            End If

            ' The database is disposed, and the COM objects are released, before their references
            ' are cleared.
            If myDocDB IsNot Nothing Then myDocDB.Dispose()

            If aeccDB IsNot Nothing Then Runtime.InteropServices.Marshal.ReleaseComObject(aeccDB)
            If aeccDoc IsNot Nothing Then Runtime.InteropServices.Marshal.ReleaseComObject(aeccDoc)
            If acadDoc IsNot Nothing Then Runtime.InteropServices.Marshal.ReleaseComObject(acadDoc)

            aeccDB = Nothing
            aeccDoc = Nothing
            myDocDB = Nothing
            acadDoc = Nothing

            ' Running finalizers and then collecting lets the released COM wrappers be reclaimed
            ' right after the references above are dropped.
            GC.WaitForPendingFinalizers()
            GC.Collect()

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' IExtensionApplication requires these members. Nothing is done when the add-in loads or
    ''' unloads.
    ''' </summary>
    Public Sub Initialize() Implements IExtensionApplication.Initialize

    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate

    End Sub
End Class
