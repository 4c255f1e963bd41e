' Part of the SQL Server stand-in (see Program.vb): reads the T-SQL schema script - CREATE TABLE,
' CREATE VIEW, ALTER TABLE ... ADD constraints and sp_addextendedproperty - into tables, columns,
' keys and column descriptions. Everything else in the script is skipped and named on the console.

Public Class SqlColumn
    Public Name As String
    ''' <summary>
    ''' A view column whose expression names no column of its source keeps this type, where SQL
    ''' Server derives the type from the expression.
    ''' </summary>
    Public TypeName As String = "sql_variant"
    Public TypeArgs As New List(Of String)
    Public IsIdentity As Boolean
    Public IsComputed As Boolean
End Class

Public Class SqlForeignKey
    Public Column As String
    Public RefTable As String
    Public RefColumn As String
End Class

Public Class SqlTable
    Public Name As String
    Public IsView As Boolean
    Public Columns As New List(Of SqlColumn)
    Public PrimaryKey As New List(Of String)
    Public ForeignKeys As New List(Of SqlForeignKey)

    Public Function FindColumn(ByVal name As String) As SqlColumn
        Return Columns.Find(Function(c) SameName(c.Name, name))
    End Function
End Class

Public Class Token
    Public Text As String
    ''' <summary>W word, I bracketed or quoted identifier, S string, N number, P punctuation.</summary>
    Public Kind As Char

    Public Function IsWord(ByVal ParamArray words() As String) As Boolean
        Return Kind = "W"c AndAlso words.Any(Function(w) SameName(w, Text))
    End Function

    Public Function IsName() As Boolean
        Return Kind = "W"c OrElse Kind = "I"c
    End Function

    Public Function Is_(ByVal symbol As String) As Boolean
        Return Kind = "P"c AndAlso Text = symbol
    End Function
End Class

Public Module Names
    Public Function SameName(ByVal a As String, ByVal b As String) As Boolean
        Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>Reads from the opening quote at i past its closing one; a doubled closing quote stands for itself.</summary>
    Private Function ReadQuoted(ByVal sql As String, ByRef i As Integer, ByVal close As Char) As String
        Dim sb As New StringBuilder()
        i += 1
        While i < sql.Length
            If sql(i) = close Then
                If i + 1 >= sql.Length OrElse sql(i + 1) <> close Then Exit While
                i += 1
            End If
            sb.Append(sql(i))
            i += 1
        End While
        i += 1
        Return sb.ToString()
    End Function

    ''' <summary>Splits T-SQL text into tokens, dropping comments and white space.</summary>
    Public Function Tokenize(ByVal sql As String) As List(Of Token)
        Dim tokens As New List(Of Token)
        Dim i As Integer = 0
        While i < sql.Length
            Dim c As Char = sql(i)
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                While i < sql.Length AndAlso sql(i) <> vbLf
                    i += 1
                End While
            ElseIf c = "/"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "*"c Then
                Dim e As Integer = sql.IndexOf("*/", i + 2)
                i = If(e < 0, sql.Length, e + 2)
            ElseIf c = "["c OrElse c = """"c Then
                tokens.Add(New Token With {.Text = ReadQuoted(sql, i, If(c = "["c, "]"c, """"c)), .Kind = "I"c})
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                tokens.Add(New Token With {.Text = ReadQuoted(sql, i, "'"c), .Kind = "S"c})
            ElseIf Char.IsDigit(c) Then
                Dim s As Integer = i
                While i < sql.Length AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c)
                    i += 1
                End While
                tokens.Add(New Token With {.Text = sql.Substring(s, i - s), .Kind = "N"c})
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                Dim s As Integer = i
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse "_@#$".IndexOf(sql(i)) >= 0)
                    i += 1
                End While
                tokens.Add(New Token With {.Text = sql.Substring(s, i - s), .Kind = "W"c})
            Else
                tokens.Add(New Token With {.Text = c.ToString(), .Kind = "P"c})
                i += 1
            End If
        End While
        Return tokens
    End Function
