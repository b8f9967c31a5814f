Imports System.ComponentModel
Imports System.Windows
Public Class WPFTextBox
    Inherits System.Windows.Controls.TextBox

    ''' <summary>
    ''' Registers InputMode as a dependency property so it can be bound or styled. Boxes that never
    ''' set it behave as Normal.
    ''' </summary>
    Public Shared ReadOnly InputModeProperty As DependencyProperty = DependencyProperty.Register("InputMode", GetType(MyTextBoxMode), GetType(WPFTextBox), New PropertyMetadata(MyTextBoxMode.Normal))
    <Bindable(True), Category("Data"), DefaultValue("Normal"), Description("Work mode")>
    Public Property InputMode As MyTextBoxMode
        Get
            Return GetValue(InputModeProperty)
        End Get
        Set(value As MyTextBoxMode)
            SetValue(InputModeProperty, value)
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        ' Pasting does not raise PreviewTextInput, so pasted text is checked separately by
        ' TextBoxPastingEventHandler.
        System.Windows.DataObject.AddPastingHandler(Me, AddressOf TextBoxPastingEventHandler)
    End Sub

    ''' <summary>
    ''' Setting e.Handled to True drops the typed text before it reaches the box.
    ''' </summary>
    Private Sub WPFTextBox_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Me.PreviewTextInput
        Dim mytextbox = TryCast(sender, WPFTextBox)
        Select Case mytextbox.InputMode
            Case MyTextBoxMode.OnlyDigits
                Dim iNumber As Integer
                ' Only the new characters are tested, so each keystroke must parse as an integer
                ' by itself: "5" passes, while "-" and "." are blocked.
                If Not Int32.TryParse(e.Text, iNumber) Then
                    e.Handled = True
                End If

            Case MyTextBoxMode.DigitsWithDecimal
                ' A "." is let through only when the box has no dot yet. Typing "." into "3.5"
                ' falls through to Double.TryParse("."), which fails, so the dot is blocked.
                If e.Text = "." And mytextbox.Text.IndexOf(".") = -1 Then
                    Return
                End If
                Dim dNumber As Double
                If Not Double.TryParse(e.Text, dNumber) Then
                    e.Handled = True
                End If

            Case MyTextBoxMode.Normal

        End Select
    End Sub
    Private Sub TextBoxPastingEventHandler(sender As Object, e As DataObjectPastingEventArgs)
        Dim mytextbox = TryCast(sender, WPFTextBox)
        If mytextbox.InputMode = MyTextBoxMode.Normal Then
            Return
        End If

        ' A paste that is not text yields Nothing, which fails both TryParse calls and ends up
        ' cancelled.
        Dim sTempText As String = TryCast(e.DataObject.GetData(GetType(String)), String)
        Select Case mytextbox.InputMode
            Case MyTextBoxMode.OnlyDigits
                Dim myIntNumber As Integer
                ' Only the pasted text is tested, not the text that would result once it is
                ' inserted.
                If Int32.TryParse(sTempText, myIntNumber) Then
                    Return
                End If

            Case MyTextBoxMode.DigitsWithDecimal
                Dim myDoubleNumber As Double
                If Double.TryParse(sTempText, myDoubleNumber) Then
                    Return
                End If
        End Select

        ' Reached when the paste fails the parse for its mode; this cancels the paste command.
        e.CancelCommand()
        e.Handled = True

    End Sub
End Class
