' Reads an earthwork cross-section XML document and writes a CSV table of cross-section areas,
' plus spreadsheet formulas for volumes, running expanded and reduced quantities, a running mass
' ordinate and volume totals. A caller walks down the tree with GetNode_Alignment,
' GetNode_CrossSections and the attribute readers. It then hands the cross-sections node and a
' station range to ProcessCrossSections, which calls CrossSectionAttributes for each CrossSect
' child and OffsetToStationFormat for its station label. Each public method except
' OffsetToStationFormat stores its name in the shared myName field and pushes it on myLog's call
' stack before working. Exceptions are caught and logged, and the methods return Nothing or False
' instead. The written rows refer to each other by row number, so their order in the file must
' match the row numbers the formulas assume.
Imports System.Xml


''' <summary>
''' Holds no document state of its own: XML nodes are passed into each method, and the fields only
''' carry logging values.
''' </summary>
Public Class clsEarthworkXML

    ''' <summary>
    ''' Scratch text for the error being logged; each failing check overwrites it.
    ''' </summary>
    Private strMessage As String

    ''' <summary>
    ''' Set on entry by each logging method and passed to myLog as the error location, so it names
    ''' whichever method was entered last, not necessarily the one now running.
    ''' </summary>
    Private myName As String
    ''' <summary>
    ''' Class label passed with every logged error.
    ''' </summary>
    Private myClassName As String = "clsEarthworkXML"


    ''' <summary>
    ''' Returns the first Alignment element under the AeccEarthworkXML root that has child nodes, or
    ''' Nothing when the document is Nothing, no such element exists, or the lookup throws.
    ''' </summary>
    Public Function GetNode_Alignment(ByVal xmlDoc As XmlDocument) As XmlNode

        myName = "GetNode_Alignment"
        myLog.CallStackPush(myName)

        'RETURNS the Alignment XML Node
        '   if passed the XML Document Object
        '
        '   NOTE: there should be only one Alignment
        '       node per document.

        Dim xmlAlgList As XmlNodeList
        Dim Ob_XmlNode As XmlNode
        GetNode_Alignment = Nothing

        If xmlDoc Is Nothing Then
            strMessage = "No xmlDoc Object"
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        End If

        Try
            ' An absolute XPath, so only Alignment elements that are direct children of a root
            ' named AeccEarthworkXML are found; XPath names are case-sensitive, so a differently
            ' cased element is never returned here.
            xmlAlgList = xmlDoc.SelectNodes("/AeccEarthworkXML/Alignment")
            ' SelectNodes gives an empty list when nothing matches, in which case the loop below
            ' simply runs zero times and the result stays Nothing.
            If xmlAlgList Is Nothing Then Exit Try

            For Each Ob_XmlNode In xmlAlgList
                ' An Alignment with no children is skipped, so an empty alignment earlier in the
                ' document does not hide a populated one after it.
                If LCase(Ob_XmlNode.Name) = "alignment" And Ob_XmlNode.HasChildNodes Then
                    GetNode_Alignment = Ob_XmlNode
                    ' Exit Try leaves at the first match; the Finally block still runs and pops
                    ' the call stack.
                    Exit Try
                End If
            Next

        Catch ex As Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
            Ob_XmlNode = Nothing
            xmlAlgList = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Scans only the direct children of the alignment node for the first element named CrossSects,
    ''' in any letter case, that has children; returns Nothing when none qualifies.
    ''' </summary>
    Public Function GetNode_CrossSections(ByVal algNode As XmlNode) As XmlNode

        myName = "GetNode_CrossSections"
        myLog.CallStackPush(myName)

        'RETURNS the CrossSections XML Node
        '   if passed the Alignment XML Node
        '
        '   NOTE: there should be only one Sections
        '       node per Alignment.

        GetNode_CrossSections = Nothing

        If algNode Is Nothing Then
            strMessage = "No Alignment XML Node"
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        End If

        Dim xNode As XmlNode

        Try
            If Not algNode.HasChildNodes Then
                strMessage = "Alignment XML Node has no children"
                myLog.WriteError(strMessage, myClassName, myName)
                ' Exit Function inside the Try still runs the Finally block, which pops the call
                ' stack, so no explicit pop is needed here.
                Exit Function
            End If

            For Each xNode In algNode.ChildNodes
                If LCase(xNode.Name) = "crosssects" And xNode.HasChildNodes Then
                    GetNode_CrossSections = xNode
                    Exit For
                End If
            Next

        Catch ex As Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
            xNode = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Returns only the first CrossSect child that has children; to visit every cross-section,
    ''' iterate the sections node's ChildNodes as ProcessCrossSections does.
    ''' </summary>
    Public Function GetNode_CrossSection(ByVal xSectionsNode As XmlNode) As XmlNode

        myName = "GetNode_CrossSection"
        myLog.CallStackPush(myName)

        'RETURNS an individual CrossSection XML Node
        '   if passed the Sections XML Node
        '
        '   NOTE: there could be one or more CrossSection
        '       nodes per Sections node.

        GetNode_CrossSection = Nothing

        If xSectionsNode Is Nothing Then
            strMessage = "No Sections XML Node"
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        End If

        Dim xNode As XmlNode

        Try
            If Not xSectionsNode.HasChildNodes Then
                strMessage = "Sections XML Node has no children"
                myLog.WriteError(strMessage, myClassName, myName)
                Exit Function
            End If

            For Each xNode In xSectionsNode.ChildNodes
                ' Element names are compared in lower case, so CrossSect, crosssect and CROSSSECT
                ' all match.
                If LCase(xNode.Name) = "crosssect" And xNode.HasChildNodes Then
                    GetNode_CrossSection = xNode
                    Exit For
                End If
            Next

        Catch ex As Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
            xNode = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Fills xSectAttrib from one CrossSect element: its name, number and station attributes, then
    ''' material areas from its MaterialCrossSects child. The structure is ByRef, so all writes
    ''' reach the caller's variable. The header fields are reset first, but material fields are only
    ''' overwritten when a MaterialCrossSects element with children is present, so callers must
    ''' clear them beforehand.
    ''' </summary>
    Public Function CrossSectionAttributes(ByVal xSectNode As XmlNode, ByRef xSectAttrib As XSectionData) As Boolean

        myName = "CrossSectionAttributes"
        myLog.CallStackPush(myName)

        'RETURNS True if it was able to read the 
        '   attributes of the CrossSection XML Node
        '   if passed the XSection XML Node
        'UPDATES members of the xSectAttrib record.
        '


        CrossSectionAttributes = False
        ' Reset so a failed read leaves no stale name and a station of -1.
        xSectAttrib.xName = ""
        xSectAttrib.xNumber = Nothing
        xSectAttrib.xStation = -1

        If xSectNode Is Nothing Then
            strMessage = "No Section XML Node"
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        End If

        Dim xNode As XmlNode
        Dim attColl As XmlAttributeCollection
        Dim attNode As XmlAttribute

        Try
            ' A cross-section without child elements is rejected before its attributes are read.
            If Not xSectNode.HasChildNodes Then
                strMessage = "Section XML Node has no children"
                myLog.WriteError(strMessage, myClassName, myName)
                Exit Function
            End If

            Dim intAttributeCount As Integer

            attColl = xSectNode.Attributes
            If attColl Is Nothing Then
                strMessage = "Section XML Node has no attribute collection"
                myLog.WriteError(strMessage, myClassName, myName)
                Exit Function
            End If

            intAttributeCount = 0

            ' Attribute names are matched without regard to case and other attributes are ignored.
            ' Values convert implicitly from their strings, so a non-numeric number or sta throws,
            ' is logged by the catch, and the result stays False.
            For Each attNode In attColl
                Select Case LCase(attNode.Name)
                    Case "name"
                        xSectAttrib.xName = attNode.Value
                        intAttributeCount += 1
                    Case "number"
                        xSectAttrib.xNumber = attNode.Value
                        intAttributeCount += 1
                    Case "sta"
                        xSectAttrib.xStation = attNode.Value
                        intAttributeCount += 1
                End Select
                ' Stops as soon as all three wanted attributes have been seen.
                If intAttributeCount >= 3 Then Exit For
            Next

            ' Fails when any of name, number or sta is absent; a node with only name and sta gives
            ' a count of 2.
            If intAttributeCount <> 3 Then
                strMessage = "Section XML Node has invalid number of attributes"
                myLog.WriteError(strMessage, myClassName, myName)
                Exit Function
            End If

            ' Accumulators for raw material areas that are combined into derived materials after
            ' the loop; as locals they start at zero on each call, so a missing material counts as
            ' an area of 0.
            Dim Temp1 As MaterialData
            Dim Temp1_mCutCommon As Double
            Dim Temp1_mCutMarshExcLimits As Double
            Dim Temp1_mCutMarshBottom As Double
            Dim Temp2_mMarshExcExtra As Double
            Dim Temp1_mRockExc As Double
            Dim matNode As XmlNode

            ' Temp1 is reused across material elements and not cleared between them; only the
            ' attribute count is reset, so a material is used only once all three of its own
            ' attributes have been read.
            Temp1.mName = ""

            For Each xNode In xSectNode.ChildNodes
                If LCase(xNode.Name) = "materialcrosssects" AndAlso xNode.HasChildNodes Then


                    For Each matNode In xNode.ChildNodes  'For Each Material node
                        If LCase(matNode.Name) = "materialcrosssect" Then

                            attColl = matNode.Attributes
                            If attColl IsNot Nothing Then

                                intAttributeCount = 0

                                For Each attNode In attColl
                                    Select Case LCase(attNode.Name)
                                        Case "name"
                                            intAttributeCount += 1
                                            Temp1.mName = attNode.Value
                                        Case "area"
                                            Temp1.mArea = attNode.Value
                                            intAttributeCount += 1
                                        Case "volume"
                                            Temp1.mVolume = attNode.Value
                                            intAttributeCount += 1
                                    End Select

                                    ' Checked after every attribute, so the material is dispatched
                                    ' as soon as its third wanted attribute arrives; a later
                                    ' attribute only repeats the same dispatch with the same
                                    ' values.
                                    If intAttributeCount = 3 Then

                                        ' Raw cut materials only feed the accumulators, while EBS,
                                        ' Embankment and MarshBackfill are copied whole with their
                                        ' XML name, area and volume; unlisted names are ignored.
                                        Select Case LCase(Temp1.mName)
                                            Case "cutcommon"
                                                Temp1_mCutCommon = Temp1.mArea
                                            Case "cutmarshexclimits"
                                                Temp1_mCutMarshExcLimits = Temp1.mArea
                                            Case "cutmarshbottom"
                                                Temp1_mCutMarshBottom = Temp1.mArea
                                            Case "ebs"
                                                xSectAttrib.xMaterial_EBS = Temp1
                                            Case "rockexc"
                                                Temp1_mRockExc = Temp1.mArea
                                            Case "embankment"
                                                xSectAttrib.xMaterial_Embankment = Temp1
                                            Case "marshbackfill"
                                                xSectAttrib.xMaterial_MarshBackfill = Temp1
                                            Case "marshexc"
                                                Temp2_mMarshExcExtra = Temp1.mArea
                                        End Select

                                    End If
                                Next
                            End If

                        End If

                    Next

                    ' Common cut excludes marsh bottom and rock: CutCommon 120, CutMarshBottom 30
                    ' and RockExc 10 give 80. Only mName and mArea are set for the three derived
                    ' materials; their mVolume keeps whatever the caller supplied.
                    xSectAttrib.xMaterial_Common.mArea = Temp1_mCutCommon - Temp1_mCutMarshBottom - Temp1_mRockExc
                    xSectAttrib.xMaterial_Common.mName = "Common"

                    ' Adds the band between the marsh bottom and the excavation limits to the
                    ' MarshExc area: MarshExc 5, CutMarshBottom 30 and CutMarshExcLimits 20 give
                    ' 15.
                    xSectAttrib.xMaterial_MarshExc.mArea = Temp2_mMarshExcExtra + (Temp1_mCutMarshBottom - Temp1_mCutMarshExcLimits)
                    xSectAttrib.xMaterial_MarshExc.mName = "MarshExc"

                    xSectAttrib.xMaterial_RockExc.mArea = Temp1_mRockExc
                    xSectAttrib.xMaterial_RockExc.mName = "RockExc"
                End If
            Next

            ' True once the header attributes are valid, even when no MaterialCrossSects element
            ' was found.
            CrossSectionAttributes = True

        Catch ex As Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
            xNode = Nothing
            attColl = Nothing
            attNode = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Reads the name, StartSta and EndSta attributes of the cross-sections element into the ByRef
    ''' outputs, which start as an empty name and -1 stations. Unlike CrossSectionAttributes, it
    ''' reads every attribute and does not require child nodes.
    ''' </summary>
    Public Function CrossSectionsAttributes(ByVal xSectionsNode As XmlNode, ByRef xSectName As String, ByRef xSectStartingStation As Double, ByRef xSectEndingStation As Double) As Boolean

        myName = "CrossSectionsAttributes"
        myLog.CallStackPush(myName)

        'RETURNS True if it was able to read the 
        '   attributes of the CrossSections XML Node
        '   if passed the XSections XML Node
        '


        CrossSectionsAttributes = False
        xSectName = ""
        xSectStartingStation = -1
        xSectEndingStation = -1

        If xSectionsNode Is Nothing Then
            strMessage = "No Sections XML Node"
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        End If


        Dim attColl As XmlAttributeCollection
        Dim attNode As XmlAttribute

        Try
            Dim intAttributeCount As Integer

            attColl = xSectionsNode.Attributes
            If attColl Is Nothing Then
                strMessage = "Sections XML Node has no attribute collection"
                myLog.WriteError(strMessage, myClassName, myName)
                myLog.CallStackPop()
                Exit Function
            End If

            intAttributeCount = 0

            For Each attNode In attColl
                Select Case LCase(attNode.Name)
                    Case "name"
                        xSectName = attNode.Value
                        intAttributeCount += 1
                    Case "startsta"
                        xSectStartingStation = attNode.Value
                        intAttributeCount += 1
                    Case "endsta"
                        xSectEndingStation = attNode.Value
                        intAttributeCount += 1
                End Select
            Next

            ' A missing attribute leaves its output at the reset value and makes the result False,
            ' though the other outputs are still filled.
            CrossSectionsAttributes = (intAttributeCount = 3)

        Catch ex As Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
            attColl = Nothing
            attNode = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Same contract as CrossSectionsAttributes, applied to the alignment element: name, StartSta
    ''' and EndSta go into the ByRef outputs, and the result is True only when three attributes
    ''' matched. It walks the collection by index rather than with For Each.
    ''' </summary>
    Public Function AlignmentAttributes(ByVal algNode As XmlNode, ByRef algName As String, ByRef dStartingStation As Double, ByRef dEndingStation As Double) As Boolean

        myName = "AlignmentAttributes"
        myLog.CallStackPush(myName)

        AlignmentAttributes = False
        algName = ""
        dStartingStation = -1
        dEndingStation = -1

        If algNode Is Nothing Then
            strMessage = "No Alignment XML Node"
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        End If

        Dim attColl As XmlAttributeCollection
        Dim attNode As XmlAttribute

        Try
            Dim intAttributeCount As Integer
            Dim intNodeCnt As Integer
            intAttributeCount = 0

            attColl = algNode.Attributes
            If attColl Is Nothing Then
                strMessage = "Alignment XML Node has no attribute collection"
                myLog.WriteError(strMessage, myClassName, myName)
                myLog.CallStackPop()
                Exit Function
            End If

            For intNodeCnt = 0 To attColl.Count - 1
                attNode = attColl(intNodeCnt)
                Select Case LCase(attNode.Name)
                    Case "name"
                        algName = attNode.Value
                        intAttributeCount += 1
                    Case "startsta"
                        ' The string converts to Double implicitly; a non-numeric value throws, is
                        ' logged by the catch, and leaves the result False.
                        dStartingStation = attNode.Value
                        intAttributeCount += 1
                    Case "endsta"
                        dEndingStation = attNode.Value
                        intAttributeCount += 1
                End Select
            Next

            AlignmentAttributes = (intAttributeCount = 3)

        Catch ex As Exception
            myLog.WriteError(ex.Message, myClassName, myName)
        Finally
            myLog.CallStackPop()
        End Try

    End Function


    ''' <summary>
    ''' Groups the three values AlignmentAttributes returns through its ByRef parameters.
    ''' </summary>
    Public Structure AlignmentInformation
        Dim algName As String
        Dim dStartingStation As Double
        Dim dEndingStation As Double
    End Structure

    ''' <summary>
    ''' Groups the name and station range that CrossSectionsAttributes returns.
    ''' </summary>
    Public Structure XSectionsData
        Dim xName As String
        Dim xStartingStation As Double
        Dim xEndingStation As Double
    End Structure

    ''' <summary>
    ''' One material at a cross-section: mArea is its area there; mVolume is filled only for
    ''' materials copied whole from the XML.
    ''' </summary>
    Public Structure MaterialData
        Dim mName As String
        Dim mArea As Double
        Dim mVolume As Double
    End Structure

    ''' <summary>
    ''' Everything ProcessCrossSections needs from one CrossSect element, filled by
    ''' CrossSectionAttributes. xNumber is an Integer, so resetting it to Nothing stores 0.
    ''' </summary>
    Public Structure XSectionData
        Dim xName As String
        Dim xNumber As Integer
        Dim xStation As Double

        Dim xMaterial_Common As MaterialData
        Dim xMaterial_EBS As MaterialData
        Dim xMaterial_RockExc As MaterialData
        Dim xMaterial_Embankment As MaterialData
        Dim xMaterial_MarshBackfill As MaterialData
        Dim xMaterial_MarshExc As MaterialData

    End Structure


    ''' <summary>
    ''' Writes one CSV row per CrossSect child whose station lies in the inclusive range
    ''' dStartingStation to dEndingStation, in document order, then blank spacer rows and a totals
    ''' row. Each row holds the station label, raw station and areas as values, and the remaining
    ''' columns as spreadsheet formulas pointing at the row above and at factor cells in row
    ''' EXPANSION_FACTOR_ROW_DETAIL. The four mo flags choose which marsh and EBS terms the mass
    ''' ordinate subtracts.
    ''' </summary>
    Public Function ProcessCrossSections(ByVal xSectionsNode As XmlNode, ByVal dStartingStation As Double, ByVal dEndingStation As Double, ByVal outFileName As String, Optional ByVal UseAlgObject As Boolean = False, Optional ByVal moUseMarsh As Boolean = False, Optional ByVal moUseEBS As Boolean = False, Optional ByVal moBackfillMarsh As Boolean = False, Optional moBackfillEBS As Boolean = False) As Boolean

        myName = "ProcessCrossSections"
        myLog.CallStackPush(myName)

        'Parse the XML Crossection Nodes into a usable environment then
        'Write the formatted crosssection information to the output file.
        '
        'RETURNS True if able to successfully finish.
        

        ProcessCrossSections = False

        If xSectionsNode Is Nothing Then
            strMessage = "No Sections XML Node"
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        End If

        ' Opened before the Try; once inside it, the Finally block closes the file on every exit,
        ' including errors and early Exit Function.
        Dim myOutput As New clsOutput
        If Not myOutput.OpenTextFile_ForWrite(outFileName) Then
            strMessage = "Cannot open output file: " & outFileName
            myLog.WriteError(strMessage, myClassName, myName)
            myLog.CallStackPop()
            Exit Function
        End If

        ' One row buffer reused for every row; both branches below assign the same set of columns,
        ' so a data row takes nothing from the previous one in those columns.
        Dim xSectionColumns(ColumnIDs_Detail.LastColumn) As String
        ' startFill holds the current row number as text and stopFill the row above; the other
        ' strings hold formula fragments that are reused in the mass ordinate.
        Dim startFill, stopFill, currFill As String
        Dim startBackfillEBS As String
        Dim startBackfillEBSMarsh As String
        Dim startEBS, stopEBS As String
        Dim formulaCutStation As String
        Dim strCrossSectionEarthWorkFormula As String
        Dim xNode As XmlNode


        Try

            If Not xSectionsNode.HasChildNodes Then
                strMessage = "Sections XML Node has no children"
                myLog.WriteError(strMessage, myClassName, myName)
                Exit Function
            End If

            Dim Temp1_Material As MaterialData

            Temp1_Material.mName = ""
            Temp1_Material.mArea = 0.0
            Temp1_Material.mVolume = 0.0

            Dim xSectData As XSectionData
            Dim listRowIndex, previousRowIndex As Integer
            Dim isFirstRow As Boolean

            ' Spreadsheet row numbers are tracked alongside the file so formulas can point at
            ' neighbouring rows; they are correct only if the CSV is loaded with its first data
            ' row at DATA_ROW_START_DETAIL.
            listRowIndex = DATA_ROW_START_DETAIL 'this is the row in the spreadsheet - The first row has data
            previousRowIndex = 0
            isFirstRow = True

            ' Children that are not CrossSect elements are skipped without using up a row number.
            For Each xNode In xSectionsNode.ChildNodes
                If LCase(xNode.Name) = "crosssect" Then

                    xSectData.xName = ""
                    xSectData.xNumber = Nothing
                    xSectData.xStation = -1

                    ' All six materials are cleared before each read because
                    ' CrossSectionAttributes overwrites only some of them; without this a
                    ' cross-section lacking a material would inherit the previous cross-section's
                    ' area.
                    xSectData.xMaterial_Common = Temp1_Material
                    xSectData.xMaterial_EBS = Temp1_Material
                    xSectData.xMaterial_Embankment = Temp1_Material
                    xSectData.xMaterial_MarshBackfill = Temp1_Material
                    xSectData.xMaterial_MarshExc = Temp1_Material
                    xSectData.xMaterial_RockExc = Temp1_Material

                    'Read data for crosssect node
                    If CrossSectionAttributes(xNode, xSectData) Then
                        ' Cross-sections that fail to read or fall outside the range are skipped
                        ' and take no row, so the first written row is the first in-range station
                        ' in document order.
                        If xSectData.xStation >= dStartingStation And xSectData.xStation <= dEndingStation Then

                            ' US-style label with no start offset and no section suffix; station
                            ' 1234.5 becomes 12+34.5.
                            formulaCutStation = OffsetToStationFormat(xSectData.xStation, 0.0, False, 0, False)
                            ' The label is replaced with cAlg.GetStationString's result only when
                            ' UseAlgObject is set and myAlg exists.
                            If UseAlgObject AndAlso myAlg IsNot Nothing Then
                                formulaCutStation = cAlg.GetStationString(myAlg, xSectData.xStation, True, 0)
                            End If

                            xSectionColumns(ColumnIDs_Detail.cStation) = formulaCutStation  'StationFormula
                            xSectionColumns(ColumnIDs_Detail.cRealStation) = xSectData.xStation.ToString  'Station
                            xSectionColumns(ColumnIDs_Detail.cAreaCut) = xSectData.xMaterial_Common.mArea.ToString  'AreaCut
                            xSectionColumns(ColumnIDs_Detail.cAreaSalvaged) = "0"  'AreaSalvaged
                            xSectionColumns(ColumnIDs_Detail.cAreaFill) = xSectData.xMaterial_Embankment.mArea.ToString  'areaFill
                            xSectionColumns(ColumnIDs_Detail.cAreaMarshExc) = xSectData.xMaterial_MarshExc.mArea.ToString  'areaMarshExc
                            xSectionColumns(ColumnIDs_Detail.cAreaRockExc) = xSectData.xMaterial_RockExc.mArea.ToString  'areaRockExc
                            xSectionColumns(ColumnIDs_Detail.cAreaEBS) = xSectData.xMaterial_EBS.mArea.ToString  'areaEbs

                            ' The first written row has no previous row, so its distance, volumes
                            ' and running totals are seeded with 0 for the next row's formulas to
                            ' build on.
                            If isFirstRow Then 'Don't average the first Row

                                xSectionColumns(ColumnIDs_Detail.cDistance) = "0"  'station Distance
                                xSectionColumns(ColumnIDs_Detail.cVolCut) = "0"  'volCut
                                xSectionColumns(ColumnIDs_Detail.cVolSalvaged) = "0"  'volSalvaged
                                xSectionColumns(ColumnIDs_Detail.cVolFill) = "0"  'volFill
                                xSectionColumns(ColumnIDs_Detail.cVolMarshExc) = "0"  'volMarshExc
                                xSectionColumns(ColumnIDs_Detail.cVolRockExc) = "0"  'volRockExc
                                xSectionColumns(ColumnIDs_Detail.cVolEBS) = "0"  'volEbs
                                xSectionColumns(ColumnIDs_Detail.cExpandedCut) = "0"  'expandedCut
                                xSectionColumns(ColumnIDs_Detail.cExpandedFill) = "0"  'expandedFill
                                xSectionColumns(ColumnIDs_Detail.cExpandedMarshBackFill) = "0"  'expandedMarshExcInFill
                                xSectionColumns(ColumnIDs_Detail.cExpandedRock) = "0"  'expandedRockExc
                                xSectionColumns(ColumnIDs_Detail.cExpandedEBSBackfill) = "0"  'expandedEBSinFill
                                xSectionColumns(ColumnIDs_Detail.cReducedMarshInFill) = "0"  'reducedMarshExcInFill
                                xSectionColumns(ColumnIDs_Detail.cReducedEBSInFill) = "0"  'reducedEBSinFill
                                xSectionColumns(ColumnIDs_Detail.cMassOrd) = "0"  'massOrdinate

                                isFirstRow = False

                            Else 'Average all the other rows

                                startFill = listRowIndex.ToString
                                stopFill = previousRowIndex.ToString

                                ' Distance is this row's station minus the row above's; stations
                                ' 1000 and 1050 give 50.
                                xSectionColumns(ColumnIDs_Detail.cDistance) = "=" & colDetail.cRealStation & startFill & "-" & colDetail.cRealStation & stopFill ' stationDistance

                                ' Average end area: the mean of the previous and current areas
                                ' times the distance, divided by 27, the number of cubic feet in a
                                ' cubic yard; areas 100 and 140 over 50 give 120*50/27, about
                                ' 222.2.
                                xSectionColumns(ColumnIDs_Detail.cVolCut) = "=AVERAGE(" & colDetail.cAreaCut & stopFill & ":" & colDetail.cAreaCut & startFill & ")*(" & colDetail.cDistance & _
                                                    startFill & ")/27"   'VolCut

                                ' The salvaged area is always written as 0 above, so this volume
                                ' evaluates to 0.
                                xSectionColumns(ColumnIDs_Detail.cVolSalvaged) = "=AVERAGE(" & colDetail.cAreaSalvaged & stopFill & ":" & colDetail.cAreaSalvaged & startFill & ")*(" & _
                                                    colDetail.cDistance & startFill & ")/27"  'volSalvaged

                                xSectionColumns(ColumnIDs_Detail.cVolFill) = "=AVERAGE(" & colDetail.cAreaFill & stopFill & ":" & colDetail.cAreaFill & startFill & ")*(" & _
                                                    colDetail.cDistance & startFill & ")/27"  'volFill

                                xSectionColumns(ColumnIDs_Detail.cVolMarshExc) = "=AVERAGE(" & colDetail.cAreaMarshExc & stopFill & ":" & colDetail.cAreaMarshExc & startFill & ")*(" & _
                                                    colDetail.cDistance & startFill & ")/27"  'volMarshExc

                                xSectionColumns(ColumnIDs_Detail.cVolRockExc) = "=AVERAGE(" & colDetail.cAreaRockExc & stopFill & ":" & colDetail.cAreaRockExc & startFill & ")*(" & _
                                                    colDetail.cDistance & startFill & ")/27"  'volRockExc

                                xSectionColumns(ColumnIDs_Detail.cVolEBS) = "=AVERAGE(" & colDetail.cAreaEBS & stopFill & ":" & colDetail.cAreaEBS & startFill & ")*(" & colDetail.cDistance & _
                                                    startFill & ")/27"  'volEbs


                                'expandedFill  Formula=(volumeFillStation-(volumeRockExcStation * expansionFactorRock))*expansionFactorFill
                                'expandedMarshExcInFill Formula=volumeMarshEXBackfillStation*expansionFactorMarshEXBackfill
                                'expandedRockExc   Formula=volumeRockExcStation*expansionFactorRock+volumeExpandedRockPrevious
                                'expandedEBSinFill Formula=volumeEBSStation*expansionFactorEBS
                                'reducedMarshExcInFill Formula=volumeMarshEXStation*ReducedMarshEXBackfillShrinkSwell
                                'reducedEBSinFill  Formula=volumeEBSStation*ReducedEBSBackfillShrinkSwell
                                'massOrdinate Formula=(volumeCutStation-volumeSalvagedStation-((volumeFillStation-(volumeRockExcStation* _
                                '                   expansionFactorRock))*expansionFactorFill)-reducedMarshExcInFill-reducedEBSinFill)+massOrdinatePrevious

                                xSectionColumns(ColumnIDs_Detail.cExpandedCut) = "=" & colDetail.cVolCut & startFill & "*" & _
                                            colDetail.cExpandedCut & EXPANSION_FACTOR_ROW_DETAIL.ToString & "+" & colDetail.cExpandedCut & stopFill

                                ' Each expanded and reduced column is a running total: this row's
                                ' volume times the factor stored in that same column at row
                                ' EXPANSION_FACTOR_ROW_DETAIL, plus the same column one row up.
                                ' currFill takes the rock volume, times the rock factor, off the
                                ' fill before the fill factor applies.
                                currFill = colDetail.cVolFill & startFill & "-(" & colDetail.cVolRockExc & startFill & "*" & _
                                            colDetail.cExpandedRock & EXPANSION_FACTOR_ROW_DETAIL.ToString & "))*" & colDetail.cExpandedFill & EXPANSION_FACTOR_ROW_DETAIL.ToString
                                ' The leading parenthesis pairs with the one left open inside
                                ' currFill, giving =(Fill-(Rock*RockFactor))*FillFactor+previous.
                                xSectionColumns(ColumnIDs_Detail.cExpandedFill) = "=(" & currFill & "+" & colDetail.cExpandedFill & stopFill

                                ' Marsh excavation volume times the marsh backfill factor; the
                                ' same fragment is an optional mass ordinate term.
                                startBackfillEBSMarsh = colDetail.cVolMarshExc & startFill & "*" & _
                                            colDetail.cExpandedMarshBackFill & EXPANSION_FACTOR_ROW_DETAIL.ToString
                                xSectionColumns(ColumnIDs_Detail.cExpandedMarshBackFill) = "=" & startBackfillEBSMarsh & "+" & colDetail.cExpandedMarshBackFill & stopFill

                                xSectionColumns(ColumnIDs_Detail.cExpandedRock) = "=" & colDetail.cVolRockExc & startFill & "*" & _
                                            colDetail.cExpandedRock & EXPANSION_FACTOR_ROW_DETAIL.ToString & "+" & colDetail.cExpandedRock & stopFill

                                ' EBS volume times the EBS backfill factor; the same fragment is
                                ' an optional mass ordinate term.
                                startBackfillEBS = colDetail.cVolEBS & startFill & "*" & _
                                            colDetail.cExpandedEBSBackfill & EXPANSION_FACTOR_ROW_DETAIL.ToString
                                xSectionColumns(ColumnIDs_Detail.cExpandedEBSBackfill) = "=" & startBackfillEBS & "+" & colDetail.cExpandedEBSBackfill & stopFill

                                ' startEBS holds the marsh excavation volume times the reduced
                                ' marsh factor, and stopEBS below holds the EBS volume times the
                                ' reduced EBS factor; both are reused in the mass ordinate.
                                startEBS = colDetail.cVolMarshExc & startFill & "*" & _
                                            colDetail.cReducedMarshInFill & EXPANSION_FACTOR_ROW_DETAIL.ToString
                                xSectionColumns(ColumnIDs_Detail.cReducedMarshInFill) = "=" & startEBS & "+" & colDetail.cReducedMarshInFill & stopFill

                                stopEBS = colDetail.cVolEBS & startFill & "*" & _
                                            colDetail.cReducedEBSInFill & EXPANSION_FACTOR_ROW_DETAIL.ToString
                                xSectionColumns(ColumnIDs_Detail.cReducedEBSInFill) = "=" & stopEBS & "+" & colDetail.cReducedEBSInFill & stopFill


                                'Start calculating Mass Ordinate
                                strCrossSectionEarthWorkFormula = "=((" & colDetail.cVolCut & startFill & "-" & _
                                                        colDetail.cVolSalvaged & startFill & "-((" & _
                                                        colDetail.cVolFill & startFill & "-(" & _
                                                        colDetail.cVolRockExc & startFill & "*" & _
                                                        colDetail.cExpandedRock & EXPANSION_FACTOR_ROW_DETAIL.ToString & "))*" & _
                                                        colDetail.cExpandedFill & EXPANSION_FACTOR_ROW_DETAIL.ToString & ")"

                                ' The optional terms subtract only this row's quantities, not the
                                ' running totals in their own columns, so each row adds one
                                ' interval's net volume to the previous mass ordinate.
                                If moUseMarsh Then
                                    strCrossSectionEarthWorkFormula = strCrossSectionEarthWorkFormula & "-(" & startEBS & ")"
                                End If
                                If moUseEBS Then
                                    strCrossSectionEarthWorkFormula = strCrossSectionEarthWorkFormula & "-(" & stopEBS & ")"
                                End If
                                If moBackfillMarsh Then
                                    strCrossSectionEarthWorkFormula = strCrossSectionEarthWorkFormula & "-(" & startBackfillEBSMarsh & ")"
                                End If
                                If moBackfillEBS Then
                                    strCrossSectionEarthWorkFormula = strCrossSectionEarthWorkFormula & "-(" & startBackfillEBS & ")"
                                End If

                                ' Cut 100, salvaged 0, fill 60, rock 10, rock factor 1.2 and fill
                                ' factor 1.1 give 100-(60-12)*1.1 = 47.2; with a previous ordinate
                                ' of 200 this makes 247.2, or 242.2 if moUseMarsh subtracts a
                                ' marsh term of 5.
                                strCrossSectionEarthWorkFormula = strCrossSectionEarthWorkFormula & ")+" & colDetail.cMassOrd & stopFill & ")"

                                xSectionColumns(ColumnIDs_Detail.cMassOrd) = strCrossSectionEarthWorkFormula

                            End If

                            'Write the list of fields to outputFile
                            myOutput.CSV_WriteTableRow(xSectionColumns, False)

                            ' Advances only after a row is written, so previousRowIndex always
                            ' names the last data row, which the totals rely on.
                            previousRowIndex = listRowIndex
                            listRowIndex += 1

                        End If
                    End If
                End If  'Is this a crosssect node?

            Next

            ' Start Calculation Totals
            If listRowIndex > DATA_ROW_START_DETAIL Then 'add 2 empty rowse
                ' Reallocating without Preserve empties the buffer, so the spacer rows and the
                ' unfilled cells of the totals row are written blank.
                ReDim xSectionColumns(0)
                ReDim xSectionColumns(ColumnIDs_Detail.LastColumn)

                For lineNo As Integer = listRowIndex To listRowIndex + 2
                    myOutput.CSV_WriteTableRow(xSectionColumns, False)    'Add two rows to make empty space between notes and totals
                Next

                'CutTot       Formula=Sum ("and letter cutVolume" & rowStart - stopRow)
                'salvagedTot  Formula=Sum ("and letter volumeSalvaged" & rowStart - stopRow)
                'fillTot Formula=Sum ("and letter volumeFill" & rowStart - stopRow)       
                'marshExcTot  Formula=Sum ("and letter volumeMarshExc" & rowStart - stopRow)
                'rockExcTot Formula=Sum ("and letter volumeRockExc" & rowStart - stopRow)
                'ebsTot Formula=Sum ("and letter volumeEbs" & rowStart - stopRow)

                xSectionColumns(ColumnIDs_Detail.cVolCut) = "=SUM(" & colDetail.cVolCut & DATA_ROW_START_DETAIL.ToString & ":" & colDetail.cVolCut & previousRowIndex.ToString & ")"
                ' Totals run from the first data row to the last one written, so the first row's
                ' zeros are included and the spacer rows fall outside the range.
                xSectionColumns(ColumnIDs_Detail.cVolSalvaged) = "=SUM(" & colDetail.cVolSalvaged & DATA_ROW_START_DETAIL.ToString & ":" & colDetail.cVolSalvaged & previousRowIndex.ToString & ")"
                xSectionColumns(ColumnIDs_Detail.cVolFill) = "=SUM(" & colDetail.cVolFill & DATA_ROW_START_DETAIL.ToString & ":" & colDetail.cVolFill & previousRowIndex.ToString & ")"
                xSectionColumns(ColumnIDs_Detail.cVolMarshExc) = "=SUM(" & colDetail.cVolMarshExc & DATA_ROW_START_DETAIL.ToString & ":" & colDetail.cVolMarshExc & previousRowIndex.ToString & ")"
                xSectionColumns(ColumnIDs_Detail.cVolRockExc) = "=SUM(" & colDetail.cVolRockExc & DATA_ROW_START_DETAIL.ToString & ":" & colDetail.cVolRockExc & previousRowIndex.ToString & ")"
                xSectionColumns(ColumnIDs_Detail.cVolEBS) = "=SUM(" & colDetail.cVolEBS & DATA_ROW_START_DETAIL.ToString & ":" & colDetail.cVolEBS & previousRowIndex.ToString & ")"

                ' Only the six volume columns carry values in the totals row.
                myOutput.CSV_WriteTableRow(xSectionColumns, False)
            End If
            'End Calculate Totals

            ProcessCrossSections = True

        Catch ex As Exception
            ' myName now holds the name of the last helper called, so this routine is named here.
            myLog.WriteError(ex.Message, myClassName, "ProcessCrossSections")
        Finally
            myLog.CallStackPop()
            ' Checked because the file may already be closed; the close runs whether the Try
            ' succeeded or failed.
            If myOutput.IsOpen Then myOutput.CloseTextFile_ForWrite()
            myOutput = Nothing
            xNode = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Turns a distance into a station label with a plus sign before the last two whole digits (US)
    ''' or the last three (metric), padded so at least two characters precede it. Returns an empty
    ''' string for negative stations or on any error. With AsCAiCEFormat and a positive SectionID,
    ''' the id is appended in parentheses, as in 12+34.5(7).
    ''' </summary>
    Public Function OffsetToStationFormat(ByVal dOffset As Double, Optional ByVal StartStation As Double = 0.0, Optional ByVal AsCAiCEFormat As Boolean = False, Optional ByVal SectionID As Integer = 0, Optional ByVal AsMetricFormat As Boolean = False) As String

        'This could be improved by using examples of different formats
        '   French and Spanish come to mind
        '

        OffsetToStationFormat = ""

        Dim dStation As Double
        Dim i As Integer
        Dim strStation As String

        Try

            ' StartStation is added to the offset before formatting; ProcessCrossSections passes
            ' 0.
            dStation = dOffset + StartStation  'FutureProofing
            ' Stations are rounded to three decimals before formatting, and written with a period
            ' whatever the current culture, as the "+" position is found from it.
            strStation = Math.Round(dStation, 3).ToString(Globalization.CultureInfo.InvariantCulture)

            ' Metric examples: 5 becomes 00+005, 50 becomes 00+050 and 500 becomes 00+500.
            If AsMetricFormat Then  'We need to change formatting for Metric Stations
                Select Case True
                    Case dStation < 0.0
                        Exit Function
                    Case dStation < 10.0  'Still only 1 hundred value
                        strStation = "00+00" & strStation
                    Case dStation < 100.0  'Still only 1 hundred value
                        strStation = "00+0" & strStation
                    Case dStation < 1000.0  'Normal 1 hundred value
                        strStation = "00+" & strStation
                    Case Else  '"00+00"

                        ' From 1000 up: 1234.5 has its period at position 5, so i is 2, giving
                        ' 1+234.5, padded later to 01+234.5; 12345 has no period, so i is 3,
                        ' giving 12+345.
                        i = InStr(strStation, ".")
                        If i = 0 Then
                            i = Len(strStation) - 2
                        Else
                            i = i - 3
                        End If

                        strStation = InsertChars(strStation, "+", i)
                End Select
            Else  'US Survey Station is already properly formatted.
                ' US examples: 5 becomes 00+05 and 45.2 becomes 00+45.2.
                Select Case True
                    Case dStation < 0.0
                        Exit Function
                    Case dStation < 10.0  'Still only 1 hundred value
                        strStation = "00+0" & strStation
                    Case dStation < 100.0  'Still only 1 hundred value
                        strStation = "00+" & strStation
                    Case Else  '"00+00"
                        ' From 100 up: 1234.5 gives i = 3 and 12+34.5; 150 has no period, so i is
                        ' 2, giving 1+50, which the loop below pads to 01+50.
                        i = InStr(strStation, ".")
                        If i = 0 Then
                            i = Len(strStation) - 1
                        Else
                            i = i - 2
                        End If
                        strStation = InsertChars(strStation, "+", i)
                End Select
            End If

            ' Left-pads with zeros until at least two characters precede the plus sign; labels
            ' built with a 00+ prefix already satisfy this.
            While InStr(strStation, "+") < 3
                strStation = "0" & strStation
            End While

            ' ProcessCrossSections passes False and 0, so its labels never get the suffix.
            If AsCAiCEFormat And SectionID > 0 Then
                strStation = strStation & "(" & SectionID.ToString & ")"
            End If

            OffsetToStationFormat = strStation

        Catch ex As Exception
            ' Any error returns the empty string set at the start, the same result as a negative
            ' station.
            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' Inserts strInsert before the 1-based character position iLocation, so ("1234.5", "+", 3)
    ''' gives 12+34.5. Position 0 or 1 prepends, a position equal to the length appends, and a
    ''' position below 0 or past the length returns the input unchanged.
    ''' </summary>
    Private Function InsertChars(ByVal strInput As String, ByVal strInsert As String, ByVal iLocation As Integer) As String

        InsertChars = strInput

        If (iLocation < 0 Or iLocation > Len(strInput)) Then
            Exit Function
        End If

        Dim strBegin As String
        Dim strEnd As String

        Try

            Select Case True
                Case iLocation = 0
                    strBegin = ""
                    strEnd = strInput
                Case iLocation = Len(strInput)
                    strBegin = strInput
                    strEnd = ""
                Case Else
                    ' Mid is 1-based, so the first iLocation-1 characters stay in front and the
                    ' insert lands just before character iLocation.
                    strBegin = Mid(strInput, 1, iLocation - 1)
                    strEnd = Mid(strInput, iLocation)

            End Select

            InsertChars = strBegin & strInsert & strEnd

        Catch ex As Exception
            Exit Function
        End Try

    End Function


End Class
