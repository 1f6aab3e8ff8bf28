Imports System.Runtime.CompilerServices

Namespace Utils
    ''' <summary>
    ''' Text helpers for writing bookmarks and prime folders as XML.
    ''' </summary>
    Public Module StringExtensions
        ''' <summary>
        ''' Encodes the text, quotes included, so that it can stand inside a quoted XML attribute;
        ''' HttpUtility.HtmlDecode gives the text back.
        ''' </summary>
        <Extension()>
        Public Function HTMLEncode(ByVal strText As String) As String
            Return System.Web.HttpUtility.HtmlEncode(strText)
        End Function
    End Module
End Namespace
