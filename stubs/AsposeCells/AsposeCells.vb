' Stand-in for the paid spreadsheet library Aspose.Cells, which cannot be had here. It holds only
' the members MivoVex (026) calls and hands the cells on to NPOI: a workbook is read from and
' saved to its file through NPOI, and OLE objects are embedded as packaged files in .xls
' workbooks (NPOI embeds OLE objects in that format only). The licence call only stores the
' file name.
Imports System.IO
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util

Namespace Aspose.Cells

    Public Class License
        Private mFileName As String

        Public Sub SetLicense(ByVal licenseName As String)
            mFileName = licenseName
        End Sub
    End Class

    Public Enum FileFormatType
        Pdf
    End Enum

    Public Class CellsHelper
        ''' <summary>Turns an A1 name into zero-based row and column indexes.</summary>
        Public Shared Sub CellNameToIndex(ByVal cellName As String, ByRef row As Integer, ByRef column As Integer)
            Dim ref As New CellReference(cellName)
            row = ref.Row
            column = ref.Col
        End Sub
    End Class

    Public Class Workbook
        Private mBook As IWorkbook
        Private mWorksheets As New WorksheetCollection

        Public Sub New(ByVal fileName As String)
            ' Read into memory so the same file can be saved over afterwards.
            Using ms As New MemoryStream(File.ReadAllBytes(fileName))
                mBook = WorkbookFactory.Create(ms)
            End Using
            For i As Integer = 0 To mBook.NumberOfSheets - 1
                mWorksheets.Add(New Worksheet(mBook.GetSheetAt(i)))
            Next
        End Sub

        Public ReadOnly Property Worksheets As WorksheetCollection
            Get
                Return mWorksheets
            End Get
        End Property

        Public Sub Save(ByVal fileName As String)
            For Each sheet As Worksheet In mWorksheets
                sheet.OleObjects.Embed(mBook, sheet.Sheet)
            Next
            Using fs As New FileStream(fileName, FileMode.Create, FileAccess.Write)
                mBook.Write(fs)
            End Using
        End Sub
    End Class

    Public Class WorksheetCollection
        Inherits List(Of Worksheet)

        ''' <summary>The sheet of that name, or Nothing.</summary>
        Default Public Overloads ReadOnly Property Item(ByVal name As String) As Worksheet
            Get
                Return Me.Find(Function(s) s.Name = name)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Friend ReadOnly Sheet As ISheet
        Private mCells As Cells
        Private mOleObjects As New OleObjectCollection

        Friend Sub New(ByVal sh As ISheet)
            Sheet = sh
            mCells = New Cells(sh)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Sheet.SheetName
            End Get
        End Property

        Public ReadOnly Property Cells As Cells
            Get
                Return mCells
            End Get
        End Property

        Public ReadOnly Property OleObjects As OleObjectCollection
            Get
                Return mOleObjects
            End Get
        End Property
    End Class

    Public Class Cells
        Private mSheet As ISheet

        Friend Sub New(ByVal sh As ISheet)
            mSheet = sh
        End Sub

        ''' <summary>The cell at zero-based row and column, made when missing.</summary>
        Default Public ReadOnly Property Item(ByVal row As Integer, ByVal column As Integer) As Cell
            Get
                Dim r As IRow = If(mSheet.GetRow(row), mSheet.CreateRow(row))
                Return New Cell(If(r.GetCell(column), r.CreateCell(column)))
            End Get
        End Property
    End Class

    Public Class Cell
        Private mCell As ICell

        Friend Sub New(ByVal c As ICell)
            mCell = c
        End Sub

        ''' <summary>
        ''' Dates, numbers, booleans and text are stored as such, keeping the template's cell
        ''' style; Nothing blanks the cell.
        ''' </summary>
        Public WriteOnly Property Value As Object
            Set(ByVal v As Object)
                If v Is Nothing Then
                    mCell.SetBlank()
                ElseIf TypeOf v Is DateTime Then
                    mCell.SetCellValue(CDate(v))
                ElseIf TypeOf v Is Boolean Then
                    mCell.SetCellValue(CBool(v))
                ElseIf TypeOf v Is String Then
                    mCell.SetCellValue(CStr(v))
                Else
                    mCell.SetCellValue(CDbl(v))
                End If
            End Set
        End Property
    End Class

    Public Class OleObjectCollection
        Inherits List(Of OleObject)

        ''' <summary>
        ''' Adds an object at the zero-based cell, shown by the image (height and width in
        ''' pixels), and returns its index.
        ''' </summary>
        Public Overloads Function Add(ByVal upperLeftRow As Integer, ByVal upperLeftColumn As Integer, ByVal height As Integer, ByVal width As Integer, ByVal imageData As Byte()) As Integer
            MyBase.Add(New OleObject(upperLeftRow, upperLeftColumn, height, width, imageData))
            Return Count - 1
        End Function

        Friend Sub Embed(ByVal book As IWorkbook, ByVal sheet As ISheet)
            Dim pending As List(Of OleObject) = FindAll(Function(o) Not o.Embedded)
            If pending.Count = 0 Then Return
            Dim hbook As HSSFWorkbook = TryCast(book, HSSFWorkbook)
            If hbook Is Nothing Then Throw New NotSupportedException("OLE objects are embedded in .xls workbooks only.")
            Dim patriarch As HSSFPatriarch = CType(If(sheet.DrawingPatriarch, sheet.CreateDrawingPatriarch()), HSSFPatriarch)
            For Each o As OleObject In pending
                Dim fileName As String = "Attachment" & (IndexOf(o) + 1) & "." & o.FileFormatType.ToString().ToLower()
                Dim storageId As Integer = hbook.AddOlePackage(o.ObjectData, fileName, fileName, fileName)
                Dim pictureIndex As Integer = hbook.AddPicture(o.ImageData, PictureType.JPEG)
                ' Default cells are 64 by 20 pixels; the anchor spans the cells the image covers.
                Dim anchor As New HSSFClientAnchor(0, 0, 0, 0, o.UpperLeftColumn, o.UpperLeftRow,
                                                   o.UpperLeftColumn + Math.Max(1, (o.Width + 63) \ 64),
                                                   o.UpperLeftRow + Math.Max(1, (o.Height + 19) \ 20))
                patriarch.CreateObjectData(anchor, storageId, pictureIndex)
                o.Embedded = True
            Next
        End Sub
    End Class

    Public Class OleObject
        Friend ReadOnly UpperLeftRow As Integer
        Friend ReadOnly UpperLeftColumn As Integer
        Friend ReadOnly Height As Integer
        Friend ReadOnly Width As Integer
        Friend ReadOnly ImageData As Byte()
        Friend Embedded As Boolean

        Friend Sub New(ByVal row As Integer, ByVal column As Integer, ByVal h As Integer, ByVal w As Integer, ByVal image As Byte())
            UpperLeftRow = row
            UpperLeftColumn = column
            Height = h
            Width = w
            ImageData = image
        End Sub

        Public Property ObjectData As Byte()
        Public Property DisplayAsIcon As Boolean
        Public Property FileFormatType As FileFormatType
        Public Property ZOrderPosition As Integer
    End Class

End Namespace
