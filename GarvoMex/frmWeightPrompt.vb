''' <summary>
''' A modal prompt with a caption and one text box. A numeric prompt closes on OK only with a
''' number in the box; a text prompt takes any text. UserResponse holds what was typed.
''' </summary>
Public Class frmWeightPrompt
    Private IsNumericPrompt As Boolean

    Public Property UserResponse As String = String.Empty

    Public Sub New(ByVal caption As String, ByVal title As String, ByVal numeric As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        SetCaption(caption, title, numeric)
    End Sub

    ''' <summary>Readies the same window for another prompt.</summary>
    Public Sub SetCaption(ByVal caption As String, ByVal title As String, ByVal numeric As Boolean)
        lblCaption.Text = caption
        Me.Text = title
        IsNumericPrompt = numeric
        txtResponse.Text = String.Empty
        UserResponse = String.Empty
    End Sub

    Private Sub frmWeightPrompt_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Display.CenterByHWND(POShandle, Me, False, 0)
    End Sub

    Private Sub frmWeightPrompt_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        WeightPromptHandle = Me.Handle
        txtResponse.Focus()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If IsNumericPrompt AndAlso Not IsNumeric(txtResponse.Text) Then
            txtResponse.SelectAll()
            txtResponse.Focus()
            Exit Sub
        End If
        UserResponse = txtResponse.Text
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
