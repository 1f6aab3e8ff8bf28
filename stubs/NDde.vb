' Stands in for NDde's DdeClient (a DDE conversation with another program). A plain stand-in for a
' host this machine lacks: no DDE server exists here, so Connect fails as with no server running.
Imports System.ComponentModel

Namespace NDde.Client
    Public Class DdeClient
        Private ReadOnly service As String, topic As String

        Public Sub New(service As String, topic As String, synchronizingObject As ISynchronizeInvoke)
            Me.service = service
            Me.topic = topic
        End Sub

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return False
            End Get
        End Property

        Public Sub Connect()
            Throw New InvalidOperationException("No DDE server answers for " & service & "|" & topic & ".")
        End Sub

        Public Function Request(item As String, timeout As Integer) As String
            Throw New InvalidOperationException("The DDE client is not connected.")
        End Function

        Public Sub Disconnect()
            Throw New InvalidOperationException("The DDE client is not connected.")
        End Sub
    End Class
End Namespace
