Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application

''' <summary>
''' The station rules of clsAlign on the sample drawing's alignment, whose increasing equation
''' takes raw 5+00 to station 10+00, and on the second drawing's Ramp D, whose stations count down
''' from 9+00 after raw 5+00.
''' </summary>
Public Class StationRulesTests

    Private ReadOnly cAlign As New clsAlign

    Private Function Alignment(name As String) As Autodesk.AECC.Interop.Land.AeccAlignment
        Return cAlign.GetAlignmentByName(name, CivilDocument())
    End Function

    <Fact>
    Public Sub StationsFollowTheEquations()
        Dim alg = Alignment("Centerline")
        ' Stepping starts from the start station and crosses the equation at its raw station.
        Assert.Equal({420.0, 450, 500, 550, 560}, cAlign.GetStationsByIncrement(alg, 420, 560, 50))
        Assert.Equal({700.0, 750, 800, 850, 900}, cAlign.GetStationsByIncrement(alg, 700, 900, 50))
        ' A raw station past the last equation lies in the last section.
        Dim section As Integer = 0
        Assert.Equal("11+20(2)", cAlign.GetStationString(alg, 620, section, True))
        Assert.Equal(2, section)
        ' A station without its section finds its raw station after the equation.
        Assert.Equal({620.0}, cAlign.GetRawStation(alg, "11+20"))

        Dim first = Acad.DocumentManager.MdiActiveDocument
        Dim second = Acad.DocumentManager.Open(DataFile("Second.dwg.xml"))
        Try
            Dim ramp = Alignment("Ramp D")
            Assert.Equal({550.0}, cAlign.GetRawStation(ramp, "08+50"))
            Assert.Equal("08+50(2)", cAlign.GetStationString(ramp, 550, True))
            ' Rounding in a section that counts down goes to the multiple below.
            Dim rounded As String = ""
            Dim newSection As Integer
            Assert.Equal(550.0, cAlign.RoundStationString(ramp, "08+52.494", 2, 5, rounded, newSection))
            Assert.Equal("08+50", rounded)
        Finally
            Acad.DocumentManager.Close(second)
            Acad.DocumentManager.MdiActiveDocument = first
        End Try
    End Sub

    <Fact>
    Public Sub PickingAnAlignmentEndsItsTransaction()
        Dim alg = Alignment("Centerline")
        Dim doc = Acad.DocumentManager.MdiActiveDocument
        doc.Editor.Answers.Enqueue(Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument.GetAlignmentIds()(0))
        Assert.Equal("Centerline", cAlign.SelectAlignment().Name)
        Assert.Null(doc.TransactionManager.TopTransaction)
    End Sub

End Class
