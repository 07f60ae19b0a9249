' Drives a temperature controller over an FTDI serial link and derives a temperature status from
' recent readings. Every Get and Set helper builds a hex command string and hands it to
' SendCommand. SendCommand frames it as an asterisk, a two-digit address, the command and a
' checksum from CalcChecksumTC3625, writes it, and collects reply characters until a caret arrives
' or one second passes. Getters strip the first character and the last three, then parse the
' remaining hex, with most values in hundredths; setters send their value as eight hex digits,
' usually after multiplying by 100. calcstatus runs separately, comparing the selected method's
' set temperature with the temperature history to set status and the autozero bits.
Imports System.Math
Imports System.Globalization

Imports O2S.Components.PDF4NET

Imports System.Data.SqlServerCe

Imports System.Threading
Imports System.Text

Partial Public Module modpolarimeter
    Partial Public Class classDigiTEC
        ''' <summary>
        ''' Recomputes status from the set temperature of the selected method and the recent
        ''' temperature history. After a setpoint change status holds notready until five recent
        ''' readings sit within tolerance, and a temperature error overrides whatever was chosen.
        ''' </summary>
        Public Overloads Sub calcstatus()
            Dim i, stc As Integer
            Dim changed As Boolean
            ' Static, so this instance keeps the setpoint seen on its previous call; comparing
            ' against it is how a change of setpoint between calls is detected.
            Static laststatus As Double

            stc = 0
            changed = False

            ' Guards the indexing of methods.items below; without a valid selection the status is
            ' left exactly as it was.
            If methods.selected >= methods.items.Count Then
                Exit Sub
            End If

            If methods.items.Count = 0 Then
                status = statuses.notready
                Exit Sub
            End If

            setpoint = methods.items(methods.selected).settemp

            ' Values are compared at two decimals so tiny floating differences do not reset the
            ' status; for example 25.001 and 24.999 both round to 25.00 and count as unchanged.
            If Round(setpoint, 2) <> Round(laststatus, 2) Then
                status = statuses.notready
                laststatus = setpoint
                changed = True
            End If

            ' At least six history entries are required, although only the first five,
            ' previoustemps(0, 0) to previoustemps(0, 4), are compared.
            If noofprevioustemps > 5 Then
                For i = 0 To 4     'look 5 recent entries in queue
                    ' With setpoint 25 and a tolerance of 0.05, readings 25.01, 24.98, 25.04,
                    ' 25.00 and 24.97 all pass and give stc = 5; a single reading of 25.06 leaves
                    ' stc at 4 and the status is not stable.
                    If Abs(previoustemps(0, i) - setpoint) < digitec.ticktol Then
                        stc += 1
                    End If
                Next

                If stc = 5 Then
                    status = statuses.stable

                    ' Bit 8 of optics.autozero is raised only when autocalib is non-zero, bit 2 is
                    ' already set and bit 8 is still clear, so it is set once per settled period.
                    If globals.config.service.autocalib <> 0 And (optics.autozero And 2) <> 0 And Not ((optics.autozero And 8) <> 0) Then
                        optics.autozero = optics.autozero Or 8
                    End If
                Else
                    ' A notready status is kept until the readings settle, so only a status that
                    ' was already past notready drops to unstable.
                    If status <> statuses.notready Then
                        status = statuses.unstable
                    End If

                    If changed Then
                        ' Bit 2 is raised only on the call that saw the setpoint change; on later
                        ' unsettled calls it keeps whatever value it had.
                        optics.autozero = optics.autozero Or 2 'we should prime autozero.
                    End If
                    ' 247 is &HF7, which clears bit 8 and keeps every other bit, so the stable
                    ' branch can raise bit 8 again once the readings settle.
                    optics.autozero = optics.autozero And 247


                End If
            End If


            ' Checked last so that a positive temperrors count wins over any status chosen above.
            If temperrors > 0 Then
                status = statuses.errors
            End If

        End Sub


        ''' <summary>
        ''' Stored as a Byte; the members take the values 0 to 4 in declaration order.
        ''' </summary>
        Public Enum statuses As Byte
            notready
            startingup
            unstable
            stable
            errors
        End Enum

        ':/ the point of passing status in this way is to stop it being messed around in the entire code.



        Public Function IsAnyBodyThere() As Boolean
            Dim res As D2XX_mod.FT_STATUS
            Dim test As Boolean
            Dim power As Integer = 0

            ' Probes the controller with the power-state query; the value written to power is
            ' discarded, and only whether a valid exchange happened counts.
            test = GetPOWEROFFON(power)

            If Not test Then
                ' On failure both FTDI buffers are purged to drop partial or stale bytes, and
                ' after 500 ms the query is repeated once; that second result is final.
                res = D2XX_mod.FT_Purge(ftdi_tec_handle, D2XX_mod.FT_PURGE_.FT_PURGE_RX Or D2XX_mod.FT_PURGE_.FT_PURGE_TX)
                Thread.Sleep(500)
                test = GetPOWEROFFON(power)
            End If
            Return test
        End Function

        ''' <summary>
        ''' The Get wrappers that follow differ only in the command code passed to GetSingle; each
        ''' returns False when the exchange or the hex parse fails, and then leaves its ByRef
        ''' argument unchanged.
        ''' </summary>
        Public Function GetINPUT1(ByRef temp As Single) As Boolean
            Dim test As Boolean
            test = GetSingle("01", temp)
            Return test
        End Function

        Public Function GetINPUT2(ByRef temp As Single) As Boolean
            Dim test As Boolean
            test = GetSingle("06", temp)
            Return test
        End Function

        Public Function GetINPUT1OFFSET(ByRef offset As Single) As Boolean
            Dim test As Boolean
            test = GetSingle("5a", offset)
            Return test
        End Function

        Public Function GetINPUT2OFFSET(ByRef offset As Single) As Boolean
            Dim test As Boolean
            test = GetSingle("5b", offset)
            Return test
        End Function

        Public Function GetPROPORTIONALBANDWIDTH(ByRef p As Single) As Boolean
            Dim test As Boolean
            test = GetSingle("51", p)
            Return test
        End Function

        Public Function GetINTEGRALGAIN(ByRef i As Single) As Boolean
            Dim test As Boolean
            test = GetSingle("52", i)
            Return test
        End Function

        Public Function GetDERIVATIVEGAIN(ByRef d As Single) As Boolean
            Dim test As Boolean
            test = GetSingle("53", d)
            Return test
        End Function

        Public Function GetDEADBAND(ByRef d As Single) As Boolean
            Dim test As Boolean
            test = GetSingle("59", d)
            Return test
        End Function

        Public Function GetHEATMULTIPLIER(ByRef d As Single) As Boolean
            Dim test As Boolean
            test = GetSingle("5c", d)
            Return test
        End Function

        Public Function GetCOOLMULTIPLIER(ByRef d As Single) As Boolean
            Dim test As Boolean
            test = GetSingle("5d", d)
            Return test
        End Function

        ''' <summary>
        ''' Sends the command with no data to address 0 and decodes the reply as a signed 32-bit hex
        ''' number in hundredths.
        ''' </summary>
        Public Function GetSingle(ByVal command As String, ByRef value As Single) As Boolean
            'return format is * address + sign + 8 hex characters + 2 char CS + CR

            Dim test As Boolean
            Dim replystring As String = ""
            Dim tempint As Integer
            test = SendCommand(&H0, command, replystring)
            If test Then
                ' Replies of two characters or fewer count as failure, including the empty reply
                ' SendCommand leaves after repeated response errors.
                If replystring.Length > 2 Then
                    ' Dropping the first character and the last three leaves the hex digits; a
                    ' 12-character reply with 000009C4 in the middle yields 000009C4, which parses
                    ' to 2500 and returns 25.00.
                    replystring = replystring.Substring(1) 'remove first address character
                    replystring = replystring.Substring(0, replystring.Length - 3) 'remove checksum chars and CR - checksum from device is now always bogus so don't test
                    Try
                        ' NumberStyles.HexNumber reads eight digits as two's complement, so
                        ' FFFFFF9C becomes -100 and the value -1.00; a non-hex character or more
                        ' than eight digits throws and makes the result False.
                        tempint = Int32.Parse(replystring, NumberStyles.HexNumber)
                        value = tempint / 100
                    Catch ex As Exception
                        test = False
                    End Try
                Else
                    test = False
                End If
            End If

            Return test
        End Function

        Public Function GetPOWEROFFON(ByRef power As Integer) As Boolean
            'returns 00000000 if off and 00000001 if on
            Dim test As Boolean
            Dim command, replystring As String
            replystring = ""
            command = "46"
            test = SendCommand(&H0, command, replystring)
            If test Then
                If replystring.Length > 2 Then
                    replystring = replystring.Substring(1) 'remove first address character
                    replystring = replystring.Substring(0, replystring.Length - 3) 'remove checksum chars and CR - checksum from device is now always bogus so don't test
                    Try
                        ' Prefixing &H and converting with CType gives the integer value of the
                        ' hex digits; text that is not valid hex throws and turns the result to
                        ' False.
                        power = CType("&H" & replystring, Integer)
                    Catch ex As Exception
                        test = False
                    End Try

                Else
                    test = False
                End If
            End If

            Return test

        End Function

        Public Function GetPOWEROUTPUT(ByRef output As Single) As Boolean
            Dim test As Boolean
            Dim replystring As String = ""
            Dim tempint As Integer
            Dim command As String
            command = "02"
            test = SendCommand(&H0, command, replystring)
            If test Then
                If replystring.Length > 2 Then
                    replystring = replystring.Substring(1) 'remove first address character
                    replystring = replystring.Substring(0, replystring.Length - 3) 'remove checksum chars and CR - checksum from device is now always bogus so don't test
                    Try
                        tempint = Int32.Parse(replystring, NumberStyles.HexNumber)
                        ' The raw value is scaled to a percentage of 511: 511 gives 100, 255 gives
                        ' about 49.9, and negative raw values give negative percentages.
                        output = tempint / 511 * 100
                    Catch ex As Exception
                        test = False
                    End Try
                Else
                    test = False
                End If
            End If

            Return test
        End Function

        Public Function GetALARMSTATUS(ByRef alarms As Integer) As Boolean
            Dim test As Boolean
            Dim command, replystring As String
            replystring = ""
            command = "05"
            test = SendCommand(&H0, command, replystring)
            If test Then
                If replystring.Length > 2 Then
                    replystring = replystring.Substring(1) 'remove first address character
                    replystring = replystring.Substring(0, replystring.Length - 3) 'remove checksum chars and CR - checksum from device is now always bogus so don't test
                    Try
                        ' The whole hex word is returned unscaled, unlike the readings parsed by
                        ' GetSingle.
                        alarms = CType("&H" & replystring, Integer)
                    Catch ex As Exception
                        test = False
                    End Try

                Else
                    test = False
                End If
            End If

            Return test

        End Function

        Public Function GetEEPROMWRITEENABLE(ByRef enable As Integer) As Boolean
            Dim test As Boolean
            Dim command, replystring As String
            replystring = ""
            command = "4c"
            test = SendCommand(&H0, command, replystring)
            If test Then
                If replystring.Length > 2 Then
                    replystring = replystring.Substring(1) 'remove first address character
                    replystring = replystring.Substring(0, replystring.Length - 3) 'remove checksum chars and CR - checksum from device is now always bogus so don't test
                    Try
                        enable = CType("&H" & replystring, Integer)
                    Catch ex As Exception
                        test = False
                    End Try

                Else
                    test = False
                End If
            End If

            Return test

        End Function

        Public Function GetFIXEDESIREDCONTROL(ByRef temp As Integer) As Boolean  '32bit
            Dim test As Boolean
            Dim replystring As String = ""
            Dim command As String
            command = "50"
            test = SendCommand(&H0, command, replystring)
            If test Then
                If replystring.Length > 2 Then
                    replystring = replystring.Substring(1) 'remove first address character
                    replystring = replystring.Substring(0, replystring.Length - 3) 'remove checksum chars and CR - checksum from device is now always bogus so don't test
                    Try
                        ' Returned as the raw 32-bit integer with no division by 100, matching the
                        ' unscaled encoding used by SetFIXEDESIREDCONTROL.
                        temp = Int32.Parse(replystring, NumberStyles.HexNumber)
                    Catch ex As Exception
                        test = False
                    End Try

                Else
                    test = False
                End If
            End If

            Return test
        End Function

        Public Function SetFIXEDESIREDCONTROL(ByRef temp As Integer) As Boolean  '32bit
            Dim test As Boolean
            Dim replystring As String = ""
            Dim command As String

            ' The integer goes out as exactly eight lowercase hex digits with no scaling;
            ' negatives appear in two's complement, for example -1 as ffffffff.
            command = "1c" & temp.ToString("x8")

            test = SendCommand(&H0, command, replystring)

            Return test
        End Function

        Public Function SetINPUT1OFFSET(ByVal offset As Single) As Boolean
            Dim test As Boolean
            Dim temp As Integer
            Dim replystring As String = ""
            Dim command As String
            ' Assigning a Single to an Integer rounds to the nearest whole number, halves to the
            ' even neighbour, so 1.234 goes out as 123 and 0.125 as 12 (0000000c); -1.00 becomes
            ' ffffff9c, which GetSingle decodes back to -1.00. A scaled value beyond the Integer
            ' range throws OverflowException instead of returning False.
            temp = offset * 100
            command = "26" & temp.ToString("x8")
            test = SendCommand(&H0, command, replystring)
            Return test
        End Function

        Public Function SetINPUT2OFFSET(ByVal offset As Single) As Boolean
            Dim test As Boolean
            Dim temp As Integer
            Dim replystring As String = ""
            Dim command As String
            temp = offset * 100
            command = "27" & temp.ToString("x8")
            test = SendCommand(&H0, command, replystring)
            Return test
        End Function

        Public Function SetPROPORTIONALBANDWIDTH(ByVal p As Single) As Boolean
            Dim test As Boolean
            Dim temp As Integer
            Dim replystring As String = ""
            Dim command As String
            temp = p * 100
            ' Same encoding as SetINPUT1OFFSET; the setters differ only in command code, and their
            ' reply content is ignored, so True only means the caret arrived in time.
            command = "1d" & temp.ToString("x8")
            test = SendCommand(&H0, command, replystring)
            Return test
        End Function

        Public Function SetINTEGRALGAIN(ByVal i As Single) As Boolean
            Dim test As Boolean
            Dim temp As Integer
            Dim replystring As String = ""
            Dim command As String
            temp = i * 100
            command = "1e" & temp.ToString("x8")
            test = SendCommand(&H0, command, replystring)
            Return test
        End Function

        Public Function SetDERIVATIVEGAIN(ByVal d As Single) As Boolean
            Dim test As Boolean
            Dim temp As Integer
            Dim replystring As String = ""
            Dim command As String
            temp = d * 100
            command = "1f" & temp.ToString("x8")

            test = SendCommand(&H0, command, replystring)
            Return test
        End Function

        Public Function SetDEADBAND(ByVal d As Single) As Boolean
            Dim test As Boolean
            Dim temp As Integer
            Dim replystring As String = ""
            Dim command As String
            temp = d * 100
            command = "25" & temp.ToString("x8")

            test = SendCommand(&H0, command, replystring)
            Return test
        End Function

        Public Function SetHEATMULTIPLIER(ByVal d As Single) As Boolean
            Dim test As Boolean
            Dim temp As Integer
            Dim replystring As String = ""
            Dim command As String
            temp = d * 100
            command = "0c" & temp.ToString("x8")

            test = SendCommand(&H0, command, replystring)
            Return test
        End Function

        Public Function SetCOOLMULTIPLIER(ByVal d As Single) As Boolean
            Dim test As Boolean
            Dim temp As Integer
            Dim replystring As String = ""
            Dim command As String
            temp = d * 100
            command = "0d" & temp.ToString("x8")

            test = SendCommand(&H0, command, replystring)
            Return test
        End Function

        Public Function SetEEPROMWRITEENABLE(ByVal enable As Integer) As Boolean
            Dim test As Boolean
            Dim replystring As String = ""
            Dim command As String
            ' Sent unscaled, like SetFIXEDESIREDCONTROL.
            command = "34" & enable.ToString("x8")
            test = SendCommand(&H0, command, replystring)
            Return test
        End Function

        Public Overloads Function SetPOWERONOFF(ByVal power As Integer) As Boolean
            Dim test As Boolean
            Dim replystring As String = ""
            Dim command As String
            ' While the collector runs, its pause flag is raised and 500 ms allowed before this
            ' command goes out, so the two do not interleave on the one handle; the flag is
            ' cleared afterwards even if the collector was not running.
            If digiTECCollect.running Then
                digiTECCollect.pause = True
                Thread.Sleep(500)
            End If
            command = "2d" & power.ToString("x8")
            test = SendCommand(&H0, command, replystring)
            digiTECCollect.pause = False

            Return test
        End Function

        Private Function SendCommand(ByVal address As Byte, ByVal command As String, ByRef reply As String) As Boolean
            'returns true if successful
            'YOU SHOULD ALREADY HAVE THE FT_TEC_HANDLE
            'this function sends one byte at a time and waits for the carat to be returned - this carat signifies the end of transmission.
            'therefore no need to regulate response as it only returns once the command is processed.

            Dim success As Boolean
            Dim byteoutput() As Byte
            Dim byteinput(10) As Byte
            Dim bytesoutput As Long
            Dim bytesinput As Integer
            Dim bytesavail As Integer
            Dim bytesoutstanding As Integer
            Dim ftstatus As D2XX_mod.FT_STATUS
            Dim checksumstring As String
            Dim computedchecksum As Integer
            Dim stringout As String
            Dim timedout As Boolean
            Dim stpwdelalreadyread As Boolean
            Dim stpw As New Stopwatch
            Dim responseerrorcount As Integer
            Dim responseerror As Boolean

            responseerrorcount = 0

            ' For command "46" at address 0 the frame is "*0046", then checksum "ca" (48+48+52+54
            ' = 202 over "0046"), then a carriage return.
            stringout = "*" & address.ToString("x2")
            stringout &= command
            checksumstring = stringout
            ' Substring(1) leaves the asterisk out of the checksum.
            computedchecksum = CalcChecksumTC3625(checksumstring.Substring(1))
            stringout &= computedchecksum.ToString("x2")
            stringout &= vbCr

            byteoutput = System.Text.Encoding.ASCII.GetBytes(stringout)

            Do
                ftstatus = D2XX_mod.FT_WriteStream(ftdi_tec_handle, byteoutput, byteoutput.Length, bytesoutput)
                stpw.Reset()
                stpw.Start()
                timedout = False
                ' The first time bytes are reported nothing is read; reading starts on the next
                ' pass, so each attempt costs one extra poll before the first character.
                stpwdelalreadyread = True
                ' Zeroed before each attempt so a caret read during a previous attempt cannot end
                ' the new wait immediately.
                byteinput(0) = 0
                Do Until Chr(byteinput(0)) = "^" Or timedout
                    ftstatus = D2XX_mod.FT_GetStatus(ftdi_tec_handle, bytesinput, bytesavail, bytesoutstanding)
                    If bytesinput > 0 Then
                        If stpwdelalreadyread Then
                            stpwdelalreadyread = False
                            'read to make sure stopwatch thing is not left over from command before.
                        Else
                            ' Reads one byte at a time, so the caret test sees each character as
                            ' it arrives, and the caret itself is appended to reply.
                            ftstatus = D2XX_mod.FT_Read(ftdi_tec_handle, byteinput, 1, bytesavail)
                            reply &= Chr(byteinput(0))
                        End If
                    Else
                        Thread.Sleep(10)
                    End If

                    ' The timeout is measured from the write, not from the last byte received, so
                    ' any reply that takes longer than one second in total is cut off.
                    If stpw.ElapsedMilliseconds > 1000 Then
                        timedout = True
                    End If


                Loop
                If timedout = False Then
                    responseerror = False
                    ' A reply needs at least nine characters, and eight X characters after the
                    ' first one are treated as an error reply.
                    If reply.Length < 9 Then
                        responseerror = True
                    Else
                        If reply.Substring(1, 8) = "XXXXXXXX" Then
                            responseerror = True
                        Else
                            success = True
                        End If
                    End If

                    ' On a bad reply the partial text is dropped and both buffers are purged after
                    ' 100 ms before the frame is resent; after two bad replies the loop stops with
                    ' reply empty.
                    If responseerror Then
                        success = False
                        reply = ""
                        responseerrorcount += 1
                        Thread.Sleep(100)
                        ftstatus = D2XX_mod.FT_Purge(ftdi_tec_handle, D2XX_mod.FT_PURGE_.FT_PURGE_RX Or D2XX_mod.FT_PURGE_.FT_PURGE_TX)
                    End If
                Else
                    ' A timeout also ends the loop through success, but the return value below
                    ' reports it as failure.
                    success = True
                End If

            Loop Until success Or responseerrorcount >= 2

            ' The result reflects only whether the last attempt timed out; after two bad replies
            ' it is True with an empty reply, which callers reject by length.
            Return Not timedout

        End Function

        ''' <summary>
        ''' Sums the ASCII codes of every character and keeps the low byte, so the result is 0 to
        ''' 255 and wraps; for example a sum of 300 gives 44.
        ''' </summary>
        Private Function CalcChecksumTC3625(ByVal data As String) As Integer
            Dim i As Integer = 0
            Dim csum As Integer = 0

            For i = 0 To data.Length - 1
                csum += Asc(data.Substring(i, 1))
            Next

            Return (csum And &HFF)

        End Function

    End Class

End Module
