Imports System.Data.SQLite
Imports Microsoft.Win32
Imports Generic = System.Collections.Generic

''' <summary>
''' Single cached manager: the dictionary maps every FolderId in PrimeFolders to its folder object,
''' and a value stays Nothing until that folder is first requested through GetPrimeFolder(id).
''' </summary>
Public Class clsPrimeFolderManager
    Private Shared FInstance As clsPrimeFolderManager = Nothing
    ''' <summary>
    ''' Keys are filled from the database in the constructor, while values are loaded lazily, so any
    ''' code that reads values directly must first call LoadAllFolders or GetPrimeFolder.
    ''' </summary>
    Private dictFolders As New Generic.Dictionary(Of Integer, clsPrimeFolder)

    Private Sub New()
        Dim cmdFolders As SQLiteCommand
        Dim cnnFolders As SQLiteConnection
        Dim rsFolders As SQLiteDataReader

        Dim SQL As String = "SELECT FolderId FROM PrimeFolders;"

        cnnFolders = New SQLiteConnection(ConnString)
        cmdFolders = New SQLiteCommand(SQL, cnnFolders)
        cnnFolders.Open()
        rsFolders = cmdFolders.ExecuteReader

        Try
            While rsFolders.Read()
                ' Only ids are read here; the Nothing placeholder marks the folder as known but not
                ' yet loaded.
                dictFolders.Add(Integer.Parse(rsFolders.Item("FolderID")), Nothing)
            End While
        Finally
            rsFolders.Close()
            cnnFolders.Close()
        End Try
    End Sub

    Public Shared ReadOnly Property Instance()
        Get
            ' The instance is created on first access, so the first caller pays for the database
            ' read.
            If FInstance Is Nothing Then
                FInstance = New clsPrimeFolderManager()
            End If
            Return FInstance
        End Get
    End Property

    Public Sub Release()
        ' Clearing the shared field makes the next Instance access build a new manager and reread
        ' the ids from the database.
        If FInstance IsNot Nothing Then
            FInstance = Nothing
        End If
    End Sub

    Public Sub AddFolder(ByRef _folder As clsPrimeFolder, _row As Integer, _column As Integer)
        If _folder IsNot Nothing Then
            With _folder
                ' Save runs before Add, so the dictionary key is whatever FolderId holds after
                ' saving; Add throws ArgumentException if that id is already cached.
                .Save(False)
                dictFolders.Add(.FolderId, _folder)
            End With
        End If
    End Sub

    Public Sub AddFolder(ByRef _folder As clsPrimeFolder, Optional bForceInsert As Boolean = False)
        If _folder IsNot Nothing Then
            With _folder
                .Save(bForceInsert)
                dictFolders.Add(.FolderId, _folder)
            End With
        End If
    End Sub

    Public Sub DeleteFolder(_folder As clsPrimeFolder)
        If _folder IsNot Nothing Then
            ' The Integer overload removes the id again, which is harmless because
            ' Dictionary.Remove returns False for a missing key rather than throwing.
            dictFolders.Remove(_folder.FolderId)
            DeleteFolder(_folder.FolderId)
        End If
    End Sub

    Public Sub DeleteFolder(_id As Integer)
        Dim nRetVal As Integer
        Dim cmd As SQLiteCommand
        Dim cnn As SQLiteConnection
        Dim bmk As clsBookmarkManager

        bmk = clsBookmarkManager.Instance
        ' The order is bookmarks first, then the cache entry, then the PrimeFolders row, so no
        ' cached or stored folder is left pointing at bookmarks that have already been deleted.
        bmk.DeletePrimeBookmarks(_id)
        dictFolders.Remove(_id)

        Dim SQL As String = String.Format("DELETE FROM PrimeFolders WHERE FolderID={0};", _id)
        cnn = New SQLiteConnection(ConnString)
        cmd = New SQLiteCommand(SQL, cnn)
        cnn.Open()
        cmd.CommandText = SQL
        nRetVal = cmd.ExecuteNonQuery
        cnn.Close()
    End Sub

    Public Sub DeleteAllFolders()
        Dim nRetVal As Integer
        Dim cmd As SQLiteCommand
        Dim cnn As SQLiteConnection
        Dim bmk As clsBookmarkManager
        Dim SQL As String
        Dim nFid As Integer
        Dim lst As List(Of Integer)
        Dim fold As clsPrimeFolder
        Dim z As Integer

        bmk = clsBookmarkManager.Instance
        ' Bookmarks are removed for every cached id, System folders included, before the folder
        ' filter below is applied.
        For Each nFid In dictFolders.Keys
            bmk.DeletePrimeBookmarks(nFid)
        Next

        ' Ok lets not delete the "None" folder...
        lst = New List(Of Integer)
        ' GetAllFolders loads every placeholder, so FolderType can be read; ids are collected
        ' first because removing keys while enumerating the dictionary would throw.
        For Each fold In clsPrimeFolderManager.Instance.GetAllFolders
            If fold.FolderType <> clsPrimeFolder.FolderTypes.System Then
                lst.Add(fold.FolderId)
            End If
        Next
        For Each z In lst
            dictFolders.Remove(z)
        Next

        ' The cache is filtered on FolderType System while the database is filtered on FolderType
        ' > 0, so the two stay in step only when System folders are stored with a type of 0 or
        ' less.
        SQL = "DELETE FROM PrimeFolders WHERE FolderType > 0;"
        cnn = New SQLiteConnection(ConnString)
        cmd = New SQLiteCommand(SQL, cnn)
        cnn.Open()
        cmd.CommandText = SQL
        nRetVal = cmd.ExecuteNonQuery

        ' This reuses the open connection and clears the whole Bookmarks table, not just the
        ' bookmarks of the deleted folders.
        SQL = "DELETE FROM Bookmarks;"
        cmd.CommandText = SQL
        nRetVal = cmd.ExecuteNonQuery

        cnn.Close()
    End Sub

    Public Function GetPrimeFolder(_id As Integer) As clsPrimeFolder
        Dim fold As clsPrimeFolder

        ' The id must already be a key, because Item throws KeyNotFoundException for an unknown
        ' id; a Nothing value triggers a database load, and the result is cached.
        fold = dictFolders.Item(_id)
        If fold Is Nothing Then
            fold = New clsPrimeFolder
            fold.Load(_id)
            dictFolders.Item(_id) = fold
        End If

        Return fold
    End Function

    Public Function GetPrimeFolder(_row As Integer, _column As Integer) As clsPrimeFolder
        Dim nKey As Integer
        Dim fold As clsPrimeFolder = Nothing

        ' When several loaded folders share a row and column, the last one enumerated wins; if none
        ' matches, placeholders included, the folder is loaded from the database by position and
        ' cached under the FolderId it receives.
        For Each nKey In dictFolders.Keys
            If dictFolders.Item(nKey) IsNot Nothing AndAlso (dictFolders.Item(nKey).Row = _row And dictFolders.Item(nKey).Column = _column) Then
                fold = dictFolders.Item(nKey)
            End If
        Next

        If fold Is Nothing Then
            fold = New clsPrimeFolder
            fold.Load(_row, _column)
            dictFolders.Item(fold.FolderId) = fold
        End If

        Return fold
    End Function

    Public Function GetPrimeFolder(_name As String) As clsPrimeFolder
        Dim nKey As Integer
        Dim fold As clsPrimeFolder = Nothing

        ' This only searches folders already in the cache and never loads from the database,
        ' returning Nothing when no name matches exactly.
        For Each nKey In dictFolders.Keys
            If dictFolders.Item(nKey) IsNot Nothing AndAlso dictFolders.Item(nKey).FolderName = _name Then
                fold = dictFolders.Item(nKey)
            End If
        Next

        Return fold
    End Function

    Private Sub LoadAllFolders()
        Dim queue As Generic.Queue(Of Integer)
        Dim nKey As Integer
        Dim fold As clsPrimeFolder

        queue = New Generic.Queue(Of Integer)
        ' Ids are copied into a queue first because GetPrimeFolder assigns dictFolders.Item during
        ' the loop, and changing the dictionary while enumerating its Keys raises
        ' InvalidOperationException.
        For Each nKey In dictFolders.Keys
            queue.Enqueue(nKey)
        Next

        For Each fold_id As Integer In queue
            fold = GetPrimeFolder(fold_id)
        Next
    End Sub

    Public Function GetAllFolders() As Generic.List(Of clsPrimeFolder)
        Dim lst As New Generic.List(Of clsPrimeFolder)
        Dim nKey As Integer

        ' Loading first guarantees that every value returned is a folder object and not a
        ' placeholder.
        LoadAllFolders()

        For Each nKey In dictFolders.Keys
            lst.Add(dictFolders.Item(nKey))
        Next

        Return lst
    End Function

    Public Function GetAsXml() As String
        Dim strRetVal As String = ""
        Dim strXml As String
        Dim strEndXml As String
        Dim lstFolders As Generic.List(Of clsPrimeFolder)
        Dim fold As clsPrimeFolder

        ' The subkey is opened for writing and created if it does not exist, so reading a missing
        ' value yields Nothing, and IsNullOrEmpty treats that the same as an empty string.
        Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE", True)
        Dim skey As RegistryKey = regKey.CreateSubKey("Search-n-Mark")
        regKey.Close()
        Dim strCurrVal As String
        Dim bmk As clsBookmarkManager

        strCurrVal = skey.GetValue("smPass")
        If String.IsNullOrEmpty(strCurrVal) Then
            MessageBox.Show("Please enter your search-n-mark.com login information.",
                            "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End If
        strCurrVal = skey.GetValue("smUser")
        If String.IsNullOrEmpty(strCurrVal) Then
            MessageBox.Show("Please enter your search-n-mark.com login information.",
                            "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End If
        strCurrVal = skey.GetValue("smEmail")
        If String.IsNullOrEmpty(strCurrVal) Then
            MessageBox.Show("Please enter your search-n-mark.com login information.",
                            "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End If

        ' The placeholders follow argument order, so {0} is the user, {1} the password and {2} the
        ' email; Escape keeps quotes or ampersands in these values from breaking the attributes.
        strXml = String.Format("<snmdata version=""1.0"" username=""{0}"" email=""{2}"" password=""{1}"">",
                               System.Security.SecurityElement.Escape(CStr(skey.GetValue("smUser"))),
                               System.Security.SecurityElement.Escape(CStr(skey.GetValue("smPass"))),
                               System.Security.SecurityElement.Escape(CStr(skey.GetValue("smEmail"))))
        skey.Close()
        strEndXml = "</snmdata>"
        lstFolders = GetAllFolders()
        bmk = clsBookmarkManager.Instance

        ' With folders, the result is snmdata, then primes containing each folder's XML, then the
        ' bookmark manager's XML after the closing primes tag; with no folders, only the empty
        ' snmdata element is returned and no bookmarks are included.
        If lstFolders.Count > 0 Then
            strXml &= "<primes>"
            strEndXml = "</primes>" & bmk.GetAsXml() & strEndXml

            For Each fold In lstFolders
                strRetVal &= fold.GetAsXml()
            Next
        End If

        Return strXml & strRetVal & strEndXml
    End Function
End Class
