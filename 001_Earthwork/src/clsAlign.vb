Imports Autodesk.AECC.Interop

''' <summary>
''' Caches site and siteless alignments and converts stations across station equations. Section
''' numbers follow one rule throughout: 0 means the alignment has no equations, 1 is the stretch
''' before the first equation, and section k (k of 2 or more) starts at equation Item(k - 2).
''' </summary>
Friend Class clsAlign
    Implements IDisposable

#Region "attributes"
    ''' <summary>
    ''' Collection keys are site name, this separator and alignment name. Separator exposes it so
    ''' callers can build matching keys.
    ''' </summary>
    Private Const ALG_SEP As String = "|||"
    Dim activeAlg As Land.AeccAlignment = Nothing
    Dim mAlgCollection As New Microsoft.VisualBasic.Collection
    Dim mAlgCollection_Siteless As New Microsoft.VisualBasic.Collection
    Dim algCount As Integer
    Dim algCount_Siteless As Integer
    Dim cMath As New clsMath

#End Region

#Region "constructors"
    Public Sub New()
        algCount = 0
        algCount_Siteless = 0
    End Sub
#End Region

#Region "CAiCE Station Formatting Functions"
    ''' <summary>
    ''' Returns a collection of raw station values that extend along CAiCE Station Equations 
    ''' </summary>
    ''' <param name="iAlg">CAiCE Alignment</param>
    ''' <param name="dStart">Starting raw station</param>
    ''' <param name="dEnd">Ending raw station </param>
    ''' <param name="stnInc">Station increment</param>
    ''' <returns>x() double array</returns>
    ''' <remarks>Used for empty design ground model initialization</remarks> 
    Public Function GetStationsByIncrement(ByVal iAlg As Land.AeccAlignment, ByVal dStart As Double, ByVal dEnd As Double, ByVal stnInc As Double) As Double()
        Dim sectionID, currentSection As Integer
        Dim dMax As Double
        Dim iCurrentStation As Double
        Dim dReturn(0) As Double

        If iAlg Is Nothing Then
            Return dReturn
        End If

        Try
            Dim partitionCount As Integer
            ' Initial capacity is the number of steps plus 10 spare slots; for example, 0 to 1000
            ' by 50 gives 30. A zero stnInc makes the quotient infinite or NaN, CInt throws, and
            ' the catch returns a single 0 entry.
            partitionCount = CInt((dEnd - dStart) / stnInc) + 10
            ReDim dReturn(partitionCount)
            Dim sectionUsed As Integer

            Dim currentStation As String
            Dim strStation As String = ""

            sectionUsed = 0
            currentStation = ""
            ' Entry 0 is always dStart itself.
            dReturn(sectionUsed) = dStart

            iCurrentStation = RoundStationString(iAlg, dStart, currentSection, stnInc, currentStation, sectionID)

            strStation = currentStation
            currentSection = sectionID

            dMax = GetRawStation(iAlg, strStation, currentSection)

            Do While dMax <= dEnd

                '--- Get the section id.  The section id cannot be passed to the 
                '--- function it is controlled by the function using the raw station value.
                sectionID = GetStationSectionID(iAlg, dMax)


                ' When the walk crosses into a later section, the raw back station of the equation
                ' opening it is recorded first. Stepping then restarts from the next rounded
                ' station inside that section.
                If iAlg.StationEquations.Count > 0 And currentSection <> sectionID And sectionID > 1 Then

                    currentSection = sectionID
                    iCurrentStation = iAlg.StationEquations.Item(currentSection - 2).RawStationBack

                    '--- Add The raw station (back) of the iAlg to the array
                    sectionUsed = sectionUsed + 1
                    ' Grows in blocks of 100 so repeated crossings do not resize on every entry.
                    If sectionUsed > partitionCount Then
                        partitionCount = partitionCount + 100
                        ReDim Preserve dReturn(partitionCount)
                    End If
                    dReturn(sectionUsed) = iCurrentStation

                    iCurrentStation = RoundStationString(iAlg, iCurrentStation, currentSection, stnInc, currentStation, sectionID)

                    strStation = currentStation
                    currentSection = sectionID
                    dMax = GetRawStation(iAlg, strStation, currentSection)

                End If

                '--- Add the CAiCE station to the string array
                sectionUsed = sectionUsed + 1
                If sectionUsed > partitionCount Then
                    partitionCount = partitionCount + 100
                    ReDim Preserve dReturn(partitionCount)
                End If
                dReturn(sectionUsed) = dMax

                dMax = dMax + stnInc

            Loop

            ' The loop exits only once dMax is past dEnd, so dEnd is appended as the last entry
            ' unless the last step already landed on it.
            If dReturn(sectionUsed) <> dEnd Then
                sectionUsed = sectionUsed + 1
                If sectionUsed > partitionCount Then
                    ReDim Preserve dReturn(sectionUsed)     '--- Just Add the last one on
                End If
                dReturn(sectionUsed) = dEnd
            End If

            ' Trims the array to the entries actually written.
            If sectionUsed > 0 Then
                ReDim Preserve dReturn(sectionUsed)
            Else
                ReDim dReturn(0)
            End If

            Return dReturn

        Catch ex As Exception
            ReDim dReturn(0)
            Return dReturn
        End Try

    End Function

    ''' <summary>
    ''' Asks the user for a starting point and then convert that into a raw station value
    ''' </summary>
    ''' <returns>Raw station value</returns>
    ''' <remarks></remarks>
    Public Function UserStartStation(ByVal iAlg As Autodesk.AECC.Interop.Land.AeccAlignment, ByVal stnInput As String, ByRef strStation As String, ByVal iSection As Integer) As Double

        ' The raw station is returned and strStation receives its formatted text. iSection is
        ' ByVal, so the section chosen here never reaches the caller. A value within 0.00001 of
        ' zero, including 0+00, or a value before the start is taken as the start, in section 1 (0
        ' without equations). Returns 0 if anything throws.
        UserStartStation = 0#

        Dim rStation As Double

        Try
            SplitStationString(stnInput, strStation, iSection)
            rStation = GetRawStation(iAlg, strStation, iSection)

            If cMath.IsZero(rStation, clsMath.ZERO) Or rStation < iAlg.StartingStation Then
                rStation = iAlg.StartingStation
                If iAlg.StationEquations.Count = 0 Then
                    iSection = 0
                Else
                    iSection = 1
                End If
            End If


            strStation = OffsetToStationFormat(rStation, AsCAiCEFormat:=True, SectionID:=iSection)

            Return rStation     '--- Good to use

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Calculates the end station of the alignment based on the rough end station values
    ''' </summary>
    ''' <returns>DOUBLE</returns>
    ''' <remarks></remarks>
    Public Function UserEndStation(ByVal iAlg As Autodesk.AECC.Interop.Land.AeccAlignment, ByVal stnInput As String, ByRef strStation As String, ByVal iSection As Integer) As Double

        ' A value within 0.00001 of zero or past the end is taken as the ending station, in the
        ' last section, Count + 1 (0 without equations). iSection is ByVal and stays local.
        ' Returns 0 if anything throws.
        UserEndStation = 0#

        Dim rStation As Double
        Try

            SplitStationString(stnInput, strStation, iSection)
            rStation = GetRawStation(iAlg, strStation, iSection)

            If cMath.IsZero(rStation, clsMath.ZERO) Or rStation > iAlg.EndingStation Then
                rStation = iAlg.EndingStation
                If iAlg.StationEquations.Count = 0 Then
                    iSection = 0
                Else
                    iSection = iAlg.StationEquations.Count + 1
                End If
            End If

            strStation = OffsetToStationFormat(rStation, AsCAiCEFormat:=True, SectionID:=iSection)

            Return rStation     '--- Good value

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Given a raw station value, return a section id value
    ''' </summary>
    ''' <returns>section id integer value</returns>
    ''' <remarks></remarks>
    Public Function GetStationSectionID(ByVal iAlg As Autodesk.AECC.Interop.Land.AeccAlignment, ByVal RawStation As Double) As Integer
        '--- Get the section id where the raw station falls
        '--- since the point 100+00( ) PT is an instigator of the next section, and for our purposes, it is the start of the next section
        '--- we must adjust the section id found if the EQ is PT
        GetStationSectionID = 0
        If iAlg Is Nothing Then
            Exit Function
        End If

        Dim section As Integer
        Dim iEq As Land.AeccStationEquation

        Try
            If iAlg.StationEquations.Count = 0 Then Exit Try

            section = 0
            Dim IsSame As Boolean = False
            ' The first equation whose raw back station lies beyond RawStation closes the section,
            ' so a station exactly at a back station already belongs to the next one. With
            ' equations at raw 500 and 900: 300 gives 1, 500 gives 2, and 950 gives 3 (past every
            ' equation, Count + 1). No equations, no alignment or an error gives 0.
            For Each iEq In iAlg.StationEquations
                section = section + 1

                If RawStation < iEq.RawStationBack Then
                    IsSame = True
                    Exit For
                End If

            Next

            If Not IsSame Then section = section + 1

            GetStationSectionID = section

        Catch ex As Exception

        Finally
            iEq = Nothing
        End Try

    End Function

    ''' <summary>
    ''' if prefix station string is not known, extract if from the CAiCE station string
    ''' </summary>
    ''' <returns>double value represents the rounded station</returns>
    ''' <remarks> 
    ''' There is a difference between Cut/Fill Profile and the InvertSeries tables.  The InvertSeries table are keyed by the Section Id, 
    ''' the Profile tables are keyed by the Rough Station.   Because of this, two different ways to round and "fix" the rough string are needed.
    ''' </remarks>
    Public Function RoundStationString(ByVal strCAiCEFormat As String, ByVal dRoundOff As Double, ByRef strNewStation As String, ByRef SectionID As Integer, Optional ByVal AsCAiCEFormat As Boolean = True) As Double
        '--- Returns the "rounded" raw station value along with a new station string
        '--- Inputs:
        '---    x        Original Orig Sta  format:  "1+52.494(4)"
        '---    dRoundOff    Round off factor, it must be the got default which is 5
        '--- Output:
        '---    SectionID    If undefined, this is a reference to the section the PC is in
        '---    strNewStation   Contains the new Orig Sta str = "2+00(4)"

        Try
            Dim currentSection As Integer

            Dim currentStation As String = ""
            ' The parsed section only decides the suffix written into strNewStation.
            Call SplitStationString(strCAiCEFormat, currentStation, currentSection)

            If Len(currentStation) > 0 Then
                RoundStationString = RoundStationString(currentStation, currentSection, dRoundOff, strNewStation, AsCAiCEFormat)
            End If

        Catch ex As Exception

        End Try

    End Function
    Public Function RoundStationString(ByVal strOldStation As String, ByVal SectionID As Integer, ByVal dRoundOff As Double, ByRef strNewStation As String, Optional ByVal AsCAiCEFormat As Boolean = True) As Double
        '--- Returns the "rounded" raw station value along with a new station string
        '--- Inputs:
        '---    x        Original Orig Sta  format:  "1+52.494(4)"
        '---    dRoundOff    Round off factor, it must be the got default which is 5
        '--- Output:
        '---    SectionID    If undefined, this is a reference to the section the PC is in
        '---    strNewStation   Contains the new Orig Sta str = "2+00(4)"

        Try
            ' Works without alignment data, so no equation, section change or clamping applies;
            ' the suffix comes from SectionID as given. Returns 0 on error.
            Dim rStation As Double = GetRawStation(strOldStation)
            Dim dRemainder As Double
            Dim dPlaces As Double

            dRemainder = System.Math.IEEERemainder(rStation, dRoundOff)

            Select Case True
                Case cMath.IsZero(dRemainder, clsMath.ZERO)
                    dPlaces = dRoundOff
                Case dRemainder < 0
                    dPlaces = Math.Abs(dRemainder)
                Case dRemainder > 0
                    dPlaces = dRoundOff - dRemainder
            End Select

            rStation = rStation + dPlaces

            strNewStation = OffsetToStationFormat(rStation, AsCAiCEFormat:=AsCAiCEFormat, SectionID:=SectionID)

            Return rStation

        Catch ex As Exception

        End Try


    End Function
    Public Function RoundStationString(ByVal iAlg As Autodesk.AECC.Interop.Land.AeccAlignment, ByVal strCAiCEFormat As String, ByVal dRoundOff As Double, ByRef strNewStation As String, ByRef SectionID As Integer, Optional ByVal AsCAiCEFormat As Boolean = True) As Double
        '--- Returns the "rounded" raw station value along with a new station string
        '--- Inputs:
        '---    x        Original Orig Sta  format:  "1+52.494(4)"
        '---    dRoundOff    Round off factor, it must be the got default which is 5
        '--- Output:
        '---    strNewStation   Contains the new Orig Sta str = "2+00(4)"

        Try
            Dim currentSection As Integer

            Dim currentStation As String = ""
            ' The section comes from the "(n)" suffix, or is 1 when there is none. An empty
            ' station part returns 0.
            Call SplitStationString(strCAiCEFormat, currentStation, currentSection)

            If Len(currentStation) > 0 Then
                RoundStationString = RoundStationString(iAlg, currentStation, currentSection, dRoundOff, strNewStation, SectionID, AsCAiCEFormat)
            End If

        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' The raw station is first written as an equation station without a suffix, so the SectionID
    ''' argument fixes the section for the rounding. GetStationString may replace a SectionID of 0
    ''' with the section it finds, and that value is what the rounding uses.
    ''' </summary>
    Public Function RoundStationString(ByVal iAlg As Autodesk.AECC.Interop.Land.AeccAlignment, ByVal dOldStation As Double, ByVal SectionID As Integer, ByVal dRoundOff As Double, ByRef strNewStation As String, ByRef NewSectionID As Integer, Optional ByVal AsCAiCEFormat As Boolean = True) As Double
        '--- Returns the "rounded" raw station value along with a new station string
        '--- Inputs:
        '---    x        Original Orig Sta  format:  "1+52.494(4)"
        '---    dRoundOff    Round off factor, it must be the got default which is 5

        Dim dNewRawSta As Double

        dNewRawSta = RoundStationString(iAlg, GetStationString(iAlg, dOldStation, SectionID, False), SectionID, dRoundOff, strNewStation, NewSectionID)


        Return dNewRawSta

    End Function
    ''' <summary>
    ''' Rounds a station string up to the next multiple of dRoundOff and returns the raw station,
    ''' with the section in NewSectionID. The result is clamped to the alignment's start and end. It
    ''' moves one section ahead when it passes the back station of the equation that ends the
    ''' current section. Returns 0 on any error.
    ''' </summary>
    Public Function RoundStationString(ByVal iAlg As Autodesk.AECC.Interop.Land.AeccAlignment, ByVal strOldStation As String, ByVal SectionID As Integer, ByVal dRoundOff As Double, ByRef strNewStation As String, ByRef NewSectionID As Integer, Optional ByVal AsCAiCEFormat As Boolean = True) As Double
        '--- Returns the "rounded" raw station value along with a new station string
        '--- Inputs:
        '---    x        Original Orig Sta  format:  "1+52.494(4)"
        '---    dRoundOff    Round off factor, it must be the got default which is 5
        '--- Output:
        '---    strNewStation   Contains the new Orig Sta str = "2+00(4)"

        Dim dPlaces As Double
        Dim rStation As Double, rBase As Double, Remainder As Double
        Dim Eq As Land.AeccStationEquation

        Try
            NewSectionID = SectionID
            rStation = GetRawStation(strOldStation)

            rBase = rStation
            ' IEEERemainder gives a value between -dRoundOff/2 and +dRoundOff/2, negative when the
            ' station is nearer the multiple above. With dRoundOff 5: 152.494 has remainder 2.494,
            ' so 2.506 is added to reach 155; 153 has remainder -2, so 2 is added to reach 155.
            Remainder = System.Math.IEEERemainder(rStation, dRoundOff)

            Select Case True
                ' An exact multiple still moves a full step, so 150 becomes 155; the result always
                ' lies past the input.
                Case cMath.IsZero(Remainder, clsMath.ZERO)
                    dPlaces = dRoundOff
                Case Remainder < 0
                    dPlaces = Math.Abs(Remainder)
                Case Remainder > 0
                    dPlaces = dRoundOff - Remainder
            End Select

            Select Case True
                Case iAlg.StationEquations.Count = 0    'No station Equations, no need to toil with sections
                    rStation = rStation + dPlaces

                    '--- Get New Station
                    strNewStation = OffsetToStationFormat(rStation, False, SectionID:=0)

                    rBase = rStation
                    NewSectionID = 0

                ' A section of 0 on an alignment that has equations is taken as the first section.
                Case SectionID = 0

                    rStation = rStation + dPlaces
                    strNewStation = OffsetToStationFormat(rStation, AsCAiCEFormat:=False, SectionID:=0)

                    rBase = rStation
                    NewSectionID = 1    'Go with the first section

                ' In section 1 the station equals the raw station, so the rounded value serves as
                ' the raw station directly.
                Case SectionID = 1
                    '--- Just add the amount needed and the section id can remain the same
                    rStation = rStation + dPlaces

                    '--- Get New Station
                    strNewStation = OffsetToStationFormat(rStation, False, SectionID:=0)

                    rBase = rStation
                    NewSectionID = 1

                Case Else
                    ' Item(SectionID - 2) is the equation whose ahead side opens this section; its
                    ' Type decides whether stations in it count up or down.
                    Eq = iAlg.StationEquations.Item(SectionID - 2)

                    If Eq.Type = Land.AeccStationEquationType.aeccIncreasing Then
                        rStation = rStation + dPlaces
                    Else
                        ' Stations count down here, so the next station is the multiple below:
                        ' 152.494 becomes 150, and 150 becomes 145.
                        rStation = rStation - (dRoundOff - dPlaces Mod dRoundOff)
                    End If

                    '--- Get New Station
                    strNewStation = OffsetToStationFormat(rStation, AsCAiCEFormat:=False, SectionID:=0)

                    ' Converts the rounded equation station back to a raw station within
                    ' SectionID.
                    rBase = GetRawStation(iAlg, strNewStation, SectionID)
            End Select

            ' Select Case True takes only the first match, so a clamped value never also advances
            ' the section.
            Select Case True
                Case rBase < iAlg.StartingStation
                    rBase = iAlg.StartingStation
                    strNewStation = GetStationString(iAlg, rBase, NewSectionID, AsCAiCEFormat)

                Case rBase > iAlg.EndingStation
                    rBase = iAlg.EndingStation
                    strNewStation = GetStationString(iAlg, rBase, NewSectionID, AsCAiCEFormat)

                ' Item(NewSectionID - 1) is the equation that closes the current section. Passing
                ' its raw back station moves to the next section, one step at most.
                Case NewSectionID > 0 And NewSectionID - 1 < iAlg.StationEquations.Count
                    Eq = iAlg.StationEquations.Item(NewSectionID - 1)

                    If rBase > Eq.RawStationBack Then
                        NewSectionID = NewSectionID + 1
                        strNewStation = GetStationString(iAlg, rBase, NewSectionID, AsCAiCEFormat)
                    End If

                Case Else
                    '--- Nothing necessary    
            End Select

            Return rBase


        Catch ex As Exception

        Finally
            Eq = Nothing

        End Try

    End Function
    Public Function SplitStationString(ByVal strCAiCEFormat As String, ByRef strStation As String, ByRef SectionID As Integer) As Double
        '--- Given:
        '---    x        Original Orig Sta  format:  "1+52.494(4)" or "1+52.494"
        '--- Function Returns:
        '---    The raw station value
        '--- Output:
        '---    strStation  string part of the rough station.  Example: "1+52.494(4)"; strStation = "1+52.494"
        '---    SectionID        Section Id integer value       Example: "1+52.494(4)"; SectionID   = 4 
        '        Some CAiCE station values will look like this "1+52.494" with no section indicator. 
        '        This happens when a rough station has an "end" value that was derived from the start station by adding the
        '        length of the alignment to the start station.  In this case the section id is usually 1, and the station string is usually
        '        returned as "1+52.494".
        '---
        '--- this function uses the GetRawStation function to return the raw station.
        '--- if you need the raw station value, you can call the SplitStationString function, the raw station will be the return.
        '--- if you need to split the string as well as get the value, you can either 
        '---    samples:  rStation = SplitStationString("1+52.48(2)", astr, iSection)
        '            rStation = GetRawStation("1+52.48(2)")
        '---
        '--- IMPORTANT NOTE!!!!!!!!!!!!!!!!:
        '--- To split a string with an unkown section ID value without knowlegde of the
        '--- alignment, your instinct will be to call "GetRawStation(strStation)".   Even
        '--- IF THE STATION STRING IS IN CAIEC FORMAT WITH SECTION ID, this will not return
        '--- the proper raw station string.   The proper raw station string for a unknown
        '--- Section ID requires deep knowlegde of the alignment, which is not possible
        '--- in the GetRawStation(strStation), so the originally passed station value
        '--- is returned.
        strStation = ""
        SplitStationString = 0#
        SectionID = 0
        Dim pPos As Integer
        Dim rStation As Double = 0

        Try
            ' "1+52.494(4)" gives "1+52.494" and section 4, and returns 152.494. Without "(" the
            ' whole text is the station and the section is 1, even for an empty string. The
            ' section is the text between "(" and the last character. A missing ")" or a
            ' non-numeric section leaves strStation empty, SectionID 0 and the result 0; a
            ' trailing "(" makes Left throw and ends the same way.
            pPos = InStr(strCAiCEFormat, "(")
            If pPos <= 0 Then
                SectionID = 1
                strStation = strCAiCEFormat
            Else
                Dim str2 As String = Mid(strCAiCEFormat, pPos + 1)
                str2 = Left(str2, Len(str2) - 1)
                If IsNumeric(str2) Then
                    SectionID = CInt(str2)
                    ' Only the text before "(" is trimmed; input without a suffix is kept as
                    ' given.
                    strStation = Trim(Mid(strCAiCEFormat, 1, pPos - 1))
                Else
                    Exit Try
                End If
            End If
            rStation = GetRawStation(strStation)
            Return rStation

        Catch ex As Exception

        Finally
            ' Set in Finally, so the early exits return 0.
            SplitStationString = rStation

        End Try

    End Function
    Public Function GetStationString(ByVal inAlg As Land.AeccAlignment, ByVal RawStation As Double, Optional ByVal AsCAiCEFormat As Boolean = True, Optional ByRef SectionID As Integer = 0) As String

        '--- Use Raw station to find CAiCE station along with the section ID
        Dim rStation As Double
        Dim eq1, remainder As Double
        ' Stations count down from the ahead station of a decreasing equation.
        Dim direction As Double = 1
        GetStationString = ""

        If inAlg Is Nothing Then Exit Function

        Dim iEq As Land.AeccStationEquation

        Try

            ' Out-of-range raw stations are clamped to the alignment's ends instead of failing.
            If RawStation < inAlg.StartingStation Then RawStation = inAlg.StartingStation
            If RawStation > inAlg.EndingStation Then RawStation = inAlg.EndingStation
            If inAlg.StationEquations.Count = 0 Then
                ' Without equations the section is 0, so no suffix is written and SectionID is
                ' left as passed.
                GetStationString = OffsetToStationFormat(RawStation, 0, AsCAiCEFormat, 0)
            Else
                SectionID = 1
                rStation = inAlg.StartingStation
                eq1 = rStation
                ' Walks the equations until one's raw back station lies past RawStation, keeping
                ' the last passed back station and its ahead station as the base. For example,
                ' with one increasing equation at raw 500 and ahead station 1000, raw 620 gives
                ' section 2 and station 1000 + 120 = 1120, or "11+20(2)".
                For Each iEq In inAlg.StationEquations
                    If RawStation < iEq.RawStationBack Then
                        '--- We found our section
                        Exit For
                    End If
                    rStation = iEq.RawStationBack
                    eq1 = iEq.StationAhead
                    direction = If(iEq.Type = Land.AeccStationEquationType.aeccDecreasing, -1, 1)
                    SectionID = SectionID + 1
                Next

                remainder = RawStation - rStation

                rStation = eq1 + direction * remainder

                GetStationString = OffsetToStationFormat(rStation, 0, AsCAiCEFormat, SectionID)
            End If

        Catch ex As Exception

        Finally
            iEq = Nothing
        End Try

    End Function
    Public Function GetStationString(ByVal inAlg As Autodesk.AECC.Interop.Land.AeccAlignment, ByVal RawStation As Double, ByRef SectionID As Integer, Optional ByVal AsCAiCEFormat As Boolean = True) As String
        '--- Use Raw station to find CAiCE station along with the section ID
        Dim rStation As Double, eq1 As Double, remainder As Double
        ' Stations count down from the ahead station of a decreasing equation.
        Dim direction As Double = 1

        If SectionID <= 0 Then SectionID = 0
        GetStationString = ""

        If inAlg Is Nothing Then Exit Function

        Dim iEq As Land.AeccStationEquation
        Dim i As Integer

        Try
            ' Returns an empty string when RawStation is outside the alignment or SectionID
            ' exceeds Count + 1; a negative SectionID has already become 0.
            If RawStation < inAlg.StartingStation Or RawStation > inAlg.EndingStation Or SectionID - 1 > inAlg.StationEquations.Count Then Exit Try

            Select Case True
                Case inAlg.StationEquations.Count = 0
                    SectionID = 0
                    GetStationString = OffsetToStationFormat(RawStation, 0, AsCAiCEFormat, SectionID)
                    Exit Try
                ' A SectionID of 0 asks for the section to be found from the raw station and
                ' reported back through SectionID.
                Case SectionID = 0
                    i = 1
                    rStation = inAlg.StartingStation
                    eq1 = rStation
                    For Each iEq In inAlg.StationEquations
                        If RawStation < iEq.RawStationBack Then
                            '--- We found our section
                            SectionID = i
                            Exit For
                        End If
                        rStation = iEq.RawStationBack
                        eq1 = iEq.StationAhead
                        direction = If(iEq.Type = Land.AeccStationEquationType.aeccDecreasing, -1, 1)
                        i = i + 1
                    Next
                    ' Past the last equation the station lies in the last section, Count + 1.
                    If SectionID = 0 Then SectionID = i

                ' Stations in section 1 equal raw stations.
                Case SectionID = 1
                    GetStationString = OffsetToStationFormat(RawStation, 0, AsCAiCEFormat, SectionID)
                    Exit Try
                ' The given SectionID is not checked against RawStation; the station is measured
                ' from equation Item(SectionID - 2) whichever section the raw station lies in.
                Case Else
                    iEq = inAlg.StationEquations.Item(SectionID - 2)
                    eq1 = iEq.StationAhead
                    rStation = iEq.RawStationBack
                    direction = If(iEq.Type = Land.AeccStationEquationType.aeccDecreasing, -1, 1)
            End Select

            remainder = RawStation - rStation
            rStation = eq1 + direction * remainder

            GetStationString = OffsetToStationFormat(rStation, 0, AsCAiCEFormat, SectionID)

        Catch ex As Exception

        Finally
            iEq = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Given a CAiCE Sta(EQ Section) returns the raw station value.  
    ''' </summary>
    ''' <param name="StationEQ"></param>
    ''' <returns></returns>
    ''' <remarks>When the actual station value cannot be determined, the raw station value returned will be zero</remarks>
    Public Function GetRawStation(ByVal inAlg As Autodesk.AECC.Interop.Land.AeccAlignment, ByVal StationEQ As String, Optional ByVal SectionID As Integer = 0, Optional ByVal UseCAiCEFormatSection As Boolean = True) As Double

        GetRawStation = 0#
        '--- Checked this against other proven functions, changes and revisions have been made
        If inAlg Is Nothing Or Len(StationEQ) = 0 Then Exit Function

        Dim iEq As Land.AeccStationEquation

        Try
            Dim strStation As String
            Dim retVal As Object
            Dim lSection As Integer

            ' A suffix in StationEQ overrides SectionID unless UseCAiCEFormatSection is False.
            If InStr(StationEQ, "(") > 0 Then   '--- Expected format   "24+56.25(4)"
                strStation = ""
                SplitStationString(StationEQ, strStation, lSection)
                If UseCAiCEFormatSection = False Then lSection = SectionID
            Else
                strStation = StationEQ
                lSection = SectionID
            End If

            ' Only the first "+" is removed, so "24+56.25" reads as 2456.25. Text that is still
            ' not numeric returns 0.
            strStation = Replace(strStation, "+", "", 1, 1)   '--- take care of the "+" sign
            If Not IsNumeric(strStation) Then
                Exit Try
            End If


            retVal = CDbl(strStation)
            ' Sections 0 and 1, or a section beyond Count + 1, take the number as the raw station.
            ' Otherwise the distance from the equation's ahead station is added to its raw back
            ' station; Abs makes this hold for decreasing equations too. With back raw 500 and
            ' ahead 1000, "11+20(2)" gives 500 + 120 = 620.
            If inAlg.StationEquations.Count > 0 And lSection > 1 And lSection - 1 <= inAlg.StationEquations.Count Then
                'just compare station
                Dim step1 As Double
                iEq = inAlg.StationEquations.Item(lSection - 2)
                step1 = System.Math.Abs(retVal - iEq.StationAhead)   'between sta1 and sta2, step1>=0
                retVal = iEq.RawStationBack + step1
            End If
            GetRawStation = retVal


        Catch ex As Exception

        Finally
            iEq = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns every raw candidate for a station string, because without a suffix one station text
    ''' can occur in several sections.
    ''' </summary>
    Public Function GetRawStation(ByVal inAlg As Autodesk.AECC.Interop.Land.AeccAlignment, ByVal StationEQ As String) As Double()

        Dim x As Double = 0.0
        Dim sID As Integer
        Dim xx(0) As Double
        xx(0) = 0.0
        '--- Checked this against other proven functions, changes and revisions have been made
        If inAlg Is Nothing Or Len(StationEQ) = 0 Then
            Return xx
        End If

        Dim iEq As Land.AeccStationEquation

        Try
            Dim strStation As String
            Dim retVal, sta1, sta2, step1, step2, delta As Double
            Dim sectionComing As Boolean
            Dim i As Integer

            '--- Always return a station
            '--- This is added in an attempt to create an offset style view
            '--- All stations should return a value, even if  duplicate
            If InStr(StationEQ, "(") > 0 Then   '--- Expected format   "24+56.25(4)"
                strStation = ""
                SplitStationString(StationEQ, strStation, sID)
                xx(0) = GetRawStation(inAlg, strStation, sID)
                Return xx
            Else
                ' sID of -1 means nothing has been added yet; the first addition lands at index 0.
                sID = -1
                i = 0
                strStation = StationEQ
            End If

            strStation = Replace(strStation, "+", "", 1, 1)   '--- take care of the "+" sign
            ' Non-numeric text returns the single entry 0.
            If Not IsNumeric(strStation) Then
                Return xx
            End If


            x = CDbl(strStation)
            If inAlg.StationEquations.Count > 0 Then
                For Each iEq In inAlg.StationEquations
                    '--- set the back and ahead
                    sta2 = iEq.RawStationBack
                    sta1 = iEq.StationBack
                    delta = iEq.StationAhead

                    sectionComing = iEq.Type = Land.AeccStationEquationType.aeccIncreasing

                    ' i is 0 only on the first equation and becomes 1 or -1 afterwards, so this
                    ' check runs once.
                    If i = 0 Then
                        '--- This is the first station
                        If x < sta1 Then
                            '--- This is the first time through and 
                            '--- the station falls before the first break
                            sID = sID + 1
                            ReDim Preserve xx(sID)
                            xx(sID) = x
                        End If
                    End If

                    'just compare station
                    step1 = delta - sta2  'between sta1 and sta2
                    If sectionComing Then
                        '---  Increasing Section
                        step2 = sta2 + step1
                        If x > step2 Then
                            ' Stations past the ahead station count up from the raw back station:
                            ' back raw 500, ahead 1000, station 1120 gives raw 620.
                            retVal = CDbl(x - step1)

                            Select Case True
                                Case i = 0
                                    '--- Only one value, add a new one
                                    sID = sID + 1

                                Case Not i = 0 And x < sta1
                                    '--- We passed a CAiCE station in the next section, add this sta as a new value
                                    sID = sID + 1
                                    ReDim Preserve xx(sID)

                                Case Else

                            End Select


                            xx(sID) = retVal
                        End If
                        i = 1   '--- Continue
                    Else
                        '---  Decreasing Section
                        ' Stations below the ahead station count down from it: back raw 500,
                        ' ahead 900, station 850 gives raw 550.
                        step2 = sta2 + step1
                        If x < step2 Then
                            retVal = CDbl(sta2 + delta - x)

                            Select Case True
                                Case i = 0
                                    '--- Only one value, add a new one
                                    sID = sID + 1

                                Case Not i = 0 And x > sta1
                                    '--- We passed a CAiCE station in the next section, add this sta as a new value
                                    sID = sID + 1
                                    ReDim Preserve xx(sID)

                                Case Else

                            End Select

                            xx(sID) = retVal
                        End If
                        i = -1   '--- Continue
                    End If
                Next iEq
            End If
            ' With no candidate found, the plain number is the only entry.
            If sID < 0 Then xx(0) = x    'no retVal, no station breaks in it!

        Catch ex As Exception

        Finally
            ' Assigned in Finally, so a caller gets whatever was collected even if the walk
            ' throws.
            GetRawStation = xx  'return 
            iEq = Nothing
        End Try


    End Function
    ''' <summary>
    ''' Reads the number and ignores any section suffix, so it equals the raw station only in
    ''' section 1 or on an alignment without equations. "24+56.25(4)" gives 2456.25; empty or
    ''' non-numeric text gives 0.
    ''' </summary>
    Public Function GetRawStation(ByVal StationEQ As String) As Double
        '--- Returns the raw station value of a station
        '--- this function uses the SplitString to get the section id in order 
        '--- to return the meaningless raw station value from the station form
        '--- which is rather strage.
        '--- Raw station is numeric station ingnoring station equations

        Dim sectionID As Integer
        GetRawStation = 0#

        If Len(StationEQ) = 0 Then Exit Function

        Dim strStation As String
        If InStr(StationEQ, "(") > 0 Then   '--- Expected format   "24+56.25(4)"
            strStation = ""
            SplitStationString(StationEQ, strStation, sectionID)
        Else
            strStation = StationEQ
        End If

        strStation = Replace(strStation, "+", "", 1, 1)   '--- take care of the "+" sign
        If IsNumeric(strStation) Then GetRawStation = CDbl(strStation)

    End Function

    ''' <summary>
    ''' Converts a raw station value into a staiton value.  
    ''' </summary>
    ''' <param name="dOffset">raw station, offset, rough station value</param>
    ''' <param name="StartStation">start raw station, default = 0, Can be subtracted from dOffset by setting the value, generally not needed</param>
    ''' <param name="AsCAiCEFormat">DEFAULT: False.  Set to True if SectionID defined and Added to staiton value.   Defaults to "12+34.56(2)" style.</param>
    ''' <param name="SectionID">DEFAULT: 0.  SectionID.  Defined if Added to staiton value.</param>
    ''' <returns>String in existed format, empty for negative stations</returns>
    ''' <remarks></remarks>

    Public Function OffsetToStationFormat(ByVal dOffset As Double, Optional ByVal StartStation As Double = 0, Optional ByVal AsCAiCEFormat As Boolean = False, Optional ByVal SectionID As Integer = 0, Optional ByVal AsMetricFormat As Boolean = False) As String
        '--- Given and Offset and "Starting Value", get the Current Station Value
        '---  in "2 + 52.45 format"
        '--- Inputs:
        '---    dOffset  Offset to start value, double.  Careful, this is a double value, not an absolute station like "2+50.25", not an offset of 2+50.25 is intended
        '---    StartStation    double value usuall set as zero.   generally used for arcs. "Starting value" from which 
        '---    AsCAiCEFormat should CAiCE format be used "123+32.54(3)" instead of "123+32.54"
        '---    SectionID       Used in conjunction with AsCAiCEFormat, if AsCAiCEFormat and SectionID > 0, then "(2)" added to the end of the station

        '--- Outputs:
        '---    Function returned sStation string in the following format:    "12+34.56",  or IF AsCAiCEFormat = True,  then "12+34.56(2)" where the center number is the section ID

        OffsetToStationFormat = ""
        Dim dNewStation As Double
        Dim pos As Integer

        Try

            dNewStation = dOffset + StartStation
            ' Rounded to two places and written by Double.ToString, which drops trailing zeros:
            ' 1200 gives "1200" and 1234.5 gives "1234.5". The "+" position is found from ".",
            ' so the number is written with a period whatever the current culture.
            Dim sStation As String = Math.Round(dNewStation, PREC_STATION).ToString(Globalization.CultureInfo.InvariantCulture)

            ' Metric puts "+" before the last three whole digits and imperial before the last two.
            ' Imperial 1234.5 gives "12+34.5", and 152.494 gives "1+52.49" and then "01+52.49".
            ' Metric 1234.5 gives "1+234.5" and then "01+234.5".
            If AsMetricFormat Then
                Select Case True
                    ' Negative stations return an empty string.
                    Case dNewStation < 0
                        Exit Try
                    Case dNewStation < 10
                        sStation = "00+00" & sStation
                    Case dNewStation < 100
                        sStation = "00+0" & sStation
                    Case dNewStation < 1000
                        sStation = "00+" & sStation
                    Case Else
                        pos = InStr(sStation, ".")
                        If pos = 0 Then
                            pos = Len(sStation) - 2
                        Else
                            pos = pos - 3
                        End If
                        sStation = InsertChars(sStation, "+", pos)
                End Select
            Else
                Select Case True
                    Case dNewStation < 0
                        Exit Try
                    Case dNewStation < 10
                        ' Small values get a zero-padded prefix: 5.25 gives "00+05.25" and 52.5
                        ' gives "00+52.5".
                        sStation = "00+0" & sStation
                    Case dNewStation < 100
                        sStation = "00+" & sStation
                    Case Else
                        pos = InStr(sStation, ".")
                        If pos = 0 Then
                            pos = Len(sStation) - 1
                        Else
                            pos = pos - 2
                        End If
                        sStation = InsertChars(sStation, "+", pos)
                End Select
            End If


            ' Pads with zeros until at least two digits precede the "+".
            While InStr(sStation, "+") < 3
                sStation = "0" & sStation
            End While


            ' The suffix appears only when AsCAiCEFormat is set and SectionID is above 0.
            If AsCAiCEFormat And SectionID > 0 Then sStation = sStation & "(" & SectionID.ToString & ")"
            OffsetToStationFormat = sStation

        Catch ex As Exception

        End Try

    End Function
    Private Function InsertChars(ByVal strInput As String, ByVal strInsert As String, ByVal iLocation As Integer) As String
        '--- Used by rough format
        InsertChars = strInput
        ' iLocation is the 1-based position the inserted text takes, so 3 on "1234.5" gives
        ' "12+34.5". A value of 0 puts it in front; a position outside 0 to Len returns the input
        ' unchanged.
        If iLocation < 0 Or iLocation > Len(strInput) Then Exit Function

        Dim str1, str2 As String

        Try
            Select Case True
                Case iLocation = 0
                    str1 = ""
                    str2 = strInput
                Case iLocation = Len(strInput)
                    str1 = strInput
                    str2 = ""
                Case Else
                    str1 = Mid(strInput, 1, iLocation - 1)
                    str2 = Mid(strInput, iLocation)
            End Select

            InsertChars = str1 & strInsert & str2

        Catch ex As Exception

        End Try

    End Function

