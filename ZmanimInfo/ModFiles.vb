' Converts DataTables to and from a tab-delimited text form, reads and writes that text as files,
' and offers small file helpers. Saving runs SaveSimpleDataTable, then ConvertDataTableToString,
' then SaveUnicodeTextFile. Opening runs OpenSimpleDataTable, then OpenUnicodeTextFile, then
' ConvertTextToDataTable. The text has a "<Table Name:>" line, a column-name line, a type-name
' line, then one line per row, with "^^" for an empty string and "$$" for a line break. Errors are
' reported in message boxes only when ShowMsgBox is set.
Imports System.Data
Public Module ModFiles

    Dim P As String = "٠١٢٣٤٥٦٧٨٩"
    Public Function ConvertSimpleTextToDataTable(ByVal AllText As String) As DataTable
        Dim DT As New DataTable
        Dim t As Short, W As Short
        Dim MyRows(), ColStr() As String
        MyRows = Split(AllText, vbCrLf)
        DT.TableName = "None"
        ColStr = Split(MyRows(0), vbTab)
        For t = 0 To ColStr.Length - 1
            If t > 0 Then
                If ColStr(t) = ColStr(t - 1) Then
                    ColStr(t) = ColStr(t) & "A"
                End If
            End If
            Dim ColumeDataType As Type = System.Type.GetType("System.String")
            DT.Columns.Add(ColStr(t), ColumeDataType)
        Next

        Dim MyValueArr() As String
        For t = 1 To MyRows.Length - 1
            MyValueArr = Split(MyRows(t), vbTab)
            ' The first line with fewer fields than there are columns ends the read, such as the
            ' empty line after the final CRLF. Fields beyond the last column are ignored.
            If UBound(MyValueArr) < UBound(ColStr) Then Exit For

            Dim DR As DataRow = DT.NewRow()
            For W = 0 To UBound(ColStr)
                Dim StrType As String = DT.Columns(W).DataType.ToString
                DR(W) = MyValueArr(W)
            Next
            DT.Rows.Add(DR)
        Next
        Return DT

    End Function
    Public Function ConvertTextToDataTable(ByVal AllText As String) As DataTable
        Dim DT As New DataTable
        Dim I As Short, W As Short
        Dim MyRows(), ColStr(), ColType() As String
        MyRows = Split(AllText, vbCrLf)
        ColStr = Split(MyRows(0), vbTab)
        ColType = Split(MyRows(1), vbTab)
        If ColStr.Length = ColType.Length And 0 Then
            AllText = "<Table Name:> blablabla" & vbCrLf & AllText
            MyRows = Split(AllText, vbCrLf)
        End If
        Dim TableName As String = MyRows(0).Replace("<Table Name:>", "")
        DT.TableName = TableName
        ColStr = Split(MyRows(1), vbTab)
        ColType = Split(MyRows(2), vbTab)
        For I = 0 To UBound(ColStr)
            If I > 0 Then
                If ColStr(I) = ColStr(I - 1) Then
                    ColStr(I) = ColStr(I) & "A"
                End If
            End If
            Dim ColumeDataType As Type = System.Type.GetType("System.String")
            Try
                ColumeDataType = System.Type.GetType("System." & ColType(I))
            Catch ex As Exception
                ColumeDataType = System.Type.GetType("System.String")
            End Try
            ' Type.GetType returns Nothing for a name it can't resolve, so "Int16" becomes
            ' System.Int16 and an unknown name falls back to String.
            If (ColumeDataType Is Nothing) Then
                ColumeDataType = System.Type.GetType("System.String")
            End If

            DT.Columns.Add(ColStr(I), ColumeDataType)

        Next
        Dim MyValueArr() As String
        For I = 3 To UBound(MyRows)
            MyValueArr = Split(MyRows(I), vbTab)

            If UBound(MyValueArr) < UBound(ColStr) Then Exit For

            Dim DR As DataRow = DT.NewRow()
            For W = 0 To UBound(ColStr)
                Dim StrType As String = DT.Columns(W).DataType.ToString
                ' An empty field becomes False in a Boolean column and 0 in an Int16 column. In
                ' any other column it is left unset, so it stays DBNull.
                If MyValueArr(W).ToString = "" Then
                    Select Case StrType
                        Case "System.Boolean"
                            MyValueArr(W) = "False"
                            DR(W) = CBool(MyValueArr(W))
                        Case "System.Int16"
                            MyValueArr(W) = "0"
                            DR(W) = 0
                    End Select
                Else
                    ' These steps undo the writer's escapes: "^^" becomes an empty string and each
                    ' "$$" becomes CRLF. The text is then assigned to the typed column.
                    If MyValueArr(W) = "^^" Then MyValueArr(W) = ""
                    MyValueArr(W) = MyValueArr(W).Replace("$$", vbCrLf)
                    DR(W) = MyValueArr(W)
                End If
            Next W
            DT.Rows.Add(DR)
        Next
        Return DT

    End Function
    ''' <summary>
    ''' Writes the format that ConvertTextToDataTable reads, taking column types from Type.Name.
    ''' Each row is preceded by CRLF, so the result has no trailing line break.
    ''' </summary>
    Public Function ConvertDataTableToString(ByVal DT As DataTable) As String
        Dim Allines As String = "<Table Name:>" & DT.TableName & vbCrLf
        Dim t As Short, W As Short
        Dim RowText As String = ""
        Dim FirstLine As String = ""
        Dim ColType As String = ""
        For t = 0 To DT.Columns.Count - 1
            FirstLine = FirstLine & DT.Columns(t).ColumnName
            Dim DataTypeText As String = DT.Columns(t).DataType.Name
            ColType = ColType & DataTypeText

            If t < (DT.Columns.Count - 1) Then
                FirstLine = FirstLine & vbTab
                ColType = ColType & vbTab
            End If
        Next
        Allines = Allines & FirstLine & vbCrLf & ColType
        For t = 0 To DT.Rows.Count - 1
            ' This parses as (RowState = Deleted) = False, so only rows that are not deleted are
            ' written.
            If DT.Rows(t).RowState = DataRowState.Deleted = False Then
                RowText = ""
                Allines = Allines & vbCrLf
                For W = 0 To DT.Columns.Count - 1
                    Dim readystr As String = DT.Rows(t).Item(W).ToString
                    readystr = readystr.Replace(vbCrLf, "$$")
                    ' An empty string is written as "^^"; DBNull stays an empty field.
                    If readystr = "" And TypeOf DT.Rows(t).Item(W) Is String Then readystr = "^^"
                    RowText = RowText & readystr
                    If W < (DT.Columns.Count - 1) Then
                        RowText = RowText & vbTab
                    End If
                Next
                Allines = Allines & RowText
            End If
        Next
        Return Allines
    End Function
    Public Sub SaveSimpleDataTable(ByVal Filename As String, ByVal DT As DataTable)
        Dim AllText As String = ConvertDataTableToString(DT)
        SaveUnicodeTextFile(Filename, AllText)
    End Sub
    ''' <summary>
    ''' An empty file leaves DT untouched. Otherwise the old table is cleared for any other holder,
    ''' and DT is pointed at a newly built table.
    ''' </summary>
    Public Sub OpenSimpleDataTable(ByVal Filename As String, ByRef DT As DataTable)

        Dim AllText As String = OpenUnicodeTextFile(Filename)
        If AllText = "" Or AllText Is Nothing Then Exit Sub
        If Not DT Is Nothing Then DT.Clear()
        DT = ConvertTextToDataTable(AllText)
    End Sub
    ''' <summary>
    ''' DataArr is resized to 36 by 15. Row 0 and any unused columns stay Nothing. ErrorCase tells
    ''' the caller whether reading failed.
    ''' </summary>
    Public Sub ReadDataFileTabDelimited(ByVal FileName As String, ByRef DataArr(,) As String, ByRef ErrorCase As Boolean)
        ReDim DataArr(35, 14)
        On Error GoTo L0
        ErrorCase = False
        Dim FileText As String
        Dim J As Short
        FileText = OpenUnicodeTextFile(FileName)

        Dim Lines() As String
        Lines = Split(FileText, vbCrLf)
        Dim ArrText() As String
        Dim x As Short, i As Short, q() As String
        i = 0
        x = 0
        j = 0
        For i = 0 To 10
            If InStr(1, Lines(i), "אלול") > 0 Then Exit For
        Next i
        For x = 1 To 30
            ArrText = Split(Lines(x + i), vbTab)
            For j = 0 To UBound(ArrText)
                DataArr(x, j) = ArrText(UBound(ArrText) - j)
                On Error GoTo L0
            Next
        Next x

        Exit Sub
