Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' The measurement screen is shown modally: power-off (hold Menu) closes it with DialogResult OK,
        ''' and the polarimeter is then put to rest before the program ends.
        ''' </summary>
        Protected Overrides Sub OnRun()
            OnCreateMainForm()
            If Me.MainForm.ShowDialog() = DialogResult.OK Then
                digipolshutdown.shutdown()
                Do
                    Threading.Thread.Sleep(100)
                Loop Until digipolshutdown.completed
            End If
        End Sub
    End Class

End Namespace