#End Region

#Region "geometric functions"

    ''' <summary>
    ''' Query if an alignment can be queried about a location (c3d[AC08][AC09][AC10])
    ''' </summary>
    ''' <param name="inAlg">An AeccAlignment object</param>
    ''' <param name="offAlg">The AeccAlignment object to check for range along the base alignment</param>
    ''' <param name="dStation">The station to check at</param>
    ''' <returns>True if range is ok, false otherwise</returns>
    ''' <remarks></remarks>
    Public Function IsOffsetAlignmentInRange(ByVal inAlg As Land.AeccAlignment, ByVal offAlg As Land.AeccAlignment, ByVal dStation As Double) As Boolean
        Dim dLeft, dRight As Double
        IsOffsetAlignmentInRange = False
        Try
            ' Only whether DistanceToAlignment throws at dStation matters; the distances are
            ' discarded.
            inAlg.DistanceToAlignment(dStation, offAlg, dLeft, dRight, Land.AeccSideToAlignmentType.aeccSideToAlignmentBoth)
            IsOffsetAlignmentInRange = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' See if the alignment has a site
    ''' </summary>
    ''' <param name="inAlg">Alignment</param>
    ''' <returns>Returns True if no site, true if the site property can not be accessed, false otherwise</returns>
    ''' <remarks></remarks>
    Public Function IsSiteless(ByVal inAlg As Land.AeccAlignment) As Boolean
        IsSiteless = True
        Try
            ' A Parent that cannot be read is also treated as siteless.
            If inAlg.Parent Is Nothing Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Populate a array of points using the incremented stations along the alignment 
    ''' </summary>
    ''' <param name="ptArray">[Out] Array of points to be filled, resizes automatically </param>
    ''' <returns>Array length</returns>
    ''' <remarks></remarks>
    Public Function GetAlignmentVerticies(ByVal inAlg As Land.AeccAlignment, ByRef ptArray() As clsMath.pt3D) As Integer

        GetAlignmentVerticies = 0

        If inAlg Is Nothing Then Exit Function

        Dim pt As Land.AeccAlignmentStation
        Dim inc As Double
        Dim increment As Double
        Dim stns As Land.AeccAlignmentStations
        Dim i As Integer
        Try
            ' Samples every StationIndexIncrement with a second interval of a tenth of it. Z is
            ' always 0, so the points are planar. ptArray is replaced, and an empty station set
            ' leaves it empty and returns 0.
            inc = inAlg.StationIndexIncrement
            increment = inc / 10.0
            stns = inAlg.GetStations(Land.AeccStationType.aeccAll, inc, increment)
            If stns Is Nothing Then Exit Try
            ReDim ptArray(stns.Count - 1)
            i = 0
            For Each pt In stns
                With ptArray(i)
                    .X = pt.Easting
                    .Y = pt.Northing
                    .Z = 0.0
                End With
                i = i + 1
            Next pt
            GetAlignmentVerticies = UBound(ptArray) - LBound(ptArray) + 1
        Catch ex As Exception

        Finally
            pt = Nothing    '--- Just to be careful, there could have been a type-generating method used incorrectly
            stns = Nothing

        End Try
    End Function
    Public Function GetAlignmentVerticies(ByVal inAlg As Land.AeccAlignment, ByRef ptArray() As clsMath.pt2D) As Integer

        GetAlignmentVerticies = 0

        If inAlg Is Nothing Then Exit Function

        Dim pt As Land.AeccAlignmentStation
        Dim inc As Double
        Dim increment As Double
        Dim stns As Land.AeccAlignmentStations
        Dim i As Integer
        Try
            ' Same sampling as the pt3D overload, without Z.
            inc = inAlg.StationIndexIncrement
            increment = inc / 10.0
            stns = inAlg.GetStations(Land.AeccStationType.aeccAll, inc, increment)
            If stns Is Nothing Then Exit Try
            ReDim ptArray(stns.Count - 1)
            i = 0
            For Each pt In stns
                With ptArray(i)
                    .X = pt.Easting
                    .Y = pt.Northing
                End With
                i = i + 1
            Next pt
            GetAlignmentVerticies = UBound(ptArray) - LBound(ptArray) + 1
        Catch ex As Exception

        Finally
            pt = Nothing    '--- Just to be careful, there could have been a type-generating method used incorrectly
            stns = Nothing

        End Try
    End Function

    '--- Census style function #1
    '--- this is related to  DistancePointToAlignment(Test Point, Input Align, out closest CAiCE Station str, out closest Raw Station, out isLeft )
    '--- this method is overloaded
    Public Function DistancePointToAlignment(ByVal ptTest As clsMath.pt2D, ByVal inAlg As Land.AeccAlignment, ByRef atCAiCEStation As String, ByRef isLeftSide As Boolean) As Double
        DistancePointToAlignment = 0.0
        Dim SectionID As Integer
        Dim dist As Double
        Try
            ' The inner overload returns the station without a suffix, and it is appended here
            ' when a section above 0 was found. SectionID starts at 0, so an alignment without
            ' equations gets no suffix.
            dist = DistancePointToAlignment(ptTest, inAlg, atCAiCEStation, SectionID, isLeftSide)
            If SectionID > 0 Then atCAiCEStation = atCAiCEStation & "(" & SectionID.ToString & ")" 'Add back the section Information
            DistancePointToAlignment = dist
        Catch ex As Exception

        End Try

    End Function
    Public Function DistancePointToAlignment(ByVal ptTest As clsMath.pt3D, ByVal inAlg As Land.AeccAlignment, ByRef atCAiCEStation As String, ByRef isLeftSide As Boolean) As Double
        DistancePointToAlignment = 0.0
        Dim SectionID As Integer
        Dim dist As Double
        Try
            dist = DistancePointToAlignment(ptTest, inAlg, atCAiCEStation, SectionID, isLeftSide)
            If SectionID > 0 Then atCAiCEStation = atCAiCEStation & "(" & SectionID.ToString & ")" 'add back
            DistancePointToAlignment = dist
        Catch ex As Exception

        End Try

    End Function
    Public Function DistancePointToAlignment(ByVal ptTest As Land.AeccPoint, ByVal inAlg As Land.AeccAlignment, ByRef atCAiCEStation As String, ByRef isLeftSide As Boolean) As Double
        DistancePointToAlignment = 0.0
        Dim SectionID As Integer
        Dim dist As Double
        Try
            dist = DistancePointToAlignment(ptTest, inAlg, atCAiCEStation, SectionID, isLeftSide)
            If SectionID > 0 Then atCAiCEStation = atCAiCEStation & "(" & SectionID.ToString & ")" 'add back
            DistancePointToAlignment = dist
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    '''  Distance from a 2D point to an alignment.  If the alignment is outside the bounds of the start and end station, the return value of atStation will be the start or end station value if the point is closer
    ''' </summary>
    ''' <param name="ptTest">Test Point</param>
    ''' <param name="inAlg">3D Alignment</param>
    ''' <param name="atStation">[Out] Returns the STATION value closest to the 3D point</param>
    ''' <param name="SectionID">[Out] Returns the SECTION ID in which the station falls</param>
    ''' <param name="isLeftSide">[Out] Returns true if the 3rd dimension's 2D point is to the line's left since the Alignment object does not have an IsLeft method</param>
    ''' <returns>double representing distance the 2D point to the 2D Alignment line</returns>
    ''' <remarks></remarks>
    Public Function DistancePointToAlignment(ByVal ptTest As clsMath.pt2D, ByVal inAlg As Land.AeccAlignment, ByRef atStation As String, ByRef SectionID As Integer, ByRef isLeftSide As Boolean) As Double

        DistancePointToAlignment = 0.0
        Dim pt As clsMath.pt2D
        Dim rStation As Double              'Alignment Data
        Dim dist As Double
        Dim bndryCount As Integer           'polygonal border information
        Dim side As clsMath.LineSide
        Dim PolyArray(0) As clsMath.pt2D

        If inAlg Is Nothing Then Exit Function

        Try
            ' isLeftSide is read from whatever the distance call leaves in side, which starts as
            ' Left.
            side = clsMath.LineSide.Left
            ' Distance is measured to the sampled vertex polyline, so on curves its accuracy
            ' follows the sampling interval.
            bndryCount = GetAlignmentVerticies(inAlg, PolyArray)

            If bndryCount > 0 Then
                DistancePointToAlignment = cMath.DistancePointToLineString2D(ptTest, PolyArray, pt, side)

                '--- Get the station information given the offset point
                inAlg.StationOffset(pt.X, pt.Y, rStation, dist)

                ' The station is taken at pt, the point the distance call wrote, not at ptTest;
                ' the StationOffset distance is discarded. GetStationString sets SectionID only
                ' when equations exist. With no vertices, the outputs are untouched and 0 is
                ' returned.
                atStation = GetStationString(inAlg, rStation, False, SectionID)
                isLeftSide = (side = clsMath.LineSide.Left)
            End If

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Distance from a 3D point to an alignment.  If the alignment is outside the bounds of the start and end station, the return value of atStation will be the start or end station value if the point is closer
    ''' </summary>
    ''' <param name="inPt">3D test point</param>
    ''' <param name="inAlg">3D Alignment</param>
    ''' <param name="atStation">[Out] Returns the STATION value closest to the 3D point</param>
    ''' <param name="SectionID">[Out] Returns the SECTION ID in which the station falls</param>
    ''' <param name="isLeftSide">[Out] Returns true if the 3rd dimension's 2D point is to the line's left since the Alignment object cannot test for "left" positions</param>
    ''' <returns>double representing distance of the 3D point to the 3D alignment line in the XY space</returns>
    ''' <remarks></remarks>
    Public Function DistancePointToAlignment(ByVal inPt As clsMath.pt3D, ByVal inAlg As Land.AeccAlignment, ByRef atStation As String, ByRef SectionID As Integer, ByRef isLeftSide As Boolean) As Double
        DistancePointToAlignment = 0.0

        Try
            Dim pt As clsMath.pt2D
            ' Z is dropped, so the distance is in plan.
            pt.X = inPt.X
            pt.Y = inPt.Y
            DistancePointToAlignment = DistancePointToAlignment(pt, inAlg, atStation, SectionID, isLeftSide)
        Catch ex As Exception

        End Try

    End Function
    Public Function DistancePointToAlignment(ByVal inPt As Land.AeccPoint, ByVal inAlg As Land.AeccAlignment, ByRef atStation As String, ByRef SectionID As Integer, ByRef isLeftSide As Boolean) As Double
        DistancePointToAlignment = 0.0
        Try

            If inPt Is Nothing Or inAlg Is Nothing Then Exit Try
            Dim pt As clsMath.pt2D
            ' The point's elevation is ignored.
            pt.X = inPt.Easting
            pt.Y = inPt.Northing
            DistancePointToAlignment = DistancePointToAlignment(pt, inAlg, atStation, SectionID, isLeftSide)

        Catch ex As Exception

        End Try

    End Function

#End Region

#Region "Alignment collection functions"

    ''' <summary>
    ''' Return a Siteless or Site's alignment reference.
    ''' </summary>
    ''' <param name="algName">Alignment Name</param>
    ''' <returns>The object reference if found, nothing otherwise</returns>
    ''' <remarks></remarks>
    Public Function GetAlignmentByName(ByVal algName As String, ByRef c3dDoc As UiLand.IAeccDocument) As Autodesk.AECC.Interop.Land.AeccAlignment
        Dim alg As Autodesk.AECC.Interop.Land.AeccAlignment = Nothing
        Dim ls, cn As String
        Dim s As Autodesk.AECC.Interop.Land.AeccSite
        GetAlignmentByName = Nothing

        ' Case-insensitive; siteless alignments are searched before site ones, and the first match
        ' wins.
        Dim strAlgName As String = LCase(algName)

        Try

            If c3dDoc.AlignmentsSiteless.Count > 0 Then
                For Each alg In c3dDoc.AlignmentsSiteless
                    ls = LCase(alg.Name)
                    If ls = strAlgName Then
                        Return alg
                    End If
                Next
            End If

            If c3dDoc.Sites.Count > 0 Then
                For Each s In c3dDoc.Sites
                    If s.Alignments.Count > 0 Then
                        For Each alg In s.Alignments
                            cn = LCase(alg.Name)
                            If cn = strAlgName Then
                                Return alg
                            End If
                        Next
                    End If
                Next
            End If

        Catch ex As Exception

        Finally
            ' Clearing the local in Finally does not change the value already returned.
            alg = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Return a Siteless or Site alignment (first found) 
    ''' </summary>
    ''' <param name="algName">Alignment name to find</param>
    ''' <returns>A AeccAlignment reference, nothing if not found</returns>
    ''' <remarks></remarks>
    Public Function GetAlignmentByName(ByVal algName As String) As Autodesk.AECC.Interop.Land.AeccAlignment
        Dim alg As Autodesk.AECC.Interop.Land.AeccAlignment = Nothing
        Dim ls, cn As String

        Dim strAlgName As String = LCase(algName)

        Try
            ' Searches only the cached collections, which stay empty until GetAlignments or
            ' GetAlignments_Siteless fill them. Case-insensitive; siteless entries come first.
            If algCount_Siteless > 0 Then
                For Each alg In mAlgCollection_Siteless
                    ls = LCase(alg.Name)
                    If ls = strAlgName Then
                        Return alg
                    End If
                Next
            End If

            If algCount > 0 Then
                For Each alg In mAlgCollection
                    cn = LCase(alg.Name)
                    If cn = strAlgName Then
                        Return alg
                    End If
                Next
            End If


        Catch ex As Exception

        Finally
            alg = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Ask user to select an alignment object off of the screen.
    ''' </summary>
    ''' <returns>An AeccAlignment</returns>
    ''' <remarks></remarks>
    Public Function SelectAlignment() As Autodesk.AECC.Interop.Land.AeccAlignment
        Dim ed As Autodesk.AutoCAD.EditorInput.Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
        Dim res As Autodesk.AutoCAD.EditorInput.PromptEntityResult
        Dim myAlg As Autodesk.AECC.Interop.Land.AeccAlignment = Nothing
        Dim myAlgObj As Autodesk.Civil.Land.DatabaseServices.Alignment
        Dim ent As Autodesk.Civil.DatabaseServices.Entity
        Dim obj As Object
        Dim tx As Autodesk.AutoCAD.DatabaseServices.Transaction

        Try
            ed.WriteMessage("")
            res = ed.GetEntity("Select an Alignment")

            If res.Status <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                ed.WriteMessage("Nothing Selected")
                Exit Try
            End If

            tx = ed.Document.TransactionManager.StartTransaction()
            obj = tx.GetObject(res.ObjectId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)


            If TypeOf obj Is Autodesk.Civil.Land.DatabaseServices.Alignment Then
                myAlgObj = obj
                ' The fourth argument opens the entity even on a locked layer. AcadObject gives
                ' the COM wrapper type the rest of this class works with.
                ent = tx.GetObject(myAlgObj.ObjectId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead, False, True)
                myAlg = ent.AcadObject
            Else
                ed.WriteMessage("You did not select an alignment object")
            End If


        Catch ex As Exception

        Finally
            ' Ends the read-only transaction; the COM alignment stays valid without it.
            If tx IsNot Nothing Then tx.Dispose()
            tx = Nothing
            myAlgObj = Nothing
            obj = Nothing
            res = Nothing
            ent = Nothing
            ed = Nothing
        End Try

        ' Nothing when the prompt is cancelled, the pick is not an alignment, or anything throws.
        Return myAlg

    End Function

    ''' <summary>
    ''' Return a site or siteless alignment reference.
    ''' </summary>
    ''' <param name="siteName">Site name String reference or "Siteless" to look in the siteless collection</param>
    ''' <param name="algName">Alignment name to find</param>
    ''' <returns>A reference to the alignment object requested, nothing if not found</returns>
    ''' <remarks></remarks>
    Public Function GetAlignmentByNameAndSite(ByVal siteName As String, ByVal algName As String) As Autodesk.AECC.Interop.Land.AeccAlignment
        Dim alg As Autodesk.AECC.Interop.Land.AeccAlignment = Nothing
        Try
            ' The literal "Siteless" always selects the siteless pool, so a site with that name
            ' cannot be reached here. Collection keys compare case-insensitively, and a missing
            ' key throws, which ends as Nothing.
            If siteName = "Siteless" Then
                If mAlgCollection_Siteless.Count > 0 Then
                    alg = mAlgCollection_Siteless.Item("Siteless" & ALG_SEP & algName)
                End If
            Else
                If mAlgCollection.Count > 0 Then
                    alg = mAlgCollection.Item(siteName & ALG_SEP & algName)
                End If
            End If

        Catch ex As Exception

        End Try
        Return alg

    End Function

    ''' <summary>
    ''' Return a alignment to offset alignment path as a string
    ''' </summary>
    ''' <param name="algNameRef">Reference Alignment</param>
    ''' <param name="algNameOffset">Name of an offset alignment whose distanceToMe is to be found</param>
    ''' <returns>String representing the Double</returns>
    ''' <remarks></remarks>
    Public Function AlignmentToOffsetString(ByVal algNameRef As String, ByVal algNameOffset As String) As String
        AlignmentToOffsetString = ""
        Dim dLeftValue As Double
        Dim iAlgOffset As Land.AeccAlignment
        Dim iAlgReference As Land.AeccAlignment

        Try
            ' Empty when either name is missing from the cached collections, and "ERROR" when the
            ' distance call throws. Only the left distance at the reference start station is
            ' reported.
            iAlgReference = GetAlignmentByName(algNameRef)
            If iAlgReference Is Nothing Then Exit Try

            iAlgOffset = GetAlignmentByName(algNameOffset)
            If iAlgOffset Is Nothing Then Exit Try
            iAlgReference.DistanceToAlignment(iAlgReference.StartingStation, iAlgOffset, dLeftValue, iAlgOffset.StartingStation, Land.AeccSideToAlignmentType.aeccSideToAlignmentBoth)
            AlignmentToOffsetString = dLeftValue.ToString

        Catch ex As Exception
            AlignmentToOffsetString = "ERROR"
        Finally
            iAlgReference = Nothing
            iAlgOffset = Nothing

        End Try

    End Function
    Public Function AlignmentToOffsetString(ByVal refAlg As Land.AeccAlignment, ByVal algNameOffset As String) As String
        AlignmentToOffsetString = ""
        Dim dLeftValue As Double
        Dim iAlgOffset As Land.AeccAlignment

        Try
            If refAlg Is Nothing Then Exit Try

            iAlgOffset = GetAlignmentByName(algNameOffset)
            If iAlgOffset Is Nothing Then Exit Try
            refAlg.DistanceToAlignment(refAlg.StartingStation, iAlgOffset, dLeftValue, iAlgOffset.StartingStation, Land.AeccSideToAlignmentType.aeccSideToAlignmentBoth)
            AlignmentToOffsetString = dLeftValue.ToString

        Catch ex As Exception
            AlignmentToOffsetString = "ERROR"
        Finally
            ' refAlg is ByVal, so clearing it leaves the caller's reference alone.
            refAlg = Nothing
            iAlgOffset = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Return a alignment to offset alignment path as a string
    ''' </summary>
    ''' <param name="refAlg">Reference Alignment</param>
    ''' <param name="offsetAlg">Name of an alignment whose distanceToMe is to be found</param>
    ''' <returns>String representing distance from the a alignment to a offset alignment</returns>
    ''' <remarks></remarks>
    Public Function AlignmentToOffsetString(ByVal refAlg As Land.AeccAlignment, ByVal offsetAlg As Land.AeccAlignment) As String
        AlignmentToOffsetString = ""

        Try
            Dim dLeftValue As Double
            If refAlg Is Nothing Then Exit Try
            If offsetAlg Is Nothing Then Exit Try
            refAlg.DistanceToAlignment(refAlg.StartingStation, offsetAlg, dLeftValue, offsetAlg.StartingStation, Land.AeccSideToAlignmentType.aeccSideToAlignmentBoth)
            AlignmentToOffsetString = dLeftValue.ToString

        Catch ex As Exception
            AlignmentToOffsetString = "ERROR"
        Finally
            refAlg = Nothing
            offsetAlg = Nothing

        End Try

    End Function


    Public Function GetSampleLineGroupByName(ByVal iAlg As Land.AeccAlignment, ByVal slgName As String) As Land.AeccSampleLineGroup
        GetSampleLineGroupByName = Nothing
        If iAlg Is Nothing Then Exit Function

        Dim slg As Land.AeccSampleLineGroup

        Try
            Dim s, cn As String
            s = LCase(slgName)

            ' Case-insensitive; the first match is returned.
            For Each slg In iAlg.SampleLineGroups
                cn = LCase(slg.Name)
                If cn = s Then
                    GetSampleLineGroupByName = slg
                    Exit For
                End If
            Next

        Catch ex As Exception

        Finally
            slg = Nothing
        End Try

    End Function

#End Region

#Region "collection handling"

    ''' <summary>
    ''' Returns the distance to the centerline of a section
    ''' </summary>
    ''' <param name="iSection">section</param>
    ''' <param name="dLeft">[Out]distance to left side</param>
    ''' <param name="dRight">[Out]distance to right side</param>
    ''' <returns>True if distance values are not null, false otherwise</returns>
    ''' <remarks></remarks>
    Public Function GetSampleLineSectionOffsets(ByRef iSection As Land.AeccSection, ByRef dLeft As Double, ByRef dRight As Double) As Boolean
        GetSampleLineSectionOffsets = False
        dLeft = 0.0
        dRight = 0.0
        If iSection Is Nothing Then Exit Function

        Try
            ' Both values stay 0 and the result is False when the section is missing or either
            ' property throws.
            dLeft = iSection.LengthLeft
            dRight = iSection.LengthRight
            Return True
        Catch ex As Exception

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Test to see if the C3D alignment has superelevation data.  (c3d[AC08][AC09][AC10]) property
    ''' </summary>
    ''' <param name="inAlg">an alignment (c3d[AC08][AC09][AC10])</param>
    ''' <returns>true if the alignment has superelevation data, false otherwise</returns>
    ''' <remarks>Requires an super alignment an not an alignment with super, but a 'alignment-with-super', this is why it uses a late binding paradigm</remarks>
    Public Function AlignmentHasSuper(ByVal inAlg As Land.AeccAlignment) As Boolean
        AlignmentHasSuper = False
        If inAlg Is Nothing Then Exit Function
        Try
            ' Late-bound through CObj, so an object without SuperelevationData throws and reads as
            ' False.
            AlignmentHasSuper = (CObj(inAlg).SuperelevationData.Count > 0)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Get the C3D alignment reference count.
    ''' </summary>
    ''' <param name="inSite">An input site</param>
    ''' <param name="ResetCollection">Clear the collection and reset the "alignment-with-super" count (default false)</param>
    ''' <param name="SuperOnly">Only return alignments that have superelevation (default false)</param>
    ''' <returns>C3D Alignment collection's reference count</returns>
    ''' <remarks>Calling method expected to have a "try-catch" structure</remarks>
    Public Function GetAlignments(ByRef inSite As Land.AeccSite, _
                                 Optional ByVal ResetCollection As Boolean = False, _
                                 Optional ByVal SuperOnly As Boolean = False) As Integer
        Dim alg As Land.AeccAlignment
        Try
            If ResetCollection Then
                mAlgCollection = Nothing
                mAlgCollection = New Microsoft.VisualBasic.Collection
            End If
            ' The count restarts on every call, but entries are removed only when ResetCollection
            ' is set. Refilling without it re-adds existing keys, Collection.Add throws on a
            ' duplicate key, and the loop ends early. The returned count covers only entries added
            ' in this call.
            algCount = 0
            If inSite.Alignments.Count = 0 Then
                GetAlignments = 0
                Exit Try
            End If
            For Each alg In inSite.Alignments
                If Not SuperOnly Then
                    '--- We are not testing for superelevation or there is superelevation to be had here alignment
                    algCount = algCount + 1
                    mAlgCollection.Add(alg, inSite.Name & ALG_SEP & alg.Name)
                ElseIf (SuperOnly And (CObj(alg).SuperelevationData.Count > 0)) Then
                    algCount = algCount + 1
                    mAlgCollection.Add(alg, inSite.Name & ALG_SEP & alg.Name)
                Else
                    '--- No super-with-alignment here

                End If
            Next alg
        Catch ex As Exception

        Finally
            alg = Nothing
            ' Set in Finally, so an error still returns the count reached; a Nothing site gives 0.
            GetAlignments = algCount
        End Try

    End Function

    ''' <summary>
    ''' Get the C3D Alignment reference count.
    ''' </summary>
    ''' <param name="inDoc">C3D Document</param>
    ''' <param name="ResetCollection">Clear the collection and reset the "alignment-with-super" count (default false)</param>
    ''' <param name="SuperOnly">Only return alignments that have superelevation (default false)</param>
    ''' <returns>C3D Alignment collection's reference count</returns>
    ''' <remarks>Calling method expected to have a "try-catch" structure</remarks>
    Friend Function GetAlignments_Siteless(ByRef inDoc As UiLand.IAeccDocument, _
                                          Optional ByVal ResetCollection As Boolean = False, _
                                          Optional ByVal SuperOnly As Boolean = False) As Integer
        Dim alg As Land.AeccAlignment
        Try
            If ResetCollection Then
                mAlgCollection_Siteless = Nothing
                mAlgCollection_Siteless = New Microsoft.VisualBasic.Collection
            End If
            algCount_Siteless = 0
            If inDoc.AlignmentsSiteless.Count = 0 Then
                GetAlignments_Siteless = 0
                Exit Try
            End If
            For Each alg In modACAD_DocEvent.aeccDoc.AlignmentsSiteless
                If Not SuperOnly Then
                    '--- We are not testing for superelevation or there is superelevation to be had here alignment
                    algCount_Siteless = algCount_Siteless + 1
                    ' The "Siteless" prefix must match the one GetAlignmentByNameAndSite uses for
                    ' lookup.
                    mAlgCollection_Siteless.Add(alg, "Siteless" & ALG_SEP & alg.Name)
                ElseIf (SuperOnly And (CObj(alg).SuperelevationData.Count > 0)) Then
                    algCount_Siteless = algCount_Siteless + 1
                    mAlgCollection_Siteless.Add(alg, "Siteless" & ALG_SEP & alg.Name)
                Else

                End If
            Next alg
        Catch ex As Exception

        Finally
            alg = Nothing
            ' Set in Finally, so an error still returns the count reached.
            GetAlignments_Siteless = algCount_Siteless
        End Try
    End Function

    ''' <summary>
    ''' Complete collection
    ''' </summary>
    ''' <value>Collection object could be nothing or contain Alignment objects</value>
    ''' <returns>Alignment Collection</returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property AlignmentCollection() As Microsoft.VisualBasic.Collection
        Get
            Return mAlgCollection
        End Get
    End Property

    ''' <summary>
    ''' Alignment  Siteless Collection
    ''' </summary>
    ''' <value>Collection object could be nothing or contain Alignment objects from the siteless pool, no site</value>
    ''' <returns>Alignment Collection</returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property AlignmentCollection_Siteless() As Microsoft.VisualBasic.Collection
        Get
            Return mAlgCollection_Siteless
        End Get
    End Property

    ''' <summary>
    ''' Return the Alignment Collection (siteful) reference count
    ''' </summary>
    ''' <value>integer value as reference count</value>
    ''' <returns>integer value as reference count</returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property Count() As Integer
        Get
            Return algCount
        End Get
    End Property

    ''' <summary>
    ''' Return the Alignment Collection (siteless) reference count
    ''' </summary>
    ''' <value>integer value as reference count</value>
    ''' <returns>integer value as reference count</returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property Count_Siteless() As Integer
        Get
            Return algCount_Siteless
        End Get
    End Property

    ''' <summary>
    ''' Return total Collection reference count (siteful[algCount] + siteless[algCount_Siteless])
    ''' </summary>
    ''' <value>integer value as reference count</value>
    ''' <returns>integer value as reference count</returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property Count_Total() As Integer
        Get
            Return algCount + algCount_Siteless
        End Get
    End Property

    ''' <summary>
    ''' Return the seperator string for alignment collection pool
    ''' </summary>
    ''' <value>string value that represents the separator</value>
    ''' <returns>The separator string for aliagnment collection pool</returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property Separator() As String
        Get
            Return ALG_SEP
        End Get
    End Property

#End Region

#Region "destructor"

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Repeat calls do nothing after the first.
        If Not Me.disposedValue Then
            cMath = Nothing
            activeAlg = Nothing
            mAlgCollection = Nothing
            mAlgCollection_Siteless = Nothing
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#End Region

End Class
