Imports System.Data.OleDb
Imports System.Data
Imports System.Data.SQLite
Imports Microsoft.Win32
Friend Module modMain
    ''' <summary>
    ''' Tab character built from the Keys.Tab key code; Keys.Tab has the value 9, which is the tab
    ''' character code.
    ''' </summary>
    Public vTab As Char = Convert.ToChar(Keys.Tab)
    ''' <summary>
    ''' Opens a new connection for each call and runs the statement without reading any result; the
    ''' Using block closes the connection even if the statement throws.
    ''' </summary>
    Public Sub RunSQL(ByVal strSQL As String)
        Using Conn As New SQLiteConnection(ConnString)
            Dim objCmd As New SQLiteCommand(strSQL, Conn)
            Conn.Open()
            objCmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' SQLite's last_insert_rowid() reports the rowid of the most recent insert made on the
    ''' connection that runs it; it returns 0 if there was none. ConnString turns on pooling, so a
    ''' newly opened connection may be another one: the caller passes the open connection of its
    ''' insert.
    ''' </summary>
    Public Function GetNewID(ByVal Conn As SQLiteConnection) As Integer
        Dim strSQL As String = "SELECT last_insert_rowid();"
        Dim objCmd As New SQLiteCommand(strSQL, Conn)
        Using Rs As SQLiteDataReader = objCmd.ExecuteReader()
            If Rs.Read = True Then
                Return Integer.Parse(Rs(0).ToString.Trim)
            Else
                Return 0
            End If
        End Using
    End Function

    Public Enum BrowserType
        iexplorer
        firefox
        chrome
        opera
    End Enum

    ''' <summary>
    ''' The window title's suffix decides the browser. For example, "News - Google Chrome" sets
    ''' chrome and returns True.
    ''' </summary>
    Friend Function IsWebBrowser(ByVal WindowTitle As String, ByRef TypeBrowser As BrowserType) As Boolean
        Dim ReturnValue As Boolean = True

        If WindowTitle.EndsWith(" - Mozilla Firefox") Then
            TypeBrowser = BrowserType.firefox
        ElseIf WindowTitle.EndsWith(" - Windows Internet Explorer") Then
            TypeBrowser = BrowserType.iexplorer
        ElseIf WindowTitle.EndsWith(" - Google Chrome") Then
            TypeBrowser = BrowserType.chrome
        ElseIf WindowTitle.EndsWith(" - Opera") Then
            TypeBrowser = BrowserType.opera
        Else
            ' An unknown title still writes iexplorer into TypeBrowser, so callers must check the
            ' return value before they use TypeBrowser.
            TypeBrowser = BrowserType.iexplorer
            ReturnValue = False
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Creates the tables, with the system folders they are seeded with, by running SNM.sql from
    ''' beside the executable when the database does not hold them yet.
    ''' </summary>
    Public Sub CreateDatabase()
        Using Conn As New SQLiteConnection(ConnString)
            Dim objCmd As New SQLiteCommand("SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name = 'PrimeFolders';", Conn)
            Conn.Open()
            If CInt(objCmd.ExecuteScalar()) = 0 Then
                objCmd.CommandText = System.IO.File.ReadAllText(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "SNM.sql"))
                objCmd.ExecuteNonQuery()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' FailIfMissing=false makes SQLite create SNM.db3 in the application folder if it does not
    ''' exist yet.
    ''' </summary>
    Public ReadOnly Property ConnString() As String
        Get
            Return "Data Source=" & My.Application.Info.DirectoryPath & "\SNM.db3;Pooling=true;FailIfMissing=false;"
        End Get
    End Property


    ''' <summary>
    ''' Parses text such as
    ''' "[Name=Arial,Size=9,Bold=False,Italics=False,Underline=False,Strikethrough=False]". Each
    ''' value ends at the next comma, except Strikethrough, which ends at "]".
    ''' </summary>
    Public Function MakeFont(ByVal strFont As String) As System.Drawing.Font
        ' An empty string gives the default Arial 9 font instead of failing the parses below.
        If strFont = "" Then Return New Font("Arial", 9.0F)
        Dim FontFamily As String = GetTextBetween(strFont, "Name=", ",")
        Dim FontSize As Single = CSng(Double.Parse(GetTextBetween(strFont, "Size=", ",")))
        Dim isBold As Boolean = Boolean.Parse(GetTextBetween(strFont, "Bold=", ","))
        Dim isItalics As Boolean = Boolean.Parse(GetTextBetween(strFont, "Italics=", ","))
        Dim isUnderline As Boolean = Boolean.Parse(GetTextBetween(strFont, "Underline=", ","))
        Dim isStrikeThrough As Boolean = Boolean.Parse(GetTextBetween(strFont, "Strikethrough=", "]"))
        Dim FS As FontStyle
        If isBold Then FS = FS Or FontStyle.Bold
        If isItalics Then FS = FS Or FontStyle.Italic
        If isUnderline Then FS = FS Or FontStyle.Underline
        If isStrikeThrough Then FS = FS Or FontStyle.Strikeout
        Return New Font(FontFamily, FontSize, FS)
    End Function

    ''' <summary>
    ''' Returns "" unless both markers occur somewhere in the text. For example, with
    ''' "[Name=Arial,Size=9", posFrom is 1, posTo is 11, and the result is Substring(6, 5), which is
    ''' "Arial".
    ''' </summary>
    Public Function GetTextBetween(ByVal strCompleteText As String, ByVal strFrom As String, ByVal strTo As String) As String
        Dim posTo As Integer
        Dim posFrom As Integer = strCompleteText.IndexOf(strFrom)
        ' The search for strTo starts one character past the start of strFrom, so the first strTo
        ' after the marker is the one used.
        posTo = strCompleteText.IndexOf(strTo, posFrom + 1)

        If strCompleteText.Contains(strFrom) = True And strCompleteText.Contains(strTo) = True Then
            Return strCompleteText.Substring(posFrom + strFrom.Length, posTo - (posFrom + strFrom.Length))

        Else
            Return ""
        End If
    End Function

    Public Function DecodeCSV(ByVal line As String) As String()
        Dim index As Integer = 0
        Dim Length As Integer
        Dim separators As New ArrayList
        ' A line feed is added when none is present, or when the first one is at index 0, so the
        ' scan below has a stop character.
        If line.IndexOf(ControlChars.Lf) <= 0 Then
            line = line & ControlChars.Lf
        End If
        ' Records only commas that sit between a closing and an opening quote (","), or that open
        ' the line before a quote (an empty first field), so commas inside quoted fields do not
        ' split them.
        Do While line.Chars(index) <> ControlChars.Lf
            If line.Chars(index) = ","c AndAlso (index = 0 OrElse line.Chars(index - 1) = ControlChars.Quote) AndAlso line.Chars(index + 1) = ControlChars.Quote Then
                separators.Add(index)
            End If
            index += 1
        Loop
        ' Drops the last character, the line feed added above, before the fields are cut.
        line = line.Remove(line.Length - 1)
        Dim fieldStart As Integer
        Dim fields As New ArrayList
        fieldStart = 0
        Dim separatorCount As Integer = separators.Count
        Dim separator As Integer = 0
        ' Runs one pass more than there are separators, and that extra pass takes the tail after
        ' the last separator. For example, "a","b,c" has a separator at index 3 and yields "a" and
        ' ,"b,c" with the comma then trimmed.
        Do While separator <= separatorCount
            If separator <> separators.Count Then
                Length = CInt(separators.Item(separator)) - fieldStart
                fields.Add(If(line.Substring(fieldStart, Length).StartsWith(","), line.Substring(fieldStart, Length).Remove(0, 1), line.Substring(fieldStart, Length)))
                fieldStart = CInt(separators.Item(separator))
            Else
                fields.Add(If(line.Substring(fieldStart).StartsWith(","), line.Substring(fieldStart).Remove(0, 1), line.Substring(fieldStart)))
            End If
            separator += 1
        Loop
        index = 0
        Dim lastField As Integer = fields.Count - 1
        Do While index <= lastField
            Dim item As String = fields.Item(index).ToString
            ' Strips one surrounding quote from each end, so the example gives a and b,c.
            If item.StartsWith(ControlChars.Quote, StringComparison.Ordinal) Then
                item = item.Remove(0, 1)
            End If
            If item.EndsWith(ControlChars.Quote) Then
                item = item.Remove(item.Length - 1)
            End If
            fields(index) = item
            index += 1
        Loop
        Return CType(fields.ToArray(GetType(String)), String())
    End Function

    ''' <summary>
    ''' Reads the default value of HKCR\HTTP\shell\open\command, then lowercases it and removes its
    ''' quotes.
    ''' </summary>
    Public Function GetDefaultBrowser() As String
        Dim browser As String = String.Empty
        Dim key As RegistryKey = Nothing
        Dim quotes As String = ControlChars.Quote
        Try
            key = My.Computer.Registry.ClassesRoot.OpenSubKey("HTTP\shell\open\command", False)
            browser = key.GetValue(Nothing).ToString().ToLower().Replace(quotes, "")
            ' Cuts the text just after the last ".exe", which drops any arguments. For example,
            ' c:\app\b.exe -- %1 becomes c:\app\b.exe.
            If Not browser.EndsWith("exe") Then browser = browser.Substring(0, browser.LastIndexOf(".exe") + 4)
        Finally
            ' The key is closed even when an exception passes on to the caller.
            If Not key Is Nothing Then key.Close()
        End Try
        Return browser
    End Function


End Module
