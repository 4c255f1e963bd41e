' Shared helpers that turn database field names into identifiers the generated C# and Visual Basic
' code can use, and that decide whether a field can be sorted on. The two name functions work the
' same way: the name is lowercased, checked against a fixed list of reserved words, and escaped in
' that language's own way when it matches. Escaping keeps the name's original casing.
' IsFieldSortable looks only at the field's OleDbType and never at its name.
Imports System.Data.OleDb

''' <summary>
''' Naming and type rules that the plugins' code writers share.
''' </summary>
Public Module LGUtilities

    ''' <summary>
    ''' The check ignores case because the name is lowercased first, so "Class" and "CLASS" match
    ''' just as "class" does. The list also holds contextual words such as "partial", "where",
    ''' "yield", "orderby" and "value", so those names are treated as reserved too.
    ''' </summary>
    Public Function IsCSKeyWord(ByVal keyword As String) As Boolean
        'Keywords reserved
        Dim tmpKeyword = LCase(keyword)
        ' Or, unlike OrElse, evaluates every comparison. The result is still True as soon as any
        ' one of them matches the lowercased name.
        If tmpKeyword = "abstract" Or tmpKeyword = "new" Or tmpKeyword = "event" Or tmpKeyword = "struct" Or _
            tmpKeyword = "as" Or tmpKeyword = "explicit" Or tmpKeyword = "null" Or tmpKeyword = "switch" Or _
            tmpKeyword = "base" Or tmpKeyword = "extern" Or tmpKeyword = "object" Or tmpKeyword = "this" Or _
            tmpKeyword = "bool" Or tmpKeyword = "false" Or tmpKeyword = "operator" Or tmpKeyword = "throw" Or _
            tmpKeyword = "break" Or tmpKeyword = "finally" Or tmpKeyword = "out" Or tmpKeyword = "true" Or _
            tmpKeyword = "byte" Or tmpKeyword = "fixed" Or tmpKeyword = "override" Or tmpKeyword = "try" Or _
            tmpKeyword = "case" Or tmpKeyword = "float" Or tmpKeyword = "params" Or tmpKeyword = "typeof" Or _
            tmpKeyword = "catch" Or tmpKeyword = "for" Or tmpKeyword = "private" Or tmpKeyword = "uint" Or _
            tmpKeyword = "char" Or tmpKeyword = "foreach" Or tmpKeyword = "protected" Or tmpKeyword = "ulong" Or _
            tmpKeyword = "checked" Or tmpKeyword = "goto" Or tmpKeyword = "public" Or tmpKeyword = "unchecked" Or _
            tmpKeyword = "class" Or tmpKeyword = "if" Or tmpKeyword = "readonly" Or tmpKeyword = "unsafe" Or _
            tmpKeyword = "const" Or tmpKeyword = "implicit" Or tmpKeyword = "ref" Or tmpKeyword = "ushort" Or _
            tmpKeyword = "continue" Or tmpKeyword = "in" Or tmpKeyword = "return" Or tmpKeyword = "using" Or _
            tmpKeyword = "int" Or tmpKeyword = "decimal" Or tmpKeyword = "sbyte" Or tmpKeyword = "virtual" Or _
            tmpKeyword = "default" Or tmpKeyword = "interface" Or tmpKeyword = "sealed" Or tmpKeyword = "volatile" Or _
            tmpKeyword = "delegate" Or tmpKeyword = "internal" Or tmpKeyword = "short" Or tmpKeyword = "void" Or _
            tmpKeyword = "do" Or tmpKeyword = "is" Or tmpKeyword = "sizeof" Or tmpKeyword = "while" Or _
            tmpKeyword = "double" Or tmpKeyword = "lock" Or tmpKeyword = "stackalloc" Or tmpKeyword = "else" Or _
            tmpKeyword = "long" Or tmpKeyword = "static" Or tmpKeyword = "enum" Or tmpKeyword = "namespace" Or _
            tmpKeyword = "string" Or tmpKeyword = "partial" Or tmpKeyword = "where" Or tmpKeyword = "yield" Or _
            tmpKeyword = "orderby" Or tmpKeyword = "value" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' A C# keyword gets the verbatim prefix, so "class" becomes "@class"; any other name, "m_" plus a
    ''' field name among them, comes back unchanged.
    ''' </summary>
    Public Function SafeCSName(ByVal name As String) As String
        ' The casing of the input survives after the prefix. For example, "Value" lowercases to
        ' "value", which is in the list, so the result is "@Value". A name such as "Values"
        ' matches no entry and comes back as it was.
        If IsCSKeyWord(name) Then Return "@" & name
        Return name
    End Function

    ''' <summary>
    ''' Every entry must stay lowercase, because SafeVBName lowercases the name before searching and
    ''' Array.IndexOf compares exactly; an entry with a capital letter could never match. The list
    ''' also keeps words such as "gosub", "variant", "wend" and "endif", so those names are
    ''' bracketed as well.
    ''' </summary>
    Private ReadOnly VBKeyWords() As String = {"addhandler", "addressof", "alias", "and", "andalso", "as", "boolean", "byref", "byte", "byval", "call", "case", "catch", "cbool", "cbyte", "cchar", "cdate", "cdbl", "cdec", "char", "cint", "class", "clng", "cobj", "const", "continue", "csbyte", "cshort", "csng", "cstr", "ctype", "cuint", "culng", "cushort", "date", "decimal", "declare", "default", "delegate", "dim", "directcast", "do", "double", "each", "else", "elseif", "end", "endif", "enum", "erase", "error", "event", "exit", "false", "finally", "for", "friend", "function", "get", "gettype", "getxmlnamespace", "global", "gosub", "goto", "handles", "if", "implements", "imports", "in", "inherits", "integer", "interface", "is", "isnot", "let", "lib", "like", "long", "loop", "me", "mod", "module", "mustinherit", "mustoverride", "mybase", "myclass", "namespace", "narrowing", "new", "next", "not", "nothing", "notinheritable", "notoverridable", "object", "of", "on", "operator", "option", "optional", "or", "orelse", "overloads", "overridable", "overrides", "paramarray", "partial", "private", "property", "protected", "public", "raiseevent", "readonly", "redim", "rem", "removehandler", "resume", "return", "sbyte", "select", "set", "shadows", "shared", "short", "single", "static", "step", "stop", "string", "structure", "sub", "synclock", "then", "throw", "to", "true", "try", "trycast", "typeof", "uinteger", "ulong", "ushort", "using", "variant", "wend", "when", "while", "widening", "with", "withevents", "writeonly", "xor"}

    ''' <summary>
    ''' A Visual Basic reserved word, in any case, is bracketed, so "Get" becomes "[Get]"; any other
    ''' name comes back unchanged.
    ''' </summary>
    Public Function SafeVBName(ByVal name As String) As String
        ' Array.IndexOf scans the array from the start and returns -1 when nothing matches, so any
        ' index of zero or more means a reserved word. The brackets wrap the name as given, so
        ' "END" becomes "[END]".
        If Array.IndexOf(VBKeyWords, LCase(name)) >= 0 Then Return "[" & name & "]"
        Return name
    End Function

    ''' <summary>
    ''' False for the types whose generated property (a byte array or Object) has no CompareTo, so
    ''' the collection classes write no sort members for them.
    ''' </summary>
    Public Function IsFieldSortable(ByVal field As LGField) As Boolean
        ' Only the OleDbType decides the answer; the field's name and other settings play no part.
        Select Case field.FieldType
            ' These five types are the only ones rejected. Every other OleDbType, including dates,
            ' numbers and text, falls through to True.
            Case OleDbType.Binary, OleDbType.VarBinary, OleDbType.LongVarBinary, OleDbType.Variant, OleDbType.IUnknown
                Return False
        End Select
        Return True
    End Function

End Module
