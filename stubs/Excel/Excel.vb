' Stand-in for Excel's object model (Microsoft.Office.Interop.Excel), with only the members that
' the add-in and the runner call. The workbook is a CSV file with one sheet; a Value that is set
' is saved to that file and shown in the sheet window.
Imports System.IO
Imports System.Text

Namespace Microsoft.Office.Interop.Excel
    Public Class Application
        ''' <summary>The Application that this process has made last.</summary>
        Friend Shared Current As Application
        Private ReadOnly book As Workbook
        Private ReadOnly bars As New Microsoft.Office.Core.CommandBars()
        Private form As SheetWindow
        Public Event WindowActivate(ByVal Wb As Workbook, ByVal Wn As Window)
        Public Event WindowDeactivate(ByVal Wb As Workbook, ByVal Wn As Window)
        Public Event WorkbookBeforeClose(ByVal Wb As Workbook, ByRef Cancel As Boolean)

        ''' <summary>Opens the workbook, when a file is named, as Excel does when started with one.</summary>
        Public Sub New(ByVal fileName As String)
            If fileName IsNot Nothing Then book = New Workbook(fileName)
            Current = Me
        End Sub

        Public ReadOnly Property ActiveWorkbook() As Workbook
            Get
                Return book
            End Get
        End Property

        Public ReadOnly Property ActiveSheet() As Object
            Get
                If book Is Nothing Then Return Nothing
                Return book.Sheet
            End Get
        End Property

        Public ReadOnly Property CommandBars() As Microsoft.Office.Core.CommandBars
            Get
                Return bars
            End Get
        End Property

        ''' <summary>The window that shows the sheet, with the Tools menu; made when first asked for.</summary>
        Public ReadOnly Property SheetForm() As Form
            Get
                If form Is Nothing Then form = New SheetWindow(Me)
                Return form
            End Get
        End Property

        Friend Sub RaiseWindowEvent(ByVal active As Boolean)
            ' Each raise passes a new Window with no members, and Wb is Nothing when no file was
            ' named; in Excel the Window argument is the real window, with its members.
            If active Then RaiseEvent WindowActivate(book, New Window()) Else RaiseEvent WindowDeactivate(book, New Window())
        End Sub

        ''' <summary>
        ''' The event is raised even with no workbook open, with Wb then Nothing; Excel raises
        ''' WorkbookBeforeClose only for an open workbook.
        ''' </summary>
        Friend Function RaiseBeforeClose() As Boolean
            Dim cancel As Boolean = False
            RaiseEvent WorkbookBeforeClose(book, cancel)
            Return cancel
        End Function
    End Class

    Public Class Window
    End Class

    Public Class Workbook
        Private ReadOnly path As String
        Friend ReadOnly Sheet As Worksheet

        Friend Sub New(ByVal fileName As String)
            path = IO.Path.GetFullPath(fileName)
            Sheet = New Worksheet(Me)
            If File.Exists(path) Then
                Dim r As Integer = 1
                For Each line As String In File.ReadAllLines(path)
                    Dim c As Integer = 1
                    For Each field As String In SplitCsv(line)
                        Dim number As Double
                        If Double.TryParse(field, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number) Then
                            Sheet.SetCell(r, c, number)
                        ElseIf field <> "" Then
                            Sheet.SetCell(r, c, field)
                        End If
                        c += 1
                    Next
                    r += 1
                Next
            End If
        End Sub

        Public ReadOnly Property FullName() As String
            Get
                Return path
            End Get
        End Property

        Private Shared Function SplitCsv(ByVal line As String) As List(Of String)
            Dim fields As New List(Of String)
            Dim field As New StringBuilder
            Dim quoted As Boolean = False
            For i As Integer = 0 To line.Length - 1
                Dim ch As Char = line(i)
                If quoted Then
                    If ch = """"c AndAlso i + 1 < line.Length AndAlso line(i + 1) = """"c Then
                        field.Append(ch)
                        i += 1
                    ElseIf ch = """"c Then
                        quoted = False
                    Else
                        field.Append(ch)
                    End If
                ElseIf ch = """"c Then
                    quoted = True
                ElseIf ch = ","c Then
                    fields.Add(field.ToString())
                    field.Length = 0
                Else
                    field.Append(ch)
                End If
            Next
            fields.Add(field.ToString())
            Return fields
        End Function

        Friend Sub Save()
            Dim text As New StringBuilder
            For r As Integer = 1 To Sheet.RowCount
                Dim fields As New List(Of String)
                For c As Integer = 1 To Sheet.ColumnCount
                    Dim v As String = Convert.ToString(Sheet.Cell(r, c), Globalization.CultureInfo.InvariantCulture)
                    If v.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then v = """" & v.Replace("""", """""") & """"
                    fields.Add(v)
                Next
                text.AppendLine(String.Join(",", fields))
            Next
            File.WriteAllText(path, text.ToString())
        End Sub
    End Class

    Public Class Worksheet
        Private ReadOnly book As Workbook
        Private ReadOnly cells As New List(Of List(Of Object))
        Private width As Integer
        Public Event SelectionChange(ByVal Target As Range)
        ''' <summary>Raised, on any thread, after a Value is set.</summary>
        Friend Event Changed()

        Friend Sub New(ByVal book As Workbook)
            Me.book = book
        End Sub

        ''' <summary>A cell or a range by its address, such as "A1" or "$A$2:$C$4".</summary>
        Public ReadOnly Property Range(ByVal Cell1 As Object) As Range
            Get
                ' Only a single cell or a span of two corners, with or without $, is read here;
                ' names and unions such as "A1,B2", which Excel's Range accepts, fail in ParseCell
                ' or Integer.Parse instead.
                Dim parts() As String = CStr(Cell1).Replace("$", "").ToUpperInvariant().Split(":"c)
                Dim first() As Integer = Excel.Range.ParseCell(parts(0))
                Dim last() As Integer = Excel.Range.ParseCell(parts(parts.Length - 1))
                Return New Range(Me, first(0), first(1), last(0), last(1), 0)
            End Get
        End Property

        Friend ReadOnly Property RowCount() As Integer
            Get
                Return cells.Count
            End Get
        End Property

        Friend ReadOnly Property ColumnCount() As Integer
            Get
                Return width
            End Get
        End Property

        Friend Function Cell(ByVal r As Integer, ByVal c As Integer) As Object
            SyncLock cells
                If r > cells.Count OrElse c > cells(r - 1).Count Then Return Nothing
                Return cells(r - 1)(c - 1)
            End SyncLock
        End Function

        Friend Sub SetCell(ByVal r As Integer, ByVal c As Integer, ByVal value As Object)
            SyncLock cells
                While cells.Count < r
                    cells.Add(New List(Of Object))
                End While
                While cells(r - 1).Count < c
                    cells(r - 1).Add(Nothing)
                End While
                cells(r - 1)(c - 1) = value
                width = Math.Max(width, c)
            End SyncLock
        End Sub

        ''' <summary>Sets every cell of the rectangle, saves the workbook and tells the window.</summary>
        Friend Sub SetCells(ByVal top As Integer, ByVal left As Integer, ByVal bottom As Integer, ByVal right As Integer, ByVal value As Object)
            SyncLock cells
                For r As Integer = top To bottom
                    For c As Integer = left To right
                        SetCell(r, c, value)
                    Next
                Next
                ' Each Value set rewrites the whole CSV file at once, unlike Excel, which keeps
                ' changes in memory until the workbook is saved.
                book.Save()
            End SyncLock
            RaiseEvent Changed()
        End Sub

        Friend Sub [Select](ByVal Target As Range)
            RaiseEvent SelectionChange(Target)
        End Sub
    End Class

    Public Class Range
        Private ReadOnly sheet As Worksheet
        Private ReadOnly top, left, bottom, right As Integer
        ''' <summary>0: the cells; 1: the rows, as Rows gives them; 2: the columns.</summary>
        Private ReadOnly kind As Integer

        Friend Sub New(ByVal sheet As Worksheet, ByVal top As Integer, ByVal left As Integer, ByVal bottom As Integer, ByVal right As Integer, ByVal kind As Integer)
            Me.sheet = sheet
            Me.top = top
            Me.left = left
            Me.bottom = bottom
            Me.right = right
            Me.kind = kind
        End Sub

        ''' <summary>"B3" gives {3, 2}.</summary>
        Friend Shared Function ParseCell(ByVal address As String) As Integer()
            Dim c As Integer = 0
            Dim i As Integer = 0
            While i < address.Length AndAlso Char.IsLetter(address(i))
                c = c * 26 + AscW(address(i)) - AscW("A"c) + 1
                i += 1
            End While
            Return New Integer() {Integer.Parse(address.Substring(i)), c}
        End Function

        Friend Shared Function ColumnName(ByVal c As Integer) As String
            Dim name As String = ""
            While c > 0
                name = ChrW(AscW("A"c) + (c - 1) Mod 26) & name
                c = (c - 1) \ 26
            End While
            Return name
        End Function

        ''' <summary>As Excel writes it: "$A$1" for one cell, "$A$2:$C$4" for several.</summary>
        Public ReadOnly Property Address() As String
            Get
                Dim first As String = "$" & ColumnName(left) & "$" & top
                If top = bottom AndAlso left = right Then Return first
                Return first & ":$" & ColumnName(right) & "$" & bottom
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                If kind = 1 Then Return bottom - top + 1
                If kind = 2 Then Return right - left + 1
                Return (bottom - top + 1) * (right - left + 1)
            End Get
        End Property

        Public ReadOnly Property Rows() As Range
            Get
                Return New Range(sheet, top, left, bottom, right, 1)
            End Get
        End Property

        Public ReadOnly Property Columns() As Range
            Get
                Return New Range(sheet, top, left, bottom, right, 2)
            End Get
        End Property

        ''' <summary>The n-th column of Columns, else the n-th row; also past the range's end.</summary>
        Default Public ReadOnly Property Item(ByVal RowIndex As Object) As Range
            Get
                Dim n As Integer = CInt(RowIndex)
                If kind = 2 Then Return New Range(sheet, top, left + n - 1, bottom, left + n - 1, 0)
                ' For a range of cells this gives the n-th row, whereas Excel's Range.Item(n)
                ' counts cells left to right and then down: on A1:B2, Item(2) is A2:B2 here but B1
                ' in Excel.
                Return New Range(sheet, top + n - 1, left, top + n - 1, right, 0)
            End Get
        End Property

        ''' <summary>One cell's value, or a 1-based Object(,) for several cells; setting it sets every cell.</summary>
        Public Property Value() As Object
            Get
                If top = bottom AndAlso left = right Then Return sheet.Cell(top, left)
                Dim values As Array = Array.CreateInstance(GetType(Object), New Integer() {bottom - top + 1, right - left + 1}, New Integer() {1, 1})
                For r As Integer = top To bottom
                    For c As Integer = left To right
                        values.SetValue(sheet.Cell(r, c), r - top + 1, c - left + 1)
                    Next
                Next
                Return values
            End Get
            Set(ByVal value As Object)
                ' The one value goes to every cell, even an array, which Excel would spread over
                ' the cells instead.
                sheet.SetCells(top, left, bottom, right, value)
            End Set
        End Property
    End Class
End Namespace