' Any failure comes here, leaving the cells filled so far, and sets ErrorCase.
L0:
        If ShowMsgBox Then MsgBox(Conversion.Str(Err.Number) & " " & Err.Description & vbCrLf & FileName, MsgBoxStyle.MsgBoxRight, "Read Data File Tab Delimited")
        ErrorCase = True
    End Sub
    Public Sub CopyFileToSelectDir(ByVal Filename As String, ByVal Dir As String)
        Dim f As New System.IO.FileInfo(Filename)
        ' Dir must end with a path separator because the file name is appended directly. The paths
        ' are compared as text.
        If Filename = Dir & f.Name Then Exit Sub 'The Source = Destination File
        If FileExist(Dir & f.Name) = False Then
            FileCopy(Filename, Dir & f.Name)
        Else
            ' An existing target is replaced only after the user agrees. Without ShowMsgBox it is
            ' never overwritten.
            If ShowMsgBox Then
                If MsgBox("File already exist . do you want to replace?", MsgBoxStyle.YesNo, f.Name) = MsgBoxResult.Yes Then
                    FileCopy(Filename, Dir & f.Name)
                End If
            End If
        End If
    End Sub
    Public Function FileExist(ByVal Filename As String) As Boolean
        FileExist = My.Computer.FileSystem.FileExists(Filename)
    End Function
    Public Function FileNameOnly(ByVal FileName As String) As String
        ' FileInfo rejects an empty path, so that case returns early.
        If FileName = "" Then Return ""
        Dim fn As New System.IO.FileInfo(FileName)
        Return fn.Name
    End Function
    Public Function OpenUnicodeTextFile(ByVal FileName As String) As String
        Dim StreamU As System.IO.FileStream
        Dim ReaderU As System.IO.StreamReader
        Dim FileText As String = ""
        ' Tries again for as long as the user answers Yes after a failure. Otherwise it returns
        ' what was read, which is "" after a failed open or read.
        Do
            Try
                StreamU = New System.IO.FileStream(FileName, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.Read)
                ReaderU = New System.IO.StreamReader(StreamU)
                FileText = ReaderU.ReadToEnd()
                ReaderU.Close()
                ReaderU = Nothing
                StreamU = Nothing
            Catch ex As Exception
                ' Releases the file, so that a retry or a later call can open it.
                If StreamU IsNot Nothing Then StreamU.Close()
                If ShowMsgBox AndAlso MsgBox(ex.Message & vbCrLf & FileName & vbCrLf & "Try again?", MsgBoxStyle.YesNo, Nothing) = MsgBoxResult.Yes Then
                    Continue Do
                End If
            End Try
            Exit Do
        Loop
        Return FileText


    End Function
    Public Sub SaveUnicodeTextFile(ByVal FileName As String, ByVal Str As String)
        Dim StreamU As System.IO.FileStream
        Dim WriterU As System.IO.StreamWriter
        Do
            Try
                ' Create truncates an existing file. A final CRLF is added (on every platform), which
                ' the table readers skip as a short line when there are two or more columns.
                StreamU = New System.IO.FileStream(FileName, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                WriterU = New System.IO.StreamWriter(StreamU)
                WriterU.Write(Str & vbCrLf)
                WriterU.Close()
                WriterU = Nothing
                StreamU = Nothing
                Exit Do
            Catch ex As Exception
                ' Releases the file, so that a retry or a later call can open it.
                If StreamU IsNot Nothing Then StreamU.Close()
                If ShowMsgBox AndAlso MsgBox(ex.Message & vbCrLf & "SaveUnicodeTextFile" & vbCrLf & FileName & vbCrLf & "Try again?", MsgBoxStyle.YesNo, Nothing) = MsgBoxResult.Yes Then
                    Continue Do
                End If
            End Try
            Exit Do
        Loop

    End Sub
    Public Sub FileList(ByVal Path As String, ByVal Ext As String, ByRef B() As String)
        Dim Scan As Short
        ' Changes the process's current directory as a side effect. B needs at least one element
        ' on entry, and B(0) is "" when nothing matches. With a.txt and b.txt present, B becomes
        ' {"a.txt","b.txt"}.
        ChDir(Path)
        Dim X As String = ""
        X = Dir("*." & Ext)
        B(0) = X
        Do Until X = ""
            X = Dir()
            If X = Nothing Then Exit Do
            Scan = Scan + 1
            ReDim Preserve B(Scan)
            B(Scan) = X
        Loop
    End Sub
    Public Function Ext(ByVal FileName As String) As String
        Ext = ""
        ' Splits at the first dot, so "data.tab.txt" gives "tab.txt" and a name with no dot gives
        ' "".
        Dim i As Short = InStr(FileName, ".")
        If i > 0 Then Return Mid(FileName, i + 1)
    End Function
End Module
