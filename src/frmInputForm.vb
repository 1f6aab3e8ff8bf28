''' <summary>
''' Small dialog that asks for one line of text: the caption and the prompt are given to the
''' constructor, Input presets and returns the text, and OK or Cancel closes it with that result.
''' </summary>
Public Class frmInputForm

    Public Sub New(ByVal strCaption As String, ByVal strPrompt As String)
        InitializeComponent()
        Me.Text = strCaption
        lblPrompt.Text = strPrompt
    End Sub

    Public Property Input() As String
        Get
            Return txtInput.Text
        End Get
        Set(ByVal value As String)
            txtInput.Text = value
        End Set
    End Property

End Class
