' An AutoCAD extension application that subscribes to document-manager events when loaded and,
' while IsAppRunning is set, keeps one CommandWillStart handler on each created or activated
' drawing. oldDocName is compared with the active drawing's name to set the shared IsNewDocument
' flag and refresh myForm. The command handler and Terminate set the shared IsClosing flag.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices


Public Class clsACAD_DocEvent
    Implements IExtensionApplication
    ''' <summary>
    ''' Name of the last drawing the created or became-current handlers accepted; starts empty.
    ''' </summary>
    Private oldDocName As String

    Public Sub Initialize() Implements IExtensionApplication.Initialize


        ' These handlers are subscribed while IsAppRunning is still False, so they do nothing
        ' until it is set elsewhere.
        AddHandler Application.DocumentManager.DocumentCreated, AddressOf DocumentManager_DocumentCreated
        AddHandler Application.DocumentManager.DocumentBecameCurrent, AddressOf DocumentManager_DocumentBecameCurrent
        AddHandler Application.DocumentManager.DocumentToBeDestroyed, AddressOf DocumentManager_DocumentToBeDestroyed
        oldDocName = ""

        'Set global variables
        IsNewDocument = False
        IsAppRunning = False
        IsClosing = False

    End Sub


    Public Sub DocumentManager_DocumentToBeDestroyed(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)

        ' Pairs with the attach in the created and became-current handlers.
        RemoveHandler e.Document.CommandWillStart, AddressOf Document_CommandWillStart

    End Sub


    Public Sub DocumentManager_DocumentBecameCurrent(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)

        ' A drawing that was just created is already shown: its name matches oldDocName below.
        If IsAppRunning Then
            ' Removed first, so a drawing that becomes current again keeps a single handler.
            RemoveHandler e.Document.CommandWillStart, AddressOf Document_CommandWillStart
            AddHandler e.Document.CommandWillStart, AddressOf Document_CommandWillStart

            If SetActiveDocument() Then
                ' Switching back to a drawing already recorded in oldDocName sets this False and
                ' skips the refresh.
                IsNewDocument = Not oldDocName = acadDoc.Name

                ' Only the detail dialog reads the drawing; the express and summary dialogs leave
                ' myForm empty.
                If IsNewDocument Then
                    oldDocName = acadDoc.Name
                    If myForm IsNot Nothing Then myForm.UpdateFromActiveFile()
                End If

            End If
        End If


    End Sub

    Public Sub DocumentManager_DocumentCreated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)

        If IsAppRunning Then
            ' Same remove-then-add as on activation, so one drawing never holds two handlers.
            RemoveHandler e.Document.CommandWillStart, AddressOf Document_CommandWillStart
            AddHandler e.Document.CommandWillStart, AddressOf Document_CommandWillStart

            If SetActiveDocument() Then
                oldDocName = acadDoc.Name
                ' Set True without comparing names, unlike on activation.
                IsNewDocument = True
                If myForm IsNot Nothing Then myForm.UpdateFromActiveFile()
            End If
        End If

    End Sub

    Public Sub Document_CommandWillStart(ByVal sender As Object, ByVal e As CommandEventArgs)
        ' Every command rewrites the flag, so running LINE after QUIT resets it to False.
        IsClosing = LCase(sender.ToString()) = "autodesk.autocad.applicationservices.document" And LCase(e.GlobalCommandName) = "quit"
    End Sub


    Public Sub Terminate() Implements IExtensionApplication.Terminate

        ' IsClosing is set after the quit request and before MacroEnd runs.
        Application.Quit()
        IsClosing = True
        MacroEnd()
    End Sub

End Class
