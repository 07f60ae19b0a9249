Imports System.IO

''' <summary>
''' Manages a removable USB drive that appears as a root folder named USBDisk* or USBStick*, and
''' moves data between it and the local \SDMemory\ADP600 tree. Each public operation first resolves
''' the drive with singleusbdiskname and then checks noofusbdisks, doing nothing or returning False
''' or an empty list unless exactly one drive is present. Exports and backups build a tree on the
''' drive of &lt;drive&gt;\&lt;serialno&gt;\&lt;action or Backups&gt;\&lt;yyMMdd_HHmmss&gt;, where
''' the timestamp is taken once per call so every file of one run lands in the same folder. Restore
''' and clone copy .sdf database files into \SDMemory\ADP600\Databases\ and then reload several
''' objects from them, while update support checks a compatibility list on the drive and mirrors
''' folders into the User area. Most steps turn exceptions into a False result instead of throwing,
''' but a few calls sit outside any Try.
''' </summary>
Public Class classUSBDisk
    ''' <summary>
    ''' Stays -1 until the first noofusbdisks call that is allowed to update it.
    ''' </summary>
    Public lastnoofusbdisks As Integer = -1

    ''' <summary>
    ''' The count is of matching folder names directly under the root "\", so two folders "USBDisk"
    ''' and "USBDisk2" give 2. Pass updatelast False to count without changing lastnoofusbdisks.
    ''' </summary>
    Public Function noofusbdisks(Optional ByVal updatelast As Boolean = True) As Integer
        '    Counts number of attached USB disks (returns 0 if none, 1 if one, or more than one).

        Dim rootdir As DirectoryInfo = New DirectoryInfo("\")
        Dim folders As IO.DirectoryInfo()
        Dim count As Integer = 0

        folders = rootdir.GetDirectories
        For Each folder As DirectoryInfo In folders
            ' The trailing * accepts any suffix, so "USBStick1" matches while "MyUSBDisk" does
            ' not. The "\" added to both sides does not change the outcome.
            If "\" & folder.Name Like "\USBDisk*" Or "\" & folder.Name Like "\USBStick*" Then
                count += 1
            End If
        Next
        If updatelast Then
            lastnoofusbdisks = count
        End If
        Return count
    End Function

    ''' <summary>
    ''' name keeps the full path of the last matching folder. usbdiskname is only written when
    ''' exactly one matches, so callers that pass "" get "" back otherwise. Callers in this class
    ''' ignore the Boolean and check the count again with noofusbdisks.
    ''' </summary>
    Public Function singleusbdiskname(ByRef usbdiskname As String) As Boolean
        '    Counts number of attached USB disks (if only 1, returns its name, and returns True); returns False if 0 or >1.

        Dim rootdir As DirectoryInfo = New DirectoryInfo("\")
        Dim folders As IO.DirectoryInfo()
        Dim count As Integer = 0
        Dim name As String = ""

        folders = rootdir.GetDirectories
        For Each folder As DirectoryInfo In folders
            If "\" & folder.Name Like "\USBDisk*" Or "\" & folder.Name Like "\USBStick*" Then
                count += 1
                name = folder.FullName
            End If
        Next
        If count = 1 Then
            usbdiskname = name
            Return True
        Else
            Return False
        End If
    End Function

    Public Function movepdf() As Boolean
        Return moveorcopypdf(True)
    End Function

    Public Function copypdf() As Boolean
        Return moveorcopypdf(False)
    End Function

    ''' <summary>
    ''' Takes PDFs from \SDMemory\ADP600\User\PDFs, exactly two folder levels down, and writes them
    ''' to &lt;drive&gt;\&lt;serialno&gt;\Moved PDFs or Copied
    ''' PDFs\&lt;timestamp&gt;\&lt;level1&gt;\&lt;level2&gt;. Files lying directly in PDFs or in its
    ''' first-level folders are not transferred.
    ''' </summary>
    Public Function moveorcopypdf(ByVal movepdfs As Boolean) As Boolean
        Dim action As String
        ' Captured once, so the timestamp folder made here and the per-profile paths built later
        ' all use the same name, even if the copying crosses a second boundary.
        Dim recenteverything As DateTime = Now
        Dim diuser, dicopyto, dicopytosub As New IO.DirectoryInfo("\SDMemory\ADP600\User\")
        Dim sourcebase As DirectoryInfo() = Nothing
        Dim sources As DirectoryInfo()
        Dim source As FileInfo
        Dim sourceprofile As FileInfo()
        Dim result = True
        Dim sourcebasefolder As String = ""

        action = "Copied PDFs"
        If movepdfs Then action = "Moved PDFs"

        ' With zero or several drives sourcebasefolder stays "" and result becomes False, which
        ' skips every later step.
        singleusbdiskname(sourcebasefolder)
        If noofusbdisks() <> 1 Then
            result = False
        End If

        ' Each level of the destination is created separately. The first failure leaves result
        ' False, and all later steps check it.
        If result Then
            dicopyto = New DirectoryInfo(sourcebasefolder + "\" & instrument.serialno)
            If Not dicopyto.Exists Then
                Try
                    dicopyto.Create()
                Catch ex As Exception
                    result = False
                End Try
            End If
        End If

        If result Then
            dicopyto = New DirectoryInfo(sourcebasefolder + "\" & instrument.serialno + "\" + action)
            If Not dicopyto.Exists Then
                Try
                    dicopyto.Create()
                Catch ex As Exception
                    result = False
                End Try
            End If
        End If

        If result Then
            dicopytosub = New DirectoryInfo(sourcebasefolder + "\" & instrument.serialno + "\" + action + "\" + recenteverything.ToString("yyMMdd_HHmmss"))
            If Not dicopytosub.Exists Then
                Try
                    dicopytosub.Create()
                Catch ex As Exception
                    result = False
                End Try
            End If
        End If

        If result Then
            ' A missing PDFs folder, or one with no subfolders, returns False after the empty
            ' timestamp folder has already been made on the drive.
            If Not Directory.Exists("\SDMemory\ADP600\User\PDFs") Then result = False
        End If
        If result Then
            dicopyto = New DirectoryInfo("\SDMemory\ADP600\User\PDFs") ' All results
            sourcebase = dicopyto.GetDirectories ' directories in All results

            If sourcebase.Length = 0 Then result = False

        End If

        If result Then
            For pass = 0 To sourcebase.Length - 1

                sources = sourcebase(pass).GetDirectories ' User files

                For filenum As Integer = 0 To sources.Length - 1
                    dicopytosub.Refresh()
                    sourceprofile = sources(filenum).GetFiles("*.pdf") ' A  profile within user files
                    ' Rebuilds the timestamp path and adds both source folder levels. This Create
                    ' is not inside a Try, so a failure here propagates out of the method.
                    dicopytosub = New DirectoryInfo(sourcebasefolder + "\" & instrument.serialno + "\" + action + "\" + recenteverything.ToString("yyMMdd_HHmmss") + "\" + sourcebase(pass).ToString & "\" + sources(filenum).ToString)
                    If Not dicopytosub.Exists Then dicopytosub.Create()

                    ' Copy the PDFs in sourceprofile to dicopytosub
                    For Each source In sourceprofile
                        ' On success Continue For moves on to the next file. On failure result
                        ' becomes False and Exit For leaves the remaining PDFs of this folder in
                        ' place, but the outer loops carry on with later folders. CopyTo does not
                        ' overwrite, so an existing target name fails.
                        Try
                            dicopytosub.Refresh()
                            If dicopytosub.Exists Then
                                If movepdfs Then
                                    source.MoveTo(dicopytosub.FullName & "\" & source.Name)
                                Else
                                    source.CopyTo(dicopytosub.FullName & "\" & source.Name)
                                End If
                                Continue For
                            Else
                                result = False
                            End If
                        Catch ex As Exception
                            result = False
                        End Try
                        Exit For
                    Next
                    ' In move mode a second-level folder is removed only when no files of any kind
                    ' remain in it, so a folder that also held non-PDF files is kept.
                    If movepdfs Then
                        sourceprofile = sources(filenum).GetFiles("*.*")
                        If sourceprofile.Length = 0 Then
                            sources(filenum).Delete()
                        End If

                    End If
                Next
                ' A first-level folder is removed once it has no subfolders left. The PDFs folder
                ' itself is never deleted.
                If movepdfs Then
                    sources = sourcebase(pass).GetDirectories
                    If sources.Length = 0 Then
                        sourcebase(pass).Delete()
                    End If

                End If
            Next
        End If

        ' True only when every folder and every file succeeded. A False can still follow a partial
        ' transfer.
        Return result
    End Function

    Public Function movefiles() As Boolean
        Return moveorcopyfiles(True)
    End Function

    Public Function copyfiles() As Boolean
        Return moveorcopyfiles(False)
    End Function

    ''' <summary>
    ''' Uses the same destination layout with "Moved Files" or "Copied Files", but copies the whole
    ''' \SDMemory\ADP600\User\ tree, PDFs included, through copyfilesdirectory.
    ''' </summary>
    Public Function moveorcopyfiles(ByVal movefiles As Boolean) As Boolean
        Dim action As String
        Dim recenteverything As DateTime = Now
        Dim diuser, dicopyto, dicopytosub As New IO.DirectoryInfo("\SDMemory\ADP600\User\")
        Dim sourcebase As DirectoryInfo = Nothing
        Dim result = True
        Dim sourcebasefolder As String = ""

        action = "Copied Files"
        If movefiles Then action = "Moved Files"

        singleusbdiskname(sourcebasefolder)
        If noofusbdisks() <> 1 Then
            result = False
        End If

        If result Then
            dicopyto = New DirectoryInfo(sourcebasefolder + "\" & instrument.serialno)
            If Not dicopyto.Exists Then
                Try
                    dicopyto.Create()
                Catch ex As Exception
                    result = False
                End Try
            End If
        End If

        If result Then
            dicopyto = New DirectoryInfo(sourcebasefolder + "\" & instrument.serialno + "\" + action)
            If Not dicopyto.Exists Then
                Try
                    dicopyto.Create()
                Catch ex As Exception
                    result = False
                End Try
            End If
        End If

        If result Then
            dicopytosub = New DirectoryInfo(sourcebasefolder + "\" & instrument.serialno + "\" + action + "\" + recenteverything.ToString("yyMMdd_HHmmss"))
            If Not dicopytosub.Exists Then
                Try
                    dicopytosub.Create()
                Catch ex As Exception
                    result = False
                End Try
            End If
        End If

        If result Then
            sourcebase = New DirectoryInfo("\SDMemory\ADP600\User\") ' All results
            result = copyfilesdirectory(sourcebase, dicopytosub.FullName)
            ' The local User folder is deleted only after a fully successful copy, so a failed
            ' copy leaves the source intact. Move mode empties it by deleting the folder
            ' recursively and recreating it.
            If result And movefiles Then
                Try
                    System.IO.Directory.Delete("\SDMemory\ADP600\User\", True)
                    System.IO.Directory.CreateDirectory("\SDMemory\ADP600\User\")
                Catch ex As Exception
                    result = False
                End Try
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Works depth first. It lists the source, creates destpath, recurses into each subfolder and
    ''' stops at the first one that fails, then copies the files of this level. A failed file copy
    ''' sets False but later files are still tried. File.Copy without overwrite fails on an existing
    ''' target.
    ''' </summary>
    Private Function copyfilesdirectory(ByRef source As IO.DirectoryInfo, ByVal destpath As String) As Boolean
        Dim folders As DirectoryInfo()
        Dim files As FileInfo()
        Dim result = True

        folders = Nothing
        files = Nothing

        Try
            folders = source.GetDirectories ' User files
            files = source.GetFiles
            If Not Directory.Exists(destpath) Then
                Directory.CreateDirectory(destpath)
            End If
        Catch ex As Exception
            result = False
        End Try

        ' folders and files are still Nothing if listing failed, and this guard keeps the loops
        ' from touching them.
        If result Then
            For Each folder As DirectoryInfo In folders
                ' Ensures a single trailing separator, so destpath "X:\a" with subfolder "b"
                ' recurses into "X:\a\b".
                If destpath.Last() <> "\" Then destpath = destpath & "\"
                Try
                    result = copyfilesdirectory(folder, destpath & folder.Name)
                    If Not result Then Exit For
                Catch ex As Exception
                    result = False
                End Try
            Next
        End If

        If result Then
            For Each sourcefile As FileInfo In files
                Try
                    File.Copy(sourcefile.FullName, destpath & "\" & sourcefile.Name)
                Catch ex As Exception
                    result = False
                End Try
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Copies each file lying directly in \SDMemory\ADP600\Databases\ into
    ''' &lt;drive&gt;\&lt;serialno&gt;\Backups\&lt;timestamp&gt;, with "_autobackup" appended to the
    ''' folder name when autobackup is True. Subfolders of Databases are not copied.
    ''' </summary>
    Public Function backup(Optional ByVal autobackup As Boolean = False) As Boolean
        Dim suffix As String
        Dim recentbackup As DateTime = Now
        ' ditodo is the source folder, while dicopy is reused for each intermediate destination
        ' level.
        Dim dicopy, ditodo As New IO.DirectoryInfo("\SDMemory\ADP600\Databases\")
        Dim source As FileInfo
        Dim dicopytosub As New IO.DirectoryInfo("\SDMemory\ADP600\User\")
        Dim sourceprofile As FileInfo()
        Dim result = True
        Dim sourcebasefolder As String = ""

        suffix = ""
        If autobackup Then suffix = "_autobackup"

        singleusbdiskname(sourcebasefolder)
        If noofusbdisks() <> 1 Then
            result = False
        End If

        If result Then
            dicopy = New DirectoryInfo(sourcebasefolder + "\" & instrument.serialno)
            If Not dicopy.Exists Then
                Try
                    dicopy.Create()
                Catch ex As Exception
                    result = False
                End Try
            End If
        End If

        If result Then
            dicopy = New DirectoryInfo(sourcebasefolder + "\" & instrument.serialno + "\Backups")
            If Not dicopy.Exists Then
                Try
                    dicopy.Create()
                Catch ex As Exception
                    result = False
                End Try
            End If
        End If

        If result Then
            dicopytosub = New DirectoryInfo(sourcebasefolder + "\" & instrument.serialno + "\Backups\" + recentbackup.ToString("yyMMdd_HHmmss") + suffix)
            If Not dicopytosub.Exists Then
                Try
                    dicopytosub.Create()
                Catch ex As Exception
                    result = False
                End Try
            End If
        End If

        If result Then
            ' Exists is read once here and then held for the whole loop, so every copy sees the
            ' state from before the loop started.
            dicopytosub.Refresh()
            sourceprofile = ditodo.GetFiles("*.*")
            ' The first file that fails stops the loop and leaves result False, so the log entry
            ' below is written only when all files were copied.
            For Each source In sourceprofile
                Try
                    If dicopytosub.Exists Then
                        source.CopyTo(dicopytosub.FullName & "\" & source.Name)
                        Continue For
                    Else
                        result = False
                    End If
                Catch ex As Exception
                    result = False
                End Try
                Exit For
            Next
        End If

        If result Then
            syslog.add(classsyslog.types.m, "Backup completed. (\Backups\" + recentbackup.ToString("yyMMdd_HHmmss") + suffix + ")")
        End If
        Return result
    End Function

    ''' <summary>
    ''' True when the drive root holds at least one folder whose name starts with the first two
    ''' characters of this instrument's serialno and contains a Backups subfolder. For example,
    ''' serial "AB1234" would accept "AB0001\Backups".
    ''' </summary>
    Public Function restoreavailable() As Boolean
        restoreavailable = False

        Dim sourcebasefolder As String = ""

        singleusbdiskname(sourcebasefolder)
        If noofusbdisks() = 1 Then
            Dim diroot As New IO.DirectoryInfo(sourcebasefolder + "\")

            If diroot.Exists Then
                Dim dirinstruments As IO.DirectoryInfo()
                Try
                    ' A serialno shorter than two characters makes Substring throw, and the Catch
                    ' then returns False, even if an earlier folder already matched.
                    dirinstruments = diroot.GetDirectories(instrument.serialno.Substring(0, 2) & "*")
                    For Each dirinstrument In dirinstruments
                        If Directory.Exists(dirinstrument.FullName + "\Backups") Then
                            restoreavailable = True
                        End If
                    Next
                Catch ex As Exception
                    restoreavailable = False
                End Try
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the names of the matching instrument folders relative to the drive root, for example
    ''' "AB0001" for "\USBDisk\AB0001". Errors are swallowed, and whatever was collected so far is
    ''' returned, which is an empty array without a single drive.
    ''' </summary>
    Public Function restoreoptionsinstr() As String()

        Dim restorenames As String() = New String() {}
        Dim sourcebasefolder As String = ""

        singleusbdiskname(sourcebasefolder)
        If noofusbdisks() = 1 Then
            Dim diroot As New IO.DirectoryInfo(sourcebasefolder + "\")

            Dim dirinstruments As IO.DirectoryInfo()
            Try
                dirinstruments = diroot.GetDirectories(instrument.serialno.Substring(0, 2) & "*")
                For Each dirinstrument In dirinstruments
                    If Directory.Exists(dirinstrument.FullName + "\Backups") Then
                        ' Count on an array equals its length, so ReDim to that upper bound adds
                        ' exactly one slot, which the next line fills.
                        ReDim Preserve restorenames(restorenames.Count)
                        restorenames(restorenames.Count - 1) = dirinstrument.FullName.Substring((sourcebasefolder + "\").Length)
                    End If
                Next
            Catch ex As Exception
            End Try
        End If

        Return restorenames

    End Function

    ''' <summary>
    ''' The parameter instrument is a folder name such as one returned by restoreoptionsinstr, and
    ''' it shadows any outer member with the same name here. options is reset first so a False
    ''' result always comes with an empty list. GetDirectories here is not in a Try.
    ''' </summary>
    Public Function restoreoptionsbackup(ByVal instrument As String, ByRef options As String()) As Boolean
        options = New String() {}

        Dim result As Boolean = True
        Dim sourcebasefolder As String = ""

        singleusbdiskname(sourcebasefolder)
        If noofusbdisks() = 1 Then
            Dim diroot As New IO.DirectoryInfo(sourcebasefolder + "\" + instrument + "\Backups")
            If diroot.Exists Then
                Dim dirinstruments As IO.DirectoryInfo() = diroot.GetDirectories
                For Each dirinstrument In dirinstruments
                    ReDim Preserve options(options.Count)
                    options(options.Count - 1) = dirinstrument.Name
                Next dirinstrument
            Else
                result = False
            End If
        Else
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' Copies every top-level file in _path over the local databases, except language.sdf, compared
    ''' case-insensitively. It then reloads the objects in a fixed order with instrument first. Any
    ''' exception returns False, possibly after some files have already been overwritten.
    ''' </summary>
    Public Function restorefromfolder(ByVal _path As String) As Boolean
        ' Restore from source folder (instrument and configuration of destination are overwritten)

        Try
            Dim diroot As IO.DirectoryInfo = New DirectoryInfo(_path)
            Dim sourcelist As FileInfo() = diroot.GetFiles()
            Dim folder As New IO.DirectoryInfo("\SDMemory\ADP600\Databases\")
            For Each file As FileInfo In sourcelist
                If file.Name.ToLower <> "language.sdf" Then
                    file.CopyTo("\SDMemory\ADP600\Databases\" + file.Name, True)
                End If
            Next

            instrument.load("\SDMemory\ADP600\Databases\instrument.sdf", False)
            optics.newcalib.load()
            scales.loadfromdatabase()
            tcs.loadfromdatabase()
            methods.loadfromdatabase()
            users.loadfromdatabase()
            config.loadfromdatabase()

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' _path is joined directly to "config.sdf", so it must end with a separator, for example
    ''' "X:\AB0001\Backups\&lt;timestamp&gt;\". Only config.sdf is replaced, so the instrument data
    ''' is not reloaded. The copy is not in a Try.
    ''' </summary>
    Public Function clonefromfolder(ByVal _path As String) As Boolean
        ' Clone from source folder (only configurable options of the destination are overwritten)

        If File.Exists(_path + "config.sdf") Then
            File.Copy(_path + "config.sdf", "\SDMemory\ADP600\Databases\config.sdf", True)

            scales.loadfromdatabase()
            tcs.loadfromdatabase()
            methods.loadfromdatabase()
            users.loadfromdatabase()
            config.loadfromdatabase()

            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Checks a candidate config.sdf by copying it to a temporary folder, passing it to
    ''' config.checkcompatibility with the fixed identifier, and then removing the temporary folder.
    ''' Returns False when _path has no config.sdf.
    ''' </summary>
    Public Function clonefoldercompatible(ByVal _path As String, Optional ByVal serialnosame As Boolean = False) As Boolean
        Dim result As Boolean = False

        If File.Exists(_path + "config.sdf") Then
            If Not Directory.Exists("\SDMemory\ADP600\Temp") Then
                Directory.CreateDirectory("\SDMemory\ADP600\Temp")
            End If
            File.Copy(_path + "config.sdf", "\SDMemory\ADP600\Temp\config.sdf", True)

            result = config.checkcompatibility("\SDMemory\ADP600\Temp\config.sdf", "B&SRFM340-12", False)

            File.Delete("\SDMemory\ADP600\Temp\config.sdf")
            Directory.Delete("\SDMemory\ADP600\Temp", True)
        End If

        ' The instrument.sdf check runs only when the config check passed, and its answer replaces
        ' result. If instrument.sdf is absent, the config result stands.
        If serialnosame Then
            If result Then ' config OK
                If System.IO.File.Exists(_path + "instrument.sdf") Then
                    If Not Directory.Exists("\SDMemory\ADP600\Temp") Then
                        Directory.CreateDirectory("\SDMemory\ADP600\Temp")
                    End If
                    File.Copy(_path + "instrument.sdf", "\SDMemory\ADP600\Temp\instrument.sdf", True)

                    result = instrument.checkcompatibility("\SDMemory\ADP600\Temp\instrument.sdf", "B&SRFM340-12", False)

                    File.Delete("\SDMemory\ADP600\Temp\config.sdf")
                    Directory.Delete("\SDMemory\ADP600\Temp", True)
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Unlike the other operations, this does not check the drive count, so with no single drive
    ''' the path becomes "\Update" under the device root.
    ''' </summary>
    Public Function updateavailable() As Boolean
        Dim result As Boolean = False
        Dim compatfile As String

        Dim sourcebasefolder As String = ""

        singleusbdiskname(sourcebasefolder)
        If Directory.Exists(sourcebasefolder + "\Update") Then
            If File.Exists(sourcebasefolder + "\Update\_compatibility.dat") Then
                Dim sr As New StreamReader(sourcebasefolder + "\Update\_compatibility.dat")
                Dim filecont As String = sr.ReadToEnd
                Dim assy As Version
                Dim assyname As String
                assy = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
                assyname = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
                ' The tag is the assembly name, "-", a two-digit major version and a letter for
                ' the minor version, so "App" version 3.2 gives "App-03C" because Asc("A")+2 is
                ' "C". Contains matches substrings, so a list entry "App-03C1" also passes.
                compatfile = assyname + "-" + assy.Major.ToString("00") + Chr(Asc("A") + assy.Minor)
                If filecont.Contains(compatfile) Then
                    result = True
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Mirrors diSource into \SDMemory\ADP600\User\ by replacing the "&lt;drive&gt;\" prefix in
    ''' each path. For example, "\USBDisk\Update\bin\a.dll" becomes
    ''' "\SDMemory\ADP600\User\Update\bin\a.dll". diSource must lie under the drive root for the
    ''' prefix replacement to relocate it. Existing files are overwritten.
    ''' </summary>
    Public Function updatesoftwarecopyfolder(ByVal diSource As DirectoryInfo) As Boolean
        Dim result As Boolean
        Dim sourcebasefolder As String = ""

        singleusbdiskname(sourcebasefolder)

        Try
            Dim diSourceSubDirs As DirectoryInfo() = diSource.GetDirectories
            Dim dirToCreate As String = diSource.FullName.Replace(sourcebasefolder + Path.DirectorySeparatorChar, "\SDMemory\ADP600\User\")

            If Not Directory.Exists(dirToCreate) Then
                Directory.CreateDirectory(dirToCreate)
            End If

            result = True
            For Each dir As DirectoryInfo In diSourceSubDirs
                ' The recursion goes through colourandconnect.usbdisk rather than calling itself
                ' directly. The And does not short-circuit, so every subfolder is still processed
                ' after a failure, while any single False makes the total False.
                result = colourandconnect.usbdisk.updatesoftwarecopyfolder(dir) And result
            Next

            ' An exception while copying at this level skips the rest of this level's files and
            ' returns False.
            For Each fi As FileInfo In diSource.GetFiles
                File.Copy(fi.FullName, fi.FullName.Replace(sourcebasefolder + Path.DirectorySeparatorChar, "\SDMemory\ADP600\User\"), True)
            Next

        Catch ex As Exception
            result = False
        End Try

        Return result
    End Function

End Class
