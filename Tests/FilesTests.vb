''' <summary>Z12: table text files and file helpers.</summary>
Public Class FilesTests
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own folder under the temp path, named with a new GUID in "N" form (32
    ''' hex digits, no dashes), so no two runs or tests share files.
    ''' </summary>
    Private ReadOnly Folder As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "ZmanimFilesTests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Unlock()
        System.IO.Directory.CreateDirectory(Folder)
    End Sub

    ''' <summary>
    ''' xUnit calls Dispose after each test, and the True flag deletes the folder together with
    ''' every file the test wrote into it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        System.IO.Directory.Delete(Folder, True)
    End Sub

    <Fact>
    Public Sub TableSavedAndOpenedIsTheSame()
        ' A Hebrew table name, a cell holding a CRLF and an empty cell cover each escape the text
        ' format uses.
        Dim dt As New DataTable("זמנים")
        dt.Columns.Add("Minutes", GetType(Integer))
        dt.Columns.Add("Shown", GetType(Boolean))
        dt.Columns.Add("Name", GetType(String))
        dt.Rows.Add(18, True, "שקיעה" & vbCrLf & "נראית")
        dt.Rows.Add(-72, False, "")
        Dim text As String = ConvertDataTableToString(dt)
        ' The expected layout is a "<Table Name:>" line, a line of column names, a line of .NET
        ' type names, then one line per row. A CRLF inside a cell becomes "$$", an empty cell
        ' becomes "^^", and there is no CRLF after the last row.
        Assert.Equal("<Table Name:>זמנים" & vbCrLf & "Minutes" & vbTab & "Shown" & vbTab & "Name" & vbCrLf & "Int32" & vbTab & "Boolean" & vbTab & "String" & vbCrLf &
                     "18" & vbTab & "True" & vbTab & "שקיעה$$נראית" & vbCrLf & "-72" & vbTab & "False" & vbTab & "^^", text)

        Dim file As String = System.IO.Path.Combine(Folder, "t.UniZman")
        SaveSimpleDataTable(file, dt)
        Dim back As DataTable = Nothing
        OpenSimpleDataTable(file, back)
        Assert.Equal("זמנים", back.TableName)
        Assert.Equal({GetType(Integer), GetType(Boolean), GetType(String)}, {back.Columns(0).DataType, back.Columns(1).DataType, back.Columns(2).DataType})
        Assert.Equal(2, back.Rows.Count)
        ' Equal item arrays show that "$$" was turned back into CRLF, "^^" back into "", and each
        ' value was parsed to its column's type.
        Assert.Equal(dt.Rows(0).ItemArray, back.Rows(0).ItemArray)
        Assert.Equal(dt.Rows(1).ItemArray, back.Rows(1).ItemArray)
    End Sub

    <Fact>
    Public Sub TabDelimitedFileTellsAReadError()
        Dim file As String = System.IO.Path.Combine(Folder, "months.txt")
        Dim data(,) As String = Nothing
        Dim failed As Boolean
        ' Elul's line, then three of the thirty day lines.
        SaveUnicodeTextFile(file, "אלול" & vbCrLf & "a" & vbTab & "b" & vbCrLf & "c" & vbCrLf & "d")
        ' With three day lines instead of thirty, failed is set, but data still holds what was
        ' read. The "a<tab>b" line is row 1, with its second field at index 0 and its first at
        ' index 1.
        ReadDataFileTabDelimited(file, data, failed)
        Assert.True(failed)
        Assert.Equal({"b", "a"}, {data(1, 0), data(1, 1)})
        SaveUnicodeTextFile(file, "אלול" & vbCrLf & String.Join(vbCrLf, Enumerable.Repeat("x", 30)))
        ' failed is still True from the first call, so this assertion also shows that each call
        ' clears it.
        ReadDataFileTabDelimited(file, data, failed)
        Assert.False(failed)
    End Sub

    <Fact>
    Public Sub UnicodeTextFileAndFileNames()
        Dim file As String = System.IO.Path.Combine(Folder, "a.txt")
        ' The text is saved as one line, ended by CRLF.
        SaveUnicodeTextFile(file, "שלום" & vbCrLf & "עולם")
        ' Reading the file back returns the text with one CRLF added at its end.
        Assert.Equal("שלום" & vbCrLf & "עולם" & vbCrLf, OpenUnicodeTextFile(file))
        SaveUnicodeTextFile(System.IO.Path.Combine(Folder, "b.txt"), "")
        ' c.dat lets the FileList check below show that only the "txt" extension is listed.
        SaveUnicodeTextFile(System.IO.Path.Combine(Folder, "c.dat"), "")
        Assert.True(FileExist(file))
        Assert.False(FileExist(System.IO.Path.Combine(Folder, "d.txt")))
        Assert.Equal("a.txt", FileNameOnly(file))
        Assert.Equal("txt", Ext("a.txt"))
        Assert.Equal("", Ext("README"))

        ' The current directory is restored in Finally whatever FileList leaves behind, even if it
        ' throws, so later tests see the directory they expect.
        Dim here As String = System.IO.Directory.GetCurrentDirectory()
        Dim names(0) As String
        Try
            FileList(Folder, "txt", names)
        Finally
            System.IO.Directory.SetCurrentDirectory(here)
        End Try
        ' The listing order is not asserted, so the names are sorted before comparing. The array
        ' must end with exactly the two bare .txt names.
        Array.Sort(names)
        Assert.Equal({"a.txt", "b.txt"}, names)
    End Sub
End Class
