' Stands in for the SHDocVw and mshtml COM interop libraries (Internet Explorer's shell windows and
' HTML documents). A plain stand-in for a host this machine lacks: no Internet Explorer runs here,
' so the shell window lists are always empty.
Namespace SHDocVw
    Public Class InternetExplorer
        Public Property Document As Object
        Public Property LocationName As String
        Public Property LocationURL As String
        Public Property AddressBar As Boolean
        Public Property HWND As Integer
    End Class

    Public Class ShellWindows
        Implements IEnumerable
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New InternetExplorer() {}.GetEnumerator()
        End Function
    End Class

    Public Class ShellWindowsClass
        Inherits ShellWindows
    End Class
End Namespace

Namespace mshtml
    Public Class HTMLDocument
        Public Property title As String
        Public Property url As String
        Public Function hasFocus() As Boolean
            Return False
        End Function
    End Class
End Namespace
