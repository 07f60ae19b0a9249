' Sweeps the polarimeter's stepper back and forth between fixed limits on a background thread.
' start chooses the limits from the step resolution and launches ThreadTaskSetup, which cancels
' any running full read, then steps until the shared finish flag is set, tracking cycles and
' status.
Imports System.Threading
Partial Public Module modpolarimeter
    Public Enum scandirections As Integer
        left = -1
        right = 1
    End Enum
    Public Enum resultreadtypes As Byte
        measurement
        zero
        span
    End Enum

    Partial Public Class classThreadExercise
        Public Sub start()
            Dim threadnew As New System.Threading.Thread(AddressOf ThreadTaskSetup)
            ' Comparing rounded invariant-culture text avoids exact float equality; the
            ' 0.005-degree instrument gets twice the range.
            If digipol.degreesperstep().ToString("0.000", System.Globalization.CultureInfo.InvariantCulture) = "0.005" Then
                ' Mini polarimeter
                STEPMIN = -16000
                STEPMAX = 16000
            Else
                ' Full size polarimeter
                STEPMIN = -8000
                STEPMAX = 8000
            End If
            threadnew.IsBackground = True
            threadnew.Start()
        End Sub
        Private Sub ThreadTaskSetup()
            Dim imessage As String = ""
            numberofcycles = 0
            direction = 1
            stepvalue = 0
            If digipolfullread.busy Then
                digipolfullread.cancel = True
                ' Waits for the read to stop before this loop starts moving the stepper.
                Do
                    System.Threading.Thread.Sleep(100)
                Loop While digipolfullread.busy
            End If
            finish = False
            running = True
            status = statuses.reading
            Do
                digipol.StepperMove(0, stepvalue)
                ' Direction 0 counts up and any other value counts down, so the sweep starts
                ' toward STEPMIN.
                If direction = 0 Then
                    stepvalue += STEPINTERVAL
                Else
                    stepvalue -= STEPINTERVAL
                End If

                ' Overshoot is pulled one interval back inside before it is sent: with limit 8000
                ' and interval 100, 8100 becomes 7900 and the sweep reverses; only upper reversals
                ' count a cycle.
                If stepvalue > STEPMAX Then
                    direction = 1
                    stepvalue = STEPMAX - STEPINTERVAL
                    numberofcycles += 1
                ElseIf stepvalue < STEPMIN Then
                    direction = 0
                    stepvalue = STEPMIN + STEPINTERVAL
                End If
                System.Threading.Thread.Sleep(STEPINTERVAL)
            Loop Until finish
            status = statuses.finished
            running = False
        End Sub

        Public Enum statuses As Byte
            idle
            reading
            quiting
            finished
        End Enum
    End Class

End Module
