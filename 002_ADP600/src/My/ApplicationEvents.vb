Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' The measurement screen is shown modally: power-off (hold Menu) closes it with DialogResult OK,
        ''' and the polarimeter is then put to rest before the program ends. Software update, remote
        ''' development and the packing preset set dontshutdown and call Application.Exit from nested modal
        ''' windows, whose loops Mono leaves open: the program ends once Application.Exit has closed the
        ''' measurement screen (posted: ending inside it, which holds Mono's list of forms, stalls the end),
        ''' without the power-off shutdown.
        ''' </summary>
        Protected Overrides Sub OnRun()
            OnCreateMainForm()
            AddHandler Me.MainForm.FormClosing, Sub() If dontshutdown Then Threading.SynchronizationContext.Current.Post(Sub() End, Nothing)
            If Me.MainForm.ShowDialog() = DialogResult.OK Then
                digipolshutdown.shutdown()
                Do
                    Threading.Thread.Sleep(100)
                Loop Until digipolshutdown.completed
            End If
        End Sub
    End Class

End Namespace
