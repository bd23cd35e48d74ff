''' <summary>
''' Defines the shared layout of the earthwork workbook: option structures for expansion factors and
''' mass ordinates, zero-based column enums for the detail and summary sheets with matching
''' column-letter structures, sheet names, row constants, and nested structures that track summary
''' divisions and the detail ranges behind them. SetColumns must run once appXL exists; it loads the
''' default factors and options and turns each enum index into a letter stored in colDetail and
''' colSummary. InitDivisions builds an empty division tree whose counters start at -1.
''' </summary>
Module modDataDefinitions

  ''' <summary>
  ''' Holds one Double multiplier per material; SetColumns loads defaults of 1.0 for cut, values
  ''' above 1 for the expanded items and values below 1 for the reduced ones.
  ''' </summary>
  Public Structure ExpansionFactors

    Dim efCut As Double
    Dim efExpandedFill As Double
    Dim efExpandedMarshBackfill As Double
    Dim efExpandedRock As Double
    Dim efExpandedEBSBackfill As Double
    Dim efReducedMarshInFill As Double
    Dim efReducedEBSInFill As Double

  End Structure

  ''' <summary>
  ''' Holds the on/off options as Booleans; by default both Use flags are on and both Backfill flags
  ''' are off.
  ''' </summary>
  Public Structure MassOrdinateFactors

    Dim BackfillMarsh As Boolean
    Dim BackfillEBS As Boolean
    Dim UseMarsh As Boolean
    Dim UseEBS As Boolean

  End Structure

  ' XL Column Setup index values 
  Public Enum ColumnIDs_Detail
    cStation = 0
    cRealStation = 1
    cDistance = 2
    cAreaCut = 3
    cAreaSalvaged = 4
    cAreaFill = 5
    cAreaMarshExc = 6
    cAreaRockExc = 7
    cAreaEBS = 8
    cVolCut = 9
    cVolSalvaged = 10
    cVolFill = 11
    cVolMarshExc = 12
    cVolRockExc = 13
    cVolEBS = 14
    cExpandedCut = 15
    cExpandedFill = 16
    cExpandedMarshBackFill = 17
    cExpandedRock = 18
    cExpandedEBSBackfill = 19
    cReducedMarshInFill = 20
    cReducedEBSInFill = 21
    cMassOrd = 22
    ''' <summary>
    ''' Shares index 22 with cMassOrd, so LastColumn marks the final data column rather than adding
    ''' one.
    ''' </summary>
    LastColumn = 22
  End Enum

  ''' <summary>
  ''' The summary sheet has 20 columns, indexes 0 through 19, and cComment is the last.
  ''' </summary>
  Public Enum ColumnIDs_Summary
    cDivision = 0
    cStation = 1
    cLocation = 2
    cVolCut = 3
    cVolEBS = 4
    cVolSalvaged = 5
    cVolMaterial = 6
    cVolMarshExc = 7
    cVolRockExc = 8
    cReducedMarshInFill = 9
    cReducedEBSInFill = 10
    cExpandedMarshBackFill = 11
    cExpandedEBSBackfill = 12
    cExpandedRock = 13
    cUnexpandedFill = 14
    cExpandedFill = 15
    cMassOrd = 16
    cWaste = 17
    cBorrow = 18
    cComment = 19
    LastColumn = 19
  End Enum

  ' XL Column alpha values
  Public Structure XLColumns_Detail

    Dim cStation As String
    Dim cRealStation As String
    Dim cDistance As String

    ' Area columns
    Dim cAreaCut As String
    Dim cAreaSalvaged As String
    Dim cAreaFill As String
    Dim cAreaMarshExc As String
    Dim cAreaRockExc As String
    Dim cAreaEBS As String

    ' Volume columns
    Dim cVolCut As String
    Dim cVolSalvaged As String
    Dim cVolFill As String
    Dim cVolMarshExc As String
    Dim cVolRockExc As String
    Dim cVolEBS As String

    Dim cExpandedCut As String
    Dim cExpandedFill As String
    Dim cExpandedMarshBackFill As String
    Dim cExpandedRock As String
    Dim cExpandedEBSBackfill As String

    Dim cReducedMarshInFill As String
    Dim cReducedEBSInFill As String

    Dim cMassOrd As String

    ' Used for defining the end of the data table
    ' Applies to either Detail or Summary sheets
    Dim LastColumn As String

  End Structure

  ''' <summary>
  ''' Filled by SetColumns from ColumnIDs_Summary in the same way the detail letters are.
  ''' </summary>
  Public Structure XLColumns_Summary

    Dim cDivision As String
    Dim cStation As String
    Dim cLocation As String

    ' Summary columns
    Dim cVolCut As String
    Dim cVolEBS As String
    Dim cVolSalvaged As String
    Dim cVolMaterial As String
    Dim cVolMarshExc As String
    Dim cVolRockExc As String

    Dim cReducedMarshInFill As String
    Dim cReducedEBSInFill As String

    Dim cExpandedMarshBackFill As String
    Dim cExpandedEBSBackfill As String
    Dim cExpandedRock As String
    Dim cUnexpandedFill As String

    Dim cExpandedFill As String
    Dim cMassOrd As String
    Dim cWaste As String
    Dim cBorrow As String

    Dim cComment As String

    ' Used for defining the end of the data table
    ' Applies to either Detail or Summary sheets
    Dim LastColumn As String

  End Structure

  ' Template sheet for details, 2 columns for each parameter, year 1 / year 2
  Public Const TEMPLATE_DETAIL = "Template-Detail"

  ' Template for summary, 2 division column series 
  Public Const TEMPLATE_SUMMARY = "Template-Summary"
  Public Const SHEET_SUMMARY = "EarthworkSummary"

  ' Exapnsion Factor row
  Public Const EXPANSION_FACTOR_ROW_DETAIL = 4
  Public Const EXPANSION_FACTOR_ROW_SUMMARY = 3

  Public Const DATA_ROW_START_DETAIL = 6
  Public Const DATA_ROW_START_SUMMARY = 4

  ' Summary Sheet defines the work areas
  Public Const DIVISION_TEMPLATE_ROWS = 6
  Public Const DIVISION_TEMPLATE_MID_ROW = 3
  Public Const DIVISION_TEMPLATE_ROW_START = 9
  Public Const DIVISION_TEMPLATE_ROW_END = 14
  Public Const DIVISIONS_MAX = 6


  ' Keeps track of the divisions
  ' ie. Where in the spreadsheet they are located
  ' Upto 6 per worksheet
  ' Keeps track of the detal sheet subsets
  Public Structure SummaryDivisions

    Dim xlSheetName As String
    Dim Count As Integer
    Dim Division() As SummaryDivision

  End Structure

  Public Structure SummaryDivision

    Dim Count As Integer

    ' Defines the placement in the sheet
    Dim StartingRow As Integer
    Dim EndingRow As Integer

    ' What rows are defined in teh detail sheets
    Dim StartingRow_Details As Integer
    Dim EndingRow_Details As Integer

    ' Corresponding detail sheets
    Dim Details() As SummaryDivisionDetail

  End Structure

  Public Structure SummaryDivisionDetail

    Dim xlSheetName As String
    Dim AllStations As Boolean
    Dim StartingStation As String
    Dim EndingStation As String
    Dim StartingRow As Integer
    Dim EndingRow As Integer

  End Structure

  ''' <summary>
  ''' If appXL is Nothing, the sub returns before any default or column letter is set, so colDetail
  ''' and colSummary stay unfilled.
  ''' </summary>
  Public Sub SetColumns()

    If appXL Is Nothing Then Exit Sub

    ' Default expansion factors
    efDetail.efCut = 1.0
    efDetail.efExpandedFill = 1.25
    efDetail.efExpandedMarshBackfill = 1.5
    efDetail.efExpandedRock = 1.1
    efDetail.efExpandedEBSBackfill = 1.3
    efDetail.efReducedMarshInFill = 0.6
    efDetail.efReducedEBSInFill = 0.8
    ' Both sheets start from the same factor values; later edits to one are meant to be made
    ' separately.
    efSummary = efDetail

    ' Default mass ordinate options
    moDetail.BackfillEBS = False
    moDetail.BackfillMarsh = False
    moDetail.UseEBS = True
    moDetail.UseMarsh = True
    moSummary = moDetail

    ' Detail sheet column letters
    colDetail.cAreaCut = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cAreaCut, True)
    colDetail.cAreaEBS = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cAreaEBS, True)
    colDetail.cAreaFill = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cAreaFill, True)
    colDetail.cAreaMarshExc = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cAreaMarshExc, True)
    colDetail.cAreaRockExc = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cAreaRockExc, True)
    colDetail.cAreaSalvaged = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cAreaSalvaged, True)
    colDetail.cDistance = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cDistance, True)
    colDetail.cExpandedCut = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cExpandedCut, True)
    colDetail.cExpandedEBSBackfill = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cExpandedEBSBackfill, True)
    colDetail.cExpandedFill = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cExpandedFill, True)
    colDetail.cExpandedMarshBackFill = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cExpandedMarshBackFill, True)
    colDetail.cExpandedRock = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cExpandedRock, True)
    colDetail.cMassOrd = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cMassOrd, True)
    colDetail.cRealStation = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cRealStation, True)
    colDetail.cReducedEBSInFill = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cReducedEBSInFill, True)
    colDetail.cReducedMarshInFill = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cReducedMarshInFill, True)
    colDetail.cStation = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cStation, True)
    colDetail.cVolCut = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cVolCut, True)
    colDetail.cVolEBS = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cVolEBS, True)
    colDetail.cVolFill = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cVolFill, True)
    colDetail.cVolMarshExc = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cVolMarshExc, True)
    colDetail.cVolRockExc = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cVolRockExc, True)
    colDetail.cVolSalvaged = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.cVolSalvaged, True)
    ' LastColumn gets the same letter as cMassOrd because both enum members are 22.
    colDetail.LastColumn = appXL.ConvertColumnNumberToLetter(ColumnIDs_Detail.LastColumn, True)

    ' Summary sheet column letters
    colSummary.cVolCut = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cVolCut, True)
    colSummary.cVolEBS = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cVolEBS, True)
    colSummary.cVolMarshExc = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cVolMarshExc, True)
    colSummary.cVolMaterial = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cVolMaterial, True)
    colSummary.cVolRockExc = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cVolRockExc, True)
    colSummary.cVolSalvaged = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cVolSalvaged, True)
    colSummary.cBorrow = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cBorrow, True)
    colSummary.cComment = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cComment, True)
    colSummary.cDivision = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cDivision, True)
    colSummary.cExpandedEBSBackfill = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cExpandedEBSBackfill, True)
    colSummary.cExpandedFill = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cExpandedFill, True)
    colSummary.cExpandedMarshBackFill = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cExpandedMarshBackFill, True)
    colSummary.cExpandedRock = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cExpandedRock, True)
    colSummary.cLocation = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cLocation, True)
    colSummary.cMassOrd = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cMassOrd, True)
    colSummary.cReducedEBSInFill = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cReducedEBSInFill, True)
    colSummary.cReducedMarshInFill = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cReducedMarshInFill, True)
    colSummary.cStation = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cStation, True)
    colSummary.cUnexpandedFill = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cUnexpandedFill, True)
    colSummary.cWaste = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.cWaste, True)
    colSummary.LastColumn = appXL.ConvertColumnNumberToLetter(ColumnIDs_Summary.LastColumn, True)

  End Sub

  ''' <summary>
  ''' Returns a fresh tree with one slot at each level, so callers can write Division(0) and
  ''' Details(0) without a ReDim first.
  ''' </summary>
  Public Function InitDivisions() As SummaryDivisions

    With InitDivisions

      ' The counter starts one below the first index 0, while the array already holds that index.
      .Count = -1
      .xlSheetName = ""

      ReDim .Division(0)

      With .Division(0)
        ' The division counter also starts at -1 beside a one-element Details array.
        .Count = -1
        ReDim .Details(0)

        With .Details(0)
          .xlSheetName = ""
        End With
      End With
    End With

  End Function

End Module
