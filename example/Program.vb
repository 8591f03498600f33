''' <summary>
''' The host's part: opens a database through the SAF server stand-in (stubs/), makes the package's
''' objects by ProgId and runs commands, one a line, from a script or standard input.
''' </summary>
Module Program

    ''' <summary>
    ''' Returns 2 when no database file is given and 0 otherwise. A failing command does not change
    ''' the exit code: its message is printed and the next line is still read.
    ''' </summary>
    Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.Error.WriteLine("usage: dotnet run --project example -- <database file> [script file]")
            Return 2
        End If
        Using server As New SAFServer(args(0)), input As TextReader = If(args.Length > 1, New StreamReader(args(1)), Console.In)
            ' Every ISAFObject class that carries a ProgId in the assembly holding FRRole becomes
            ' known to CreateObject. Classes elsewhere cannot be opened.
            server.Register(GetType(FRRole).Assembly)
            ' The current object, which Run replaces on "open" through its ByRef parameter. Until
            ' a successful "open", any other object command fails on Nothing, and the error is
            ' printed.
            Dim obj As ISAFObject = Nothing
            Dim line As String = input.ReadLine()
            Do While line IsNot Nothing
                ' Blank lines are skipped without echo. Each other line is echoed with "> " so
                ' that its output follows the command that made it.
                If line.Trim() <> "" Then
                    Console.WriteLine("> " & line)
                    Try
                        Print(Run(server, obj, line.Trim()), "")
                    Catch ex As Exception
                        Console.WriteLine("error: " & ex.Message)
                    End Try
                End If
                line = input.ReadLine()
            Loop
        End Using
        Return 0
    End Function

    ''' <summary>
    ''' One command on the current object; gives what there is to print.
    ''' </summary>
    Function Run(ByVal server As SAFServer, ByRef obj As ISAFObject, ByVal line As String) As Object
        ' Splitting with a count of 2 keeps everything after the first space in one piece. For
        ' example, "set Name Ann Lee" gives the command "set" and the rest "Name Ann Lee".
        Dim words As String() = line.Split(" "c, 2)
        Dim rest As String = If(words.Length > 1, words(1), "")
        ' A fresh params tree for every command; only "struc" and "exec" put values into it.
        Dim params As ISAFParams = server.newISAFParams()
        Select Case words(0).ToLowerInvariant()
            Case "open"
                obj = server.CreateObject(rest)
                ' A failed "open" still replaces the current object with Nothing, so the earlier
                ' object is lost.
                Return If(obj Is Nothing, "no such object", obj.SAFType)
            Case "struc"
                ParamsValue(params, "Action") = rest
                Return obj.Execute("UpdateTableStruc", params)
            Case "init" : Return obj.Init()
            Case "requery" : Return obj.Requery()
            Case "first" : Return obj.FirstRec()
            Case "next" : Return obj.NextRec()
            Case "prev" : Return obj.PrevRec()
            Case "last" : Return obj.LastRec()
            Case "count" : Return obj.Count
            Case "addnew" : Return obj.AddNew()
            Case "update" : Return obj.Update()
            Case "cancel" : Return obj.CancelUpdate()
            Case "delete" : Return obj.Delete()
            Case "valid" : Return obj.IsValid & " " & CStr(obj.Attributes(ISAFObjectAttributeEnum.OAErrorDescription))
            Case "set"
                ' "set Name Ann Lee" writes "Ann Lee" to Name. "set Name" alone writes an empty
                ' string.
                Dim pair As String() = rest.Split(" "c, 2)
                obj.Field(pair(0)) = If(pair.Length > 1, pair(1), "")
                Return Nothing
            Case "get" : Return obj.Field(rest)
            Case "filter" : obj.Filter = rest : Return Nothing
            Case "order" : obj.Order = rest : Return Nothing
            Case "find" : Return obj.Find(rest)
            Case "exec"
                ' Each word after the action name is split at its first "=". For example, "exec
                ' Calc Size=3 Expr=a=b" passes Size as "3" and Expr as "a=b". A word without "="
                ' is used whole as both key and value, since IndexOf gives -1.
                Dim parts As String() = rest.Split(" "c, StringSplitOptions.RemoveEmptyEntries)
                For Each pair As String In parts.Skip(1)
                    ParamsValue(params, pair.Split("="c)(0)) = pair.Substring(pair.IndexOf("="c) + 1)
                Next
                Return obj.Execute(parts(0), params)
            ' The attribute name is matched without regard to case. An unknown name throws, and
            ' the message is printed as an error.
            Case "attr" : Return obj.Attributes([Enum].Parse(Of ISAFObjectAttributeEnum)(rest, True))
            Case "option"
                ' The value, the third part, may hold spaces. With fewer than three words,
                ' indexing fails and the error is printed.
                Dim parts As String() = rest.Split(" "c, 3)
                server.SetOption(parts(0), parts(1), parts(2))
                Return Nothing
            Case "rows"
                ' GetRows gives a (field, row) array and moves the current row past the rows it
                ' read. Here it is turned into one " | "-joined string per row, so Print takes the
                ' String() branch.
                Dim rows As Object(,) = CType(obj.GetRows(), Object(,))
                Return Enumerable.Range(0, rows.GetLength(1)).Select(
                    Function(r) String.Join(" | ", Enumerable.Range(0, rows.GetLength(0)).Select(Function(f) Convert.ToString(rows(f, r))))).ToArray()
            Case Else
                Throw New ArgumentException("unknown command " & words(0))
        End Select
    End Function

    ''' <summary>
    ''' Prints a value; a params tree as path = value lines, and an array a row to a line.
    ''' </summary>
    Sub Print(ByVal value As Object, ByVal path As String)
        ' Recurses with the path joined by "/". For example, a child "A" holding a child "B" with
        ' value 1 prints "A/B = 1". The root's own value prints with an empty path, as " = value".
        If TypeOf value Is SAFParams Then
            Dim tree As SAFParams = CType(value, SAFParams)
            If tree.ParamsValue() IsNot Nothing Then Console.WriteLine(path & " = " & Convert.ToString(tree.ParamsValue()))
            For Each key As String In tree.Keys
                Print(tree.Item(key), If(path = "", key, path & "/" & key))
            Next
        ElseIf TypeOf value Is Object(,) Then
            Dim table As Object(,) = CType(value, Object(,))
            ' Here the first dimension is taken as rows, the reverse of how "rows" reads GetRows.
            For r As Integer = 0 To table.GetLength(0) - 1
                Console.WriteLine(String.Join(" | ", Enumerable.Range(0, table.GetLength(1)).Select(Function(c) Convert.ToString(table(r, c)))))
            Next
        ElseIf TypeOf value Is String() Then
            Console.WriteLine(String.Join(Environment.NewLine, CType(value, String())))
        ElseIf value IsNot Nothing Then
            ' Nothing prints no line, so commands such as set, filter and order show only their
            ' echo.
            Console.WriteLine(Convert.ToString(value))
        End If
    End Sub

End Module
