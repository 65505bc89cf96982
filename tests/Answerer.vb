Imports System.Reflection
Imports System.Threading

''' <summary>
''' Acts for the user while a test waits in a dialog that the code opened: every 100 ms it looks
''' at the open windows from a pool thread, answers each message box with the next of the given
''' answers (OK once they run out) and keeps its text, and once Form2's run has ended (its button
''' reads 閉じる) keeps the log and the total bar and presses the button.
''' </summary>
Friend Class Answerer
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Public Log As String
    Public TotalProgress As Integer
    Public ClosedByButton As Boolean
    ''' <summary>Runs on Form2's thread at each look while its run goes on.</summary>
    Public WhileRunning As Action(Of Form2)

    Private ReadOnly m_answers As Queue(Of DialogResult)
    Private ReadOnly m_seen As New HashSet(Of Form)
    Private ReadOnly m_timer As Timer

    Sub New(ByVal ParamArray answers() As DialogResult)
        m_answers = New Queue(Of DialogResult)(answers)
        m_timer = New Timer(AddressOf Look, Nothing, 100, 100)
    End Sub

    Private Sub Look(ByVal state As Object)
        If Not Monitor.TryEnter(Me) Then Return
        Try
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                If f.GetType().Name = "MessageBoxForm" AndAlso m_seen.Add(f) Then
                    Texts.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                    Dim answer As DialogResult = If(m_answers.Count > 0, m_answers.Dequeue(), DialogResult.OK)
                    f.Invoke(Sub() f.DialogResult = answer)
                ElseIf TypeOf f Is Form2 Then
                    f.Invoke(Sub() Look(DirectCast(f, Form2)))
                End If
            Next
        Catch ex As Exception
            ' A window closed while it was looked at; the next look goes on.
        Finally
            Monitor.Exit(Me)
        End Try
    End Sub

    Private Sub Look(ByVal f As Form2)
        If f.btnButton.Text <> "閉じる" Then
            If WhileRunning IsNot Nothing Then WhileRunning(f)
        ElseIf m_seen.Add(f) Then
            Log = f.txtLog.Text
            TotalProgress = f.ProgressBarTotal.Value
            ' Mono's Invoke does not pass through WndProc, so a ticked box closes the window at
            ' the next message it gets, as a pointer moving over it would send; a paint stands for it.
            If f.cbAutoClose.Checked Then f.Refresh()
        Else
            ClosedByButton = True
            f.btnButton.PerformClick()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Dispose()
    End Sub

End Class
