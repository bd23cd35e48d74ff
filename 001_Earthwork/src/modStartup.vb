' Three start routines each prepare and show one earthwork form (express, summary or detail), and
' each has a matching end function that tears it down. Every start replaces the shared log, output
' helper, status form, Excel wrapper and earthwork XML object with new instances. It then queries
' Excel only to choose between the .xlsx and .xls template, and stops Excel before the form
' appears. Every end function closes any running Excel workbook and disposes its own form. It then
' calls MacroEnd, which closes the log, clears the shared references and forces a garbage
' collection.
Imports Autodesk.AutoCAD

Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AECC.Interop.Land
Imports System.IO

Module modStartup

    Public Const MACRO_NAME As String = "Earthwork"
    Public Const PREC_STATION As Integer = 2
    Public Const PREC_OFFSET As Integer = 2
    Public Const PREC_ELEVATION As Integer = 2
    Public Const PREC_COORD As Integer = 2
    Public Const PREC_DIRECTIONS As Integer = 1
    Public Const PREC_SUPER As Integer = 3

    Friend myDocDB As Autodesk.AutoCAD.DatabaseServices.Database

    Friend myForm As frmEarthworkDetail
    Friend mySummary As frmEarthworkSummary
    Friend myExpress As frmEarthworkExpress
    Friend myDivision As frmDivisions
    ''' <summary>
    ''' Only the express and detail starts create this, and only their end functions dispose it. The
    ''' summary routines leave it untouched.
    ''' </summary>
    Friend cAlg As clsAlign

    ' Global variables
    Public myAlg As AeccAlignment
    Public myLog As clsLogFile
    Public myIO As clsOutput
    Public myStatus As frmStatus
    Public myEwkDivisions As SummaryDivisions

    Public mySheetArray() As String
    ''' <summary>
    ''' This is set from appXL.Is2007 on every start and decides which template extension
    ''' xlTemplateName gets.
    ''' </summary>
    Public UseExcel07 As Boolean

    Friend Sub EarthworkExpress_Start()

        Try
            ' MacroEnd sets this True at the end of a run, so each start clears it before the new
            ' run writes to the log.
            IsClosing = False 'reset module level variable
            myExpress = New frmEarthworkExpress

            'Reset the globals modules
            myLog = New clsLogFile
            myIO = New clsOutput
            myStatus = New frmStatus

            cAlg = New clsAlign

            'Open the log file
            With myLog
                ' The log has to be opened before WriteHeader and WriteLine run. MacroEnd is what
                ' closes it again.
                .OpenFile_ForWrite("")
                .WriteHeader()
                .IsVerbose = True
                .WriteLine("Setting default values")
            End With

            appXL = New clsApp_Excel
            cEarthwork = New clsEarthworkXML

            SetColumns()

            myLog.WriteLine(vbCrLf & "Checking Excel Versions")

            ' Excel is started here only so Is2007 can be read. AppStop below runs whether or not
            ' Excel was already running, so the form opens with Excel stopped.
            If Not appXL.IsRunning(False, False) Then
                appXL.AppStart()
            End If

            UseExcel07 = appXL.Is2007

            ' For example, when Is2007 is True the path is the application folder plus
            ' "\EarthworkTemplate.xlsx". Otherwise the same name ends in ".xls".
            If UseExcel07 Then
                xlTemplateName = My.Application.Info.DirectoryPath & "\EarthworkTemplate.xlsx"
            Else
                xlTemplateName = My.Application.Info.DirectoryPath & "\EarthworkTemplate.xls"
            End If

            myLog.WriteLine(vbCrLf & "Template File Name: " & xlTemplateName)

            appXL.AppStop()

            myExpress.Show()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' This matches the express start, except that it also creates the divisions form and does not
    ''' create cAlg.
    ''' </summary>
    Friend Sub EarthworkSummary_Start()

        Try
            IsClosing = False 'reset module level variable
            mySummary = New frmEarthworkSummary
            myDivision = New frmDivisions

            'Reset the globals modules
            myLog = New clsLogFile
            myIO = New clsOutput
            myStatus = New frmStatus

            'Open the log file
            With myLog
                .OpenFile_ForWrite("")
                .WriteHeader()
                .IsVerbose = True
                .WriteLine("Setting default values")
            End With

            appXL = New clsApp_Excel
            cEarthwork = New clsEarthworkXML

            SetColumns()

            myLog.WriteLine(vbCrLf & "Checking Excel Versions")

            If Not appXL.IsRunning(False, False) Then
                appXL.AppStart()
            End If

            UseExcel07 = appXL.Is2007

            If UseExcel07 Then
                xlTemplateName = My.Application.Info.DirectoryPath & "\EarthworkTemplate.xlsx"
            Else
                xlTemplateName = My.Application.Info.DirectoryPath & "\EarthworkTemplate.xls"
            End If

            myLog.WriteLine(vbCrLf & "Template File Name: " & xlTemplateName)

            appXL.AppStop()

            mySummary.Show()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' This matches the express start, but shows the detail form.
    ''' </summary>
    Friend Sub EarthworkDetail_Start()

        Try
            IsClosing = False   'Reset module level variable
            myForm = New frmEarthworkDetail

            cAlg = New clsAlign

            'Reset the globals modules
            myLog = New clsLogFile
            myIO = New clsOutput
            myStatus = New frmStatus

            'Open the log file
            With myLog
                .OpenFile_ForWrite("")
                .WriteHeader()
                .IsVerbose = True
                .WriteLine("Setting default values")
            End With

            appXL = New clsApp_Excel
            cEarthwork = New clsEarthworkXML

            SetColumns()

            myLog.WriteLine(vbCrLf & "Checking Excel Versions")

            If Not appXL.IsRunning(False, False) Then
                appXL.AppStart()
            End If

            UseExcel07 = appXL.Is2007

            If UseExcel07 Then
                xlTemplateName = My.Application.Info.DirectoryPath & "\EarthworkTemplate.xlsx"
            Else
                xlTemplateName = My.Application.Info.DirectoryPath & "\EarthworkTemplate.xls"
            End If

            myLog.WriteLine(vbCrLf & "Template File Name: " & xlTemplateName)

            appXL.AppStop()

            myForm.Show()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' The result stays False until Finally sets it True. If an exception that is not an AutoCAD
    ''' runtime exception is thrown, Finally still cleans up, but the caller gets the exception
    ''' instead of a result.
    ''' </summary>
    Public Function EarthworkDetail_End() As Boolean

        EarthworkDetail_End = False

        Try
            'dispose forms if user just closed it
            If appXL.IsRunning(False, False) Then
                appXL.CloseFile(True)
                appXL.AppStop()
            End If

            If Not (myForm Is Nothing) Then
                myForm.Dispose()
            End If
            If Not (cAlg Is Nothing) Then
                cAlg.Dispose()
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        Finally
            ' These are cleared in Finally, so the next start builds new objects even if a Dispose
            ' call threw.
            cAlg = Nothing
            myForm = Nothing
            MacroEnd()
            EarthworkDetail_End = True

        End Try

    End Function

    ''' <summary>
    ''' This is the same teardown as the detail end, but for the express form.
    ''' </summary>
    Public Function EarthworkExpress_End() As Boolean

        EarthworkExpress_End = False

        Try
            'dispose forms if user just closed it
            If appXL.IsRunning(False, False) Then
                appXL.CloseFile(True)
                appXL.AppStop()
            End If

            If Not (myExpress Is Nothing) Then
                myExpress.Dispose()
            End If
            If Not (cAlg Is Nothing) Then
                cAlg.Dispose()
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        Finally
            cAlg = Nothing
            myExpress = Nothing
            MacroEnd()
            EarthworkExpress_End = True

        End Try

    End Function

    ''' <summary>
    ''' This is the same teardown for the summary and divisions forms. It disposes no cAlg, because
    ''' the summary start never creates one.
    ''' </summary>
    Public Function EarthworkSummary_End() As Boolean

        EarthworkSummary_End = False

        Try
            'dispose forms if user just closed it
            If appXL.IsRunning(False, False) Then
                appXL.CloseFile(True)
                appXL.AppStop()
            End If

            If Not (mySummary Is Nothing) Then
                mySummary.Dispose()
            End If

            If Not (myDivision Is Nothing) Then
                myDivision.Dispose()
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception

        Finally
            myDivision = Nothing
            mySummary = Nothing
            MacroEnd()
            EarthworkSummary_End = True

        End Try

    End Function

    ''' <summary>
    ''' MacroEnd is called from every end function's Finally block. It disposes the status form,
    ''' then closes and disposes the log, and finally clears the shared references whether or not
    ''' those steps threw.
    ''' </summary>
    Public Sub MacroEnd()
        IsClosing = True 'SET before writing to log file

        If Not myLog Is Nothing Then
            ' The push happens after IsClosing is set True and before the log is closed.
            myLog.CallStackPush("modStartup.MacroEnd")
        End If

        Try
            If Not (myStatus Is Nothing) Then
                myStatus.Dispose()
            End If

            If Not myLog Is Nothing Then
                myLog.CloseFile_ForWrite()
                myLog.Dispose() 'close the stream
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' An AutoCAD runtime exception from the disposals is shown to the user instead of
            ' being passed on, so the Finally cleanup still runs.
            MsgBox("Exception: " & ex.Message, vbExclamation, "Exit Macro")
        Finally
            'force cleanup of datasets
            appXL = Nothing
            cEarthwork = Nothing

            myLog = Nothing
            myIO = Nothing

            ' The application references are cleared here as well, so the next start begins
            ' without them.
            aeccApp = Nothing
            acadApp = Nothing

            myStatus = Nothing

            ' Setting the references to Nothing alone leaves the objects until a later
            ' collection. Forcing one here, and waiting for the finalizers it queues, lets them be
            ' released when the macro ends.
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
        End Try

    End Sub

    ''' <summary>
    ''' This writes to the command line of the active document, so it needs a document to be open.
    ''' The surrounding empty writes add no text of their own.
    ''' </summary>
    Friend Sub ShowCompletion()

        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("")
        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("Processing Completed")
        Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage("")

    End Sub

End Module
