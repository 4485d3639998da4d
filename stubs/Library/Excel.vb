' Stand-in for Excel's interop (Microsoft.Office.Interop.Excel), which cannot be had under Mono: the
' members the program calls, handing on to EPPlus 4.5.3.3, which writes the .xlsx. Selection is
' Object-typed and used late-bound, so the classes and members are Public.
Imports System.IO
Imports OfficeOpenXml
Imports OfficeOpenXml.Style

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlCalculation
        xlCalculationAutomatic = -4105
        xlCalculationManual = -4135
    End Enum

    Public Class Application
        Friend objSelection As Object
        ' Held only; they have no effect on the file.
        Public Property DisplayAlerts As Boolean = True
        Public Property ScreenUpdating As Boolean = True
        Public Property Visible As Boolean
        Public Property Calculation As XlCalculation = XlCalculation.xlCalculationAutomatic

        Public ReadOnly Property Application As Application
        Public ReadOnly Property Workbooks As Workbooks
        Public ReadOnly Property ActiveWindow As Window
        Public Property ActiveWorkbook As Workbook

        Public Sub New()
            Application = Me
            Workbooks = New Workbooks With {.objApp = Me}
            ActiveWindow = New Window With {.objApp = Me}
        End Sub

        ' Set by Range.Select.
        Public ReadOnly Property Selection As Object
            Get
                Return objSelection
            End Get
        End Property

        ' All cells of the active sheet.
        Public ReadOnly Property Cells As Range
            Get
                Return ActiveWorkbook.objActSheet.Cells
            End Get
        End Property

        Public Function InchesToPoints(ByVal dblInches As Double) As Double
            Return dblInches * 72
        End Function

        ' Closes without saving.
        Public Sub Quit()
            If ActiveWorkbook IsNot Nothing Then ActiveWorkbook.objPkg.Dispose()
            ActiveWorkbook = Nothing
        End Sub
    End Class

    Public Class Workbooks
        Friend objApp As Application

        Public Function Add() As Workbook
            objApp.ActiveWorkbook = New Workbook(objApp)
            Return objApp.ActiveWorkbook
        End Function
    End Class

    ' A new workbook holds one sheet, Sheet1.
    Public Class Workbook
        Friend objApp As Application
        Friend objPkg As New ExcelPackage
        Friend objActSheet As Worksheet
        Friend intSheetNo As Integer    ' last N given to a new "SheetN"
        Public ReadOnly Property Sheets As Sheets

        Friend Sub New(ByVal objApplication As Application)
            objApp = objApplication
            Sheets = New Sheets With {.objBook = Me}
            Sheets.Add()
        End Sub

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return objActSheet
            End Get
        End Property

        Public Sub SaveAs(ByVal strFileName As String)
            For Each objSh As Worksheet In Sheets.lstSheets
                objSh.PageSetup.Apply(objSh.objWs)
            Next
            ' The active sheet is the one shown on opening (EPPlus 4.5's TabSelected also clears itself).
            objActSheet.objWs.View.TabSelected = True
            objActSheet.objWs.View.TabSelectedMulti = True
            objPkg.SaveAs(New FileInfo(strFileName))
        End Sub

        ' The program closes a book only without saving (SaveChanges False): what was not saved is dropped.
        Public Sub Close(ByVal SaveChanges As Boolean)
            objPkg.Dispose()
            If objApp.ActiveWorkbook Is Me Then objApp.ActiveWorkbook = Nothing
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable
        Friend objBook As Workbook
        Friend lstSheets As New List(Of Worksheet)

        ' Inserts a new sheet before the active one and activates it.
        Public Function Add() As Object
            objBook.intSheetNo += 1
            Dim objSh As New Worksheet With {.objBook = objBook,
                                             .objWs = objBook.objPkg.Workbook.Worksheets.Add("Sheet" & objBook.intSheetNo)}
            If objBook.objActSheet IsNot Nothing Then objBook.objPkg.Workbook.Worksheets.MoveBefore(objSh.Name, objBook.objActSheet.Name)
            lstSheets.Insert(Math.Max(0, lstSheets.IndexOf(objBook.objActSheet)), objSh)
            objSh.Activate()
            Return objSh
        End Function

        ' Walks a copy, so a sheet can be deleted inside For Each.
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of Worksheet)(lstSheets).GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend objBook As Workbook
        Friend objWs As ExcelWorksheet
        Friend intActRow As Integer = 1    ' active cell, for FreezePanes
        Friend intActCol As Integer = 1
        Public ReadOnly Property PageSetup As New PageSetup

        Public Property Name As String
            Get
                Return objWs.Name
            End Get
            Set(ByVal strValue As String)
                objWs.Name = strValue
            End Set
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, ExcelPackage.MaxRows, ExcelPackage.MaxColumns)
            End Get
        End Property

        ' Item(i) of this range is the i-th column.
        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, 1, 1, ExcelPackage.MaxRows, ExcelPackage.MaxColumns, True)
            End Get
        End Property

        ' Cell1 is an address ("A5", "A5:Q5", "P:P") or a Range; with Cell2, the box spanning both.
        Public ReadOnly Property Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Get
                Dim objR1 As Range = ToRange(Cell1)
                If Cell2 Is Nothing Then Return objR1
                Dim objR2 As Range = ToRange(Cell2)
                Return New Range(Me, Math.Min(objR1.intRow1, objR2.intRow1), Math.Min(objR1.intCol1, objR2.intCol1),
                                 Math.Max(objR1.intRow2, objR2.intRow2), Math.Max(objR1.intCol2, objR2.intCol2))
            End Get
        End Property

        Private Function ToRange(ByVal objCell As Object) As Range
            If TypeOf objCell Is Range Then Return objCell
            Dim objAddr As New ExcelAddress(CStr(objCell))
            Return New Range(Me, objAddr.Start.Row, objAddr.Start.Column, objAddr.End.Row, objAddr.End.Column)
        End Function

        Public Sub Activate()
            objBook.objActSheet = Me
        End Sub

        Public Sub Delete()
            objBook.objPkg.Workbook.Worksheets.Delete(objWs)
            objBook.Sheets.lstSheets.Remove(Me)
            If objBook.objActSheet Is Me Then objBook.objActSheet = objBook.Sheets.lstSheets(0)
        End Sub
    End Class

    Public Class Range
        Friend objSh As Worksheet
        Friend intRow1, intCol1, intRow2, intCol2 As Integer
        Friend bolCols As Boolean
        ' Held only; they have no effect on the file.
        Public Property Orientation As Object = 0
        Public Property AddIndent As Object = False
        Public Property ShrinkToFit As Object = False
        Public Property ReadingOrder As Object
        Public Property MergeCells As Object = False
        Public ReadOnly Property Font As Font
        Public ReadOnly Property Interior As Interior
        Public ReadOnly Property Borders As Borders

        Friend Sub New(ByVal objSheet As Worksheet, ByVal intR1 As Integer, ByVal intC1 As Integer,
                       ByVal intR2 As Integer, ByVal intC2 As Integer, Optional ByVal bolColumns As Boolean = False)
            objSh = objSheet
            intRow1 = intR1 : intCol1 = intC1 : intRow2 = intR2 : intCol2 = intC2
            bolCols = bolColumns
            Font = New Font With {.objR = Me}
            Interior = New Interior With {.objR = Me}
            Borders = New Borders With {.objR = Me}
        End Sub

        ' The EPPlus range; a range that runs to the last row or column stops at the used range.
        Friend Function XR() As ExcelRange
            Dim intR2 As Integer = intRow2
            Dim intC2 As Integer = intCol2
            Dim objDim As ExcelAddressBase = objSh.objWs.Dimension
            If intR2 = ExcelPackage.MaxRows Then intR2 = Math.Max(intRow1, If(objDim Is Nothing, 1, objDim.End.Row))
            If intC2 = ExcelPackage.MaxColumns Then intC2 = Math.Max(intCol1, If(objDim Is Nothing, 1, objDim.End.Column))
            Return objSh.objWs.Cells(intRow1, intCol1, intR2, intC2)
        End Function

        ' Item(row, col) is relative to the range; Item(i) of Columns is the i-th column; Item("P:P") is
        ' that address.
        Default Public ReadOnly Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Range
            Get
                If TypeOf RowIndex Is String Then Return objSh.Range(RowIndex)
                Dim intIdx As Integer = CInt(RowIndex) - 1
                If bolCols Then Return New Range(objSh, 1, intCol1 + intIdx, ExcelPackage.MaxRows, intCol1 + intIdx, True)
                Dim intCol As Integer = intCol1 + CInt(ColumnIndex) - 1
                Return New Range(objSh, intRow1 + intIdx, intCol, intRow1 + intIdx, intCol)
            End Get
        End Property

        ' A one-dimensional array fills each row from the left. A leading apostrophe marks literal text and
        ' is not stored.
        Public Property Value As Object
            Get
                Return objSh.objWs.Cells(intRow1, intCol1).Value
            End Get
            Set(ByVal objValue As Object)
                Dim objR As ExcelRange = XR()
                If TypeOf objValue Is Array Then
                    Dim arrValue As Array = objValue
                    For intRow As Integer = objR.Start.Row To objR.End.Row
                        For i As Integer = 0 To Math.Min(arrValue.Length, intCol2 - intCol1 + 1) - 1
                            objSh.objWs.Cells(intRow, intCol1 + i).Value = Literal(arrValue.GetValue(i))
                        Next
                    Next
                Else
                    objR.Value = Literal(objValue)
                End If
            End Set
        End Property

        Private Shared Function Literal(ByVal objValue As Object) As Object
            If TypeOf objValue Is String AndAlso CStr(objValue).StartsWith("'") Then Return CStr(objValue).Substring(1)
            Return objValue
        End Function

        Public Sub [Select]()
            objSh.objBook.objApp.objSelection = Me
            objSh.intActRow = intRow1
            objSh.intActCol = intCol1
        End Sub

        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(objSh, 1, intCol1, ExcelPackage.MaxRows, intCol2, True)
            End Get
        End Property

        Public Sub AutoFit()
            XR().AutoFitColumns()
        End Sub

        ' Width of the first column; setting it sets every column of the range.
        Public Property ColumnWidth As Object
            Get
                Return objSh.objWs.Column(intCol1).Width
            End Get
            Set(ByVal objValue As Object)
                For intCol As Integer = intCol1 To XR().End.Column
                    objSh.objWs.Column(intCol).Width = CDbl(objValue)
                Next
            End Set
        End Property

        ' Only xlCenter (-4108) is told apart; other values give Excel's default.
        Public WriteOnly Property HorizontalAlignment As Object
            Set(ByVal objValue As Object)
                XR().Style.HorizontalAlignment = If(CInt(objValue) = -4108, ExcelHorizontalAlignment.Center, ExcelHorizontalAlignment.General)
            End Set
        End Property

        Public WriteOnly Property VerticalAlignment As Object
            Set(ByVal objValue As Object)
                XR().Style.VerticalAlignment = If(CInt(objValue) = -4108, ExcelVerticalAlignment.Center, ExcelVerticalAlignment.Bottom)
            End Set
        End Property

        Public WriteOnly Property WrapText As Object
            Set(ByVal objValue As Object)
                XR().Style.WrapText = CBool(objValue)
            End Set
        End Property

        Public Sub AutoFilter()
            XR().AutoFilter = True
        End Sub
    End Class

    Public Class Font
        Friend objR As Range

        Public WriteOnly Property Size As Object
            Set(ByVal objValue As Object)
                objR.XR().Style.Font.Size = CSng(objValue)
            End Set
        End Property
    End Class

    Public Class Interior
        Friend objR As Range

        ' Excel RGB value (red + green * 256 + blue * 65536): a solid fill of that colour.
        Public WriteOnly Property Color As Object
            Set(ByVal objValue As Object)
                Dim intRGB As Integer = CInt(objValue)
                With objR.XR().Style.Fill
                    .PatternType = ExcelFillStyle.Solid
                    .BackgroundColor.SetColor(System.Drawing.Color.FromArgb(intRGB And 255, (intRGB >> 8) And 255, (intRGB >> 16) And 255))
                End With
            End Set
        End Property
    End Class

    ' Every cell edge of the range, inside lines included.
    Public Class Borders
        Friend objR As Range
        Private intLineStyle As Integer = -4142    ' xlNone

        Public WriteOnly Property LineStyle As Object
            Set(ByVal objValue As Object)
                intLineStyle = CInt(objValue)
                Draw()
            End Set
        End Property

        ' Held only: every line is drawn thin.
        Public Property Weight As Object = 2

        ' Only xlContinuous (1) draws.
        Private Sub Draw()
            Dim enmStyle As ExcelBorderStyle = ExcelBorderStyle.None
            If intLineStyle = 1 Then enmStyle = ExcelBorderStyle.Thin
            With objR.XR().Style.Border
                .Top.Style = enmStyle : .Bottom.Style = enmStyle : .Left.Style = enmStyle : .Right.Style = enmStyle
            End With
        End Sub
    End Class

    Public Class Window
        Friend objApp As Application

        ' Freezes the active sheet above and left of its active cell.
        Public WriteOnly Property FreezePanes As Boolean
            Set(ByVal bolValue As Boolean)
                Dim objSh As Worksheet = objApp.ActiveWorkbook.objActSheet
                If bolValue Then objSh.objWs.View.FreezePanes(objSh.intActRow, objSh.intActCol)
            End Set
        End Property
    End Class

    ' Held here and handed to EPPlus on SaveAs. Margins are points here and inches in EPPlus.
    Public Class PageSetup
        Public Property LeftMargin As Double = 0.7 * 72
        Public Property RightMargin As Double = 0.7 * 72
        Public Property LeftFooter As String = ""           ' Excel's codes: &F file name, &P page, &N pages
        Public Property CenterFooter As String = ""
        Public Property Orientation As Integer = 1          ' 1 portrait, 2 landscape
        Public Property Zoom As Object = 100                ' False: fit to FitToPagesWide x FitToPagesTall pages
        Public Property FitToPagesWide As Object = 1        ' False: no limit that way
        Public Property FitToPagesTall As Object = 1
        Public Property PrintTitleRows As String = ""
        Public Property PrintTitleColumns As String = ""

        Friend Sub Apply(ByVal objWs As ExcelWorksheet)
            With objWs.PrinterSettings
                .LeftMargin = CDec(LeftMargin / 72)
                .RightMargin = CDec(RightMargin / 72)
                .Orientation = If(Orientation = 2, eOrientation.Landscape, eOrientation.Portrait)
                .FitToPage = TypeOf Zoom Is Boolean AndAlso Not CBool(Zoom)
                If .FitToPage Then
                    .FitToWidth = CInt(FitToPagesWide)
                    .FitToHeight = CInt(FitToPagesTall)
                Else
                    .Scale = CInt(Zoom)
                End If
                If PrintTitleRows <> "" Then .RepeatRows = New ExcelAddress(PrintTitleRows)
                If PrintTitleColumns <> "" Then .RepeatColumns = New ExcelAddress(PrintTitleColumns)
            End With
            objWs.HeaderFooter.OddFooter.LeftAlignedText = LeftFooter
            objWs.HeaderFooter.OddFooter.CenteredText = CenterFooter
        End Sub
    End Class

End Namespace
