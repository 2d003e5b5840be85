' The host's part for one run: opens the format and the package, hooks the handler, loads the EDD
' sections of a folder, applies the edits through the grid hook and prints every cell error.
' dotnet run --project example -- <edd folder> [--db <sqlite file> [--facility <id>]] [--edit Section:Line:Column=Value]...
Imports System.IO
Imports EarthSoft.EDP
Imports EarthSoft.Common.Windows.Forms

Module Program
    Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.Error.WriteLine("usage: <edd folder> [--db <sqlite file> [--facility <id>]] [--edit Section:Line:Column=Value]...")
            Return 2
        End If
        Dim folder As String = args(0)
        Dim db As String = Nothing
        Dim facility As Integer = 1
        Dim edits As New List(Of String)
        ' Options are read in pairs from index 1, so a flag with no value after it is ignored, and
        ' an unknown flag skips its value too.
        For i As Integer = 1 To args.Length - 2 Step 2
            Select Case args(i)
                Case "--db" : db = args(i + 1)
                Case "--facility" : facility = CInt(args(i + 1))
                Case "--edit" : edits.Add(args(i + 1))
            End Select
        Next

        ' A connection is made only when --db is given, and it is opened read-only; --facility has
        ' no effect without it.
        Dim connection As EddConnection = If(db Is Nothing, Nothing, New EddConnection("Data Source=" & db & ";Mode=ReadOnly", facility))
        Dim efd As New EddFormatDefinition(Path.Combine(AppContext.BaseDirectory, "ZalriLia.xsd"))
        efd.Package = New EddPackage(Path.Combine(folder, "package.xml"), connection)
        Dim handler As New ZalriLiaHandler()
        ' Err is set before the handlers are hooked, and the print loop below reuses it to parse
        ' each cell's error text.
        handler.Err = New EddError()
        handler.AddDataHandlers(efd)

        For Each table As DataTable In efd.Tables
            Dim file As String = Path.Combine(folder, table.TableName & ".txt")
            ' A section with no matching .txt file is skipped and its table stays empty.
            If IO.File.Exists(file) Then LoadSection(efd, table, IO.File.ReadAllLines(file))
        Next

        For Each edit As String In edits
            Dim target As String() = edit.Substring(0, edit.IndexOf("="c)).Split(":"c)
            Dim table As DataTable = efd.Tables(target(0))
            ' A line with no row throws, because element 0 of an empty result is read.
            Dim row As DataRow = table.Select("Line=" & CInt(target(1)))(0)
            Dim value As String = edit.Substring(edit.IndexOf("="c) + 1)
            row(target(2)) = If(value.Length = 0, CObj(DBNull.Value), value)
            Dim grid As New Grid(table)
            Dim gridRow As GridRow = grid.Rows.Find(Function(r) r.ListObject.Row Is row)
            ' The edited row is wrapped in a grid so the handler's after-update hook runs as it
            ' would for a user edit.
            handler.Grid_AfterCellUpdate(grid, New CellEventArgs(gridRow.Cells(target(2))), New DataProcessor())
        Next

        For Each table As DataTable In efd.Tables
            For Each row As DataRow In table.Rows
                For Each column As DataColumn In row.GetColumnsInError()
                    handler.Err.Parse(row.GetColumnError(column))
                    For Each code As EddErrors In handler.Err.Codes
                        Console.WriteLine(String.Join(ControlChars.Tab, table.TableName, "line " & row("Line"), column.ColumnName, handler.Err.GetStatus(code), CInt(code), handler.ErrorMessage(code)))
                    Next
                Next
            Next
        Next
        Return 0
    End Function

    ''' <summary>Adds each tab-delimited line as a row, then sets its cells in column order.</summary>
    Sub LoadSection(ByVal efd As EddFormatDefinition, ByVal table As DataTable, ByVal lines As String())
        ' The number counts every file line, so Line keeps file numbering even when blank or
        ' comment lines are skipped.
        For number As Integer = 1 To lines.Length
            Dim line As String = lines(number - 1)
            If line.Trim().Length = 0 OrElse Array.Exists(efd.CommentIndicator, Function(c) line.StartsWith(c)) Then Continue For
            Dim values As String() = line.Split(ControlChars.Tab)
            Dim row As DataRow = table.NewRow()
            row("Line") = number
            ' The row is attached before its cells are set, so checks that exit on detached rows
            ' still run.
            table.Rows.Add(row)
            ' Only the first Count-1 columns take file values, in order. Missing fields become
            ' DBNull, and extra fields are dropped.
            For i As Integer = 0 To table.Columns.Count - 2
                Dim value As String = If(i < values.Length, values(i), String.Empty)
                row(i) = If(value.Length = 0, CObj(DBNull.Value), value)
            Next
        Next
    End Sub
End Module
