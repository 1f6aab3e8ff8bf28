Imports System.IO

''' <summary>
''' Reads one Internet Explorer favourite, a .url file laid out as an INI file:
''' [InternetShortcut] followed by lines such as URL=http://www.example.com/ and IconFile=... .
''' Section and key names match whatever their case, and a missing one gives the default.
''' </summary>
Public Class clsIEFav
    Implements IDisposable

    ''' <summary>
    ''' Values keyed by section and key name joined with a tab; the first of repeated keys wins.
    ''' </summary>
    Private dictValues As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal strPath As String)
        Dim strSection As String = ""
        For Each strLine As String In File.ReadAllLines(strPath)
            strLine = strLine.Trim
            If strLine.StartsWith("[") And strLine.EndsWith("]") Then
                strSection = strLine.Substring(1, strLine.Length - 2).Trim
            ElseIf strLine.Contains("=") Then
                Dim strKey As String = strSection & vbTab & strLine.Substring(0, strLine.IndexOf("=")).Trim
                If Not dictValues.ContainsKey(strKey) Then
                    dictValues.Add(strKey, strLine.Substring(strLine.IndexOf("=") + 1).Trim)
                End If
            End If
        Next
    End Sub

    Public Function GetString(ByVal strSection As String, ByVal strKey As String, ByVal strDefault As String) As String
        Dim strValue As String = Nothing
        If dictValues.TryGetValue(strSection & vbTab & strKey, strValue) Then
            Return strValue
        End If
        Return strDefault
    End Function

    ''' <summary>
    ''' The file is read whole in the constructor, so nothing stays open to release.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
