' C1Input: a small working stand-in for the ComponentOne control library of that name, written
' from the program's own calls, because no package registry here serves it. Only the members the
' program uses are present; the controls are the plain Windows Forms button and text box.

Namespace C1.Win.C1Input

    Public Enum VisualStyle
        Custom
        System
    End Enum

    Public Class C1Button
        Inherits Button
    End Class

    Public Class C1TextBox
        Inherits TextBox
        Implements System.ComponentModel.ISupportInitialize

        ' Kept so the designers' settings load; the text box always shows its own Text.
        Public Property TextDetached As Boolean
        Public Property VisualStyle As VisualStyle = VisualStyle.System

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
