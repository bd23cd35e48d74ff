' Holds the AutoCAD and Civil 3D interop handles and state flags that the rest of the program
' shares. SetActiveDocument refreshes the document and database handles from the running
' applications, and also fills myDocDB. It returns True only when every handle in the chain is
' present. acadApp and aeccApp must already be assigned, or it returns False at once.
Option Strict Off
Option Explicit On 

Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.DatabaseServices

Module modACAD_DocEvent
  
  Friend acadApp As Autodesk.AutoCAD.Interop.IAcadApplication
  Friend acadDoc As Autodesk.AutoCAD.Interop.IAcadDocument
  Friend aeccApp As Autodesk.AECC.Interop.UiLand.IAeccApplication
  Friend aeccDoc As Autodesk.AECC.Interop.UiLand.IAeccDocument
  Friend aeccDB As Autodesk.AECC.Interop.Land.AeccDatabase

  Public IsNewDocument As Boolean
  Public IsAppRunning As Boolean
  Public IsClosing As Boolean

  Public Function SetActiveDocument() As Boolean

    SetActiveDocument = False
    ' Once IsClosing is set, no handle is looked up or changed and the call reports failure.
    If IsClosing Then Exit Function

    Try
      ' Get the acad application
      If (acadApp Is Nothing) Then Exit Function
      acadDoc = acadApp.ActiveDocument
      If (acadDoc Is Nothing) Then Exit Function

      ' Get the civil 3d application
      If (aeccApp Is Nothing) Then Exit Function
      aeccDoc = aeccApp.ActiveDocument
      If (aeccDoc Is Nothing) Then Exit Function

      ' Set the current drawing
      If (HostApplicationServices.WorkingDatabase Is Nothing) Then Exit Function
      ' The first check guards the property itself; the second confirms the stored value.
      myDocDB = HostApplicationServices.WorkingDatabase
      If (myDocDB Is Nothing) Then Exit Function

      ' This reads through aeccApp.ActiveDocument again rather than through the aeccDoc just
      ' stored.
      aeccDB = aeccApp.ActiveDocument.Database
      If (aeccDB Is Nothing) Then Exit Function

      ' Everything looks good
      SetActiveDocument = True

    Catch ex As Autodesk.AutoCAD.Runtime.Exception
      MsgBox("Exception: " & ex.Message, MsgBoxStyle.Critical, "SetDocument")
      SetActiveDocument = False

    End Try

  End Function

End Module
