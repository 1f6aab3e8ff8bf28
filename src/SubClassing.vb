Imports System.Security.Permissions

Public Class SubClassing
    Inherits NativeWindow

    ''' <summary>
    ''' Handlers receive the message ByRef, so they can alter it before the default processing below
    ''' sees it.
    ''' </summary>
    Public Event CallBackProc(ByRef m As Message)
    Dim m_Subclassed As Boolean = False

    Public Sub New(ByVal handle As System.IntPtr)
        MyBase.New()
        ' Attaching to an existing handle routes that window's messages through WndProc.
        MyBase.AssignHandle(handle)
    End Sub

    Public Property SubClass() As Boolean
        Get
            Return m_Subclassed
        End Get
        Set(value As Boolean)
            m_Subclassed = value
        End Set
    End Property

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' When SubClass is False, messages go straight to the base handler without raising the
        ' event.
        If m_Subclassed Then
            RaiseEvent CallBackProc(m)
        End If

        MyBase.WndProc(m)
    End Sub
End Class
