' Stands in for ManagedWinapi's SystemAccessibleObject (a wrapper over an accessibility object).
' A plain stand-in for a host this machine lacks: it reads name, value, description and children
' straight from the Accessibility.IAccessible it is given; given Nothing it has none of them.
Imports Accessibility

Namespace ManagedWinapi.Accessibility
    Public Class SystemAccessibleObject
        Private ReadOnly iacc As IAccessible, childId As Integer

        Public Sub New(iacc As IAccessible, childId As Integer)
            Me.iacc = iacc
            Me.childId = childId
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return If(iacc Is Nothing, Nothing, iacc.accName(childId))
            End Get
        End Property

        Public ReadOnly Property Value As String
            Get
                Return If(iacc Is Nothing, Nothing, iacc.accValue(childId))
            End Get
        End Property

        Public ReadOnly Property Description As String
            Get
                Return If(iacc Is Nothing, Nothing, iacc.accDescription(childId))
            End Get
        End Property

        ' A child that is an IAccessible of its own is wrapped with id 0; any other is a simple
        ' element of this object, wrapped with its 1-based child id.
        Public ReadOnly Property Children As SystemAccessibleObject()
            Get
                Dim list As New List(Of SystemAccessibleObject)
                If iacc IsNot Nothing AndAlso childId = 0 Then
                    For i As Integer = 1 To iacc.accChildCount
                        Dim c As IAccessible = TryCast(iacc.accChild(i), IAccessible)
                        list.Add(If(c Is Nothing, New SystemAccessibleObject(iacc, i), New SystemAccessibleObject(c, 0)))
                    Next
                End If
                Return list.ToArray()
            End Get
        End Property
    End Class
End Namespace
