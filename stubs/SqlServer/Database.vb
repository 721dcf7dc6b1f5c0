' Stand-in for SQL Server's storage and statement engine: one database held in memory. It runs
' the statement forms that Bascule10xUpdate sends, comparing names without case as SQL Server
' does, and answers anything else with an error.

''' <summary>A statement that failed; the server sends it to the client as an ERROR token.</summary>
Public Class SqlError
    Inherits Exception
    Public ReadOnly Number As Integer

    Public Sub New(ByVal Number As Integer, ByVal Message As String)
        MyBase.New(Message)
        Me.Number = Number
    End Sub
End Class

Public Class Column
    Public Name As String
    ''' <summary>The declared type, lower case without brackets, for example "nvarchar(50)".</summary>
    Public Type As String
    Public Nullable As Boolean = True
    Public Identity As Boolean

    Public ReadOnly Property BaseType() As String
        Get
            Return Type.Split("("c)(0).Trim
        End Get
    End Property
End Class

Public Class Table
    Public ReadOnly Columns As New List(Of Column)
    Public ReadOnly Rows As New List(Of Dictionary(Of String, Object))
    Public NextIdentity As Integer = 1

    Public Function Find(ByVal Name As String) As Column
        Return Columns.Find(Function(c) String.Equals(c.Name, Name, StringComparison.OrdinalIgnoreCase))
    End Function
End Class