End Module

Public Class Schema
    Public Tables As New List(Of SqlTable)
    ''' <summary>MS_Description of each column, keyed by "table.column" in lower case.</summary>
    Public Descriptions As New Dictionary(Of String, String)

    Private t As List(Of Token)
    Private p As Integer

    Public Function FindTable(ByVal name As String) As SqlTable
        Return Tables.Find(Function(x) SameName(x.Name, name))
    End Function

    Public Shared Function Load(ByVal script As String) As Schema
        Dim s As New Schema()
        For Each batch As String In Regex.Split(script, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            s.t = Tokenize(batch)
            s.p = 0
            While s.p < s.t.Count
                s.Statement()
            End While
        Next
        Return s
    End Function

    Private Function Peek(Optional ByVal ahead As Integer = 0) As Token
        If p + ahead < t.Count Then Return t(p + ahead)
        Return New Token With {.Text = "", .Kind = "P"c}
    End Function

    Private Function NextToken() As Token
        Dim tk As Token = Peek()
        p += 1
        Return tk
    End Function

    ''' <summary>A name such as [dbo].[Orders] or Orders: the last part.</summary>
    Private Function QualifiedName() As String
        Dim name As String = NextToken().Text
        While Peek().Is_(".")
            p += 1
            name = NextToken().Text
        End While
        Return name
    End Function

    ''' <summary>The tokens up to the closing parenthesis of the one just read, split at top-level commas.</summary>
    Private Function ParenItems() As List(Of List(Of Token))
        Dim items As New List(Of List(Of Token)) From {New List(Of Token)}
        Dim depth As Integer = 1
        While p < t.Count
            Dim tk As Token = NextToken()
            If tk.Is_("(") Then depth += 1
            If tk.Is_(")") Then
                depth -= 1
                If depth = 0 Then Exit While
            End If
            If depth = 1 AndAlso tk.Is_(",") Then
                items.Add(New List(Of Token))
            Else
                items(items.Count - 1).Add(tk)
            End If
        End While
        Return items
    End Function

    Private Sub Statement()
        Dim start As Integer = p
        If Peek().IsWord("CREATE") AndAlso Peek(1).IsWord("TABLE") Then
            p += 2
            CreateTable()
        ElseIf Peek().IsWord("CREATE") AndAlso Peek(1).IsWord("VIEW") Then
            p += 2
            CreateView()
        ElseIf Peek().IsWord("ALTER") AndAlso Peek(1).IsWord("TABLE") Then
            p += 2
            Dim table As SqlTable = FindTable(QualifiedName())
            If Peek().IsWord("WITH") Then p += 2
            ' ADD followed by a column definition goes to TableConstraint, which keeps only
            ' PRIMARY and FOREIGN constraints, so a column added by ALTER TABLE is not recorded,
            ' unlike SQL Server.
            If table IsNot Nothing AndAlso Peek().IsWord("ADD") Then
                p += 1
                Dim item As New List(Of Token)
                While p < t.Count AndAlso Not Peek().Is_(";") AndAlso Not Peek().IsWord("ALTER", "CREATE", "EXEC", "EXECUTE")
                    item.Add(NextToken())
                End While
                TableConstraint(table, item)
            End If
        ElseIf Peek().IsWord("EXEC", "EXECUTE") AndAlso Peek(1).IsWord("sp_addextendedproperty") Then
            p += 2
            AddExtendedProperty()
        Else
            p += 1
            If Peek(-1).IsWord("CREATE", "ALTER", "EXEC", "EXECUTE", "INSERT", "UPDATE", "DELETE") Then
                Console.WriteLine("schema script: skipped " & Peek(-1).Text.ToUpper() & " " & Peek().Text)
            End If
        End If
    End Sub

    Private Sub CreateTable()
        Dim table As New SqlTable With {.Name = QualifiedName()}
        If Not NextToken().Is_("(") Then Exit Sub
        For Each item As List(Of Token) In ParenItems()
            If item.Count = 0 Then Continue For
            If item(0).IsWord("CONSTRAINT", "PRIMARY", "FOREIGN", "UNIQUE", "CHECK", "INDEX") Then
                TableConstraint(table, item)
            Else
                ColumnDefinition(table, item)
            End If
        Next
        Tables.Add(table)
    End Sub

    Private Sub ColumnDefinition(ByVal table As SqlTable, ByVal item As List(Of Token))
        Dim col As New SqlColumn With {.Name = item(0).Text}
        Dim i As Integer = 1
        If item.Count > 1 AndAlso item(1).IsWord("AS") Then
            ' A computed column takes the type of the first column its expression names.
            col.IsComputed = True
            For Each tk As Token In item.Skip(2)
                Dim source As SqlColumn = If(tk.IsName(), table.FindColumn(tk.Text), Nothing)
                If source IsNot Nothing Then
                    col.TypeName = source.TypeName
                    col.TypeArgs = source.TypeArgs
                    Exit For
                End If
            Next
            table.Columns.Add(col)
            Exit Sub
        End If
        While i + 1 < item.Count AndAlso item(i + 1).Is_(".")
            i += 2
        End While
        col.TypeName = item(i).Text.ToLowerInvariant()
        i += 1
        If i < item.Count AndAlso item(i).Is_("(") Then
            i += 1
            While i < item.Count AndAlso Not item(i).Is_(")")
                If Not item(i).Is_(",") Then col.TypeArgs.Add(item(i).Text.ToLowerInvariant())
                i += 1
            End While
            i += 1
        End If
        While i < item.Count
            If item(i).IsWord("IDENTITY") Then col.IsIdentity = True
            If item(i).IsWord("PRIMARY") Then table.PrimaryKey.Add(col.Name)
            If item(i).IsWord("REFERENCES") AndAlso i + 1 < item.Count Then
                Dim fk As New SqlForeignKey With {.Column = col.Name}
                Dim j As Integer = i + 1
                fk.RefTable = item(j).Text
                While j + 2 < item.Count AndAlso item(j + 1).Is_(".")
                    j += 2
                    fk.RefTable = item(j).Text
                End While
                If j + 2 < item.Count AndAlso item(j + 1).Is_("(") Then fk.RefColumn = item(j + 2).Text
                table.ForeignKeys.Add(fk)
            End If
            i += 1
        End While
        table.Columns.Add(col)
    End Sub

    Private Shared Function NamesInParens(ByVal item As List(Of Token), ByVal start As Integer) As List(Of String)
        Dim names As New List(Of String)
        Dim i As Integer = item.FindIndex(start, Function(x) x.Is_("("))
        If i < 0 Then Return names
        i += 1
        While i < item.Count AndAlso Not item(i).Is_(")")
            If item(i).IsName() AndAlso Not item(i).IsWord("ASC", "DESC") Then names.Add(item(i).Text)
            i += 1
        End While
        Return names
    End Function

    Private Sub TableConstraint(ByVal table As SqlTable, ByVal item As List(Of Token))
        Dim i As Integer = If(item.Count > 0 AndAlso item(0).IsWord("CONSTRAINT"), 2, 0)
        If i >= item.Count Then Exit Sub
        If item(i).IsWord("PRIMARY") Then
            table.PrimaryKey.AddRange(NamesInParens(item, i))
        ElseIf item(i).IsWord("FOREIGN") Then
            Dim cols As List(Of String) = NamesInParens(item, i)
            Dim r As Integer = item.FindIndex(i, Function(x) x.IsWord("REFERENCES"))
            If r < 0 Then Exit Sub
            Dim refTable As String = item(r + 1).Text
            Dim j As Integer = r + 1
            While j + 2 < item.Count AndAlso item(j + 1).Is_(".")
                j += 2
                refTable = item(j).Text
            End While
            Dim refCols As List(Of String) = NamesInParens(item, j)
            For k As Integer = 0 To cols.Count - 1
                table.ForeignKeys.Add(New SqlForeignKey With {.Column = cols(k), .RefTable = refTable, .RefColumn = If(k < refCols.Count, refCols(k), Nothing)})
            Next
        End If
    End Sub

    Private Sub CreateView()
        Dim view As New SqlTable With {.Name = QualifiedName(), .IsView = True}
        While p < t.Count AndAlso Not Peek().IsWord("SELECT")
            p += 1
        End While
        p += 1
        If Peek().IsWord("DISTINCT") Then p += 1
        Dim items As New List(Of List(Of Token)) From {New List(Of Token)}
        Dim depth As Integer = 0
        While p < t.Count AndAlso Not (depth = 0 AndAlso Peek().IsWord("FROM"))
            Dim tk As Token = NextToken()
            If tk.Is_("(") Then depth += 1
            If tk.Is_(")") Then depth -= 1
            If depth = 0 AndAlso tk.Is_(",") Then items.Add(New List(Of Token)) Else items(items.Count - 1).Add(tk)
        End While
        p += 1
        ' Only the first name after FROM is resolved, so a column taken from a joined table finds
        ' no source and stays sql_variant, where SQL Server types it from that table.
        Dim source As SqlTable = If(p < t.Count, FindTable(QualifiedName()), Nothing)
        For Each item As List(Of Token) In items
            If item.Count = 0 Then Continue For
            If item(item.Count - 1).Is_("*") Then
                If source IsNot Nothing Then view.Columns.AddRange(source.Columns)
                Continue For
            End If
            ' The column named first supplies the type; an alias (last name, after AS or not) the name.
            ' A plain column reference keeps the column's identity, an expression does not.
            Dim from As SqlColumn = Nothing
            For Each tk As Token In item
                If from Is Nothing AndAlso source IsNot Nothing AndAlso tk.IsName() Then from = source.FindColumn(tk.Text)
            Next
            Dim name As String = item(item.Count - 1).Text
            Dim col As New SqlColumn With {.Name = name}
            If from IsNot Nothing Then
                col.TypeName = from.TypeName
                col.TypeArgs = from.TypeArgs
                col.IsIdentity = from.IsIdentity AndAlso item.All(Function(tk) tk.Kind <> "P"c OrElse tk.Is_("."))
                col.IsComputed = from.IsComputed
            End If
            view.Columns.Add(col)
        Next
        Tables.Add(view)
    End Sub

    Private Sub AddExtendedProperty()
        Dim args As New List(Of String)
        Dim named As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        While p < t.Count AndAlso Not Peek().IsWord("EXEC", "EXECUTE", "CREATE", "ALTER") AndAlso Not Peek().Is_(";")
            Dim tk As Token = NextToken()
            If tk.Kind = "W"c AndAlso tk.Text.StartsWith("@") AndAlso Peek().Is_("=") Then
                p += 1
                named(tk.Text) = NextToken().Text
            ElseIf Not tk.Is_(",") Then
                args.Add(tk.Text)
            End If
        End While
        Dim names() As String = {"@name", "@value", "@level0type", "@level0name", "@level1type", "@level1name", "@level2type", "@level2name"}
        For i As Integer = 0 To Math.Min(args.Count, names.Length) - 1
            named(names(i)) = args(i)
        Next
        Dim v As String = Nothing
        If named.TryGetValue("@name", v) AndAlso SameName(v, "MS_Description") AndAlso named.ContainsKey("@level1name") AndAlso named.ContainsKey("@level2name") AndAlso named.ContainsKey("@value") Then
            ' Descriptions are keyed by table and column only: the schema and level types are
            ' ignored, and a property without @level2name, such as one on a table itself, is not
            ' stored, unlike SQL Server, which keeps a property for each object.
            Descriptions((named("@level1name") & "." & named("@level2name")).ToLowerInvariant()) = named("@value")
        End If
    End Sub

End Class
