' Stands in for SQL Server's catalogue and query processor: T-SQL statements are checked against the
' catalogue (databases, logins, users, roles, members, permissions in <datafolder>/master.mdf) and
' rewritten for SQLite; each database is one SQLite file where CREATE DATABASE ... FILENAME puts it.
Imports System.Globalization

Public Class SqlErr
    Inherits Exception
    Public Number As Integer, Cls As Byte, State As Byte
    Sub New(n As Integer, msg As String, Optional cls As Byte = 16, Optional state As Byte = 1)
        MyBase.New(msg) : Number = n : Me.Cls = cls : Me.State = state
    End Sub
End Class

''' <summary>One statement's outcome: a result set (Kinds not Nothing) and/or a row count.</summary>
Public Class Result
    Public Names As New List(Of String), Kinds As List(Of String), Rows As New List(Of Object())
    Public Count As Integer = -1, Cmd As Integer
End Class

Public Module Engine
    Public Folder As String
    Private ReadOnly G As New Object
    Private Master As SqliteConnection
    Private ReadOnly Conns As New Dictionary(Of String, SqliteConnection)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Sessions As New List(Of Session)
    Private Const IC As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
    Private Const NowSql = "(strftime('%Y-%m-%d %H:%M:%f','now','localtime'))"
    Private ReadOnly FixedRoles As String() = {"db_owner", "db_datareader", "db_datawriter", "db_ddladmin", "db_securityadmin", "db_accessadmin", "db_backupoperator", "db_denydatareader", "db_denydatawriter", "public"}

    Sub Init(dir As String)
        Folder = dir
        Directory.CreateDirectory(dir)
        SqliteFunction.RegisterFunction(GetType(LikeFunction))
        SqliteFunction.RegisterFunction(GetType(NoCaseCollation))
        Master = Open(Path.Combine(dir, "master.mdf"))
        Dim nc = " nvarchar(128) COLLATE NOCASE"
        Run(Master, "CREATE TABLE IF NOT EXISTS sysdatabases(name" & nc & " PRIMARY KEY, dbid int, sid" & nc & ", mode int DEFAULT 0, crdate datetime DEFAULT " & NowSql & ", filename nvarchar(260), logfile nvarchar(260));" &
            "CREATE TABLE IF NOT EXISTS syslogins(name" & nc & " PRIMARY KEY, password nvarchar(128), isntname int, sysadmin int, createdate datetime DEFAULT " & NowSql & ");" &
            "CREATE TABLE IF NOT EXISTS sysprincipals(db" & nc & ", name" & nc & ", type nchar(1), login" & nc & ", PRIMARY KEY(db, name));" &
            "CREATE TABLE IF NOT EXISTS sysrolemembers(db" & nc & ", role" & nc & ", member" & nc & ", PRIMARY KEY(db, role, member));" &
            "CREATE TABLE IF NOT EXISTS syspermissions(db" & nc & ", permission" & nc & ", object" & nc & ", grantee" & nc & ", PRIMARY KEY(db, permission, object, grantee))")
        Run(Master, "INSERT OR IGNORE INTO sysdatabases(name, dbid, sid, filename) VALUES ('master', 1, 'sa', @0)", Path.Combine(dir, "master.mdf"))
        If CLng(Q(Master, "SELECT count(*) FROM syslogins")(0)(0)) = 0 Then
            ' When syslogins is empty, the one login seeded is a SQL login named after the
            ' process's user, with that same name as its password and sysadmin set; SQL Server
            ' instead comes with its built-in sa login.
            Run(Master, "INSERT INTO syslogins(name, password, isntname, sysadmin) VALUES (@0, @0, 0, 1)", Environment.UserName)
        End If
    End Sub

    ' --- SQLite helpers ---
    Private Function Open(file As String) As SqliteConnection
        Dim c As New SqliteConnection("Data Source=" & file & ";Version=3;")
        c.Open()
        Run(c, "PRAGMA synchronous=OFF")
        Return c
    End Function
    Private Function Cmd(c As SqliteConnection, sql As String, a As Object()) As SqliteCommand
        Dim k = c.CreateCommand()
        k.CommandText = sql
        For i = 0 To a.Length - 1
            k.Parameters.AddWithValue("@" & i, a(i))
        Next
        Return k
    End Function
    Private Function Q(c As SqliteConnection, sql As String, ParamArray a As Object()) As List(Of Object())
        Dim rows As New List(Of Object())
        Using k = Cmd(c, sql, a), r = k.ExecuteReader()
            While r.Read()
                Dim row(r.FieldCount - 1) As Object
                r.GetValues(row)
                rows.Add(row)
            End While
        End Using
        Return rows
    End Function
    Private Function Run(c As SqliteConnection, sql As String, ParamArray a As Object()) As Integer
        Using k = Cmd(c, sql, a)
            Return k.ExecuteNonQuery()
        End Using
    End Function

    Private Function Conn(db As String) As SqliteConnection
        If Same(db, "master") Then Return Master
        Dim c As SqliteConnection = Nothing
        If Not Conns.TryGetValue(db, c) Then
            c = Open(CStr(Q(Master, "SELECT filename FROM sysdatabases WHERE name=@0", db)(0)(0)))
            Run(c, "ATTACH DATABASE @0 AS master", Path.Combine(Folder, "master.mdf"))
            Conns(db) = c
        End If
        Return c
    End Function

    ' --- value conversions shared with the TDS writer ---
    Function DateText(d As Date) As String
        Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
    End Function
    Function ToDate(v As Object) As Date
        If TypeOf v Is Date Then Return CDate(v)
        Return Date.Parse(ToText(v), CultureInfo.InvariantCulture)
    End Function
    Function ToGuid(v As Object) As Guid
        If TypeOf v Is Guid Then Return CType(v, Guid)
        If TypeOf v Is Byte() Then Return New Guid(DirectCast(v, Byte()))
        Return New Guid(v.ToString())
    End Function
    Function ToBool(v As Object) As Boolean
        If TypeOf v Is String Then Return v.ToString().Trim().ToLower() = "true" OrElse v.ToString().Trim() = "1"
        Return Convert.ToBoolean(v, CultureInfo.InvariantCulture)
    End Function
    Function ToText(v As Object) As String
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", CultureInfo.InvariantCulture)
        If TypeOf v Is Date Then Return DateText(CDate(v))
        If TypeOf v Is Guid Then Return v.ToString().ToUpperInvariant()
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    ' --- logins and sessions ---
    Sub Login(s As Session, user As String, pw As String, db As String)
        SyncLock G
            ' Only rows with isntname=0 can log in, so a login made FROM WINDOWS is never accepted
            ' here, where SQL Server would authenticate it through Windows instead of a password.
            Dim r = Q(Master, "SELECT name, password FROM syslogins WHERE name=@0 AND isntname=0", user)
            If r.Count = 0 OrElse CStr(r(0)(1)) <> pw Then Throw New SqlErr(18456, "Login failed for user '" & user & "'.", 14)
            s.Login = CStr(r(0)(0))
            Try
                UseDb(s, If(db = "", "master", db))
            Catch e As SqlErr
                Throw New SqlErr(4060, "Cannot open database """ & db & """ requested by the login. The login failed.", 11)
            End Try
            s.LoginDb = s.Db
            Sessions.Add(s)
        End SyncLock
    End Sub

    Sub Leave(s As Session)
        SyncLock G
            Sessions.Remove(s)
        End SyncLock
    End Sub

    Private Sub UseDb(s As Session, db As String)
        Dim r = Q(Master, "SELECT name, mode FROM sysdatabases WHERE name=@0", db)
        If r.Count = 0 Then Throw New SqlErr(911, "Database '" & db & "' does not exist. Make sure that the name is entered correctly.")
        db = CStr(r(0)(0))
        If UserOf(s.Login, db) Is Nothing Then Throw New SqlErr(916, "The server principal """ & s.Login & """ is not able to access the database """ & db & """ under the current security context.", 14)
        If CLng(r(0)(1)) = 1 AndAlso Sessions.Any(Function(o) o IsNot s AndAlso Same(db, o.Db)) Then
            Throw New SqlErr(924, "Database '" & db & "' is already open and can only have one user at a time.", 14)
        End If
        s.Db = db
    End Sub

    Private Function IsSa(login As String) As Boolean
        Return Q(Master, "SELECT 1 FROM syslogins WHERE name=@0 AND sysadmin=1", login).Count > 0
    End Function

    ''' <summary>The database user a login acts as: dbo for sysadmins and the owner, Nothing without access.</summary>
    Private Function UserOf(login As String, db As String) As String
        If IsSa(login) OrElse Q(Master, "SELECT 1 FROM sysdatabases WHERE name=@0 AND sid=@1", db, login).Count > 0 Then Return "dbo"
        Dim r = Q(Master, "SELECT name FROM sysprincipals WHERE db=@0 AND login=@1 AND type='U'", db, login)
        If r.Count > 0 Then Return CStr(r(0)(0))
        Return If(Same(db, "master"), "guest", Nothing)
    End Function

    Private Function IsMember(db As String, user As String, role As String) As Boolean
        If user = "dbo" OrElse Same(role, "public") Then Return True
        Return Q(Master, "SELECT 1 FROM sysrolemembers WHERE db=@0 AND role=@1 AND member=@2", db, role, user).Count > 0
    End Function

    Private Sub NeedSa(s As Session)
        If Not IsSa(s.Login) Then Throw New SqlErr(15247, "User does not have permission to perform this action.")
    End Sub
    Private Sub NeedOwner(s As Session, what As String)
        If Not IsMember(s.Db, UserOf(s.Login, s.Db), "db_owner") Then Throw New SqlErr(262, what & " permission denied in database '" & s.Db & "'.", 14)
    End Sub

    Private Function PrincipalExists(db As String, name As String, Optional type As String = Nothing) As Boolean
        If type <> "U" AndAlso FixedRoles.Contains(name.ToLower()) Then Return True
        Return Q(Master, "SELECT 1 FROM sysprincipals WHERE db=@0 AND name=@1 AND (@2 IS NULL OR type=@2)", db, name, type).Count > 0 OrElse (type <> "R" AndAlso name.ToLower() = "dbo")
    End Function

    ' --- batches ---
    Sub Exec(s As Session, sql As String, pars As Dictionary(Of String, Object), results As List(Of Result))
        Dim lits As New List(Of String)
        Dim code = Prep(sql, lits)
        SyncLock G
            ' A line holding only GO ends a statement here, just as a semicolon does; SQL Server
            ' itself does not understand GO, which only client tools treat as a batch separator.
            For Each st In Regex.Split(code, ";|^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                If st.Trim() <> "" Then results.Add(Stmt(s, Funcs(s, st.Trim(), lits), lits, If(pars, New Dictionary(Of String, Object))))
            Next
        End SyncLock
    End Sub

    ''' <summary>Takes string literals out (as \x01n\x02 placeholders), turns [names] into "names", drops comments.</summary>
    Private Function Prep(sql As String, lits As List(Of String)) As String
        Dim sb As New StringBuilder, i = 0
        While i < sql.Length
            Dim c = sql(i), nx = If(i + 1 < sql.Length, sql(i + 1), ChrW(0))
            If c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso nx = "'"c AndAlso (i = 0 OrElse Not Char.IsLetterOrDigit(sql(i - 1)))) Then
                If c <> "'"c Then i += 1
                Dim v As New StringBuilder
                i += 1
                While i < sql.Length AndAlso Not (sql(i) = "'"c AndAlso (i + 1 >= sql.Length OrElse sql(i + 1) <> "'"c))
                    v.Append(sql(i))
                    i += If(sql(i) = "'"c, 2, 1)
                End While
                sb.Append(NewLit(lits, v.ToString()))
            ElseIf c = "["c Then
                Dim e = i + 1, v As New StringBuilder
                While e < sql.Length AndAlso Not (sql(e) = "]"c AndAlso (e + 1 >= sql.Length OrElse sql(e + 1) <> "]"c))
                    v.Append(sql(e))
                    e += If(sql(e) = "]"c, 2, 1)
                End While
                sb.Append("""" & v.ToString().Replace("""", """""") & """")
                i = e
            ElseIf c = "-"c AndAlso nx = "-"c Then
                While i < sql.Length AndAlso sql(i) <> vbLf : i += 1 : End While
            ElseIf c = "/"c AndAlso nx = "*"c Then
                i = sql.IndexOf("*/", i + 2) + 1
                If i = 0 Then i = sql.Length
            Else
                sb.Append(c)
            End If
            i += 1
        End While
        Return sb.ToString()
    End Function

    Private Function NewLit(lits As List(Of String), v As String) As String
        lits.Add(v)
        Return ChrW(1) & (lits.Count - 1) & ChrW(2)
    End Function
    Private Function Lit(lits As List(Of String), tok As String) As String
        Return lits(CInt(tok.Trim(ChrW(1), ChrW(2))))
    End Function
    Private Function Unlit(sql As String, lits As List(Of String)) As String
        Return Regex.Replace(sql, "\x01(\d+)\x02", Function(m) "'" & lits(CInt(m.Groups(1).Value)).Replace("'", "''") & "'")
    End Function
    Function Same(a As String, b As String) As Boolean
        Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
    End Function
    Private Function Unq(n As String) As String
        Return If(n.StartsWith(""""), n.Substring(1, n.Length - 2).Replace("""""", """"), n)
    End Function

    ''' <summary>Replaces the functions that ask about the session, and schema prefixes.</summary>
    Private Function Funcs(s As Session, st As String, lits As List(Of String)) As String
        st = Regex.Replace(st, "\bIS_SRVROLEMEMBER\s*\(\s*(\x01\d+\x02)\s*(?:,\s*(\x01\d+\x02)\s*)?\)", Function(m)
            Dim role = Lit(lits, m.Groups(1).Value).ToLower(), login = If(m.Groups(2).Success, Lit(lits, m.Groups(2).Value), s.Login)
            ' Only sysadmin is tracked, so any other role name gives 0 here, where SQL Server
            ' answers for its other fixed server roles and gives NULL for a role it does not know.
            If Q(Master, "SELECT 1 FROM syslogins WHERE name=@0", login).Count = 0 Then Return "NULL"
            Return If(role = "sysadmin" AndAlso IsSa(login), "1", "0")
        End Function, IC)
        ' db.dbo.name, db..name and dbo.name: the current database needs no prefix, master is attached as "master".
        Return Regex.Replace(st, "(?:(""[^""]+""|\b\w+)\s*\.\s*)?(?:""dbo""|\bdbo)\s*\.\s*|(""[^""]+""|\b\w+)\s*\.\.\s*", Function(m)
            Dim db = Unq(m.Groups(1).Value & m.Groups(2).Value)
            If db = "" OrElse Same(db, s.Db) Then Return ""
            Return If(Same(db, "master"), "master.", """" & db & """.")
        End Function, IC)
    End Function

    Private Function Mt(st As String, p As String, ByRef m As Match) As Boolean
        m = Regex.Match(st, "^" & p.Replace(" ", "\s+").Replace("{N}", "(""[^""]+""|[\w#$@]+)").Replace("{L}", "(\x01\d+\x02)") & "\s*$", IC)
        Return m.Success
    End Function

    Private Function Stmt(s As Session, st As String, lits As List(Of String), pars As Dictionary(Of String, Object)) As Result
        Dim m As Match = Nothing, r As New Result
        Dim g = Function(i As Integer) Unq(m.Groups(i).Value)
        If Mt(st, "(?:EXEC(?:UTE)? )?(sp_\w+)(?: (.*))?", m) Then
            Dim a = SplitTop(m.Groups(2).Value).Select(Function(x) Regex.Replace(x.Trim(), "^@\w+\s*=\s*", "")).Select(Function(x) If(x.StartsWith(ChrW(1)), Lit(lits, x), Unq(x))).ToList()
            Proc(s, m.Groups(1).Value.ToLower(), a)
        ElseIf Mt(st, "USE {N}", m) Then
            UseDb(s, g(1))
        ElseIf Mt(st, "CREATE DATABASE {N}(.*)", m) Then
            CreateDb(s, g(1), Regex.Matches(m.Groups(2).Value, "FILENAME\s*=\s*(\x01\d+\x02)", IC).Cast(Of Match).Select(Function(x) Lit(lits, x.Groups(1).Value)).ToList())
        ElseIf Mt(st, "ALTER DATABASE {N} SET SINGLE_USER( WITH ROLLBACK IMMEDIATE)?", m) Then
            Dim db = g(1), others = Sessions.Where(Function(o) o IsNot s AndAlso Same(db, o.Db)).ToList()
            If Q(Master, "SELECT 1 FROM sysdatabases WHERE name=@0", db).Count = 0 OrElse UserOf(s.Login, db) <> "dbo" Then
                Throw New SqlErr(5011, "User does not have permission to alter database '" & db & "', the database does not exist, or the database is not in a state that allows access checks.", 14)
            End If
            If others.Count > 0 Then
                ' Without WITH ROLLBACK IMMEDIATE the statement fails at once with 5061 while
                ' other sessions use the database; SQL Server instead waits until they leave.
                If Not m.Groups(2).Success Then Throw New SqlErr(5061, "ALTER DATABASE failed because a lock could not be placed on database '" & db & "'. Try again later.")
                For Each o In others ' ROLLBACK IMMEDIATE: the other sessions are disconnected
                    Sessions.Remove(o) : o.Db = Nothing : o.Client.LingerState = New Net.Sockets.LingerOption(True, 0) : o.Client.Close()
                Next
            End If
            Run(Master, "UPDATE sysdatabases SET mode=1 WHERE name=@0", db)
        ElseIf Mt(st, "DROP DATABASE {N}", m) Then
            DropDb(s, g(1))
        ElseIf Mt(st, "CREATE LOGIN {N} (?:WITH PASSWORD\s*=\s*{L}.*|FROM WINDOWS.*)", m) Then
            NeedSa(s)
            If Q(Master, "SELECT 1 FROM syslogins WHERE name=@0", g(1)).Count > 0 Then Throw New SqlErr(15025, "The server principal '" & g(1) & "' already exists.")
            Run(Master, "INSERT INTO syslogins(name, password, isntname, sysadmin) VALUES (@0, @1, @2, 0)", g(1), If(m.Groups(2).Success, Lit(lits, m.Groups(2).Value), Nothing), If(m.Groups(2).Success, 0, 1))
        ElseIf Mt(st, "DROP LOGIN {N}", m) Then
            NeedSa(s)
            ' The row is deleted even while the login is connected or owns a database
            ' (sysdatabases.sid keeps its name); SQL Server refuses to drop a login in either
            ' case.
            If Run(Master, "DELETE FROM syslogins WHERE name=@0", g(1)) = 0 Then Throw New SqlErr(15151, "Cannot drop the login '" & g(1) & "', because it does not exist or you do not have permission.")
        ElseIf Mt(st, "CREATE USER {N}(?: (?:FOR|FROM) LOGIN {N})?(?: WITH .*)?", m) Then
            NeedOwner(s, "CREATE USER")
            Dim login = If(m.Groups(2).Success, g(2), g(1))
            If PrincipalExists(s.Db, g(1)) Then Throw New SqlErr(15023, "User, group, or role '" & g(1) & "' already exists in the current database.")
            If Q(Master, "SELECT 1 FROM syslogins WHERE name=@0", login).Count = 0 Then Throw New SqlErr(15007, "'" & login & "' is not a valid login or you do not have permission.")
            If Q(Master, "SELECT 1 FROM sysprincipals WHERE db=@0 AND login=@1 UNION SELECT 1 FROM sysdatabases WHERE name=@0 AND sid=@1", s.Db, login).Count > 0 Then
                Throw New SqlErr(15063, "The login already has an account under a different user name.")
            End If
            Run(Master, "INSERT INTO sysprincipals(db, name, type, login) VALUES (@0, @1, 'U', @2)", s.Db, g(1), login)
        ElseIf Mt(st, "DROP USER {N}", m) Then
            NeedOwner(s, "DROP USER")
            If Not PrincipalExists(s.Db, g(1), "U") OrElse g(1).ToLower() = "dbo" Then Throw New SqlErr(15151, "Cannot drop the user '" & g(1) & "', because it does not exist or you do not have permission.")
            Run(Master, "DELETE FROM sysprincipals WHERE db=@0 AND name=@1; DELETE FROM sysrolemembers WHERE db=@0 AND member=@1; DELETE FROM syspermissions WHERE db=@0 AND grantee=@1", s.Db, g(1))
        ElseIf Mt(st, "CREATE ROLE {N}", m) Then
            NeedOwner(s, "CREATE ROLE")
            If PrincipalExists(s.Db, g(1)) Then Throw New SqlErr(15023, "User, group, or role '" & g(1) & "' already exists in the current database.")
            Run(Master, "INSERT INTO sysprincipals(db, name, type) VALUES (@0, @1, 'R')", s.Db, g(1))
        ElseIf Mt(st, "GRANT (.+?) ON {N} TO {N}", m) Then
            NeedOwner(s, "GRANT")
            If Q(Conn(s.Db), "SELECT 1 FROM sqlite_master WHERE type IN ('table','view') AND name=@0 COLLATE NOCASE", g(2)).Count = 0 Then Throw New SqlErr(15151, "Cannot find the object '" & g(2) & "', because it does not exist or you do not have permission.")
            If Not PrincipalExists(s.Db, g(3)) Then Throw New SqlErr(15151, "Cannot find the user '" & g(3) & "', because it does not exist or you do not have permission.")
            Dim perms = m.Groups(1).Value.ToUpper().Split(","c).Select(Function(x) x.Trim()).ToList()
            If perms.Contains("ALL") OrElse perms.Contains("ALL PRIVILEGES") Then perms = New List(Of String) From {"SELECT", "INSERT", "UPDATE", "DELETE", "REFERENCES"}
            For Each p In perms
                ' Any permission other than these five, such as EXECUTE, ALTER or CONTROL, is
                ' rejected with error 102 here, although SQL Server accepts those in GRANT.
                If Not {"SELECT", "INSERT", "UPDATE", "DELETE", "REFERENCES"}.Contains(p) Then Throw New SqlErr(102, "Incorrect syntax near '" & p & "'.", 15)
                Run(Master, "INSERT OR IGNORE INTO syspermissions VALUES (@0, @1, @2, @3)", s.Db, p, g(2), g(3))
            Next
        ElseIf Mt(st, "CREATE TABLE {N} ?\((.*)\)(?: ON {N})?", m) Then
            NeedOwner(s, "CREATE TABLE")
            Dim items = SplitTop(m.Groups(2).Value)
            Dim defs = items.Select(Function(x)
                If Not Regex.IsMatch(x, "^\s*(CONSTRAINT\s+\S+\s+)?(PRIMARY\s+KEY|UNIQUE|FOREIGN\s+KEY|CHECK)\b", IC) Then Return ColDef(x)
                Return Regex.Replace(x, "\b(NON)?CLUSTERED\b", "", IC)
                                    End Function)
            Sqlite(s, "CREATE TABLE " & m.Groups(1).Value & " (" & String.Join(", ", defs) & ")", lits, pars, r)
        ElseIf Mt(st, "ALTER TABLE {N} ADD (.*)", m) Then
            NeedOwner(s, "ALTER TABLE")
            For Each d In SplitTop(m.Groups(2).Value)
                Sqlite(s, "ALTER TABLE " & m.Groups(1).Value & " ADD COLUMN " & ColDef(d), lits, pars, r)
            Next
        ElseIf Mt(st, "TRUNCATE TABLE {N}", m) Then
            NeedOwner(s, "TRUNCATE TABLE")
            Sqlite(s, "DELETE FROM " & m.Groups(1).Value, lits, pars, r)
            r.Count = -1
        ElseIf Mt(st, "CREATE (UNIQUE )?(?:(?:NON)?CLUSTERED )?INDEX (.*?)(?: WITH ?\(.*\))?(?: ON {N})?", m) Then
            NeedOwner(s, "CREATE INDEX")
            ' SQL Server names an index per table, SQLite per database: the SQLite name carries the table.
            Dim ix = Regex.Match(m.Groups(2).Value, "^(""[^""]+""|\w+)\s+ON\s+(""[^""]+""|\w+)(.*)$", IC)
            Sqlite(s, "CREATE " & m.Groups(1).Value & "INDEX " & If(ix.Success, """" & Unq(ix.Groups(2).Value) & "." & Unq(ix.Groups(1).Value) & """ ON " & ix.Groups(2).Value & ix.Groups(3).Value, m.Groups(2).Value), lits, pars, r)
        ElseIf Mt(st, "DROP TABLE {N}", m) Then
            NeedOwner(s, "DROP TABLE")
            If TableExists(s, g(1)) Then Sqlite(s, "DROP TABLE " & m.Groups(1).Value, lits, pars, r) Else Throw New SqlErr(3701, "Cannot drop the table '" & g(1) & "', because it does not exist or you do not have permission.")
        ElseIf Mt(st, "(SELECT|INSERT|UPDATE|DELETE|WITH)\b.*", m) Then
            CheckDml(s, st)
            Sqlite(s, st, lits, pars, r)
        Else
            ' Every statement form not matched above, such as ALTER DATABASE ... SET MULTI_USER,
            ' DENY, REVOKE, CREATE VIEW or CREATE PROCEDURE, ends here with error 40000, where SQL
            ' Server would run it.
            Throw New SqlErr(40000, "The SQL Server stand-in does not support this statement: " & Unlit(st, lits))
        End If
        Return r
    End Function

    Private Function SplitTop(body As String) As List(Of String)
        Dim parts As New List(Of String), depth = 0, start = 0
        For i = 0 To body.Length - 1
            If body(i) = "("c Then depth += 1
            If body(i) = ")"c Then depth -= 1
            If body(i) = ","c AndAlso depth = 0 Then parts.Add(body.Substring(start, i - start)) : start = i + 1
        Next
        parts.Add(body.Substring(start))
        Return parts.Where(Function(x) x.Trim() <> "").ToList()
    End Function

    ''' <summary>A column definition for SQLite: the declared SQL Server type stays (it types result sets),
    ''' (max) becomes (-1), text types compare without regard to case.</summary>
    Private Function ColDef(d As String) As String
        Dim m = Regex.Match(d, "^\s*(""[^""]+""|[\w#$@]+)\s+(\w+)(\s*\(\s*\w+\s*(?:,\s*\d+\s*)?\))?(.*)$", IC)
        If Not m.Success Then Throw New SqlErr(102, "Incorrect syntax near '" & d.Trim() & "'.", 15)
        Dim rest = Regex.Replace(m.Groups(4).Value, "\b(NON)?CLUSTERED\b|\bROWGUIDCOL\b|\bCOLLATE\s+\w+", "", IC)
        If Regex.IsMatch(m.Groups(2).Value, "char|text|uniqueidentifier|sysname|xml", IC) Then rest = " COLLATE NOCASE" & rest
        Return m.Groups(1).Value & " " & m.Groups(2).Value & Regex.Replace(m.Groups(3).Value, "\bmax\b", "-1", IC) & rest
    End Function

    Private Function TableExists(s As Session, t As String) As Boolean
        Return Q(Conn(s.Db), "SELECT 1 FROM sqlite_master WHERE type='table' AND name=@0 COLLATE NOCASE", t).Count > 0
    End Function

    ''' <summary>Users that are not db_owner need a grant (to them, one of their roles or public) per table.</summary>
    Private Sub CheckDml(s As Session, st As String)
        Dim u = UserOf(s.Login, s.Db)
        ' In master no grant is checked at all, so any login with access there, guest included,
        ' may read and change master's tables; SQL Server checks permissions in master as in any
        ' other database.
        If Same(s.Db, "master") OrElse IsMember(s.Db, u, "db_owner") Then Return
        Dim verb = Regex.Match(st, "^\w+").Value.ToUpper()
        Dim tm = Regex.Match(st, "^(?:INSERT\s+(?:INTO\s+)?|UPDATE\s+|DELETE\s+(?:FROM\s+)?)(""[^""]+""|\w+)", IC)
        If tm.Success Then NeedGrant(s, u, verb, Unq(tm.Groups(1).Value))
        For Each t As Match In Regex.Matches(st, "\b(?:FROM|JOIN)\s+((?:""[^""]+""|\w+)(?:\s*\.\s*(?:""[^""]+""|\w+))?)", IC)
            If t.Index + t.Length > tm.Index + tm.Length AndAlso Not t.Groups(1).Value.Contains(".") Then NeedGrant(s, u, "SELECT", Unq(t.Groups(1).Value))
        Next
    End Sub
    Private Sub NeedGrant(s As Session, u As String, perm As String, t As String)
        ' Membership in db_denydatareader or db_denydatawriter is never consulted anywhere, so it
        ' denies nothing here, unlike in SQL Server, where it overrides grants.
        If IsMember(s.Db, u, If(perm = "SELECT", "db_datareader", "db_datawriter")) Then Return
        If Q(Master, "SELECT 1 FROM syspermissions WHERE db=@0 AND permission=@1 AND object=@2 AND (grantee IN (@3, 'public') OR grantee IN (SELECT role FROM sysrolemembers WHERE db=@0 AND member=@3))", s.Db, perm, t, u).Count = 0 Then
            Throw New SqlErr(229, "The " & perm & " permission was denied on the object '" & t & "', database '" & s.Db & "', schema 'dbo'.", 14, 5)
        End If
    End Sub

    ''' <summary>Runs one statement on SQLite after the T-SQL rewrites; rows are read whole.</summary>
    Private Sub Sqlite(s As Session, st As String, lits As List(Of String), pars As Dictionary(Of String, Object), r As Result)
        ' Only a + next to a string literal becomes SQLite's ||; a + between two string columns or
        ' variables stays SQLite's numeric addition, where SQL Server would concatenate the
        ' strings.
        st = Regex.Replace(st, "(\x01\d+\x02)\s*\+(?!\s*\d)|\+\s*(?=\x01)", Function(m) If(m.Groups(1).Success, m.Groups(1).Value & " ||", "|| "))
        st = Unlit(st, lits)
        Dim c = Conn(s.Db)
        Try
            Using k = c.CreateCommand()
                k.CommandText = st
                For Each kv In pars
                    If Regex.IsMatch(st, Regex.Escape(kv.Key) & "\b", RegexOptions.IgnoreCase) Then k.Parameters.AddWithValue(kv.Key, kv.Value)
                Next
                If Not Regex.IsMatch(st, "^\s*(SELECT|WITH)\b", IC) Then
                    Dim n = k.ExecuteNonQuery()
                    Dim verb = st.TrimStart().Substring(0, 6).ToUpper()
                    If {"INSERT", "UPDATE", "DELETE"}.Contains(verb) Then r.Count = n : r.Cmd = {&HC3, &HC5, &HC4}(Array.IndexOf({"INSERT", "UPDATE", "DELETE"}, verb))
                    Return
                End If
                Dim decl As New List(Of String)
                Using rd = k.ExecuteReader()
                    For i = 0 To rd.FieldCount - 1
                        r.Names.Add(If(Regex.IsMatch(rd.GetName(i), "^[\p{L}_#@$][\w#@$ ]*$"), rd.GetName(i), ""))
                        decl.Add(rd.GetDataTypeName(i))
                    Next
                    While rd.Read()
                        Dim row(rd.FieldCount - 1) As Object
                        For i = 0 To row.Length - 1
                            row(i) = rd.GetValue(i)
                        Next
                        r.Rows.Add(row)
                    End While
                End Using
                r.Kinds = decl.Select(Function(d, i) KindOf(d, r.Rows.Select(Function(x) x(i)))).ToList()
                For Each row In r.Rows
                    For i = 0 To row.Length - 1
                        row(i) = Norm(r.Kinds(i), row(i))
                    Next
                Next
                r.Count = r.Rows.Count : r.Cmd = &HC1
            End Using
        Catch e As SqliteException
            Throw Map(c, e.Message)
        End Try
    End Sub

    Private Function KindOf(decl As String, vals As IEnumerable(Of Object)) As String
        Dim d = Regex.Replace(If(decl, "").ToLower(), "\(.*", "").Trim()
        Select Case d
            Case "tinyint" : Return "i1"
            Case "smallint" : Return "i2"
            Case "int", "integer" : Return "i4"
            Case "bigint" : Return "i8"
            ' decimal, numeric, money and smallmoney columns come back as f8, a double, so their
            ' values lose exactness here, where SQL Server sends them as exact decimal values.
            Case "float", "real", "double", "decimal", "numeric", "money", "smallmoney" : Return "f8"
            Case "bit" : Return "bit"
            Case "datetime", "smalldatetime", "date", "datetime2" : Return "dt"
            Case "uniqueidentifier" : Return "guid"
            Case "varbinary", "binary", "image", "blob" : Return "vb"
            Case "", "numeric", "text" ' an expression: typed by its values
                Dim v = vals.FirstOrDefault(Function(x) x IsNot Nothing AndAlso x IsNot DBNull.Value)
                If v Is Nothing Then Return If(d = "", "i4", "nv")
                If TypeOf v Is Long OrElse TypeOf v Is Integer Then Return If(vals.All(Function(x) x Is DBNull.Value OrElse Math.Abs(Convert.ToInt64(x)) <= Integer.MaxValue), "i4", "i8")
                If TypeOf v Is Double Then Return "f8"
                If TypeOf v Is Byte() Then Return "vb"
                If TypeOf v Is Date OrElse Regex.IsMatch(v.ToString(), "^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3}$") Then Return "dt"
                Return "nv"
            Case Else : Return "nv"
        End Select
    End Function

    ''' <summary>A value as the .NET type that the TDS writer sends for the column kind.</summary>
    Private Function Norm(k As String, v As Object) As Object
        If v Is Nothing OrElse v Is DBNull.Value Then Return DBNull.Value
        Try
            Select Case k
                Case "i1", "i2", "i4", "i8" : Return Convert.ToInt64(v, CultureInfo.InvariantCulture)
                Case "f8" : Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
                Case "bit" : Return ToBool(v)
                Case "dt" : Return ToDate(v)
                Case "guid" : Return ToGuid(v)
                Case "vb" : Return If(TypeOf v Is Byte(), v, Encoding.UTF8.GetBytes(ToText(v)))
                Case Else : Return If(TypeOf v Is Byte(), Encoding.Unicode.GetString(DirectCast(v, Byte())), ToText(v))
            End Select
        Catch e As Exception When TypeOf e Is FormatException OrElse TypeOf e Is InvalidCastException OrElse TypeOf e Is OverflowException
            Throw New SqlErr(245, "Conversion failed when converting the value '" & ToText(v) & "' to data type " & k & ".")
        End Try
    End Function

    ''' <summary>SQLite's error message as the SQL Server error a client tests for.</summary>
    Private Function Map(c As SqliteConnection, msg As String) As SqlErr
        Dim m As Match = Regex.Match(msg, "no such table: (?:\w+\.)?(\S+)")
        If m.Success Then Return New SqlErr(208, "Invalid object name '" & m.Groups(1).Value & "'.")
        m = Regex.Match(msg, "no such column: (\S+)")
        If m.Success Then Return New SqlErr(207, "Invalid column name '" & m.Groups(1).Value & "'.")
        m = Regex.Match(msg, "UNIQUE constraint failed: (\w+)\.\w+(?:, \w+\.\w+)*")
        If m.Success Then
            Dim t = m.Groups(1).Value, cols = String.Join(",", Regex.Matches(m.Value, "\.(\w+)").Cast(Of Match).Select(Function(x) x.Groups(1).Value.ToLower()))
            For Each ix In Q(c, "SELECT name FROM sqlite_master WHERE type='index' AND tbl_name=@0 AND sql IS NOT NULL", t)
                If String.Join(",", Q(c, "SELECT name FROM pragma_index_info(@0)", ix(0)).Select(Function(x) CStr(x(0)).ToLower())) = cols Then
                    Return New SqlErr(2601, "Cannot insert duplicate key row in object 'dbo." & t & "' with unique index '" & CStr(ix(0)) & "'.", 14)
                End If
            Next
            ' The name reported is always PK_ followed by the table name, whatever the key was
            ' called, and any unique violation not matched to an index lands here too; SQL Server
            ' names the actual constraint that failed.
            Return New SqlErr(2627, "Violation of PRIMARY KEY constraint 'PK_" & t & "'. Cannot insert duplicate key in object 'dbo." & t & "'.", 14)
        End If
        m = Regex.Match(msg, "NOT NULL constraint failed: (\w+)\.(\w+)")
        If m.Success Then Return New SqlErr(515, "Cannot insert the value NULL into column '" & m.Groups(2).Value & "', table '" & m.Groups(1).Value & "'; column does not allow nulls. INSERT fails.", 16, 2)
        m = Regex.Match(msg, "(?:table|index) ""?(\w+)""? already exists")
        If m.Success Then Return New SqlErr(2714, "There is already an object named '" & m.Groups(1).Value & "' in the database.")
        m = Regex.Match(msg, "duplicate column name: (\w+)")
        If m.Success Then Return New SqlErr(2705, "Column names in each table must be unique. Column name '" & m.Groups(1).Value & "' is specified more than once.")
        m = Regex.Match(msg, "near ""(.*?)"": syntax error|unrecognized token: ""(.*?)""")
        If m.Success Then Return New SqlErr(102, "Incorrect syntax near '" & m.Groups(1).Value & m.Groups(2).Value & "'.", 15)
        m = Regex.Match(msg, "no such function: (\w+)")
        If m.Success Then Return New SqlErr(195, "'" & m.Groups(1).Value & "' is not a recognized built-in function name.", 15)
        Return New SqlErr(50000, msg.Replace(vbCrLf, " ").Replace(vbLf, " "))
    End Function

    ' --- databases ---
    Private Sub CreateDb(s As Session, db As String, files As List(Of String))
        NeedSa(s)
        If Q(Master, "SELECT 1 FROM sysdatabases WHERE name=@0", db).Count > 0 Then Throw New SqlErr(1801, "Database '" & db & "' already exists. Choose a different database name.")
        If files.Count = 0 Then files.Add(Path.Combine(Folder, db & ".mdf"))
        If files.Count = 1 Then files.Add(Path.Combine(Path.GetDirectoryName(files(0)), db & "_log.ldf"))
        For Each f In files.Take(2)
            If Not Directory.Exists(Path.GetDirectoryName(f)) Then Throw New SqlErr(5123, "CREATE FILE encountered operating system error 3(The system cannot find the path specified.) while attempting to open or create the physical file '" & f & "'.")
            If File.Exists(f) Then Throw New SqlErr(5170, "Cannot create file '" & f & "' because it already exists. Change the file path or the file name, and retry the operation.")
        Next
        File.WriteAllBytes(files(1), New Byte() {}) ' the log file: SQLite keeps its own journal beside the data file
        Dim c = Open(files(0))
        Run(c, "PRAGMA user_version=1")
        Run(c, "ATTACH DATABASE @0 AS master", Path.Combine(Folder, "master.mdf"))
        Conns(db) = c
        Run(Master, "INSERT INTO sysdatabases(name, dbid, sid, filename, logfile) SELECT @0, max(dbid)+1, @1, @2, @3 FROM sysdatabases", db, s.Login, files(0), files(1))
    End Sub

    Private Sub DropDb(s As Session, db As String)
        Dim r = Q(Master, "SELECT name, filename, logfile FROM sysdatabases WHERE name=@0 AND name<>'master'", db)
        If r.Count = 0 OrElse UserOf(s.Login, db) <> "dbo" Then Throw New SqlErr(3701, "Cannot drop the database '" & db & "', because it does not exist or you do not have permission.", 11)
        If Sessions.Any(Function(o) Same(db, o.Db)) OrElse Same(db, s.Db) Then
            Throw New SqlErr(3702, "Cannot drop database """ & db & """ because it is currently in use.")
        End If
        Dim c As SqliteConnection = Nothing
        If Conns.TryGetValue(db, c) Then c.Dispose() : Conns.Remove(db)
        For Each f In {r(0)(1), r(0)(2), r(0)(1) & "-journal"}
            If f IsNot DBNull.Value AndAlso File.Exists(CStr(f)) Then File.Delete(CStr(f))
        Next
        Run(Master, "DELETE FROM sysdatabases WHERE name=@0; DELETE FROM sysprincipals WHERE db=@0; DELETE FROM sysrolemembers WHERE db=@0; DELETE FROM syspermissions WHERE db=@0", db)
    End Sub

    ' --- system procedures ---
    Private Sub Proc(s As Session, name As String, a As List(Of String))
        If a.Count < 2 AndAlso name Like "sp_*role*member" Then Throw New SqlErr(201, "Procedure or function '" & name & "' expects parameter '@" & If(name.Contains("srv"), "rolename", "membername") & "', which was not supplied.")
        Select Case name
            Case "sp_addrolemember", "sp_droprolemember"
                NeedOwner(s, "ALTER ROLE")
                If Not PrincipalExists(s.Db, a(0), "R") Then Throw New SqlErr(15014, "The role '" & a(0) & "' does not exist in the current database.")
                If Not PrincipalExists(s.Db, a(1)) Then Throw New SqlErr(15410, "User or role '" & a(1) & "' does not exist in this database.")
                Run(Master, If(name = "sp_addrolemember", "INSERT OR IGNORE INTO sysrolemembers VALUES (@0, @1, @2)", "DELETE FROM sysrolemembers WHERE db=@0 AND role=@1 AND member=@2"), s.Db, a(0), a(1))
            Case "sp_addsrvrolemember", "sp_dropsrvrolemember"
                NeedSa(s)
                ' Only sysadmin is known; other fixed server roles such as dbcreator or
                ' securityadmin fail with 15412 here, where SQL Server accepts them.
                If a(1).ToLower() <> "sysadmin" Then Throw New SqlErr(15412, "'" & a(1) & "' is not a known fixed role.")
                If Run(Master, "UPDATE syslogins SET sysadmin=@1 WHERE name=@0", a(0), If(name = "sp_addsrvrolemember", 1, 0)) = 0 Then Throw New SqlErr(15007, "'" & a(0) & "' is not a valid login or you do not have permission.")
            Case Else
                ' Only the four role-membership procedures above exist; any other, such as
                ' sp_addlogin or sp_helpuser, is reported missing with 2812 although SQL Server
                ' provides it.
                Throw New SqlErr(2812, "Could not find stored procedure '" & name & "'.")
        End Select
    End Sub
End Module

''' <summary>LIKE as SQL Server's default collation matches: without regard to case (also beyond ASCII), with [ ] sets.</summary>
<SqliteFunction(Name:="like", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class LikeFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If args(0) Is Nothing OrElse args(0) Is DBNull.Value OrElse args(1) Is Nothing OrElse args(1) Is DBNull.Value Then Return DBNull.Value
        Dim rx = "^" & Regex.Replace(Engine.ToText(args(0)), "%|_|\[\^?[^\]]*\]|[^%_\[]+|\[", Function(m) If(m.Value = "%", ".*", If(m.Value = "_", ".", If(m.Value.Length > 1 AndAlso m.Value.StartsWith("["), m.Value.Replace("\", "\\"), Regex.Escape(m.Value))))) & "$"
        Return If(Regex.IsMatch(Engine.ToText(args(1)), rx, RegexOptions.IgnoreCase Or RegexOptions.Singleline Or RegexOptions.CultureInvariant), 1, 0)
    End Function
End Class

''' <summary>NOCASE as SQL Server's default collation compares: case-insensitive, accent-sensitive.</summary>
<SqliteFunction(Name:="NOCASE", FuncType:=FunctionType.Collation)>
Public Class NoCaseCollation
    Inherits SqliteFunction
    Public Overrides Function Compare(x As String, y As String) As Integer
        Return String.Compare(x, y, Globalization.CultureInfo.InvariantCulture, Globalization.CompareOptions.IgnoreCase)
    End Function
End Class
