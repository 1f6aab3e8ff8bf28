Imports System.Data.SQLite

Public Class clsPrimeFolder
    ''' <summary>
    ''' -1 marks a folder not yet stored. Save inserts while FolderId holds -1 and then fills it
    ''' from GetNewID, while Load replaces it with the stored FolderId.
    ''' </summary>
    Private m_intFolderId As Integer = -1

    ''' <summary>
    ''' With Undefined at -1, the following members count on as System = 0 and User = 1. These
    ''' integers are what the FolderType column and the foldertype XML attribute hold.
    ''' </summary>
    Public Enum FolderTypes
        Undefined = -1
        System
        User
    End Enum

    Private m_strName As String
    ''' <summary>
    ''' Left unset, this field is 0, which is System rather than Undefined, so a new folder saved
    ''' without setting FolderType is stored as type 0.
    ''' </summary>
    Private m_enumType As FolderTypes
    ''' <summary>
    ''' Colour and font values are kept as plain strings. They are stored and written to XML as
    ''' given, with no parsing here.
    ''' </summary>
    Private m_strForeColor As String
    Private m_strBackColor As String
    Private m_strFolderFont As String
    ''' <summary>
    ''' Row and column form the grid position that Load(Row, Column) and Delete use to find folders.
    ''' </summary>
    Private m_intRow As Integer
    Private m_intColumn As Integer

    Public Property FolderId As Integer
        Get
            Return m_intFolderId
        End Get
        Set(ByVal Value As Integer)
            m_intFolderId = Value
        End Set
    End Property

    Public Property FolderName As String
        Get
            Return m_strName
        End Get
        Set(ByVal Value As String)
            m_strName = Value
        End Set
    End Property

    Public Property FolderType As FolderTypes
        Get
            Return m_enumType
        End Get
        Set(ByVal Value As FolderTypes)
            m_enumType = Value
        End Set
    End Property

    Public Property [ForeColor] As String
        Get
            Return m_strForeColor
        End Get
        Set(ByVal Value As String)
            m_strForeColor = Value
        End Set
    End Property

    Public Property [BackColor] As String
        Get
            Return m_strBackColor
        End Get
        Set(ByVal Value As String)
            m_strBackColor = Value
        End Set
    End Property

    Public Property [FolderFont] As String
        Get
            Return m_strFolderFont
        End Get
        Set(ByVal Value As String)
            m_strFolderFont = Value
        End Set
    End Property

    Public Property Row As Integer
        Get
            Return m_intRow
        End Get
        Set(ByVal Value As Integer)
            m_intRow = Value
        End Set
    End Property

    Public Property Column As Integer
        Get
            Return m_intColumn
        End Get
        Set(ByVal Value As Integer)
            m_intColumn = Value
        End Set
    End Property

    ''' <summary>
    ''' Fills every field from the first PrimeFolders row at the given grid position, and any
    ''' further rows at that spot are ignored.
    ''' </summary>
    Public Sub Load(ByVal Row As Integer, ByVal Column As Integer)
        Dim strSQL As String

        ' Column goes into {0} and Row into {1}, so Load(2, 3) runs "SELECT * FROM PrimeFolders
        ' WHERE ColPos=3 And RowPos=2;".
        strSQL = String.Format("SELECT * FROM PrimeFolders WHERE ColPos={0} And RowPos={1};",
                                Column.ToString, Row.ToString)

        'objects must be explicitly disposed because of pooling
        Using objFolderConnection As New SQLiteConnection(ConnString)
            Using objFolderCommand As New SQLiteCommand(strSQL, objFolderConnection)
                objFolderConnection.Open()
                Using objFolderDataReader As SQLiteDataReader = objFolderCommand.ExecuteReader

                    If objFolderDataReader.Read Then
                        ' A NULL column reads as an empty string, so Integer.Parse throws
                        ' FormatException for a NULL FolderId, FolderType, ColPos or RowPos.
                        m_intFolderId = Integer.Parse(objFolderDataReader.Item("FolderId").ToString)
                        ' CType does not check that the number is a defined FolderTypes member, so
                        ' any stored integer is kept as it is.
                        m_enumType = CType(Integer.Parse(objFolderDataReader.Item("FolderType").ToString), FolderTypes)
                        m_strName = objFolderDataReader.Item("FolderName").ToString
                        m_strForeColor = objFolderDataReader.Item("ForeColor").ToString
                        m_strBackColor = objFolderDataReader.Item("BackColor").ToString
                        m_strFolderFont = objFolderDataReader.Item("FolderFont").ToString
                        m_intColumn = Integer.Parse(objFolderDataReader.Item("ColPos").ToString)
                        m_intRow = Integer.Parse(objFolderDataReader.Item("RowPos").ToString)
                    Else
                        ' The fields keep their previous values when nothing matches, since none
                        ' of them are assigned before this throw.
                        Throw New DataException("No folder found at that location")
                    End If

                End Using 'reader
            End Using 'command
        End Using 'connection
    End Sub

    ''' <summary>
    ''' Works the same way as the position overload but matches on FolderId.
    ''' </summary>
    Public Sub Load(ByVal Id As Integer)
        Dim strSQL As String

        strSQL = String.Format("Select * From PrimeFolders Where FolderId={0};", Id.ToString)

        'objects must be explicitly disposed because of pooling
        Using objFolderConnection As New SQLiteConnection(ConnString)
            Using objFolderCommand As New SQLiteCommand(strSQL, objFolderConnection)
                objFolderConnection.Open()
                Using objFolderDataReader As SQLiteDataReader = objFolderCommand.ExecuteReader

                    If objFolderDataReader.Read Then
                        m_intFolderId = Integer.Parse(objFolderDataReader.Item("FolderId").ToString)
                        m_enumType = CType(Integer.Parse(objFolderDataReader.Item("FolderType").ToString), FolderTypes)
                        m_strName = objFolderDataReader.Item("FolderName").ToString
                        m_strForeColor = objFolderDataReader.Item("ForeColor").ToString
                        m_strBackColor = objFolderDataReader.Item("BackColor").ToString
                        m_strFolderFont = objFolderDataReader.Item("FolderFont").ToString
                        m_intColumn = Integer.Parse(objFolderDataReader.Item("ColPos").ToString)
                        m_intRow = Integer.Parse(objFolderDataReader.Item("RowPos").ToString)
                    Else
                        Throw New DataException("No folder found at that location")
                    End If

                End Using 'reader
            End Using 'command
        End Using 'connection
    End Sub

    ''' <summary>
    ''' Inserts when the folder has no id yet (FolderId = -1) or bForceInsert is True, and otherwise
    ''' updates the row with this FolderId.
    ''' </summary>
    Public Sub Save(Optional ByVal bForceInsert As Boolean = False)
        Dim objFolderCommand As SQLiteCommand
        Dim objFolderConnection As SQLiteConnection
        Dim stgSQL As String

        ' With bForceInsert on an already stored folder, a new row is inserted but FolderId keeps
        ' its old value, because the id is only refreshed below when it was -1.
        If FolderId = -1 Or bForceInsert Then
            stgSQL = "Insert Into PrimeFolders (FolderFont, BackColor, ForeColor, FolderType, FolderName, ColPos, RowPos) Values ("
            stgSQL += "@FolderFont,"
            stgSQL += "@BackColor,"
            stgSQL += "@ForeColor,"
            ' The numeric fields are written straight into the SQL text, while the four string
            ' fields go through parameters.
            stgSQL += CInt(FolderType).ToString & ","
            stgSQL += "@FolderName,"
            stgSQL += Column.ToString & ","
            stgSQL += Row.ToString & ");"
        Else
            stgSQL = "Update PrimeFolders SET "
            stgSQL += "FolderFont=@FolderFont,"
            stgSQL += "BackColor=@BackColor,"
            stgSQL += "ForeColor=@ForeColor,"
            stgSQL += "FolderType=" & CInt(FolderType).ToString & ","
            stgSQL += "FolderName=@FolderName,"
            stgSQL += "ColPos=" & Column.ToString & ","
            stgSQL += "RowPos=" & Row.ToString
            stgSQL += " WHERE FolderId = " & FolderId.ToString & ";"
        End If

        objFolderConnection = New SQLiteConnection(ConnString)
        objFolderCommand = New SQLiteCommand(stgSQL, objFolderConnection)
        ' Nothing strings are stored as empty strings rather than NULL, so a later Load reads back
        ' "" for these fields either way.
        objFolderCommand.Parameters.AddWithValue("@FolderFont", If(FolderFont, String.Empty))
        objFolderCommand.Parameters.AddWithValue("@BackColor", If(BackColor, String.Empty))
        objFolderCommand.Parameters.AddWithValue("@ForeColor", If(ForeColor, String.Empty))
        objFolderCommand.Parameters.AddWithValue("@FolderName", If(FolderName, String.Empty))

        objFolderConnection.Open()
        Try
            objFolderCommand.ExecuteNonQuery()

            ' Only a folder that started at -1 gets its id refreshed, by GetNewID after the command
            ' has run, on the same connection before it is closed.
            If FolderId = -1 Then
                m_intFolderId = GetNewID(objFolderConnection)
            End If
        Finally
            objFolderConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Removes the folder at the given grid position, whatever this object's own FolderId, Row and
    ''' Column fields hold.
    ''' </summary>
    Public Sub Delete(ByVal Row As Integer, ByVal Column As Integer)
        Dim objFolderCommand As SQLiteCommand
        Dim objFolderConnection As SQLiteConnection
        Dim stgSQL As String
        Dim intNumRows As Integer

        'does not use FolderId

        stgSQL = "Delete from PrimeFolders "
        stgSQL += " WHERE ColPos = " & Column.ToString & " AND "
        stgSQL += "RowPos = " & Row.ToString

        objFolderConnection = New SQLiteConnection(ConnString)
        objFolderCommand = New SQLiteCommand(stgSQL, objFolderConnection)

        objFolderConnection.Open()
        ' ExecuteNonQuery returns the number of rows deleted, which the check below compares
        ' against one.
        intNumRows = objFolderCommand.ExecuteNonQuery()
        objFolderConnection.Close()

        ' Zero matches throw, and so do two or more. In the second case the rows have already been
        ' deleted when the exception is raised.
        If intNumRows <> 1 Then
            Throw New DataException("Delete results differ from expected.")
        End If

    End Sub

    ''' <summary>
    ''' Builds a single empty prime element for this folder. For example, FolderId 5, type User,
    ''' Column 3, Row 2 gives &lt;prime folderid="5" foldername="..." foldertype="1" colpos="3"
    ''' rowpos="2"&gt;&lt;/prime&gt;.
    ''' </summary>
    Public Function GetAsXml() As String
        Dim stgFormat As String = "<prime folderid=""{0}"" foldername=""{1}"" foldertype=""{2}"" colpos=""{3}"" rowpos=""{4}"""
        Dim stgReturn As String
        Dim stgSuffix As String
        Dim stgPrefix As String

        ' Only the folder name is passed through StringExtensions.HTMLEncode, and the colour and
        ' font values are inserted as they are.
        stgPrefix = String.Format(stgFormat,
                                  FolderId, StringExtensions.HTMLEncode(FolderName), CInt(FolderType), Column.ToString, Row.ToString)

        ' Colour and font attributes are left out entirely when Nothing or empty, so whatever
        ' reads this XML must treat them as optional.
        If Not String.IsNullOrEmpty(ForeColor) Then
            stgPrefix &= String.Format(" forecolor=""{0}""", ForeColor)
        End If

        If Not String.IsNullOrEmpty(BackColor) Then
            stgPrefix &= String.Format(" backcolor=""{0}""", BackColor)
        End If

        If Not String.IsNullOrEmpty(FolderFont) Then
            stgPrefix &= String.Format(" folderfont=""{0}""", FolderFont)
        End If

        stgPrefix &= ">"

        stgSuffix = "</prime>"

        stgReturn = stgPrefix
        stgReturn &= stgSuffix

        Return stgReturn
    End Function

End Class
