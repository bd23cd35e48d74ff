Imports System.Xml

''' <summary>
''' The rules under the detail sheets: material areas taken from a cross section, the station
''' range filter, the station text, the CSV output, stopping Excel, and a report that lacks its
''' Alignment node.
''' </summary>
Public Class DetailRulesTests

    ''' <summary>
    ''' Sets the shared state that the detail code reads. The tests assign it without declaring it,
    ''' so it lives outside this class. The log is created and opened only when none exists yet, so
    ''' later test instances reuse the first one. The Excel wrapper, XML reader, columns and
    ''' template path are reset for every test.
    ''' </summary>
    Public Sub New()
        If myLog Is Nothing Then
            myLog = New clsLogFile
            myLog.OpenFile_ForWrite("")
        End If
        appXL = New clsApp_Excel
        cEarthwork = New clsEarthworkXML
        SetColumns()
        ' The template is looked up beside the plug-in assembly. Tests copy it rather than open
        ' it, so the template itself is never changed.
        xlTemplateName = Path.Combine(Path.GetDirectoryName(GetType(clsImportSOE).Assembly.Location), "EarthworkTemplate.xlsx")
    End Sub

    ''' <summary>
    ''' Gives back the root element of a literal fragment, so node-taking methods can be called
    ''' without loading a whole report.
    ''' </summary>
    Private Shared Function Node(xml As String) As XmlNode
        Dim doc As New XmlDocument
        doc.LoadXml(xml)
        Return doc.DocumentElement
    End Function

    <Fact>
    Public Sub MaterialAreasAreDerivedFromTheReportMaterials()
        Dim sect = Node("<CrossSect name='1+00' number='2' sta='100'><MaterialCrossSects>" &
            "<MaterialCrossSect name='CutCommon' area='100' volume='0'/>" &
            "<MaterialCrossSect name='CutMarshBottom' area='20' volume='0'/>" &
            "<MaterialCrossSect name='CutMarshExcLimits' area='5' volume='0'/>" &
            "<MaterialCrossSect name='RockExc' area='10' volume='0'/>" &
            "<MaterialCrossSect name='MarshExc' area='3' volume='0'/>" &
            "<MaterialCrossSect name='EBS' area='7' volume='0'/>" &
            "<MaterialCrossSect name='Embankment' area='40' volume='0'/>" &
            "</MaterialCrossSects></CrossSect>")
        ' Worked numbers for the areas checked below: common is 100 − 20 − 10 = 70, and marsh
        ' excavation is 3 + 20 − 5 = 18. Rock, EBS and embankment are taken unchanged.
        Dim data As clsEarthworkXML.XSectionData
        ' The section fills its result through the argument and reports through the return value
        ' whether it could be read.
        Assert.True(cEarthwork.CrossSectionAttributes(sect, data))
        ' The station comes from the sta attribute (100), not from the name text '1+00'.
        Assert.Equal(100.0, data.xStation)
        Assert.Equal(70.0, data.xMaterial_Common.mArea)      ' cut common less marsh bottom and rock
        Assert.Equal(18.0, data.xMaterial_MarshExc.mArea)    ' marsh exc plus marsh bottom less its limits
        Assert.Equal(10.0, data.xMaterial_RockExc.mArea)
        Assert.Equal(7.0, data.xMaterial_EBS.mArea)
        Assert.Equal(40.0, data.xMaterial_Embankment.mArea)

        ' A section without its three attributes is refused.
        Assert.False(cEarthwork.CrossSectionAttributes(Node("<CrossSect name='x' sta='1'><a/></CrossSect>"), data))
    End Sub

    <Fact>
    Public Sub OnlySectionsInTheStationRangeAreWritten()
        Dim doc As New XmlDocument
        doc.Load(DataFile("ReportA.xml"))
        ' The alignment node is found first, and the cross sections are looked up under it.
        Dim sects = cEarthwork.GetNode_CrossSections(cEarthwork.GetNode_Alignment(doc))
        Dim csv = Path.Combine(NewFolder(), "detail.csv")
        ' Only sections whose raw station falls in 50 to 200 are kept. The 00+00 section of this
        ' report is therefore left out.
        Assert.True(cEarthwork.ProcessCrossSections(sects, 50, 200, csv))
        ' Rows with an empty first field are dropped, so only station rows remain.
        Dim rows = File.ReadAllLines(csv).Select(Function(l) l.Split(","c)).Where(Function(f) f(0) <> "").ToList()
        Assert.Equal({"01+00", "02+00"}, rows.Select(Function(f) f(0)))
        Assert.Equal("0", rows(0)(9))                          ' the first row in range is not averaged
        ' Field index 9 is sheet column J. Data starts on sheet row 6, so the second station
        ' averages the end areas in D6:D7, multiplies by the distance in C7 and divides by 27.
        Assert.Equal("=AVERAGE(D6:D7)*(C7)/27", rows(1)(9))
        ' The last line totals the same column over every written data row.
        Assert.Equal("=SUM(J6:J7)", File.ReadAllLines(csv).Last().Split(","c)(9))
    End Sub

    <Fact>
    Public Sub StationTextPutsThePlusBeforeTheLastTwoWholeDigits()
        ' The whole part is padded to at least two digits before the plus, so 5 gives "00" and
        ' "05". A section number is appended in brackets when asked for. A negative offset gives
        ' empty text.
        Assert.Equal("00+05", cEarthwork.OffsetToStationFormat(5))
        Assert.Equal("12+34.56", cEarthwork.OffsetToStationFormat(1234.56))
        Assert.Equal("11+00(2)", cEarthwork.OffsetToStationFormat(1100, 0, True, 2))
        Assert.Equal("", cEarthwork.OffsetToStationFormat(-1))
    End Sub

    <Fact>
    Public Sub ClosingTheReaderLeavesTheWriterToFinish()
        Dim folder = NewFolder()
        Dim source = Path.Combine(folder, "in.csv")
        File.WriteAllText(source, "x")
        ' One object holds a reader and a writer side by side. Closing one must not close the
        ' other.
        Dim output As New clsOutput
        Assert.True(output.OpenTextFile_ForWrite(Path.Combine(folder, "out.csv")))
        Assert.True(output.OpenTextFile_ForRead(source))
        Assert.True(output.CSV_WriteTableRow({"a", "b"}, False))
        output.CloseTextFile_ForRead()
        ' The writer is still open after the reader is closed. The row only reaches the file once
        ' the writer itself is closed.
        Assert.True(output.IsOpen)
        output.CloseTextFile_ForWrite()
        Assert.Equal({"a,b"}, File.ReadAllLines(Path.Combine(folder, "out.csv")))
    End Sub

    <Fact>
    Public Sub StoppingExcelClosesABookOpenedReadOnly()
        Dim book = Path.Combine(NewFolder(), "E.xlsx")
        ' The template is copied first so Excel opens a fresh file.
        File.Copy(xlTemplateName, book)
        Assert.True(appXL.AppStart())
        Assert.True(appXL.OpenFile(book))
        ' The application object is kept before stopping, so its workbooks can still be counted
        ' afterwards.
        Dim app = appXL.objApplication
        Assert.True(appXL.AppStop())
        Assert.Equal(0, app.Workbooks.Count)
    End Sub

    <Fact>
    Public Sub AReportWithoutItsAlignmentIsRefused()
        Dim folder = NewFolder()
        Dim report = Path.Combine(folder, "bad.xml")
        ' The root element has a child, but no Alignment node.
        File.WriteAllText(report, "<AeccEarthworkXML><Other name='x'><y/></Other></AeccEarthworkXML>")
        ' Starting at True proves that the call itself set the result to False.
        Dim result As Boolean = True
        Dim shown = Messages(Sub() result = Earthwork_Process_Detail(report, Path.Combine(folder, "E.xlsx"), "bad.xml"))
        Assert.False(result)
        Assert.Equal({"Cannot get Alignment XML Node"}, shown)
    End Sub

End Class