''' <summary>What a statement gives back: columns and rows for a SELECT, else only a row count.</summary>
Public Class Result
    Public Columns As List(Of Column)
    Public Rows As List(Of Object())
    Public Count As Integer
End Class

Public Class Database
    ''' <summary>
    ''' Keys are names with only brackets removed, so dbo.Bascule and Bascule are different tables
    ''' here, whereas SQL Server resolves an unqualified name through the default schema.
    ''' </summary>
    Public ReadOnly Tables As New Dictionary(Of String, Table)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>Stored procedures by name ("Com.spBasculeSave"), each with its CREATE text.</summary>
    Public ReadOnly Procedures As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Private Const NamePattern As String = "(\[?[\w]+\]?(?:\.\[?\w+\]?)?)"
    Private Const LiteralPattern As String = "^(?:null|-?\d+(?:\.\d+)?|N?'(?:[^']|'')*')$"

    ''' <summary>Runs a script of statements separated by GO lines.</summary>
    Public Sub RunScript(ByVal Path As String)
        For Each Batch As String In Regex.Split(File.ReadAllText(Path), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            If Batch.Trim.Length > 0 Then Execute(Batch)
        Next
    End Sub

    Public Function Execute(ByVal Sql As String) As Result
        SyncLock Me
            Sql = Regex.Replace(Sql, "^\s*--.*$", "", RegexOptions.Multiline).Trim.TrimEnd(";"c).Trim
            Dim m As Match = Parse(Sql, "select\s+\*\s+from\s+NAME")
            If m.Success Then Return SelectAll(GetTable(m.Groups(1).Value))
            ' Only a WHERE of one column IS NULL is understood here, whereas SQL Server accepts
            ' any condition.
            m = Parse(Sql, "update\s+NAME\s+set\s+(.+?)(?:\s+where\s+(\S+)\s+is\s+null)?")
            If m.Success Then Return Update(GetTable(m.Groups(1).Value), m.Groups(2).Value, m.Groups(3).Value)
            m = Parse(Sql, "alter\s+table\s+NAME\s+alter\s+column\s+NAME\s+(.+?)(\s+not\s+null)?")
            If m.Success Then Return AlterColumn(GetTable(m.Groups(1).Value), Unquote(m.Groups(2).Value), m.Groups(3).Value, m.Groups(4).Success)
            m = Parse(Sql, "alter\s+table\s+NAME\s+add\s+(.+)")
            If m.Success Then Return AddColumns(GetTable(m.Groups(1).Value), m.Groups(2).Value)
            m = Parse(Sql, "create\s+table\s+NAME\s*\((.*)\)")
            If m.Success Then Return CreateTable(Unquote(m.Groups(1).Value), m.Groups(2).Value)
            m = Parse(Sql, "insert\s+into\s+NAME\s*\(([^)]*)\)\s*values\s*\((.*)\)")
            If m.Success Then Return Insert(GetTable(m.Groups(1).Value), m.Groups(2).Value, m.Groups(3).Value)
            ' The IF EXISTS condition is not evaluated: the procedure is removed if it is present,
            ' and nothing fails if it is absent.
            m = Parse(Sql, "if\s+exists\s*\(\s*select\s+\*\s+from\s+dbo\.sysobjects\s+where\s+.+\)\s*drop\s+procedure\s+NAME")
            If m.Success Then
                Procedures.Remove(Unquote(m.Groups(1).Value))
                Return New Result
            End If
            m = Parse(Sql, "create\s+procedure\s+NAME\s.*")
            If m.Success Then
                Dim Name As String = Unquote(m.Groups(1).Value)
                If Procedures.ContainsKey(Name) Then Throw New SqlError(2714, "There is already an object named '" + Name + "' in the database.")
                ' The text is stored without being parsed, and no EXEC form is run, so a procedure
                ' here can be created and dropped but never called.
                Procedures.Add(Name, Sql)
                Return New Result
            End If
            Throw New SqlError(102, "Incorrect syntax or a statement this server does not run: " + Sql)
        End SyncLock
    End Function

    Private Shared Function Parse(ByVal Sql As String, ByVal Pattern As String) As Match
        Return Regex.Match(Sql, "^" + Pattern.Replace("NAME", NamePattern) + "$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    End Function

    Private Shared Function Unquote(ByVal Name As String) As String
        Return Name.Replace("[", "").Replace("]", "").Trim
    End Function

    Private Function GetTable(ByVal Name As String) As Table
        Dim Found As Table = Nothing
        If Not Tables.TryGetValue(Unquote(Name), Found) Then Throw New SqlError(208, "Invalid object name '" + Unquote(Name) + "'.")
        Return Found
    End Function

    Private Shared Function GetColumn(ByVal T As Table, ByVal Name As String) As Column
        Dim Found As Column = T.Find(Unquote(Name))
        If Found Is Nothing Then Throw New SqlError(207, "Invalid column name '" + Unquote(Name) + "'.")
        Return Found
    End Function

    Private Function SelectAll(ByVal T As Table) As Result
        Dim Rows As New List(Of Object())
        For Each Row In T.Rows
            Rows.Add(T.Columns.ConvertAll(Function(c) Row(c.Name)).ToArray)
        Next
        Return New Result With {.Columns = New List(Of Column)(T.Columns), .Rows = Rows, .Count = Rows.Count}
    End Function

    Private Function Update(ByVal T As Table, ByVal Assignments As String, ByVal NullColumn As String) As Result
        Dim Targets As New List(Of KeyValuePair(Of Column, String))
        For Each Assignment As String In SplitTop(Assignments)
            Dim Parts() As String = Assignment.Split(New Char() {"="c}, 2)
            If Parts.Length < 2 Then Throw New SqlError(102, "Incorrect syntax near '" + Assignment + "'.")
            Targets.Add(New KeyValuePair(Of Column, String)(GetColumn(T, Parts(0)), Parts(1).Trim))
        Next
        Dim Where As Column = If(NullColumn.Length > 0, GetColumn(T, NullColumn), Nothing)
        Dim Rows = T.Rows.FindAll(Function(r) Where Is Nothing OrElse r(Where.Name) Is Nothing)
        ' Every value is worked out from the row as it was, then written, as SQL Server does.
        Dim NewValues As New List(Of Object())
        For Each Row In Rows
            NewValues.Add(Targets.ConvertAll(Function(Pair) Convert(Value(Pair.Value, T, Row), Pair.Key)).ToArray)
        Next
        For i As Integer = 0 To Rows.Count - 1
            For j As Integer = 0 To Targets.Count - 1
                Rows(i)(Targets(j).Key.Name) = NewValues(i)(j)
            Next
        Next
        Return New Result With {.Count = Rows.Count}
    End Function

    Private Function AlterColumn(ByVal T As Table, ByVal Name As String, ByVal Type As String, ByVal NotNull As Boolean) As Result
        Dim Target As Column = GetColumn(T, Name)
        Dim Changed As New Column With {.Name = Target.Name, .Type = TypeName(Type), .Nullable = Not NotNull, .Identity = Target.Identity}
        Dim Values = T.Rows.ConvertAll(Function(r) Convert(r(Target.Name), Changed))
        Target.Type = Changed.Type
        Target.Nullable = Changed.Nullable
        For i As Integer = 0 To T.Rows.Count - 1
            T.Rows(i)(Target.Name) = Values(i)
        Next
        Return New Result
    End Function

    Private Function AddColumns(ByVal T As Table, ByVal Definitions As String) As Result
        Dim Added As List(Of Column) = SplitTop(Definitions).ConvertAll(AddressOf Definition)
        For Each c As Column In Added
            If T.Find(c.Name) IsNot Nothing OrElse Added.FindAll(Function(o) String.Equals(o.Name, c.Name, StringComparison.OrdinalIgnoreCase)).Count > 1 Then
                Throw New SqlError(2705, "Column names in each table must be unique. Column name '" + c.Name + "' is specified more than once.")
            End If
        Next
        For Each c As Column In Added
            T.Columns.Add(c)
            For Each Row In T.Rows
                ' Existing rows get null even in a NOT NULL column, and any DEFAULT is ignored,
                ' whereas SQL Server applies the default and refuses a NOT NULL column without one
                ' on a table that has rows.
                Row(c.Name) = Nothing
            Next
        Next
        Return New Result
    End Function

    Private Function CreateTable(ByVal Name As String, ByVal Definitions As String) As Result
        If Tables.ContainsKey(Name) Then Throw New SqlError(2714, "There is already an object named '" + Name + "' in the database.")
        Dim Created As New Table
        Created.Columns.AddRange(SplitTop(Definitions).ConvertAll(AddressOf Definition))
        Tables.Add(Name, Created)
        Return New Result
    End Function

    Private Function Insert(ByVal T As Table, ByVal Names As String, ByVal Values As String) As Result
        Dim Targets As List(Of Column) = SplitTop(Names).ConvertAll(Function(n) GetColumn(T, n))
        Dim Given As List(Of String) = SplitTop(Values)
        ' Error 110 is raised whichever list is longer, whereas SQL Server uses 109 when the
        ' column list is the longer one.
        If Given.Count <> Targets.Count Then Throw New SqlError(110, "There are fewer columns in the INSERT statement than values specified in the VALUES clause.")
        Dim Row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For Each c As Column In T.Columns
            Row(c.Name) = Nothing
        Next
        For i As Integer = 0 To Targets.Count - 1
            Row(Targets(i).Name) = Convert(Value(Given(i), T, Nothing), Targets(i))
        Next
        For Each c As Column In T.Columns
            ' An identity column always gets NextIdentity, replacing any value the INSERT gave,
            ' whereas SQL Server refuses such a value unless IDENTITY_INSERT is on.
            If c.Identity Then Row(c.Name) = T.NextIdentity
            If Row(c.Name) Is Nothing AndAlso Not c.Nullable Then Throw New SqlError(515, "Cannot insert the value NULL into column '" + c.Name + "'.")
        Next
        T.NextIdentity += 1
        T.Rows.Add(Row)
        Return New Result With {.Count = 1}
    End Function

    ''' <summary>A column definition: name, type, and IDENTITY(1,1) or NOT NULL after them.</summary>
    Private Shared Function Definition(ByVal Text As String) As Column
        Dim m As Match = Regex.Match(Text.Trim, "^(\[?\w+\]?)\s+(\[?\w+\]?(?:\s*\(\s*\w+\s*\))?)(.*)$", RegexOptions.Singleline)
        If Not m.Success Then Throw New SqlError(102, "Incorrect syntax near '" + Text.Trim + "'.")
        Dim Rest As String = m.Groups(3).Value.ToLowerInvariant
        Dim Identity As Boolean = Rest.Contains("identity")
        Return New Column With {.Name = Unquote(m.Groups(1).Value), .Type = TypeName(m.Groups(2).Value), .Identity = Identity,
                                .Nullable = Not (Identity OrElse Regex.IsMatch(Rest, "not\s+null"))}
    End Function

    Private Shared Function TypeName(ByVal Text As String) As String
        Return Regex.Replace(Unquote(Text), "\s+", "").ToLowerInvariant
    End Function

    ''' <summary>A literal (null, a number, a quoted string) or the value of a column of the row.</summary>
    Private Shared Function Value(ByVal Expression As String, ByVal T As Table, ByVal Row As Dictionary(Of String, Object)) As Object
        Dim Text As String = Expression.Trim
        If Not Regex.IsMatch(Text, LiteralPattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline) Then
            If Row Is Nothing Then Throw New SqlError(128, "The name '" + Text + "' is not permitted in this context.")
            Return Row(GetColumn(T, Text).Name)
        End If
        If Text.ToLowerInvariant = "null" Then Return Nothing
        If Text.EndsWith("'") Then Return Text.Substring(Text.IndexOf("'"c) + 1, Text.Length - Text.IndexOf("'"c) - 2).Replace("''", "'")
        Return Decimal.Parse(Text, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Converts a value to the column's type, and refuses null in a NOT NULL column.</summary>
    Private Shared Function Convert(ByVal Given As Object, ByVal Target As Column) As Object
        If Given Is Nothing Then
            If Not Target.Nullable Then Throw New SqlError(515, "Cannot insert the value NULL into column '" + Target.Name + "'.")
            Return Nothing
        End If
        Try
            Select Case Target.BaseType
                ' CInt rounds a Decimal to the nearest integer, so 2.7 becomes 3, whereas SQL
                ' Server truncates it to 2.
                Case "int" : Return CInt(Given)
                Case "bigint" : Return CLng(Given)
                Case "bit" : Return CBool(Given)
                Case "float" : Return CDbl(Given)
                ' Every other type is kept as a string with no length check, whereas SQL Server
                ' raises a truncation error for text longer than the declared length.
                Case Else : Return CStr(Given)
            End Select
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            Throw New SqlError(245, "Conversion failed when converting the value '" + CStr(Given) + "' to data type " + Target.Type + ".")
        End Try
    End Function

    ''' <summary>Splits a list at the commas that stand outside quotes and parentheses.</summary>
    Private Shared Function SplitTop(ByVal Text As String) As List(Of String)
        Dim Parts As New List(Of String)
        Dim Depth As Integer = 0
        Dim Quoted As Boolean = False
        Dim Start As Integer = 0
        For i As Integer = 0 To Text.Length - 1
            Select Case Text(i)
                Case "'"c : Quoted = Not Quoted
                Case "("c : If Not Quoted Then Depth += 1
                Case ")"c : If Not Quoted Then Depth -= 1
                Case ","c
                    If Not Quoted AndAlso Depth = 0 Then
                        Parts.Add(Text.Substring(Start, i - Start))
                        Start = i + 1
                    End If
            End Select
        Next
        Parts.Add(Text.Substring(Start))
        Return Parts.FindAll(Function(p) p.Trim.Length > 0)
    End Function
End Class
