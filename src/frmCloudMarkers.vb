' Syncs the application's prime folders and bookmarks with a remote web service by driving a
' hidden WebBrowser through an HTML form. The OK button picks upload or download, attaches the
' matching DocumentCompleted handler and navigates to the service's form page. That handler runs
' twice per exchange: on the form page it writes an XML payload into the element named xmlname and
' submits the first form, and on the reply page it reports the result. Download replaces all local
' prime folders with those parsed from the returned XML, and reads saved login values from the
' current user's registry.
Imports Microsoft.Win32

Public Class frmCloudMarkers
    ''' <summary>
    ''' One browser is reused for every exchange, and its DocumentCompleted handlers are swapped on
    ''' each button press.
    ''' </summary>
    Dim myBrowser As New WebBrowser

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Both handlers are removed first, so a second click, or a switch between upload and download,
    ''' never leaves two handlers attached to the shared browser. Removing a handler that is not
    ''' attached does nothing.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Cursor.Current = Cursors.WaitCursor
        RemoveHandler myBrowser.DocumentCompleted, AddressOf OnUploadPageLoaded
        RemoveHandler myBrowser.DocumentCompleted, AddressOf OnDownloadPageLoaded

        If radUpload.Checked Then
            Upload()
        ElseIf radDownload.Checked Then
            Download()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' The handler is attached before navigating, so the first DocumentCompleted for the form page
    ''' is not missed.
    ''' </summary>
    Private Sub Upload()
        ' Add an event handler to the complete event.
        AddHandler myBrowser.DocumentCompleted, AddressOf OnUploadPageLoaded

        ' Make our browser somewhere off screen where it cannot be seen.
        myBrowser.Visible = True

        ' The browser stays visible but sits far off the top-left at 1x1 pixels, so the page loads
        ' and its form can be submitted without being seen.
        myBrowser.Left = -2056
        myBrowser.Width = 1
        myBrowser.Top = -2056
        myBrowser.Height = 1

        myBrowser.Navigate("https://www.bookmark-cloud.example/snm-interface/postform.htm")
    End Sub

    ''' <summary>
    ''' Works like Upload but with the download handler and the get form page; the handler works out
    ''' from the URL which stage it is in.
    ''' </summary>
    Private Sub Download()
        ' Add an event handler to the complete event.
        AddHandler myBrowser.DocumentCompleted, AddressOf OnDownloadPageLoaded

        ' Make our browser somewhere off screen where it cannot be seen.
        myBrowser.Visible = True

        myBrowser.Left = -2056
        myBrowser.Width = 1
        myBrowser.Top = -2056
        myBrowser.Height = 1

        myBrowser.Navigate("https://www.bookmark-cloud.example/snm-interface/getform.htm")
    End Sub

    ''' <summary>
    ''' Handles both stages of an upload. A URL containing postform.htm is the form page; any other
    ''' URL is treated as the server's reply to the submitted form.
    ''' </summary>
    Private Sub OnUploadPageLoaded(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs)
        Dim url As String = e.Url.AbsoluteUri

        ' Exit Sub keeps the form open and the handler attached, so the reply page's
        ' DocumentCompleted comes back here.
        If url.Contains("postform.htm") Then
            FillUploadForm(sender)
            SubmitPage(sender)
            Exit Sub
        Else
            Dim foundStatus As Boolean = False
            Dim elem As HtmlElement

            If sender.Document IsNot Nothing Then
                ' The reply carries its message in elements named status, and each one shows its
                ' own box, so two status elements give two message boxes.
                For Each elem In sender.Document.All.GetElementsByName("status")
                    foundStatus = True
                    MessageBox.Show(Me, elem.InnerText, "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Next
            End If

            ' No status element, including the case where the browser has no document, is reported
            ' as a connection failure.
            If Not foundStatus Then
                MessageBox.Show(Me, "Error connecting to the CloudMarkers web site. Do you have an Internet connection?", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If

        ' Reached only for the reply page, so the form closes once the result has been shown.
        Me.Close()
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Handles both stages of a download. Unlike upload, the reply may be either a page with status
    ''' elements or an XML document holding the folders and bookmarks.
    ''' </summary>
    Private Sub OnDownloadPageLoaded(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs)
        Dim url As String = e.Url.AbsoluteUri

        If url.Contains("getform.htm") Then
            FillDownloadForm(sender)
            SubmitPage(sender)
        Else
            Dim foundStatus As Boolean = False
            Dim elem As HtmlElement

            If sender.Document IsNot Nothing Then
                For Each elem In sender.Document.All.GetElementsByName("status")
                    foundStatus = True
                    MessageBox.Show(Me, elem.InnerText, "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Next

                If Not foundStatus Then
                    ' Clearing XmlResolver means no external DTD or entity referenced by the reply
                    ' is fetched during parsing.
                    Dim xmlDoc As New Xml.XmlDocument
                    xmlDoc.XmlResolver = Nothing

                    Try
                        ' A reply that is not well-formed XML is only logged; the document stays
                        ' empty, FirstChild is Nothing, and control falls through to the
                        ' connection error.
                        xmlDoc.LoadXml(sender.DocumentText)
                    Catch exx As Xml.XmlException
                        Console.WriteLine(exx.Message)
                    End Try


                    Dim pfman As clsPrimeFolderManager = clsPrimeFolderManager.Instance

                    ' The version check reads the first child node, so the reply must start with a
                    ' root element carrying version="1.0". A leading XML declaration or comment
                    ' would be the first child instead and fail the test.
                    If xmlDoc.FirstChild IsNot Nothing AndAlso xmlDoc.FirstChild.Attributes IsNot Nothing AndAlso _
                        xmlDoc.FirstChild.Attributes("version") IsNot Nothing AndAlso _
                        xmlDoc.FirstChild.Attributes("version").Value = "1.0" Then
                        ' Delete all prime folders
                        pfman.DeleteAllFolders()
                        Dim bookmarksLoaded As Integer = 0
                        Dim foldersLoaded As Integer = 0

                        ' First, load folders
                        Dim nodes As Xml.XmlNodeList = xmlDoc.GetElementsByTagName("prime")

                        ' Folders are added before any bookmark. foldersLoaded counts every prime
                        ' element, including ones skipped below, so the final message can exceed
                        ' the number of folders actually added.
                        For Each n As Xml.XmlNode In nodes
                            foldersLoaded += 1

                            Dim pf As New clsPrimeFolder
                            Dim attr As Xml.XmlAttribute

                            attr = n.Attributes("backcolor")
                            If Not IsNothing(attr) Then
                                pf.BackColor = attr.Value
                            End If

                            attr = n.Attributes("colpos")
                            If Not IsNothing(attr) Then
                                ' Integer.Parse throws FormatException on a non-numeric value, and
                                ' this handler does not catch it.
                                pf.Column = Integer.Parse(attr.Value)
                            End If

                            attr = n.Attributes("folderfont")
                            If Not IsNothing(attr) Then
                                pf.FolderFont = attr.Value
                            End If

                            attr = n.Attributes("folderid")
                            If Not IsNothing(attr) Then
                                pf.FolderId = Integer.Parse(attr.Value)
                            End If

                            attr = n.Attributes("foldername")
                            If Not IsNothing(attr) Then
                                ' The XML parser has already decoded entities once, and HtmlDecode
                                ' decodes again: an attribute written as &amp;amp; reaches the
                                ' folder name as &.
                                pf.FolderName = System.Web.HttpUtility.HtmlDecode(attr.Value)
                            End If

                            attr = n.Attributes("foldertype")
                            If Not IsNothing(attr) Then
                                pf.FolderType = CType(Integer.Parse(attr.Value), clsPrimeFolder.FolderTypes)
                            End If

                            attr = n.Attributes("forecolor")
                            If Not IsNothing(attr) Then
                                pf.ForeColor = attr.Value
                            End If

                            attr = n.Attributes("rowpos")
                            If Not IsNothing(attr) Then
                                pf.Row = Integer.Parse(attr.Value)
                            End If

                            ' Only folders whose type is above zero are passed to the manager.
                            If pf.FolderType > 0 Then
                                pfman.AddFolder(pf, True)
                            End If

                        Next


                        ' Then, load bookmarks
                        nodes = xmlDoc.GetElementsByTagName("bookmark")

                        ' Bookmark attributes are read the same way; an absent attribute leaves
                        ' the new object's own value.
                        For Each n As Xml.XmlNode In nodes
                            bookmarksLoaded += 1

                            Dim b As New clsBookmark
                            Dim attr As Xml.XmlAttribute

                            attr = n.Attributes("favurl")
                            If Not (IsNothing(attr)) Then
                                b.FavURL = System.Web.HttpUtility.HtmlDecode(attr.Value)
                            End If

                            attr = n.Attributes("icon")
                            If Not (IsNothing(attr)) Then
                            End If

                            attr = n.Attributes("id")
                            If Not (IsNothing(attr)) Then
                                b.Id = Integer.Parse(attr.Value)
                            End If

                            attr = n.Attributes("locked")
                            If Not (IsNothing(attr)) Then
                                ' Any non-zero number means locked: "2" gives True and "0" gives
                                ' False.
                                b.Locked = (Integer.Parse(attr.Value) <> 0)
                            End If

                            attr = n.Attributes("parentid")
                            If Not (IsNothing(attr)) Then
                                b.ParentId = Integer.Parse(attr.Value)
                            End If

                            attr = n.Attributes("primeid")
                            If Not (IsNothing(attr)) Then
                                b.PrimeFolderId = Integer.Parse(attr.Value)
                            End If

                            attr = n.Attributes("sortorder")
                            If Not (IsNothing(attr)) Then
                                b.SortOrder = Integer.Parse(attr.Value)
                            End If

                            attr = n.Attributes("tagid")
                            If Not (IsNothing(attr)) Then
                                b.TagId = Integer.Parse(attr.Value)
                            End If

                            attr = n.Attributes("title")
                            If Not (IsNothing(attr)) Then
                                b.Title = System.Web.HttpUtility.HtmlDecode(attr.Value)
                            End If

                            attr = n.Attributes("type")
                            If Not (IsNothing(attr)) Then
                                b.Type = CType(Integer.Parse(attr.Value), clsBookmark.BookmarkTypes)
                            End If

                            attr = n.Attributes("url")
                            If Not (IsNothing(attr)) Then
                                b.Url = System.Web.HttpUtility.HtmlDecode(attr.Value)
                            End If

                            ' Every bookmark element is added, with no filter like the folder type
                            ' test above.
                            clsBookmarkManager.Instance.AddBookmark(b, True)
                        Next

                        ' Refreshes the main form from the manager once all folders and bookmarks
                        ' are added.
                        frmMain.LoadPrimes()

                        MessageBox.Show(Me, String.Format("{0} prime folders and {1} bookmarks downloaded", foldersLoaded, bookmarksLoaded), "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ' Marks success so the error block below is skipped.
                        foundStatus = True

                        Me.Close()
                        Cursor.Current = Cursors.Default
                    End If
                End If
            End If

            ' Reached when the reply had no status element and no version 1.0 root, or when the
            ' browser had no document.
            If Not foundStatus Then
                MessageBox.Show(Me, "Error connecting to the CloudMarkers web site. Do you have an Internet connection?", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.Close()
                Cursor.Current = Cursors.Default
            End If
        End If

    End Sub

    ''' <summary>
    ''' The upload payload is the folder manager's own XML, written into every element named
    ''' xmlname; SubmitPage then posts the first form.
    ''' </summary>
    Private Sub FillUploadForm(ByRef obj As WebBrowser)
        Dim pfman As clsPrimeFolderManager = clsPrimeFolderManager.Instance
        Dim elem As HtmlElement

        ' Populate form and submit
        If obj.Document IsNot Nothing Then
            For Each elem In obj.Document.All.GetElementsByName("xmlname")
                elem.InnerText = pfman.GetAsXml()
            Next
        End If
    End Sub

    Private Sub FillDownloadForm(ByRef obj As WebBrowser)
        Dim pfman As clsPrimeFolderManager = clsPrimeFolderManager.Instance
        Dim elem As HtmlElement
        Dim rkey As RegistryKey
        Dim skey As RegistryKey
        Dim login As String = ""

        'We store some specific information inside the registry to make it easier for non-technical users.
        skey = Registry.CurrentUser.OpenSubKey("SOFTWARE", True)
        rkey = skey.CreateSubKey("Search-n-Mark")
        skey.Close()

        'Get the stored login information
        'If any part is missing, don't do anything else
        login = rkey.GetValue("smPass")
        ' GetValue returns Nothing for a missing value, which IsNullOrEmpty treats the same as an
        ' empty string.
        If String.IsNullOrEmpty(login) Then
            MessageBox.Show(Me, "Please enter your bookmark-cloud.example login information.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        login = rkey.GetValue("smUser")
        If String.IsNullOrEmpty(login) Then
            MessageBox.Show(Me, "Please enter your bookmark-cloud.example login information.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        login = rkey.GetValue("smEmail")
        If String.IsNullOrEmpty(login) Then
            MessageBox.Show(Me, "Please enter your bookmark-cloud.example login information.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Populate form and submit
        If obj.Document IsNot Nothing Then
            For Each elem In obj.Document.All.GetElementsByName("xmlname")
                ' The placeholder indexes do not follow the attribute order: {0} is the user, {1}
                ' the email and {2} the password, matching the argument order below.
                ' SecurityElement.Escape turns characters such as & and quotes into XML entities,
                ' so a user named a&b is sent as a&amp;b.
                elem.InnerText = String.Format("<snmdata version=""1.0"" username=""{0}"" password=""{2}"" email=""{1}""></snmdata>", _
                    System.Security.SecurityElement.Escape(CStr(rkey.GetValue("smUser"))), _
                    System.Security.SecurityElement.Escape(CStr(rkey.GetValue("smEmail"))), _
                    System.Security.SecurityElement.Escape(CStr(rkey.GetValue("smPass"))))
            Next
        End If
        rkey.Close()
    End Sub

    ''' <summary>
    ''' Submits only the page's first form; the reply page then raises DocumentCompleted again on
    ''' the same handler.
    ''' </summary>
    Private Sub SubmitPage(ByRef obj As WebBrowser)
        If obj.Document IsNot Nothing Then
            obj.Document.Forms(0).InvokeMember("submit")
        End If
    End Sub

End Class
