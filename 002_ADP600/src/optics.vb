Imports System.Math
Imports System.Data.SqlServerCe

''' <summary>
''' Module-level calibration state and calculation helpers shared by the whole program. Calibration
''' rows are kept in the calib table of sensor.sdf, one per wavelength.
''' </summary>
Module optics
#Region "calibration"
    ''' <summary>
    ''' Calcmodes = types of calculations zero,span,autocal
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum calmodes As Byte
        zero = 0
        span = 1
        autocal = 2
    End Enum

    ''' <summary>
    ''' Autozero status (not yet autozeroing etc)
    ''' Note each flag has to have a seperate flag bit!
    ''' </summary>
    ''' <remarks></remarks>
    Public autozero As Byte = 0
    ''' <summary>
    ''' AUTOZERODONE is 0, the state with no bit set, so it is checked by comparing autozero to it.
    ''' The other flags are separate bits that can be combined with Or, e.g. 1 Or 4 = 5 for startup
    ''' plus a wavelength change.
    ''' </summary>
    Public Const AUTOZERODONE As Byte = 0
    ''' <summary>
    ''' Each flag owns one bit: 1, 2, 4 and 8. Test a flag with (autozero And AUTOZEROTEMPCHANGE)
    ''' &lt;&gt; 0 and clear it with autozero And Not AUTOZEROTEMPCHANGE. An equality test such as
    ''' autozero = AUTOZEROTEMPCHANGE is only true when that flag is the only one set, so a combined
    ''' state such as 3 (startup plus temperature change) fails it.
    ''' </summary>
    Public Const AUTOZEROSTARTUP As Byte = 1
    Public Const AUTOZEROTEMPCHANGE As Byte = 2
    Public Const AUTOZEROWAVECHANGE As Byte = 4
    ''' <summary>
    ''' With all four flags set, autozero is 15. The next free bit for a new flag is 16, and a Byte
    ''' has room for four more flags, up to 128, before the field must be widened.
    ''' </summary>
    Public Const AUTOZEROEXECUTE As Byte = 8

#End Region

#Region "equations"

    ' Parameters for Rebsitry calculation (slightly
    ' "out of sync" compared to PH1 versions
#Region "Equation Numbers"
    ''' <summary>
    ''' The 100-range codes share the equation field with the SCALE_EQU_ values (0, 1, 2 and 98), as
    ''' rescaleri shows. A new code must not reuse any of those numbers.
    ''' </summary>
    Public Const SCALEI_A As Byte = 100 ' standard polynomial
    ''' <summary>
    ''' The 100-range codes run from 100 to 107 with no gaps. rescaleri computes SCALEI_A, SCALEI_Z
    ''' and SCALEI_PI with the fifth-order polynomial and gives SCALEI_SR its own form. SCALEI_CON,
    ''' SCALEI_PU, SCALEI_PC and SCALEI_SRM are not listed there, so a scale set to any of them gets
    ''' 0 back from rescaleri.
    ''' </summary>
    Public Const SCALEI_Z As Byte = 101
    Public Const SCALEI_SR As Byte = 102
    Public Const SCALEI_CON As Byte = 103
    Public Const SCALEI_PU As Byte = 104
    Public Const SCALEI_PI As Byte = 105
    Public Const SCALEI_PC As Byte = 106
    ''' <summary>
    ''' 107 is the last code in the run, so a new equation would take 108. For rescaleri to compute
    ''' it, the new code also needs its own Case there.
    ''' </summary>
    Public Const SCALEI_SRM As Byte = 107 ' not in PH1, for dry solids moisture

    ' Temp Comp
    Public Const SCALEI_UDS As Byte = 1

    ''' <summary>
    ''' TCI_NC, TCI_SC and TCI_QC use 0, 1 and 2. Those are the same numbers as SCALE_EQU_RI,
    ''' SCALE_EQU_POLY and SCALE_EQU_OFFSET and as the first three TC_EQU_ codes, so a bare number
    ''' in a field means nothing until you know which set that field uses.
    ''' </summary>
    Public Const TCI_NC As Byte = 0
    Public Const TCI_SC As Byte = 1
    Public Const TCI_QC As Byte = 2

    ''' <summary>
    ''' SCALE_RI and SCALE_BRIX choose the kind of scale. They reuse 0 and 1 with a meaning separate
    ''' from the SCALE_EQU_ set that follows, so compare a field only against constants of its own
    ''' set.
    ''' </summary>
    Public Const SCALE_RI As Byte = 0
    Public Const SCALE_BRIX As Byte = 1
    Public Const SCALE_EQU_RI As Byte = 0
    ''' <summary>
    ''' From this set, rescaleri computes only SCALE_EQU_POLY (1), using the same polynomial as
    ''' SCALEI_A. SCALE_EQU_RI (0), SCALE_EQU_OFFSET (2) and SCALE_EQU_BX (98) reach its Case Else
    ''' and return 0.
    ''' </summary>
    Public Const SCALE_EQU_POLY As Byte = 1
    Public Const SCALE_EQU_OFFSET As Byte = 2
    ''' <summary>
    ''' 98 lies well above 0 to 2 and below the 100-range SCALEI_ codes. It can therefore share the
    ''' equation field with both runs without matching a value from either.
    ''' </summary>
    Public Const SCALE_EQU_BX As Byte = 98

    ''' <summary>
    ''' These are the temperature compensation names as text, kept alongside the numeric TCI_ codes;
    ''' TC_AC continues as a number.
    ''' </summary>
    Public Const TC_NC As String = "none"
    Public Const TC_SC As String = "sugar"
    Public Const TC_QC As String = "quartz"
    Public Const TC_AC As Byte = 3

    ''' <summary>
    ''' The TC_EQU_ codes number the temperature compensation equations 0 to 3. They belong to a
    ''' different field from the SCALE_EQU_ codes, so TC_EQU_SUGAR and SCALE_EQU_OFFSET both being 2
    ''' does not make them interchangeable.
    ''' </summary>
    Public Const TC_EQU_NONE As Byte = 0
    Public Const TC_EQU_POLY As Byte = 1
    Public Const TC_EQU_SUGAR As Byte = 2
    Public Const TC_EQU_AG As Byte = 3

    ''' <summary>
    ''' ANGLE is 0 and FIXED is 1 in the SR, CON, PI and PC sets alike. Code that only needs to tell
    ''' those two modes apart can test 0 and 1 whichever of these equations a scale uses.
    ''' </summary>
    Public Const SCALE_SR_ANGLE As Byte = 0
    Public Const SCALE_SR_FIXED As Byte = 1
    ''' <summary>
    ''' 2 is not used in this set or in the PI set, while the CON and PC sets use it. Each set has
    ''' its own numbering.
    ''' </summary>
    Public Const SCALE_SR_CONC As Byte = 3
    ''' <summary>
    ''' SCALE_SRM_MOISTURE takes 4, the number after SCALE_SR_CONC, rather than starting a new set
    ''' at 0. One sub-mode field can therefore hold SR and SRM values without two of them meaning
    ''' the same thing.
    ''' </summary>
    Public Const SCALE_SRM_MOISTURE As Byte = 4

    ''' <summary>
    ''' In the CON set 2 is SCALE_CON_SR, while in the PC set 2 is SCALE_PC_CSTART, and the SR and
    ''' PI sets do not use it. The number alone does not say which mode is meant.
    ''' </summary>
    Public Const SCALE_CON_ANGLE As Byte = 0
    Public Const SCALE_CON_FIXED As Byte = 1
    Public Const SCALE_CON_SR As Byte = 2

    ''' <summary>
    ''' The PU set runs from 0 to 5 with no gaps and does not follow the ANGLE/FIXED pattern. Here 0
    ''' is SCALE_PU_Z and 1 is SCALE_PU_POL.
    ''' </summary>
    Public Const SCALE_PU_Z As Byte = 0
    Public Const SCALE_PU_POL As Byte = 1
    Public Const SCALE_PU_CONST As Byte = 2
    Public Const SCALE_PU_BRIX As Byte = 3
    Public Const SCALE_PU_DENSITY As Byte = 4
    Public Const SCALE_PU_SUCROSE As Byte = 5

    ''' <summary>
    ''' PI repeats the SR numbering exactly: 0, 1 and 3, with 2 left out. A value can be copied
    ''' between an SR and a PI sub-mode field unchanged.
    ''' </summary>
    Public Const SCALE_PI_ANGLE As Byte = 0
    Public Const SCALE_PI_FIXED As Byte = 1
    Public Const SCALE_PI_CONC As Byte = 3

    ''' <summary>
    ''' PC uses every number from 0 to 5. Its 2, 4 and 5 have no counterpart in SR or PI, so a PC
    ''' value of 4 must not be read as SCALE_SRM_MOISTURE.
    ''' </summary>
    Public Const SCALE_PC_ANGLE As Byte = 0
    Public Const SCALE_PC_FIXED As Byte = 1
    Public Const SCALE_PC_CSTART As Byte = 2
    Public Const SCALE_PC_CONC As Byte = 3
    Public Const SCALE_PC_RSTART As Byte = 4
    Public Const SCALE_PC_REND As Byte = 5

    ' PH1 increases precision using two readings & a zero,
    ' fixed conc & refract at two base temps, then interpolation.
    ' use this to find "real" zero phase at zero. whatever
    ' that means
    Public Const SCALE_PU_REFRACT_MANUAL As Byte = 0
    ''' <summary>
    ''' Only two refract sources are defined, 0 and 1. Any other number stored in this field matches
    ''' neither name.
    ''' </summary>
    Public Const SCALE_PU_REFRACT_RFM As Byte = 1

    ''' <summary>
    ''' The three purity equations are numbered 0 to 2 with no gaps, so a fourth would take 3.
    ''' </summary>
    Public Const PURITYEQU_STD As Byte = 0
    Public Const PURITYEQU_ATASSI As Byte = 1
    Public Const PURITYEQU_SA As Byte = 2

    ' Eq constants
    Public Const EQCONTS_ACID As Byte = 0
    ''' <summary>
    ''' These are consecutive positions 0 to 3, with the last one named as spare. Adding a named
    ''' constant means renaming SPARE0 or appending 4.
    ''' </summary>
    Public Const EQCONTS_OFFSET As Byte = 1
    Public Const EQCONTS_SCALER As Byte = 2
    Public Const EQCONTS_SPARE0 As Byte = 3

#End Region

#End Region

#Region "Misc"

    Public maxmd As Single
    Public darkavgnoise As Single
    Public Av As Integer
    Private Const InStr_readdebug As Byte = 1

    Public Const SAVEDNOREADING As Byte = 0     ' Saved with no reading. the value displayed on saving will be blank
    Public Const SAVEDREADINGTAKEN As Byte = 1  ' Saved with no reading. the value displayed on saving will be the last readings value
    Public Const SAVEDREADINGSAVED As Byte = 2  ' Saved reading
    Public Const SAVEDREADINGFAILED As Byte = 3 ' Failed reading, the value displayed on saving will be "--.-****"

    ''' <summary>
    ''' calcresol returns these numbers. It passes 0 and 1 through unchanged, and for the auto
    ''' setting it produces 2 or 1, never 0. calcnumformat uses the result as r, so RESOLLOW adds a
    ''' decimal place, RESOLMED keeps the stored count and RESOLHIGH removes one.
    ''' </summary>
    Public Const RESOLLOW As Byte = 0
    Public Const RESOLMED As Byte = 1
    Public Const RESOLHIGH As Byte = 2
    ''' <summary>
    ''' calcresol and calcnumformat use the numbers 1, 2 and 3 directly rather than these names, so
    ''' renumbering here would put them out of step.
    ''' </summary>
    Public Const RESOLAUTO As Byte = 3

#End Region


#Region "ADP600 updated code"

    ''' <summary>
    ''' This is the single shared instance. classcalibwavelen.save calls newcalib.getwavelengths, so
    ''' it relies on this object existing.
    ''' </summary>
    Public newcalib As New classcalib
    ''' <summary>
    ''' Holds one classcalibwavelen per wavelength, kept in step with the calib table in sensor.sdf,
    ''' which has one row per wavelength.
    ''' </summary>
    Public Class classcalib

        ''' <summary>
        ''' One entry per wavelength. load and populate replace the whole array, and
        ''' returncalibwavelen grows it with ReDim Preserve, which also builds a new array. Any code
        ''' that kept a reference to the old array goes on seeing the old contents and misses
        ''' entries added afterwards.
        ''' </summary>
        Public wavelength() As classcalibwavelen

        ''' <summary>
        ''' This runs when the shared newcalib field is first initialised. It does no database work,
        ''' so the list holds no calibration data until load or populate runs.
        ''' </summary>
        Public Sub New()
            ' These eleven slots are Nothing. load or populate must replace the array before
            ' returncalibwavelen, allfactoryset or setallfactory walk it, or they will dereference
            ' Nothing.
            ReDim wavelength(10) ' initialise array of wavelengths
        End Sub

        ''' <summary>
        ''' This uses the shared SQL.SQL_Connection and SQL.SQL_Command but never opens the
        ''' connection itself. Each entry's save opens it, reads the wavelength list, writes the row
        ''' and closes it again, so the connection is not held open between iterations.
        ''' </summary>
        Public Sub populate() 'set wavelengths array up
            ' setting wavelengths array containing list of available wavelengths
            ' also inserts them into the calibration table of the settings database
            ' should only need to be run once on the ADP600, normally kept as reference

            'get available wavelengths
            Dim wavelengths() As String = digipol.filters.available

            ' Each entry starts with default values and is saved at once. For a wavelength already
            ' in the table save updates it, so running this again overwrites that wavelength's
            ' stored calibration with the defaults.
            ReDim wavelength(wavelengths.Count - 1)
            ' If no filters are available, the ReDim above gives wavelength(-1), an empty array.
            ' This loop then runs zero times, and both the list and the table are left untouched.
            For i = 0 To wavelengths.Count - 1
                ' Each wavelength gets a new object, so no two slots share an instance. Each one
                ' starts from the class field defaults, not from any stored row.
                Dim newwavelen As New classcalibwavelen
                ' The filter text is converted to Integer implicitly, so every available entry
                ' must be numeric or this throws.
                newwavelen.wavelength = wavelengths(i)
                ' The slot is filled before save runs. If save throws for one wavelength, populate
                ' stops there and the slots after it stay Nothing.
                wavelength(i) = newwavelen
                ' Each save reads the whole wavelength list from the table to choose between
                ' update and insert. Populating n filters therefore reads the table n times and
                ' writes n rows.
                wavelength(i).save(SQL.SQL_Connection, SQL.SQL_Command)
            Next
        End Sub

        ''' <summary>
        ''' The list is rebuilt only from the table. Any classcalibwavelen object a caller still
        ''' holds from before is no longer the one newcalib returns, and changes made to it after
        ''' load are not seen through returncalibwavelen.
        ''' </summary>
        Public Sub load() 'load wavelengths array
            ' assuming populate command has been called to add wavelengths to the calibration table of our
            ' settings database then we can use that list to set up wavelength array

            ' get wavelengths that have been added to the calibration table
            Dim availwavelengths() As Integer = {}
            ' getwavelengths always reassigns availwavelengths with ReDim through ByRef. The empty
            ' starting array only gives something to pass, and with no rows in the table it comes
            ' back empty.
            getwavelengths(SQL.SQL_Connection, SQL.SQL_Command, availwavelengths)

            ' resizing the wavelength array based on the number of wavelengths available on the system
            ReDim wavelength(availwavelengths.Count - 1)

            ' Length matches the Count used for the ReDim just before, so each slot is filled
            ' exactly once. With an empty table the loop body never runs and wavelength stays
            ' empty.
            For i = 0 To availwavelengths.Length - 1
                ' newwavelen starts from the class defaults, and its load replaces them only when
                ' the read succeeds. A failed read therefore leaves a default entry in the list
                ' under the requested wavelength.
                Dim newwavelen As New classcalibwavelen
                ' Each entry opens and closes the database itself.
                newwavelen.load(availwavelengths(i))
                ' Slots follow the order in which getwavelengths returned the values. The list
                ' order is whatever order the table read produced, not an order sorted by
                ' wavelength.
                wavelength(i) = newwavelen
            Next
        End Sub

        ''' <summary>
        ''' Fills availablewavelengths with the wavelength column of the calib table.
        ''' </summary>
        Public Function getwavelengths(ByRef sql_connection As SqlCeConnection, ByRef sql_command As SqlCeCommand, ByRef availablewavelengths() As Integer, Optional ByVal leavedbopen As Boolean = False) As Boolean

            ' Two by eleven is only the starting size of the grid handed to Get_Table. Only field
            ' index 0, and cols entries along the second index, are read back below.
            Dim wavelengths(1, 10) As String
            ' rows and cols start at 0. If Get_Table leaves them unchanged, the ReDim below gives
            ' an empty array and the caller sees no wavelengths.
            Dim rows As Integer = 0
            Dim cols As Integer = 0
            Dim tableread As Boolean

            ' The caller's connection object is opened here and used for the read, so its state
            ' after the call depends on leavedbopen.
            sqlcommon.DB_Open(sql_connection, True, "\SDMemory\ADP600\Databases\sensor.sdf", "DB_PASSWORD")

            ' Only the wavelength column is named and no row filter is passed, so every row of
            ' calib contributes an entry. Two rows with the same wavelength would give two
            ' entries.
            tableread = sqlcommon.Get_Table(sql_connection, sql_command, "\SDMemory\ADP600\Databases\sensor.sdf", "DB_PASSWORD", "calib", wavelengths, rows, cols, "", "wavelength")

            ' With leavedbopen True the caller must close the connection. save relies on this to
            ' keep it open for its own write.
            If leavedbopen = False Then
                ' The connection is closed straight after the read, before the copy. The copy uses
                ' only the grid already filled, so it needs no open connection.
                sqlcommon.DB_Open(sql_connection, False)
            End If

            'set the available wavelength array
            ReDim availablewavelengths(cols - 1)
            ' With cols 3 and grid values '546', '589' and '633' along field 0, the result is
            ' {546, 589, 633}. A cell that is not numeric stops the copy with an
            ' InvalidCastException.
            For i = 0 To cols - 1
                ' The grid is read as [field, row]: the first index is the single wavelength field
                ' and cols counts the rows. Each text value is converted to Integer implicitly.
                availablewavelengths(i) = wavelengths(0, i)
            Next

            Return True
        End Function

        ''' <summary>
        ''' Returns the cached entry for a wavelength. When it is not in the list, a default one is
        ''' created, stored and cached.
        ''' </summary>
        Public Function returncalibwavelen(ByVal selectedwavelength As Integer) As classcalibwavelen
            ' Nothing marks not found; the test after the loop relies on it to tell a miss from a
            ' hit.
            Dim currentwavelen As classcalibwavelen = Nothing

            ' There is no early exit, so if the list held a wavelength twice, the later entry is
            ' the one returned.
            For i = 0 To wavelength.Count - 1
                ' Matching uses exact Integer equality, so 589 and 590 are separate entries. A
                ' miss on either one adds a new row.
                If wavelength(i).wavelength = selectedwavelength Then
                    currentwavelen = wavelength(i)
                End If
            Next

            ' if wavelength not found then add it to the static array and sql table
            If currentwavelen Is Nothing Then
                ' The shared connection is opened through SQL.DB_Open with the sensor.sdf path
                ' before anything is written. It is closed through SQL.DB_Open(False) only after
                ' both the insert and the save have run.
                SQL.DB_Open(True, "\SDMemory\ADP600\Databases\sensor.sdf", "DB_PASSWORD")
                ' The bare row is inserted first. save then finds it through getwavelengths and
                ' fills every column by update.
                sqlcommon.Add_To_Table(SQL.SQL_Connection, SQL.SQL_Command, "sensor.sdf", "DB_PASSWORD", "calib", "wavelength", selectedwavelength.ToString)
                ' ReDim Preserve grows the array by one and keeps the existing entries. The new
                ' last slot is filled next.
                ReDim Preserve wavelength(wavelength.Count)
                ' The new slot gets a fresh object, so the row written by save holds class
                ' defaults, not values from any other wavelength.
                wavelength(wavelength.Count - 1) = New classcalibwavelen
                ' The key is set before save because save chooses between update and insert by
                ' looking this value up in the table.
                wavelength(wavelength.Count - 1).wavelength = selectedwavelength
                ' currentwavelen and the array slot are the same object, so a caller that edits
                ' the returned entry also edits the cached list.
                currentwavelen = wavelength(wavelength.Count - 1)

                ' The new entry has not been loaded, so lastspanday holds DateTime's default until
                ' load or executespan sets it.
                currentwavelen.save(SQL.SQL_Connection, SQL.SQL_Command)
                SQL.DB_Open(False)
            End If

            ' This is never Nothing: it is either the last matching entry or the one just
            ' appended.
            Return currentwavelen
        End Function

#Region "Factory set functions"
        ''' <summary>
        ''' Checks if all wavelengths are factory set
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function allfactoryset() As Boolean
            ' An empty wavelength list counts as all factory set. The date text is compared
            ' ignoring case, so 'Factory Set' also matches. The loop stops at the first entry that
            ' fails.
            allfactoryset = True
            ' Take two entries: the first has both dates 'factory set' and the second has a real
            ' span date. The first pass keeps the result True, and the second sets it False and
            ' leaves the loop.
            For i = 0 To wavelength.Count - 1
                ' The placeholder '--/--/-- --:--' never equals 'factory set', so one entry that
                ' has never been calibrated makes the whole answer False.
                If wavelength(i).current_zero_date.ToLower <> "factory set" Then
                    allfactoryset = False
                End If
                ' Both dates must match. An entry whose zero is factory set but whose span was
                ' redone later counts as not factory set.
                If wavelength(i).current_span_date.ToLower <> "factory set" Then
                    allfactoryset = False
                End If
                If allfactoryset = False Then
                    Exit For
                End If
            Next
        End Function

        ''' <summary>
        ''' Sets every wavelength that is not factory set to factory set
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub setallfactory()

            ' Each entry is judged on its own, so entries that already pass are skipped while the
            ' others are reset.
            For i = 0 To wavelength.Count - 1
                ' This local hides the allfactoryset function for the rest of the loop body.
                Dim allfactoryset As Boolean = True
                ' This is the same two-date test as allfactoryset, answered per entry instead of
                ' for the whole list.
                If wavelength(i).current_zero_date.ToLower <> "factory set" Then
                    allfactoryset = False
                End If
                If wavelength(i).current_span_date.ToLower <> "factory set" Then
                    allfactoryset = False
                End If

                ' Entries that already pass are neither copied nor saved, so their stored undo
                ' data is kept as it was.
                If allfactoryset = False Then
                    ' setfactory(False) copies current into factory without writing. usefactory
                    ' then copies it straight back, clears undo and does the single save. The net
                    ' change is factory = current with undo cleared.
                    wavelength(i).setfactory(False)
                    wavelength(i).usefactory()
                End If
            Next
        End Sub
#End Region

        ''' <summary>
        ''' One wavelength's calibration: a current zero and span, an undo copy holding one level of
        ''' history, and a factory copy. The fields map one to one to columns of the calib table, in
        ''' the order given by output(columnsonly).
        ''' </summary>
        Public Class classcalibwavelen

            ''' <summary>
            ''' This is the row key. load and save build their row selection from it, and
            ''' returncalibwavelen matches on it, so changing it on a live object makes the next
            ''' save write to, or create, a different row.
            ''' </summary>
            Public wavelength As Integer
            ''' <summary>
            ''' lastspanday is set only by load and executespan. For an entry that has not been
            ''' loaded it keeps DateTime's default, which spanoverdue treats as long overdue.
            ''' </summary>
            Public lastspanday As DateTime

            ''' <summary>
            ''' The placeholder date marks never calibrated. backup, undo and undoavailable compare
            ''' against this exact text.
            ''' </summary>
            Public current_zero_date As String = "--/--/-- --:--"
            ''' <summary>
            ''' Empty user and batch mean no calibration has recorded them yet. zeropol and
            ''' executespan fill them from the result, not from the logged-in user.
            ''' </summary>
            Public current_zero_user As String = ""
            Public current_zero_batch As String = ""
            Public current_zero_const As Single = 0
            Public current_span_date As String = "--/--/-- --:--"
            Public current_span_user As String = ""
            Public current_span_batch As String = ""
            ''' <summary>
            ''' The span details start as '-' rather than empty. executespan replaces them with the
            ''' aim, the temperature and the scale and compensation ids.
            ''' </summary>
            Public current_span_details As String = "-"
            ''' <summary>
            ''' These are the defaults for a wavelength with no stored row: aim 60.95, span constant
            ''' 1 and zero constant 0.
            ''' </summary>
            Public current_span_aim As Single = 60.95
            Public current_span_const As Single = 1

            ''' <summary>
            ''' Field initialisers run in declaration order. The undo and factory fields copy the
            ''' current defaults only because they are declared after them. Moving these above the
            ''' current fields would leave them Nothing or 0.
            ''' </summary>
            Public undo_zero_date As String = current_zero_date
            Public undo_zero_user As String = current_zero_user
            Public undo_zero_batch As String = current_zero_batch
            Public undo_zero_const As Single = current_zero_const
            ''' <summary>
            ''' undo_span_date starts as the placeholder, so undoavailable is False for a fresh
            ''' entry until backup runs or a loaded row supplies another value.
            ''' </summary>
            Public undo_span_date As String = current_span_date
            Public undo_span_user As String = current_span_user
            Public undo_span_batch As String = current_span_batch
            Public undo_span_details As String = current_span_details
            Public undo_span_aim As Single = current_span_aim
            Public undo_span_const As Single = current_span_const

            ''' <summary>
            ''' The factory copy starts equal to current. On a fresh entry, usefactory therefore
            ''' leaves every value as it was and only clears undo_span_date before saving.
            ''' </summary>
            Public factory_zero_date As String = current_zero_date
            Public factory_zero_user As String = current_zero_user
            Public factory_zero_batch As String = current_zero_batch
            Public factory_zero_const As Single = current_zero_const
            Public factory_span_date As String = current_span_date
            Public factory_span_user As String = current_span_user
            Public factory_span_batch As String = current_span_batch
            Public factory_span_details As String = current_span_details
            Public factory_span_aim As Single = current_span_aim
            Public factory_span_const As Single = current_span_const

            ''' <summary>
            ''' Reads this wavelength's row into all thirty fields. On a failed read the fields keep
            ''' their previous values and lastspanday is not touched.
            ''' </summary>
            Public Function load(ByVal loadwavelength As Integer) As Boolean
                Dim NoRows, NoCols As Integer
                ' The grid has room for 32 fields by 2 rows, and only row 0 is read. Fields 0 to
                ' 30 line up with the 31 names in the column list: the wavelength, then ten
                ' current, ten undo and ten factory fields.
                Dim data(31, 1) As String
                NoRows = 0
                NoCols = 0

                ' The key is set before the read, so even a failed read leaves this object
                ' labelled with the requested wavelength.
                Me.wavelength = loadwavelength

                ' The shared connection is opened and closed around this one read. load needs no
                ' connection open beforehand, and several loads in a row each open it again.
                SQL.DB_Open(True, "\SDMemory\ADP600\Databases\sensor.sdf", "DB_PASSWORD")
                ' Column order comes from output(columnsonly), so data(0, 0) is the wavelength and
                ' data(1..30, 0) follow the field order below. The indices here and that list must
                ' change together.
                load = SQL.Get_Table("calib", data, NoRows, NoCols, "", Me.output(outputmodes.columnsonly), "wavelength=" & Me.wavelength)
                ' The connection is closed before any field is copied; the assignments below use
                ' only the grid.
                SQL.DB_Open(False)

                If load = True Then
                    ' Date fields are taken as stored text without parsing, so whatever was
                    ' written comes back unchanged, including 'factory set', 'firstspan' or ''.
                    Me.current_zero_date = data(1, 0)
                    Me.current_zero_user = data(2, 0)
                    Me.current_zero_batch = data(3, 0)
                    ' Text from the table is converted to Single implicitly using the device's
                    ' culture. output writes these numbers with plain ToString, so both directions
                    ' follow the same culture.
                    Me.current_zero_const = data(4, 0)
                    Me.current_span_date = data(5, 0)
                    Me.current_span_user = data(6, 0)
                    Me.current_span_batch = data(7, 0)
                    Me.current_span_details = data(8, 0)
                    ' The aim and span constant are converted from text in the same way as the
                    ' zero constant. An empty or non-numeric cell makes the conversion throw
                    ' InvalidCastException, which leaves load with some earlier fields already
                    ' replaced.
                    Me.current_span_aim = data(9, 0)
                    Me.current_span_const = data(10, 0)

                    ' Undo fields load like the current ones. A stored 'firstspan' or '' undo date
                    ' comes back as that text, so undoavailable gives the same answer it gave
                    ' before the save.
                    Me.undo_zero_date = data(11, 0)
                    Me.undo_zero_user = data(12, 0)
                    Me.undo_zero_batch = data(13, 0)
                    Me.undo_zero_const = data(14, 0)
                    Me.undo_span_date = data(15, 0)
                    Me.undo_span_user = data(16, 0)
                    Me.undo_span_batch = data(17, 0)
                    Me.undo_span_details = data(18, 0)
                    Me.undo_span_aim = data(19, 0)
                    Me.undo_span_const = data(20, 0)

                    ' Factory fields restore the snapshot setfactory last stored. allfactoryset
                    ' and setallfactory read only the current dates, never these.
                    Me.factory_zero_date = data(21, 0)
                    Me.factory_zero_user = data(22, 0)
                    Me.factory_zero_batch = data(23, 0)
                    Me.factory_zero_const = data(24, 0)
                    Me.factory_span_date = data(25, 0)
                    Me.factory_span_user = data(26, 0)
                    Me.factory_span_batch = data(27, 0)
                    Me.factory_span_details = data(28, 0)
                    Me.factory_span_aim = data(29, 0)
                    Me.factory_span_const = data(30, 0)

                    Try
                        ' Only a date stored as dd/MM/yy HH:mm parses. The placeholder,
                        ' 'firstspan' and any other layout fail and set lastspanday to Now. So a
                        ' wavelength without a readable span date is not reported overdue until
                        ' warningfreq days after this load.
                        lastspanday = Date.ParseExact(Me.current_span_date, "dd/MM/yy HH:mm", System.Globalization.DateTimeFormatInfo.InvariantInfo)
                    Catch ex As Exception
                        lastspanday = Now
                    End Try

                End If

            End Function

            ''' <summary>
            ''' Writes this wavelength's row: an update when the calib table already holds the
            ''' wavelength, an insert otherwise.
            ''' </summary>
            Public Function save(ByRef sql_connection As SqlCeConnection, ByRef sql_command As SqlCeCommand) As Boolean

                Dim NoRows, NoCols As Integer
                Dim data(31, 1) As String
                NoRows = 0
                NoCols = 0
                Dim q As String
                Dim result As Boolean

                q = Me.output(outputmodes.columndata)

                ' The connection is opened here and passed to getwavelengths with leavedbopen
                ' True. It stays open for the edit or insert and is closed once at the end.
                sqlcommon.DB_Open(sql_connection, True, "\SDMemory\ADP600\Databases\sensor.sdf", "DB_PASSWORD")

                ' getwavelengths redimensions this array, so its starting contents are discarded.
                Dim wavelengths() As Integer = {0}

                ' The list is read from the table on every save, so the test below sees rows
                ' written by other entries, including bare rows inserted by returncalibwavelen.
                newcalib.getwavelengths(sql_connection, sql_command, wavelengths, True)

                ' Checking first keeps one row per wavelength. Rows added bare by
                ' returncalibwavelen already exist, so their first save takes this update branch.
                If wavelengths.Contains(Me.wavelength) Then
                    ' The SET list also rewrites wavelength with its own value, so the key does
                    ' not change.
                    result = sqlcommon.Edit_Table(sql_connection, sql_command, "\SDMemory\ADP600\Databases\sensor.sdf", "DB_PASSWORD", "calib", Me.output(outputmodes.columndata), "wavelength=" & Me.wavelength.ToString)
                Else
                    ' An insert needs the column list and the value list in the same order. Both
                    ' come from output, which builds them from the same field sequence.
                    result = sqlcommon.Add_To_Table(sql_connection, sql_command, "\SDMemory\ADP600\Databases\sensor.sdf", "DB_PASSWORD", "calib", Me.output(outputmodes.columnsonly), Me.output(outputmodes.dataonly))
                End If

                ' The connection is closed whichever branch ran, so the open at the top and this
                ' close enclose both the read and the write.
                sqlcommon.DB_Open(sql_connection, False)

                Return False
            End Function

            ''' <summary>
            ''' Copies the current zero and span into the undo fields. Nothing is saved here; the
            ''' copy reaches the database with the next save.
            ''' </summary>
            Public Sub backup()

                ' After this copy, current and undo hold the same values. Calling undo straight
                ' away restores those same values and only clears undo_span_date.
                undo_zero_date = current_zero_date
                undo_zero_user = current_zero_user
                undo_zero_batch = current_zero_batch
                undo_zero_const = current_zero_const

                undo_span_date = current_span_date
                undo_span_user = current_span_user
                undo_span_batch = current_span_batch
                undo_span_details = current_span_details
                undo_span_aim = current_span_aim
                undo_span_const = current_span_const

                ' 'firstspan' marks an undo copy taken before any span. undoavailable still
                ' reports True for it, and undo turns it back into the placeholder.
                If undo_span_date = "--/--/-- --:--" Then
                    undo_span_date = "firstspan"
                End If

            End Sub

            ''' <summary>
            ''' save uses columndata for updates, and columnsonly together with dataonly for
            ''' inserts. load uses columnsonly to choose its columns.
            ''' </summary>
            Public Enum outputmodes
                columnsonly = 0
                dataonly = 1
                columndata = 2
            End Enum

            ''' <summary>
            ''' Builds SQL text from the fields in one of three forms: the column list, the value
            ''' list for an insert, or col=value pairs for an update. All three must list the fields
            ''' in the same order.
            ''' </summary>
            Public Function output(ByVal outputmode As outputmodes) As String

                ' All three branches list the fields as fixed text. A new field needs its name
                ' here, its value in the dataonly branch, its pair in the columndata branch and
                ' its index in load, each at the same position.
                If outputmode = outputmodes.columnsonly Then

                    output = "wavelength,"
                    output = output & "current_zero_date,current_zero_user,current_zero_batch,current_zero_const,current_span_date,"
                    output = output & "current_span_user,current_span_batch,current_span_details,current_span_aim,current_span_const,"
                    output = output & "undo_zero_date,undo_zero_user,undo_zero_batch,undo_zero_const,undo_span_date,"
                    output = output & "undo_span_user,undo_span_batch,undo_span_details,undo_span_aim,undo_span_const,"
                    output = output & "factory_zero_date,factory_zero_user,factory_zero_batch,factory_zero_const,factory_span_date,"
                    ' Every earlier piece ends with a comma and this last one does not, so the
                    ' pieces join into one comma-separated list with no trailing comma.
                    output = output & "factory_span_user,factory_span_batch,factory_span_details,factory_span_aim,factory_span_const"

                ElseIf outputmode = outputmodes.dataonly Then

                    ' Text fields are quoted. Dates go in as they are, while user, batch and
                    ' details go through SQL.FormatString. Numbers use ToString with no format, so
                    ' 60.95 is written as 60.95.
                    output = Me.wavelength.ToString & ","

                    output = output & "'" & Me.current_zero_date & "',"
                    output = output & "'" & SQL.FormatString(Me.current_zero_user) & "',"
                    output = output & "'" & SQL.FormatString(Me.current_zero_batch) & "',"
                    ' Numbers go in unquoted. Single.ToString drops trailing zeros, so a span
                    ' constant of 1.0 is written as 1 and a zero constant of 0 as 0.
                    output = output & Me.current_zero_const.ToString & ","
                    output = output & "'" & Me.current_span_date & "',"
                    output = output & "'" & SQL.FormatString(Me.current_span_user) & "',"
                    output = output & "'" & SQL.FormatString(Me.current_span_batch) & "',"
                    output = output & "'" & SQL.FormatString(Me.current_span_details) & "',"
                    output = output & Me.current_span_aim.ToString & ","
                    output = output & Me.current_span_const.ToString & ","
                    output = output & "'" & Me.undo_zero_date & "',"
                    output = output & "'" & SQL.FormatString(Me.undo_zero_user) & "',"
                    output = output & "'" & SQL.FormatString(Me.undo_zero_batch) & "',"
                    output = output & Me.undo_zero_const.ToString & ","
                    output = output & "'" & Me.undo_span_date & "',"
                    output = output & "'" & SQL.FormatString(Me.undo_span_user) & "',"
                    output = output & "'" & SQL.FormatString(Me.undo_span_batch) & "',"
                    output = output & "'" & SQL.FormatString(Me.undo_span_details) & "',"
                    output = output & Me.undo_span_aim.ToString & ","
                    output = output & Me.undo_span_const.ToString & ","
                    output = output & "'" & Me.factory_zero_date & "',"
                    output = output & "'" & SQL.FormatString(Me.factory_zero_user) & "',"
                    output = output & "'" & SQL.FormatString(Me.factory_zero_batch) & "',"
                    output = output & Me.factory_zero_const.ToString & ","
                    output = output & "'" & Me.factory_span_date & "',"
                    output = output & "'" & SQL.FormatString(Me.factory_span_user) & "',"
                    output = output & "'" & SQL.FormatString(Me.factory_span_batch) & "',"
                    output = output & "'" & SQL.FormatString(Me.factory_span_details) & "',"
                    output = output & Me.factory_span_aim.ToString & ","
                    ' The last value has no trailing comma, which matches the end of the column
                    ' list.
                    output = output & Me.factory_span_const.ToString


                Else

                    ' For a default entry at 589 this starts
                    ' wavelength=589,current_zero_date='--/--/-- --:--', and the numeric parts
                    ' read current_zero_const=0 and current_span_aim=60.95.
                    output = "wavelength=" & Me.wavelength.ToString & ","

                    ' Each pair is name=value, quoted the same way as in the dataonly branch. The
                    ' result is only the list of assignments; save passes the wavelength=...
                    ' selection to Edit_Table as a separate argument.
                    output = output & "current_zero_date='" & Me.current_zero_date & "',"
                    output = output & "current_zero_user='" & SQL.FormatString(Me.current_zero_user) & "',"
                    output = output & "current_zero_batch='" & SQL.FormatString(Me.current_zero_batch) & "',"
                    output = output & "current_zero_const=" & Me.current_zero_const.ToString & ","
                    output = output & "current_span_date='" & Me.current_span_date & "',"
                    output = output & "current_span_user='" & SQL.FormatString(Me.current_span_user) & "',"
                    output = output & "current_span_batch='" & SQL.FormatString(Me.current_span_batch) & "',"
                    output = output & "current_span_details='" & SQL.FormatString(Me.current_span_details) & "',"
                    output = output & "current_span_aim=" & Me.current_span_aim.ToString & ","
                    output = output & "current_span_const=" & Me.current_span_const.ToString & ","
                    output = output & "undo_zero_date='" & Me.undo_zero_date & "',"
                    output = output & "undo_zero_user='" & SQL.FormatString(Me.undo_zero_user) & "',"
                    output = output & "undo_zero_batch='" & SQL.FormatString(Me.undo_zero_batch) & "',"
                    output = output & "undo_zero_const=" & Me.undo_zero_const.ToString & ","
                    output = output & "undo_span_date='" & Me.undo_span_date & "',"
                    output = output & "undo_span_user='" & SQL.FormatString(Me.undo_span_user) & "',"
                    output = output & "undo_span_batch='" & SQL.FormatString(Me.undo_span_batch) & "',"
                    output = output & "undo_span_details='" & SQL.FormatString(Me.undo_span_details) & "',"
                    output = output & "undo_span_aim=" & Me.undo_span_aim.ToString & ","
                    output = output & "undo_span_const=" & Me.undo_span_const.ToString & ","
                    output = output & "factory_zero_date='" & Me.factory_zero_date & "',"
                    output = output & "factory_zero_user='" & SQL.FormatString(Me.factory_zero_user) & "',"
                    output = output & "factory_zero_batch='" & SQL.FormatString(Me.factory_zero_batch) & "',"
                    output = output & "factory_zero_const=" & Me.factory_zero_const.ToString & ","
                    output = output & "factory_span_date='" & Me.factory_span_date & "',"
                    output = output & "factory_span_user='" & SQL.FormatString(Me.factory_span_user) & "',"
                    output = output & "factory_span_batch='" & SQL.FormatString(Me.factory_span_batch) & "',"
                    output = output & "factory_span_details='" & SQL.FormatString(Me.factory_span_details) & "',"
                    output = output & "factory_span_aim=" & Me.factory_span_aim.ToString & ","
                    output = output & "factory_span_const=" & Me.factory_span_const.ToString

                End If

            End Function

            Public Function undoavailable() As Boolean

                ' Only the span date decides. '' (after undo, usefactory or setfactory) and the
                ' placeholder mean there is nothing to undo; 'firstspan' and a real date both
                ' allow it.
                If undo_span_date <> "" And undo_span_date <> "--/--/-- --:--" Then
                    undoavailable = True
                Else
                    undoavailable = False
                End If

            End Function

            ''' <summary>
            ''' Restores current from undo and saves at once. Clearing undo_span_date allows only a
            ''' single level of undo. The undo zero fields are left as they were.
            ''' </summary>
            Public Sub undo()

                ' undo does not check undoavailable itself, so call it only when undoavailable is
                ' True. If undo_span_date is already '', the copy below sets current_span_date to
                ' ''.
                current_zero_date = undo_zero_date
                current_zero_user = undo_zero_user
                current_zero_batch = undo_zero_batch
                current_zero_const = undo_zero_const

                ' A real undo date such as '12/03/24 10:15' is copied unchanged; only 'firstspan'
                ' is translated below.
                current_span_date = undo_span_date
                current_span_user = undo_span_user
                current_span_batch = undo_span_batch
                current_span_details = undo_span_details
                current_span_aim = undo_span_aim
                current_span_const = undo_span_const

                ' 'firstspan' only has meaning in the undo copy. In current it goes back to the
                ' placeholder, so the entry reads as never spanned.
                If current_span_date = "firstspan" Then
                    current_span_date = "--/--/-- --:--"
                End If

                undo_span_date = ""

                ' lastspanday is not recalculated here, so spanoverdue keeps the value from before
                ' the undo until the next load.
                save(SQL.SQL_Connection, SQL.SQL_Command)

            End Sub

            ''' <summary>
            ''' Replaces current with the factory copy and saves. Undo is cleared, so the values
            ''' current held before cannot be restored afterwards.
            ''' </summary>
            Public Sub usefactory()

                current_zero_date = factory_zero_date
                current_zero_user = factory_zero_user
                current_zero_batch = factory_zero_batch
                current_zero_const = factory_zero_const

                current_span_date = factory_span_date
                current_span_user = factory_span_user
                current_span_batch = factory_span_batch
                current_span_details = factory_span_details
                current_span_aim = factory_span_aim
                current_span_const = factory_span_const

                ' undoavailable rejects '' the same way as the placeholder, so no undo is offered
                ' after this until backup runs again.
                undo_span_date = ""

                ' This saves through the shared SQL connection and command, so callers need not
                ' pass or open a connection.
                save(SQL.SQL_Connection, SQL.SQL_Command)

            End Sub

            ''' <summary>
            ''' Snapshots current into the factory fields and clears undo. savechanges False lets a
            ''' caller save later, as setallfactory does through usefactory.
            ''' </summary>
            Public Sub setfactory(Optional ByVal savechanges As Boolean = True)
                ' Current is copied into factory as it stands, dates included. The factory copy
                ' therefore holds the date, user and batch of whichever calibration was current.
                factory_zero_date = current_zero_date
                factory_zero_user = current_zero_user
                factory_zero_batch = current_zero_batch
                factory_zero_const = current_zero_const

                factory_span_date = current_span_date
                factory_span_user = current_span_user
                factory_span_batch = current_span_batch
                factory_span_details = current_span_details
                factory_span_aim = current_span_aim
                factory_span_const = current_span_const

                ' Clearing undo here means a factory snapshot also discards the one level of undo,
                ' even when savechanges is False.
                undo_span_date = ""

                If savechanges = True Then
                    save(SQL.SQL_Connection, SQL.SQL_Command)
                End If
            End Sub

            ''' <summary>
            ''' config.calib.warningfreq is read on every call, so a changed setting takes effect at
            ''' the next check without reloading any entry.
            ''' </summary>
            Public Function spanoverdue() As Boolean
                spanoverdue = False
                ' A warningfreq of 0 or less turns the check off.
                If config.calib.warningfreq > 0 Then ' That is this feature is enabled
                    ' Days counts whole elapsed days only. With warningfreq 7, a span 6 days and
                    ' 23 hours old is not overdue, and one exactly 7 days old is.
                    If Date.Now.Subtract(lastspanday).Days >= config.calib.warningfreq Then
                        spanoverdue = True
                    End If
                End If
            End Function

            Private Function dateregional(ByVal indate As String) As String
                ' Only format 0 keeps the stored order; every other format value takes the swap,
                ' not just one particular setting.
                If config.datetime.format = 0 Then
                    Return indate
                Else
                    ' Swaps the first two three-character fields, turning dd/MM/yy HH:mm into
                    ' MM/dd/yy HH:mm; format 0 keeps the stored order. The placeholder comes out
                    ' unchanged. The text must be at least six characters long or Substring
                    ' throws.
                    Return indate.Substring(3, 3) & indate.Substring(0, 3) & indate.Substring(6)
                End If
            End Function

            ''' <summary>
            ''' Display only: current_zero_date itself keeps the stored order, so load and save are
            ''' unaffected.
            ''' </summary>
            Public Function current_zero_date_regional() As String
                Return dateregional(Me.current_zero_date)
            End Function

            ''' <summary>
            ''' The span date is reordered for display only; load still parses current_span_date in
            ''' its stored dd/MM/yy HH:mm layout.
            ''' </summary>
            Public Function current_span_date_regional() As String
                Return dateregional(Me.current_span_date)
            End Function

        End Class

    End Class

#End Region


#Region "SAC"

    ''' <summary>
    ''' One shared instance, created with the module and kept for the life of the program.
    ''' </summary>
    Public statresults As New classstatresult
    ''' <summary>
    ''' This holds the text for each STABSTATUS_ value and is indexed by it, so its order must
    ''' follow the constants below.
    ''' </summary>
    Public stabstatusvalue() As String = {"No", "Un", "Ok"}

    ''' <summary>
    ''' stabstatusvalue(STABSTATUS_OK) gives 'Ok'. A status value above 2 would index past the end
    ''' of that array and throw.
    ''' </summary>
    Public Const STABSTATUS_NO As Byte = 0
    Public Const STABSTATUS_UN As Byte = 1
    Public Const STABSTATUS_OK As Byte = 2

    ''' <summary>
    ''' Applies the scale's constants to a reading. For the polynomial equations it is c0 + c1·x + …
    ''' + c5·x^5 with x = rivalue + offset. With consts {0, 2, 0, 0, 0, 0}, offset 0.1 and rivalue
    ''' 1.0 the result is 2.2. consts must have at least six entries.
    ''' </summary>
    Public Function rescaleri(ByVal rivalue As Double, ByVal scaleno As Byte) As Double
        Dim ri As Double
        ' scaleno is used as a direct index into scales.items, not looked up through findindex.
        Select Case scales.items(scaleno).equation
            ' SCALE_EQU_POLY (1) is listed beside the 100-range codes, so both numbering schemes
            ' arrive in the same equation field.
            Case optics.SCALEI_A, optics.SCALEI_Z, optics.SCALEI_PI, optics.SCALE_EQU_POLY
                ' x = rivalue + offset is recomputed in each term. With x = 2 the c5 term adds 32
                ' times c5, and with x = 0 only c0 remains.
                ri = scales.items(scaleno).consts(0) 'consta
                ri = ri + scales.items(scaleno).consts(1) * (rivalue + scales.items(scaleno).offset) 'constb
                ri = ri + scales.items(scaleno).consts(2) * (rivalue + scales.items(scaleno).offset) ^ 2 'constc
                ri = ri + scales.items(scaleno).consts(3) * (rivalue + scales.items(scaleno).offset) ^ 3 'constd
                ri = ri + scales.items(scaleno).consts(4) * (rivalue + scales.items(scaleno).offset) ^ 4 'conste
                ri = ri + scales.items(scaleno).consts(5) * (rivalue + scales.items(scaleno).offset) ^ 5 'constf
            Case optics.SCALEI_SR
                ri = scales.items(scaleno).consts(0) 'consta
                ri = ri + scales.items(scaleno).consts(1) * (rivalue + scales.items(scaleno).offset) 'constb
                ri = ri + scales.items(scaleno).consts(2) * (rivalue + scales.items(scaleno).offset) ^ 2 'constc
                ri = ri + scales.items(scaleno).consts(3) * (rivalue + scales.items(scaleno).offset) ^ 3 'constd
                ' This form is a cubic in x, plus c4 as a constant, all multiplied by c5. With
                ' consts {1, 2, 0, 0, 0.5, 2} and x = 1 this gives (1 + 2 + 0.5) × 2 = 7. A c5 of
                ' 0 makes every result 0.
                ri = ri + scales.items(scaleno).consts(4) 'conste
                ri = ri * scales.items(scaleno).consts(5) 'constf
            Case Else
                ' Any other equation yields 0 rather than an error, so an unsupported scale shows
                ' as zero.
                ri = 0
        End Select
        Return ri
    End Function

    ''' <summary>
    ''' Only the literal 3 means auto. Any other value, in range or not, is returned as it is.
    ''' </summary>
    Public Function calcresol(ByVal resol As Integer, ByVal readri As Double, ByVal highri As Double) As Integer
        If resol = 3 Then 'auto resolution
            ' Auto picks high (2) below highri and medium (1) at or above it. For example, 1.40
            ' against 1.58 gives 2, while 1.58 itself gives 1.
            If readri < highri Then
                calcresol = 2
            Else
                calcresol = 1
            End If
        Else
            ' An out-of-range value such as 7 also passes through unchanged. calcnumformat then
            ' uses it as r and takes 6 from the stored decimals.
            calcresol = resol
        End If
    End Function

    ''' <summary>
    ''' The default readri of 1.33 is below the default highri of 1.58. So with auto resolution and
    ''' no readings passed, the high setting (2) is used.
    ''' </summary>
    Public Function calcnumformat(ByVal scaledform As Integer, ByVal resol As Integer, Optional ByVal readri As Double = 1.33, Optional ByVal highri As Double = 1.58) As Integer
        ' Return current number format. resol is 0 to 2, 1 is med for 3
        ' typically number format stores minimum number of 0s above and to
        ' the right of decimal point
        Dim intgr, dp, tmp As Integer
        ' tmp is the resolution after auto has been resolved, so for settings 0 to 3 it is 0, 1 or
        ' 2.
        tmp = calcresol(resol, readri, highri)
        ' scaledform packs the format into bits. Mask 240 (the top four bits) holds the
        ' integer-digit code, bit value 8 is the show-zeros flag, and mask 7 holds the decimal
        ' places. A zero integer code stays zero whatever the resolution.
        If (scaledform And 240) <> 0 Then
            ' The integer code is shifted down, moved by r - 1 (r being the resolution from
            ' calcresol) and shifted back. With scaledform 52 (code 3, 4 decimals) and r = 2 this
            ' gives (3 - 1 + 2) << 4 = 64.
            intgr = (((scaledform And 240) >> 4) - 1 + tmp) << 4
        Else
            ' With scaledform 4 (no integer code, 4 decimals) and r = 2, intgr is 0 and the result
            ' is 3.
            intgr = 0
        End If
        dp = scaledform And 7
        ' Decimals move by 1 - r: r = 0 adds one, r = 1 leaves them and r = 2 removes one.
        ' Continuing the example, 4 becomes 3, so the sum is 64 + 3 = 67. The result stays inside
        ' its three bits only while the stored decimals lie between r - 1 and r + 6. Outside that
        ' range it borrows from the integer code or spills into the show-zeros bit.
        dp = dp + 1 - tmp
        ' With r = 0, the same scaledform 52 gives intgr = (3 - 1 + 0) << 4 = 32 and dp = 5, so
        ' the sum is 37.
        calcnumformat = intgr + dp
        ' The show-zeros bit is copied across unchanged, so the example with bit 8 set returns 75.
        calcnumformat = calcnumformat + (scaledform And 8) 'add show 0s bit
    End Function

    ''' <summary>
    ''' Sets limlo and limhi as bit masks for the reading (1), temperature (2) and OD (4). Every
    ''' limit is scanned for each field and matched by its parameter number.
    ''' </summary>
    Public Sub checklimits(ByRef newreading As classresult.classreading, ByRef method As classmethods.classmethod)
        ' For each result that could have a limit, check for high/low
        Dim i As Integer
        ' j is both the loop counter and the shift count, so j = 2 sets bit value 4. numberformat
        ' is a Byte and is passed to Math.Round as the number of decimal places.
        Dim j, numberformat As Byte
        ' fieldvalue is a Single, so the result of Math.Round is narrowed back to Single and the
        ' comparisons use that narrowed value.
        Dim fieldvalue As Single
        ' Both masks are cleared first, so bits from an earlier check of the same reading never
        ' survive.
        newreading.limlo = 0
        newreading.limhi = 0
        ' The span check is on the exact, case-sensitive name 'span'. For it, no limits are
        ' applied, limitcount is 0 and both masks stay 0.
        If method.name <> "span" Then 'don't check limits if the test is span
            newreading.limitcount = method.limits.items.Count
            ' j also chooses which limits apply, since only limits whose parameter equals j are
            ' tested for that field.
            For j = 0 To 2
                ' RI and Temp and OD. No limits on pol, sugar, degrees
                ' or extinction (or bRix or uRix)
                Select Case j
                    Case 0
                        ' The reading's decimal places come from the top four bits of numformat.
                        ' For numformat 67, 67 And 240 is 64, and shifting down by four gives 4
                        ' places.
                        fieldvalue = newreading.reading
                        ' The reading is rounded to the number in the top four bits of numformat,
                        ' the temperature to 1 + resoltemp decimals and OD to whole units.
                        numberformat = (newreading.numformat And 240) >> 4
                    Case 1
                        ' Only the first temperature, temp(0), is checked.
                        fieldvalue = newreading.temp(0)
                        ' 1 + resoltemp must stay at 15 or below. Math.Round accepts 0 to 15
                        ' decimal places and throws ArgumentOutOfRangeException for more.
                        numberformat = 1 + method.resoltemp
                    Case 2
                        fieldvalue = newreading.od
                        ' OD is rounded to a whole number first. With an upper limit of 1, an OD
                        ' of 1.4 rounds to 1 and is not flagged, while 1.6 rounds to 2 and is.
                        numberformat = 0
                End Select
                ' Round for limits
                If Not Double.IsNaN(fieldvalue) And (Not Double.IsInfinity(fieldvalue)) Then
                    ' Math.Round rounds halves to even, so a reading of 2.5 rounded to 0 places
                    ' compares as 2.
                    fieldvalue = Math.Round(fieldvalue, numberformat)
                End If
                ' Check against each limit
                For i = 0 To newreading.limitcount - 1
                    ' A limit whose parameter is 3 or more never matches any j, so it is ignored.
                    If method.limits.items(i).parameter = j Then
                        ' A value equal to a bound is within limits. The upper bound is only
                        ' tested when the lower one passes, so one limit sets at most one bit.
                        If fieldvalue < method.limits.items(i).lower Then
                            ' Limit exceeded
                            newreading.limlo = newreading.limlo Or (1 << j)
                        Else
                            If fieldvalue > method.limits.items(i).upper Then
                                newreading.limhi = newreading.limhi Or (1 << j)
                            End If
                        End If
                    End If
                Next
            Next
        Else
            ' With limitcount 0, any code that walks the limits by this count does nothing for a
            ' span reading.
            newreading.limitcount = 0
        End If
    End Sub

    ''' <summary>
    ''' Correction for high OD. It is zero up to 0.5; above that it is a fifth-order polynomial in x
    ''' = e^OD - e^0.5 with no constant term. So it starts at 0 and joins the flat part without a
    ''' step.
    ''' </summary>
    Private Function odphasecorrection(ByVal absodval As Single) As Single

        ' Regression constants and intermediate variables
        Dim paraO, result As Single
        ' paraT lists the coefficients from the fifth-order term down to the first, so paraT(0)
        ' pairs with x^5 and paraT(4) with x.
        Dim paraT() As Single = {-0.00000000106705, 0.0000001663854, -0.00000901487, -0.00009381365, 0.0003461472}

        'Main code
        If absodval > 0.5 Then

            'Amount to be corrected depends on the value of OD. This is highly non-linear. This polynomial was
            'obtained by regression.

            paraO = Exp(absodval) - Exp(0.5)
            ' For an OD of 1.0, x ≈ 1.0696 and the result is about 0.00025.
            result = paraT(0) * (paraO ^ 5)
            result = result + paraT(1) * (paraO ^ 4)
            result = result + paraT(2) * (paraO ^ 3)
            result = result + paraT(3) * (paraO ^ 2)
            result = result + paraT(4) * (paraO)
        Else
            ' At or below 0.5, including negative input, the result is exactly 0.
            result = 0
        End If

        Return result

    End Function

    Public Sub newcalcpol(ByRef reading As classresult.classreading)

    End Sub

    ''' <summary>
    ''' Returns the factor for a Brix value from the table below. There is one entry per 0.01 Brix
    ''' and no interpolation between entries. The table is local and is filled in again on every
    ''' call, so changing a value means editing its assignment line here.
    ''' </summary>
    Public Function sapurityfactorlookup(ByVal brix As Single) As Single
        ' xv can be negative for a negative Brix; the range test sends any such value to index 0.
        Dim xv, index As Integer
        Dim yv() As Single
        ' f has 3609 slots, 0 to 3608, and each is assigned below. No entry is left at Single's
        ' default except f(0), which is set to 0 explicitly.
        Dim f(3608) As Single
        ' f(0) serves both xv 9 and every out-of-range Brix, so whatever is stored here is also
        ' the result for those inputs.
        f(0) = 0 ' reduce unused error
        ' f(1) belongs to a Brix of 0.10, since f(k) serves (k + 9) / 100. The values fall as Brix
        ' rises, mostly by 0.00001 per entry.
        f(1) = 0.26064F
        f(2) = 0.26063F
        f(3) = 0.26062F
        f(4) = 0.26061F
        f(5) = 0.2606F
        f(6) = 0.26059F
        f(7) = 0.26057F
        f(8) = 0.26056F
        f(9) = 0.26055F
        f(10) = 0.26054F
        f(11) = 0.26053F
        f(12) = 0.26052F
        f(13) = 0.26051F
        f(14) = 0.2605F
        f(15) = 0.26049F
        f(16) = 0.26048F
        f(17) = 0.26047F
        f(18) = 0.26046F
        f(19) = 0.26045F
        f(20) = 0.26044F
        f(21) = 0.26043F
        f(22) = 0.26042F
        f(23) = 0.26041F
        f(24) = 0.2604F
        f(25) = 0.26039F
        f(26) = 0.26038F
        f(27) = 0.26037F
        f(28) = 0.26036F
        f(29) = 0.26035F
        f(30) = 0.26034F
        f(31) = 0.26033F
        f(32) = 0.26032F
        f(33) = 0.26031F
        f(34) = 0.2603F
        f(35) = 0.26029F
        f(36) = 0.26028F
        f(37) = 0.26027F
        f(38) = 0.26026F
        f(39) = 0.26025F
        f(40) = 0.26024F
        f(41) = 0.26023F
        f(42) = 0.26022F
        f(43) = 0.26021F
        f(44) = 0.2602F
        f(45) = 0.26019F
        f(46) = 0.26018F
        f(47) = 0.26017F
        f(48) = 0.26016F
        f(49) = 0.26015F
        f(50) = 0.26014F
        f(51) = 0.26013F
        f(52) = 0.26012F
        f(53) = 0.26011F
        f(54) = 0.2601F
        f(55) = 0.26009F
        f(56) = 0.26008F
        f(57) = 0.26007F
        f(58) = 0.26006F
        f(59) = 0.26005F
        f(60) = 0.26004F
        f(61) = 0.26003F
        f(62) = 0.26002F
        f(63) = 0.26001F
        f(64) = 0.26F
        f(65) = 0.25999F
        ' Here the value drops by 0.00002 instead of 0.00001, so Brix 0.74 and 0.75 differ by
        ' twice the usual step.
        f(66) = 0.25997F
        f(67) = 0.25996F
        f(68) = 0.25995F
        f(69) = 0.25994F
        f(70) = 0.25993F
        f(71) = 0.25992F
        f(72) = 0.25991F
        f(73) = 0.2599F
        f(74) = 0.25989F
        f(75) = 0.25988F
        f(76) = 0.25987F
        f(77) = 0.25986F
        f(78) = 0.25985F
        f(79) = 0.25984F
        f(80) = 0.25983F
        f(81) = 0.25982F
        f(82) = 0.25981F
        f(83) = 0.2598F
        f(84) = 0.25979F
        f(85) = 0.25978F
        f(86) = 0.25977F
        f(87) = 0.25976F
        f(88) = 0.25975F
        f(89) = 0.25974F
        f(90) = 0.25973F
        f(91) = 0.25972F
        f(92) = 0.25971F
        f(93) = 0.2597F
        f(94) = 0.25969F
        f(95) = 0.25968F
        f(96) = 0.25967F
        f(97) = 0.25966F
        f(98) = 0.25965F
        f(99) = 0.25964F
        f(100) = 0.25963F
        f(101) = 0.25962F
        f(102) = 0.25961F
        f(103) = 0.2596F
        f(104) = 0.25959F
        f(105) = 0.25958F
        f(106) = 0.25957F
        f(107) = 0.25956F
        f(108) = 0.25955F
        f(109) = 0.25954F
        f(110) = 0.25953F
        f(111) = 0.25952F
        f(112) = 0.25951F
        f(113) = 0.2595F
        f(114) = 0.25949F
        f(115) = 0.25948F
        f(116) = 0.25947F
        f(117) = 0.25946F
        f(118) = 0.25945F
        f(119) = 0.25944F
        f(120) = 0.25943F
        f(121) = 0.25942F
        f(122) = 0.25941F
        f(123) = 0.2594F
        f(124) = 0.25939F
        f(125) = 0.25938F
        f(126) = 0.25937F
        f(127) = 0.25936F
        f(128) = 0.25935F
        f(129) = 0.25934F
        f(130) = 0.25933F
        f(131) = 0.25932F
        f(132) = 0.25931F
        f(133) = 0.2593F
        f(134) = 0.25929F
        f(135) = 0.25928F
        f(136) = 0.25927F
        f(137) = 0.25926F
        f(138) = 0.25925F
        f(139) = 0.25924F
        f(140) = 0.25923F
        f(141) = 0.25922F
        f(142) = 0.25921F
        f(143) = 0.2592F
        f(144) = 0.25919F
        f(145) = 0.25918F
        f(146) = 0.25917F
        f(147) = 0.25916F
        f(148) = 0.25915F
        f(149) = 0.25914F
        f(150) = 0.25913F
        f(151) = 0.25912F
        f(152) = 0.25911F
        f(153) = 0.2591F
        f(154) = 0.25909F
        f(155) = 0.25908F
        f(156) = 0.25907F
        f(157) = 0.25906F
        f(158) = 0.25905F
        f(159) = 0.25904F
        f(160) = 0.25903F
        f(161) = 0.25902F
        f(162) = 0.25901F
        f(163) = 0.259F
        f(164) = 0.25899F
        f(165) = 0.25898F
        f(166) = 0.25897F
        f(167) = 0.25896F
        f(168) = 0.25895F
        f(169) = 0.25894F
        f(170) = 0.25893F
        f(171) = 0.25892F
        f(172) = 0.25891F
        f(173) = 0.2589F
        f(174) = 0.25889F
        f(175) = 0.25888F
        f(176) = 0.25887F
        f(177) = 0.25886F
        f(178) = 0.25885F
        f(179) = 0.25884F
        f(180) = 0.25883F
        f(181) = 0.25882F
        f(182) = 0.25881F
        f(183) = 0.2588F
        f(184) = 0.25879F
        f(185) = 0.25878F
        f(186) = 0.25877F
        f(187) = 0.25876F
        f(188) = 0.25875F
        f(189) = 0.25874F
        f(190) = 0.25873F
        f(191) = 0.25872F
        f(192) = 0.25871F
        f(193) = 0.2587F
        f(194) = 0.25869F
        f(195) = 0.25868F
        f(196) = 0.25867F
        f(197) = 0.25866F
        f(198) = 0.25865F
        f(199) = 0.25864F
        f(200) = 0.25863F
        f(201) = 0.25862F
        f(202) = 0.25861F
        f(203) = 0.2586F
        f(204) = 0.25859F
        f(205) = 0.25858F
        f(206) = 0.25857F
        f(207) = 0.25856F
        f(208) = 0.25855F
        f(209) = 0.25854F
        f(210) = 0.25853F
        f(211) = 0.25852F
        f(212) = 0.25851F
        f(213) = 0.2585F
        f(214) = 0.25849F
        f(215) = 0.25848F
        ' Another doubled step: the factors for Brix 2.24 and 2.25 differ by 0.00002.
        f(216) = 0.25846F
        f(217) = 0.25845F
        f(218) = 0.25844F
        f(219) = 0.25843F
        f(220) = 0.25842F
        f(221) = 0.25841F
        f(222) = 0.2584F
        f(223) = 0.25839F
        f(224) = 0.25838F
        f(225) = 0.25837F
        f(226) = 0.25836F
        f(227) = 0.25835F
        f(228) = 0.25834F
        f(229) = 0.25833F
        f(230) = 0.25832F
        f(231) = 0.25831F
        f(232) = 0.2583F
        f(233) = 0.25829F
        f(234) = 0.25828F
        f(235) = 0.25827F
        f(236) = 0.25826F
        f(237) = 0.25825F
        f(238) = 0.25824F
        f(239) = 0.25823F
        f(240) = 0.25822F
        f(241) = 0.25821F
        f(242) = 0.2582F
        f(243) = 0.25819F
        f(244) = 0.25818F
        f(245) = 0.25817F
        f(246) = 0.25816F
        f(247) = 0.25815F
        f(248) = 0.25814F
        f(249) = 0.25813F
        f(250) = 0.25812F
        f(251) = 0.25811F
        f(252) = 0.2581F
        f(253) = 0.25809F
        f(254) = 0.25808F
        f(255) = 0.25807F
        f(256) = 0.25806F
        f(257) = 0.25805F
        f(258) = 0.25804F
        f(259) = 0.25803F
        f(260) = 0.25802F
        f(261) = 0.25801F
        f(262) = 0.258F
        f(263) = 0.25799F
        f(264) = 0.25798F
        f(265) = 0.25797F
        f(266) = 0.25796F
        f(267) = 0.25795F
        f(268) = 0.25794F
        f(269) = 0.25793F
        f(270) = 0.25792F
        f(271) = 0.25791F
        f(272) = 0.2579F
        f(273) = 0.25789F
        f(274) = 0.25788F
        f(275) = 0.25787F
        f(276) = 0.25786F
        f(277) = 0.25785F
        f(278) = 0.25784F
        f(279) = 0.25783F
        f(280) = 0.25782F
        f(281) = 0.25781F
        f(282) = 0.2578F
        f(283) = 0.25779F
        f(284) = 0.25778F
        f(285) = 0.25777F
        f(286) = 0.25776F
        f(287) = 0.25775F
        f(288) = 0.25774F
        f(289) = 0.25773F
        f(290) = 0.25772F
        f(291) = 0.25771F
        f(292) = 0.2577F
        f(293) = 0.25769F
        f(294) = 0.25768F
        f(295) = 0.25767F
        f(296) = 0.25766F
        f(297) = 0.25765F
        f(298) = 0.25764F
        f(299) = 0.25763F
        f(300) = 0.25762F
        f(301) = 0.25761F
        f(302) = 0.2576F
        f(303) = 0.25759F
        f(304) = 0.25758F
        f(305) = 0.25757F
        f(306) = 0.25756F
        f(307) = 0.25755F
        f(308) = 0.25754F
        f(309) = 0.25753F
        f(310) = 0.25752F
        f(311) = 0.25751F
        f(312) = 0.2575F
        f(313) = 0.25749F
        f(314) = 0.25748F
        f(315) = 0.25747F
        f(316) = 0.25746F
        f(317) = 0.25745F
        f(318) = 0.25744F
        f(319) = 0.25743F
        f(320) = 0.25742F
        f(321) = 0.25741F
        f(322) = 0.2574F
        f(323) = 0.25739F
        f(324) = 0.25738F
        f(325) = 0.25737F
        f(326) = 0.25736F
        f(327) = 0.25735F
        f(328) = 0.25734F
        f(329) = 0.25733F
        f(330) = 0.25732F
        f(331) = 0.25731F
        f(332) = 0.2573F
        f(333) = 0.25729F
        f(334) = 0.25728F
        f(335) = 0.25727F
        f(336) = 0.25726F
        f(337) = 0.25725F
        f(338) = 0.25724F
        f(339) = 0.25723F
        f(340) = 0.25722F
        f(341) = 0.25721F
        f(342) = 0.2572F
        f(343) = 0.25719F
        f(344) = 0.25718F
        f(345) = 0.25717F
        f(346) = 0.25716F
        f(347) = 0.25715F
        f(348) = 0.25714F
        f(349) = 0.25713F
        f(350) = 0.25712F
        f(351) = 0.25711F
        f(352) = 0.2571F
        f(353) = 0.25709F
        f(354) = 0.25708F
        f(355) = 0.25707F
        f(356) = 0.25706F
        f(357) = 0.25705F
        f(358) = 0.25704F
        f(359) = 0.25703F
        f(360) = 0.25702F
        f(361) = 0.25701F
        f(362) = 0.257F
        f(363) = 0.25699F
        f(364) = 0.25698F
        f(365) = 0.25697F
        f(366) = 0.25696F
        f(367) = 0.25695F
        f(368) = 0.25694F
        f(369) = 0.25693F
        f(370) = 0.25692F
        f(371) = 0.25691F
        f(372) = 0.2569F
        f(373) = 0.25689F
        f(374) = 0.25688F
        f(375) = 0.25687F
        f(376) = 0.25686F
        f(377) = 0.25685F
        f(378) = 0.25684F
        f(379) = 0.25683F
        f(380) = 0.25682F
        f(381) = 0.25681F
        f(382) = 0.2568F
        f(383) = 0.25679F
        f(384) = 0.25678F
        f(385) = 0.25677F
        f(386) = 0.25676F
        f(387) = 0.25675F
        f(388) = 0.25674F
        f(389) = 0.25673F
        f(390) = 0.25672F
        f(391) = 0.25671F
        f(392) = 0.2567F
        f(393) = 0.25669F
        f(394) = 0.25668F
        f(395) = 0.25667F
        f(396) = 0.25666F
        f(397) = 0.25665F
        f(398) = 0.25664F
        f(399) = 0.25663F
        f(400) = 0.25662F
        f(401) = 0.25661F
        f(402) = 0.2566F
        f(403) = 0.25659F
        f(404) = 0.25658F
        f(405) = 0.25657F
        f(406) = 0.25656F
        f(407) = 0.25655F
        f(408) = 0.25654F
        f(409) = 0.25653F
        f(410) = 0.25652F
        f(411) = 0.25651F
        f(412) = 0.2565F
        f(413) = 0.25649F
        f(414) = 0.25648F
        f(415) = 0.25647F
        f(416) = 0.25646F
        f(417) = 0.25645F
        f(418) = 0.25644F
        f(419) = 0.25643F
        f(420) = 0.25642F
        f(421) = 0.25641F
        f(422) = 0.2564F
        f(423) = 0.25639F
        f(424) = 0.25638F
        f(425) = 0.25637F
        f(426) = 0.25636F
        f(427) = 0.25635F
        f(428) = 0.25634F
        f(429) = 0.25633F
        f(430) = 0.25632F
        f(431) = 0.25631F
        f(432) = 0.2563F
        f(433) = 0.25629F
        f(434) = 0.25628F
        f(435) = 0.25627F
        f(436) = 0.25626F
        f(437) = 0.25625F
        f(438) = 0.25624F
        f(439) = 0.25623F
        f(440) = 0.25622F
        f(441) = 0.25621F
        f(442) = 0.2562F
        f(443) = 0.25619F
        f(444) = 0.25618F
        f(445) = 0.25617F
        f(446) = 0.25616F
        f(447) = 0.25615F
        f(448) = 0.25614F
        f(449) = 0.25613F
        f(450) = 0.25612F
        ' Another doubled step: the factors for Brix 4.59 and 4.60 differ by 0.00002.
        f(451) = 0.2561F
        f(452) = 0.25609F
        f(453) = 0.25608F
        f(454) = 0.25607F
        f(455) = 0.25606F
        f(456) = 0.25605F
        f(457) = 0.25604F
        f(458) = 0.25603F
        f(459) = 0.25602F
        f(460) = 0.25601F
        f(461) = 0.256F
        f(462) = 0.25599F
        f(463) = 0.25598F
        f(464) = 0.25597F
        f(465) = 0.25596F
        f(466) = 0.25595F
        f(467) = 0.25594F
        f(468) = 0.25593F
        f(469) = 0.25592F
        f(470) = 0.25591F
        f(471) = 0.2559F
        f(472) = 0.25589F
        f(473) = 0.25588F
        f(474) = 0.25587F
        f(475) = 0.25586F
        f(476) = 0.25585F
        f(477) = 0.25584F
        f(478) = 0.25583F
        f(479) = 0.25582F
        f(480) = 0.25581F
        f(481) = 0.2558F
        f(482) = 0.25579F
        f(483) = 0.25578F
        f(484) = 0.25577F
        f(485) = 0.25576F
        f(486) = 0.25575F
        f(487) = 0.25574F
        f(488) = 0.25573F
        f(489) = 0.25572F
        f(490) = 0.25571F
        f(491) = 0.2557F
        f(492) = 0.25569F
        f(493) = 0.25568F
        f(494) = 0.25567F
        f(495) = 0.25566F
        f(496) = 0.25565F
        f(497) = 0.25564F
        f(498) = 0.25563F
        f(499) = 0.25562F
        f(500) = 0.25561F
        f(501) = 0.2556F
        f(502) = 0.25559F
        f(503) = 0.25558F
        f(504) = 0.25557F
        f(505) = 0.25556F
        f(506) = 0.25555F
        f(507) = 0.25554F
        f(508) = 0.25553F
        f(509) = 0.25552F
        f(510) = 0.25551F
        f(511) = 0.2555F
        f(512) = 0.25549F
        f(513) = 0.25548F
        f(514) = 0.25547F
        f(515) = 0.25546F
        f(516) = 0.25545F
        f(517) = 0.25544F
        f(518) = 0.25543F
        f(519) = 0.25542F
        f(520) = 0.25541F
        f(521) = 0.2554F
        f(522) = 0.25539F
        f(523) = 0.25538F
        f(524) = 0.25537F
        f(525) = 0.25536F
        f(526) = 0.25535F
        f(527) = 0.25534F
        f(528) = 0.25533F
        f(529) = 0.25532F
        f(530) = 0.25531F
        f(531) = 0.2553F
        f(532) = 0.25529F
        f(533) = 0.25528F
        f(534) = 0.25527F
        f(535) = 0.25526F
        f(536) = 0.25525F
        f(537) = 0.25524F
        f(538) = 0.25523F
        f(539) = 0.25522F
        f(540) = 0.25521F
        f(541) = 0.2552F
        f(542) = 0.25519F
        f(543) = 0.25518F
        f(544) = 0.25517F
        f(545) = 0.25516F
        f(546) = 0.25515F
        f(547) = 0.25514F
        f(548) = 0.25513F
        f(549) = 0.25512F
        f(550) = 0.25511F
        f(551) = 0.2551F
        f(552) = 0.25509F
        f(553) = 0.25508F
        f(554) = 0.25507F
        f(555) = 0.25506F
        f(556) = 0.25505F
        f(557) = 0.25504F
        f(558) = 0.25503F
        f(559) = 0.25502F
        f(560) = 0.25501F
        f(561) = 0.255F
        f(562) = 0.25499F
        f(563) = 0.25498F
        f(564) = 0.25497F
        f(565) = 0.25496F
        f(566) = 0.25495F
        f(567) = 0.25494F
        f(568) = 0.25493F
        f(569) = 0.25492F
        f(570) = 0.25491F
        f(571) = 0.2549F
        f(572) = 0.25489F
        f(573) = 0.25488F
        f(574) = 0.25487F
        f(575) = 0.25486F
        f(576) = 0.25485F
        f(577) = 0.25484F
        f(578) = 0.25483F
        f(579) = 0.25482F
        f(580) = 0.25481F
        f(581) = 0.2548F
        f(582) = 0.25479F
        f(583) = 0.25478F
        f(584) = 0.25477F
        f(585) = 0.25476F
        f(586) = 0.25475F
        f(587) = 0.25474F
        f(588) = 0.25473F
        f(589) = 0.25472F
        f(590) = 0.25471F
        f(591) = 0.2547F
        f(592) = 0.25469F
        f(593) = 0.25468F
        f(594) = 0.25467F
        f(595) = 0.25466F
        f(596) = 0.25465F
        f(597) = 0.25464F
        f(598) = 0.25463F
        f(599) = 0.25462F
        f(600) = 0.25461F
        f(601) = 0.2546F
        f(602) = 0.25459F
        f(603) = 0.25458F
        f(604) = 0.25457F
        f(605) = 0.25456F
        f(606) = 0.25455F
        f(607) = 0.25454F
        f(608) = 0.25453F
        f(609) = 0.25452F
        f(610) = 0.25451F
        f(611) = 0.2545F
        f(612) = 0.25449F
        f(613) = 0.25448F
        f(614) = 0.25447F
        f(615) = 0.25446F
        f(616) = 0.25445F
        f(617) = 0.25444F
        f(618) = 0.25443F
        f(619) = 0.25442F
        f(620) = 0.25441F
        f(621) = 0.2544F
        f(622) = 0.25439F
        f(623) = 0.25438F
        f(624) = 0.25437F
        f(625) = 0.25436F
        f(626) = 0.25435F
        f(627) = 0.25434F
        f(628) = 0.25433F
        f(629) = 0.25432F
        f(630) = 0.25431F
        f(631) = 0.2543F
        f(632) = 0.25429F
        f(633) = 0.25428F
        f(634) = 0.25427F
        f(635) = 0.25426F
        f(636) = 0.25425F
        f(637) = 0.25424F
        f(638) = 0.25423F
        f(639) = 0.25422F
        f(640) = 0.25421F
        f(641) = 0.2542F
        f(642) = 0.25419F
        f(643) = 0.25418F
        f(644) = 0.25417F
        f(645) = 0.25416F
        f(646) = 0.25415F
        f(647) = 0.25414F
        f(648) = 0.25413F
        f(649) = 0.25412F
        f(650) = 0.25411F
        f(651) = 0.2541F
        f(652) = 0.25409F
        f(653) = 0.25408F
        f(654) = 0.25407F
        f(655) = 0.25406F
        f(656) = 0.25405F
        f(657) = 0.25404F
        f(658) = 0.25403F
        f(659) = 0.25402F
        f(660) = 0.25401F
        f(661) = 0.254F
        f(662) = 0.25399F
        f(663) = 0.25398F
        f(664) = 0.25397F
        f(665) = 0.25396F
        f(666) = 0.25395F
        f(667) = 0.25394F
        f(668) = 0.25393F
        f(669) = 0.25392F
        f(670) = 0.25391F
        f(671) = 0.2539F
        f(672) = 0.25389F
        f(673) = 0.25388F
        f(674) = 0.25387F
        f(675) = 0.25386F
        f(676) = 0.25385F
        f(677) = 0.25384F
        f(678) = 0.25383F
        f(679) = 0.25382F
        f(680) = 0.25381F
        f(681) = 0.2538F
        f(682) = 0.25379F
        f(683) = 0.25378F
        f(684) = 0.25377F
        f(685) = 0.25376F
        f(686) = 0.25375F
        f(687) = 0.25374F
        f(688) = 0.25373F
        f(689) = 0.25372F
        f(690) = 0.25371F
        f(691) = 0.2537F
        f(692) = 0.25369F
        f(693) = 0.25368F
        f(694) = 0.25367F
        f(695) = 0.25366F
        f(696) = 0.25365F
        f(697) = 0.25364F
        f(698) = 0.25363F
        f(699) = 0.25362F
        f(700) = 0.25361F
        f(701) = 0.2536F
        f(702) = 0.25359F
        f(703) = 0.25358F
        f(704) = 0.25357F
        f(705) = 0.25356F
        f(706) = 0.25355F
        f(707) = 0.25354F
        f(708) = 0.25353F
        f(709) = 0.25352F
        f(710) = 0.25351F
        f(711) = 0.2535F
        f(712) = 0.25349F
        f(713) = 0.25348F
        f(714) = 0.25347F
        f(715) = 0.25346F
        f(716) = 0.25345F
        f(717) = 0.25344F
        f(718) = 0.25343F
        f(719) = 0.25342F
        f(720) = 0.25341F
        f(721) = 0.2534F
        f(722) = 0.25339F
        f(723) = 0.25338F
        f(724) = 0.25337F
        f(725) = 0.25336F
        f(726) = 0.25335F
        f(727) = 0.25334F
        f(728) = 0.25333F
        f(729) = 0.25332F
        f(730) = 0.25331F
        f(731) = 0.2533F
        f(732) = 0.25329F
        f(733) = 0.25328F
        f(734) = 0.25327F
        f(735) = 0.25326F
        f(736) = 0.25325F
        f(737) = 0.25324F
        f(738) = 0.25323F
        f(739) = 0.25322F
        f(740) = 0.25321F
        f(741) = 0.2532F
        f(742) = 0.25319F
        f(743) = 0.25318F
        f(744) = 0.25317F
        f(745) = 0.25316F
        f(746) = 0.25315F
        f(747) = 0.25314F
        f(748) = 0.25313F
        f(749) = 0.25312F
        f(750) = 0.25311F
        f(751) = 0.2531F
        f(752) = 0.25309F
        f(753) = 0.25308F
        f(754) = 0.25307F
        f(755) = 0.25306F
        f(756) = 0.25305F
        f(757) = 0.25304F
        f(758) = 0.25303F
        f(759) = 0.25302F
        f(760) = 0.25301F
        f(761) = 0.253F
        f(762) = 0.25299F
        f(763) = 0.25298F
        f(764) = 0.25297F
        f(765) = 0.25296F
        f(766) = 0.25295F
        f(767) = 0.25294F
        f(768) = 0.25293F
        f(769) = 0.25292F
        f(770) = 0.25291F
        f(771) = 0.2529F
        f(772) = 0.25289F
        f(773) = 0.25288F
        f(774) = 0.25287F
        f(775) = 0.25286F
        f(776) = 0.25285F
        f(777) = 0.25284F
        f(778) = 0.25283F
        f(779) = 0.25282F
        f(780) = 0.25281F
        f(781) = 0.2528F
        f(782) = 0.25279F
        f(783) = 0.25278F
        f(784) = 0.25277F
        f(785) = 0.25276F
        f(786) = 0.25275F
        f(787) = 0.25274F
        f(788) = 0.25273F
        f(789) = 0.25272F
        f(790) = 0.25271F
        f(791) = 0.2527F
        f(792) = 0.25269F
        f(793) = 0.25268F
        f(794) = 0.25267F
        f(795) = 0.25266F
        f(796) = 0.25265F
        f(797) = 0.25264F
        f(798) = 0.25263F
        f(799) = 0.25262F
        f(800) = 0.25261F
        f(801) = 0.2526F
        f(802) = 0.25259F
        f(803) = 0.25258F
        f(804) = 0.25257F
        f(805) = 0.25256F
        f(806) = 0.25255F
        f(807) = 0.25254F
        f(808) = 0.25253F
        f(809) = 0.25252F
        f(810) = 0.25251F
        f(811) = 0.2525F
        f(812) = 0.25249F
        f(813) = 0.25248F
        f(814) = 0.25247F
        f(815) = 0.25246F
        f(816) = 0.25245F
        f(817) = 0.25244F
        f(818) = 0.25243F
        f(819) = 0.25242F
        f(820) = 0.25241F
        f(821) = 0.2524F
        f(822) = 0.25239F
        f(823) = 0.25238F
        f(824) = 0.25237F
        f(825) = 0.25236F
        f(826) = 0.25235F
        f(827) = 0.25234F
        f(828) = 0.25233F
        f(829) = 0.25232F
        f(830) = 0.25231F
        f(831) = 0.2523F
        f(832) = 0.25229F
        f(833) = 0.25228F
        f(834) = 0.25227F
        f(835) = 0.25226F
        f(836) = 0.25225F
        f(837) = 0.25224F
        f(838) = 0.25223F
        f(839) = 0.25222F
        f(840) = 0.25221F
        f(841) = 0.2522F
        f(842) = 0.25219F
        f(843) = 0.25218F
        f(844) = 0.25217F
        f(845) = 0.25216F
        f(846) = 0.25215F
        f(847) = 0.25214F
        f(848) = 0.25213F
        f(849) = 0.25212F
        f(850) = 0.25211F
        f(851) = 0.2521F
        f(852) = 0.25209F
        f(853) = 0.25208F
        f(854) = 0.25207F
        f(855) = 0.25206F
        f(856) = 0.25205F
        f(857) = 0.25204F
        f(858) = 0.25203F
        f(859) = 0.25202F
        f(860) = 0.25201F
        f(861) = 0.252F
        f(862) = 0.25199F
        f(863) = 0.25198F
        f(864) = 0.25197F
        f(865) = 0.25196F
        f(866) = 0.25195F
        f(867) = 0.25194F
        f(868) = 0.25193F
        f(869) = 0.25192F
        f(870) = 0.25191F
        f(871) = 0.2519F
        f(872) = 0.25189F
        f(873) = 0.25188F
        f(874) = 0.25187F
        f(875) = 0.25186F
        f(876) = 0.25185F
        f(877) = 0.25184F
        f(878) = 0.25183F
        f(879) = 0.25182F
        f(880) = 0.25181F
        f(881) = 0.2518F
        f(882) = 0.25179F
        f(883) = 0.25178F
        f(884) = 0.25177F
        f(885) = 0.25176F
        f(886) = 0.25175F
        f(887) = 0.25174F
        f(888) = 0.25173F
        f(889) = 0.25172F
        f(890) = 0.25171F
        f(891) = 0.2517F
        f(892) = 0.25169F
        f(893) = 0.25168F
        f(894) = 0.25167F
        f(895) = 0.25166F
        f(896) = 0.25165F
        f(897) = 0.25164F
        f(898) = 0.25163F
        f(899) = 0.25162F
        f(900) = 0.25161F
        f(901) = 0.2516F
        f(902) = 0.25159F
        f(903) = 0.25158F
        f(904) = 0.25157F
        f(905) = 0.25156F
        f(906) = 0.25155F
        f(907) = 0.25154F
        f(908) = 0.25153F
        f(909) = 0.25152F
        f(910) = 0.25151F
        f(911) = 0.2515F
        f(912) = 0.25149F
        f(913) = 0.25148F
        f(914) = 0.25147F
        f(915) = 0.25146F
        f(916) = 0.25145F
        f(917) = 0.25144F
        f(918) = 0.25143F
        f(919) = 0.25142F
        f(920) = 0.25141F
        f(921) = 0.2514F
        f(922) = 0.25139F
        f(923) = 0.25138F
        f(924) = 0.25137F
        f(925) = 0.25136F
        f(926) = 0.25135F
        f(927) = 0.25134F
        f(928) = 0.25133F
        f(929) = 0.25132F
        f(930) = 0.25131F
        f(931) = 0.2513F
        f(932) = 0.25129F
        f(933) = 0.25128F
        f(934) = 0.25127F
        f(935) = 0.25126F
        f(936) = 0.25125F
        f(937) = 0.25124F
        f(938) = 0.25123F
        f(939) = 0.25122F
        f(940) = 0.25121F
        f(941) = 0.2512F
        f(942) = 0.25119F
        f(943) = 0.25118F
        f(944) = 0.25117F
        f(945) = 0.25116F
        f(946) = 0.25115F
        f(947) = 0.25114F
        f(948) = 0.25113F
        f(949) = 0.25112F
        f(950) = 0.25111F
        f(951) = 0.2511F
        f(952) = 0.25109F
        f(953) = 0.25108F
        f(954) = 0.25107F
        f(955) = 0.25106F
        f(956) = 0.25105F
        f(957) = 0.25104F
        f(958) = 0.25103F
        f(959) = 0.25102F
        f(960) = 0.25101F
        f(961) = 0.251F
        f(962) = 0.25099F
        f(963) = 0.25098F
        f(964) = 0.25097F
        f(965) = 0.25096F
        f(966) = 0.25095F
        f(967) = 0.25094F
        f(968) = 0.25093F
        f(969) = 0.25092F
        f(970) = 0.25091F
        f(971) = 0.2509F
        f(972) = 0.25089F
        f(973) = 0.25088F
        f(974) = 0.25087F
        f(975) = 0.25086F
        f(976) = 0.25085F
        f(977) = 0.25084F
        f(978) = 0.25083F
        f(979) = 0.25082F
        f(980) = 0.25081F
        f(981) = 0.2508F
        f(982) = 0.25079F
        f(983) = 0.25078F
        f(984) = 0.25077F
        f(985) = 0.25076F
        f(986) = 0.25075F
        f(987) = 0.25074F
        f(988) = 0.25073F
        f(989) = 0.25072F
        f(990) = 0.25071F
        f(991) = 0.2507F
        f(992) = 0.25069F
        f(993) = 0.25068F
        f(994) = 0.25067F
        f(995) = 0.25066F
        f(996) = 0.25065F
        f(997) = 0.25064F
        f(998) = 0.25063F
        f(999) = 0.25062F
        f(1000) = 0.25061F
        f(1001) = 0.2506F
        f(1002) = 0.25059F
        f(1003) = 0.25058F
        f(1004) = 0.25057F
        f(1005) = 0.25056F
        f(1006) = 0.25055F
        f(1007) = 0.25054F
        f(1008) = 0.25053F
        f(1009) = 0.25052F
        f(1010) = 0.25051F
        f(1011) = 0.2505F
        f(1012) = 0.25049F
        f(1013) = 0.25048F
        f(1014) = 0.25047F
        f(1015) = 0.25046F
        f(1016) = 0.25045F
        f(1017) = 0.25044F
        f(1018) = 0.25043F
        f(1019) = 0.25042F
        f(1020) = 0.25041F
        f(1021) = 0.2504F
        f(1022) = 0.25039F
        f(1023) = 0.25038F
        f(1024) = 0.25037F
        f(1025) = 0.25036F
        f(1026) = 0.25035F
        f(1027) = 0.25034F
        f(1028) = 0.25033F
        f(1029) = 0.25032F
        f(1030) = 0.25031F
        f(1031) = 0.2503F
        f(1032) = 0.25029F
        f(1033) = 0.25028F
        f(1034) = 0.25027F
        f(1035) = 0.25026F
        f(1036) = 0.25025F
        f(1037) = 0.25024F
        f(1038) = 0.25023F
        f(1039) = 0.25022F
        f(1040) = 0.25021F
        f(1041) = 0.2502F
        f(1042) = 0.25019F
        f(1043) = 0.25018F
        f(1044) = 0.25017F
        f(1045) = 0.25016F
        f(1046) = 0.25015F
        f(1047) = 0.25014F
        f(1048) = 0.25013F
        f(1049) = 0.25012F
        f(1050) = 0.25011F
        f(1051) = 0.2501F
        f(1052) = 0.25009F
        f(1053) = 0.25008F
        f(1054) = 0.25007F
        f(1055) = 0.25006F
        f(1056) = 0.25005F
        f(1057) = 0.25004F
        f(1058) = 0.25003F
        f(1059) = 0.25002F
        f(1060) = 0.25001F
        f(1061) = 0.25F
        f(1062) = 0.24999F
        f(1063) = 0.24998F
        f(1064) = 0.24997F
        f(1065) = 0.24996F
        f(1066) = 0.24995F
        f(1067) = 0.24994F
        f(1068) = 0.24993F
        f(1069) = 0.24992F
        f(1070) = 0.24991F
        f(1071) = 0.2499F
        f(1072) = 0.24989F
        f(1073) = 0.24988F
        f(1074) = 0.24987F
        f(1075) = 0.24986F
        f(1076) = 0.24985F
        f(1077) = 0.24984F
        f(1078) = 0.24983F
        f(1079) = 0.24982F
        f(1080) = 0.24981F
        f(1081) = 0.2498F
        f(1082) = 0.24979F
        f(1083) = 0.24978F
        f(1084) = 0.24977F
        f(1085) = 0.24976F
        f(1086) = 0.24975F
        f(1087) = 0.24974F
        f(1088) = 0.24973F
        f(1089) = 0.24972F
        f(1090) = 0.24971F
        f(1091) = 0.2497F
        f(1092) = 0.24969F
        f(1093) = 0.24968F
        f(1094) = 0.24967F
        f(1095) = 0.24966F
        f(1096) = 0.24965F
        f(1097) = 0.24964F
        f(1098) = 0.24963F
        f(1099) = 0.24962F
        f(1100) = 0.24961F
        f(1101) = 0.2496F
        f(1102) = 0.24959F
        f(1103) = 0.24958F
        f(1104) = 0.24957F
        f(1105) = 0.24956F
        f(1106) = 0.24955F
        f(1107) = 0.24954F
        f(1108) = 0.24953F
        f(1109) = 0.24952F
        f(1110) = 0.24951F
        f(1111) = 0.2495F
        f(1112) = 0.24949F
        f(1113) = 0.24948F
        f(1114) = 0.24947F
        f(1115) = 0.24946F
        f(1116) = 0.24945F
        f(1117) = 0.24944F
        f(1118) = 0.24943F
        f(1119) = 0.24942F
        f(1120) = 0.24941F
        f(1121) = 0.2494F
        f(1122) = 0.24939F
        f(1123) = 0.24938F
        f(1124) = 0.24937F
        f(1125) = 0.24936F
        f(1126) = 0.24935F
        f(1127) = 0.24934F
        f(1128) = 0.24933F
        f(1129) = 0.24932F
        f(1130) = 0.24931F
        f(1131) = 0.2493F
        f(1132) = 0.24929F
        f(1133) = 0.24928F
        f(1134) = 0.24927F
        f(1135) = 0.24926F
        f(1136) = 0.24925F
        f(1137) = 0.24924F
        f(1138) = 0.24923F
        f(1139) = 0.24922F
        f(1140) = 0.24921F
        f(1141) = 0.2492F
        f(1142) = 0.24919F
        f(1143) = 0.24918F
        f(1144) = 0.24917F
        f(1145) = 0.24916F
        f(1146) = 0.24915F
        f(1147) = 0.24914F
        f(1148) = 0.24913F
        f(1149) = 0.24912F
        f(1150) = 0.24911F
        f(1151) = 0.2491F
        f(1152) = 0.24909F
        f(1153) = 0.24908F
        f(1154) = 0.24907F
        f(1155) = 0.24906F
        f(1156) = 0.24905F
        f(1157) = 0.24904F
        f(1158) = 0.24903F
        f(1159) = 0.24902F
        f(1160) = 0.24901F
        f(1161) = 0.249F
        f(1162) = 0.24899F
        f(1163) = 0.24898F
        f(1164) = 0.24897F
        f(1165) = 0.24896F
        f(1166) = 0.24895F
        f(1167) = 0.24894F
        f(1168) = 0.24893F
        f(1169) = 0.24892F
        f(1170) = 0.24891F
        f(1171) = 0.2489F
        f(1172) = 0.24889F
        f(1173) = 0.24888F
        f(1174) = 0.24887F
        f(1175) = 0.24886F
        f(1176) = 0.24885F
        ' f(1177) repeats the value of f(1176), so Brix 11.85 and 11.86 return the same factor.
        f(1177) = 0.24885F
        f(1178) = 0.24884F
        f(1179) = 0.24883F
        f(1180) = 0.24882F
        f(1181) = 0.24881F
        f(1182) = 0.2488F
        f(1183) = 0.24879F
        f(1184) = 0.24878F
        f(1185) = 0.24877F
        f(1186) = 0.24876F
        f(1187) = 0.24875F
        f(1188) = 0.24874F
        f(1189) = 0.24873F
        f(1190) = 0.24872F
        f(1191) = 0.24871F
        f(1192) = 0.2487F
        f(1193) = 0.24869F
        f(1194) = 0.24868F
        f(1195) = 0.24867F
        f(1196) = 0.24866F
        f(1197) = 0.24865F
        f(1198) = 0.24864F
        f(1199) = 0.24863F
        f(1200) = 0.24862F
        f(1201) = 0.24861F
        f(1202) = 0.2486F
        f(1203) = 0.24859F
        f(1204) = 0.24858F
        f(1205) = 0.24857F
        f(1206) = 0.24856F
        f(1207) = 0.24855F
        f(1208) = 0.24854F
        f(1209) = 0.24853F
        f(1210) = 0.24852F
        f(1211) = 0.24851F
        f(1212) = 0.2485F
        f(1213) = 0.24849F
        f(1214) = 0.24848F
        f(1215) = 0.24847F
        f(1216) = 0.24846F
        f(1217) = 0.24845F
        f(1218) = 0.24844F
        f(1219) = 0.24843F
        f(1220) = 0.24842F
        f(1221) = 0.24841F
        f(1222) = 0.2484F
        f(1223) = 0.24839F
        f(1224) = 0.24838F
        f(1225) = 0.24837F
        f(1226) = 0.24836F
        f(1227) = 0.24835F
        f(1228) = 0.24834F
        f(1229) = 0.24833F
        f(1230) = 0.24832F
        f(1231) = 0.24831F
        f(1232) = 0.2483F
        f(1233) = 0.24829F
        f(1234) = 0.24828F
        f(1235) = 0.24827F
        f(1236) = 0.24826F
        f(1237) = 0.24825F
        f(1238) = 0.24824F
        f(1239) = 0.24823F
        f(1240) = 0.24822F
        f(1241) = 0.24821F
        f(1242) = 0.2482F
        f(1243) = 0.24819F
        f(1244) = 0.24818F
        f(1245) = 0.24817F
        f(1246) = 0.24816F
        f(1247) = 0.24815F
        f(1248) = 0.24814F
        f(1249) = 0.24813F
        f(1250) = 0.24812F
        f(1251) = 0.24811F
        f(1252) = 0.2481F
        f(1253) = 0.24809F
        f(1254) = 0.24808F
        f(1255) = 0.24807F
        f(1256) = 0.24806F
        f(1257) = 0.24805F
        f(1258) = 0.24804F
        f(1259) = 0.24803F
        f(1260) = 0.24802F
        f(1261) = 0.24801F
        f(1262) = 0.248F
        f(1263) = 0.24799F
        f(1264) = 0.24798F
        f(1265) = 0.24797F
        f(1266) = 0.24796F
        f(1267) = 0.24795F
        f(1268) = 0.24794F
        f(1269) = 0.24793F
        f(1270) = 0.24792F
        f(1271) = 0.24791F
        f(1272) = 0.2479F
        f(1273) = 0.24789F
        f(1274) = 0.24788F
        f(1275) = 0.24787F
        f(1276) = 0.24786F
        f(1277) = 0.24785F
        f(1278) = 0.24784F
        f(1279) = 0.24783F
        f(1280) = 0.24782F
        f(1281) = 0.24781F
        f(1282) = 0.2478F
        f(1283) = 0.24779F
        f(1284) = 0.24778F
        f(1285) = 0.24777F
        f(1286) = 0.24776F
        f(1287) = 0.24775F
        f(1288) = 0.24774F
        f(1289) = 0.24773F
        f(1290) = 0.24772F
        f(1291) = 0.24771F
        f(1292) = 0.2477F
        f(1293) = 0.24769F
        f(1294) = 0.24768F
        f(1295) = 0.24767F
        f(1296) = 0.24766F
        f(1297) = 0.24765F
        f(1298) = 0.24764F
        f(1299) = 0.24763F
        f(1300) = 0.24762F
        f(1301) = 0.24761F
        f(1302) = 0.2476F
        f(1303) = 0.24759F
        f(1304) = 0.24758F
        f(1305) = 0.24757F
        f(1306) = 0.24756F
        f(1307) = 0.24755F
        f(1308) = 0.24754F
        f(1309) = 0.24753F
        f(1310) = 0.24752F
        f(1311) = 0.24751F
        f(1312) = 0.2475F
        f(1313) = 0.24749F
        f(1314) = 0.24748F
        f(1315) = 0.24747F
        f(1316) = 0.24746F
        f(1317) = 0.24745F
        f(1318) = 0.24744F
        f(1319) = 0.24743F
        f(1320) = 0.24742F
        f(1321) = 0.24741F
        f(1322) = 0.2474F
        f(1323) = 0.24739F
        f(1324) = 0.24738F
        f(1325) = 0.24737F
        f(1326) = 0.24736F
        f(1327) = 0.24735F
        f(1328) = 0.24734F
        f(1329) = 0.24733F
        f(1330) = 0.24732F
        f(1331) = 0.24731F
        f(1332) = 0.2473F
        f(1333) = 0.24729F
        f(1334) = 0.24728F
        f(1335) = 0.24727F
        f(1336) = 0.24726F
        f(1337) = 0.24725F
        f(1338) = 0.24724F
        f(1339) = 0.24723F
        f(1340) = 0.24722F
        f(1341) = 0.24721F
        f(1342) = 0.2472F
        f(1343) = 0.24719F
        f(1344) = 0.24718F
        f(1345) = 0.24717F
        f(1346) = 0.24716F
        f(1347) = 0.24715F
        f(1348) = 0.24714F
        f(1349) = 0.24713F
        f(1350) = 0.24712F
        f(1351) = 0.24711F
        f(1352) = 0.2471F
        f(1353) = 0.24709F
        f(1354) = 0.24708F
        f(1355) = 0.24707F
        f(1356) = 0.24706F
        f(1357) = 0.24705F
        f(1358) = 0.24704F
        f(1359) = 0.24703F
        f(1360) = 0.24702F
        f(1361) = 0.24701F
        f(1362) = 0.247F
        f(1363) = 0.24699F
        f(1364) = 0.24698F
        f(1365) = 0.24697F
        f(1366) = 0.24696F
        f(1367) = 0.24695F
        f(1368) = 0.24694F
        f(1369) = 0.24693F
        f(1370) = 0.24692F
        f(1371) = 0.24691F
        f(1372) = 0.2469F
        f(1373) = 0.24689F
        f(1374) = 0.24688F
        f(1375) = 0.24687F
        f(1376) = 0.24686F
        f(1377) = 0.24685F
        f(1378) = 0.24684F
        f(1379) = 0.24683F
        f(1380) = 0.24682F
        f(1381) = 0.24681F
        f(1382) = 0.2468F
        f(1383) = 0.24679F
        f(1384) = 0.24678F
        f(1385) = 0.24677F
        f(1386) = 0.24676F
        f(1387) = 0.24675F
        f(1388) = 0.24674F
        f(1389) = 0.24673F
        f(1390) = 0.24672F
        f(1391) = 0.24671F
        f(1392) = 0.2467F
        f(1393) = 0.24669F
        f(1394) = 0.24668F
        f(1395) = 0.24667F
        f(1396) = 0.24666F
        f(1397) = 0.24665F
        f(1398) = 0.24664F
        f(1399) = 0.24663F
        f(1400) = 0.24662F
        f(1401) = 0.24661F
        f(1402) = 0.2466F
        f(1403) = 0.24659F
        f(1404) = 0.24658F
        f(1405) = 0.24657F
        f(1406) = 0.24656F
        f(1407) = 0.24655F
        f(1408) = 0.24654F
        f(1409) = 0.24653F
        f(1410) = 0.24652F
        f(1411) = 0.24651F
        f(1412) = 0.2465F
        f(1413) = 0.24649F
        f(1414) = 0.24648F
        f(1415) = 0.24647F
        f(1416) = 0.24646F
        ' f(1417) repeats f(1416), so Brix 14.25 and 14.26 return the same factor.
        f(1417) = 0.24646F
        f(1418) = 0.24645F
        f(1419) = 0.24644F
        f(1420) = 0.24643F
        f(1421) = 0.24642F
        f(1422) = 0.24641F
        f(1423) = 0.2464F
        f(1424) = 0.24639F
        f(1425) = 0.24638F
        f(1426) = 0.24637F
        f(1427) = 0.24636F
        f(1428) = 0.24635F
        f(1429) = 0.24634F
        f(1430) = 0.24633F
        f(1431) = 0.24632F
        f(1432) = 0.24631F
        f(1433) = 0.2463F
        f(1434) = 0.24629F
        f(1435) = 0.24628F
        f(1436) = 0.24627F
        f(1437) = 0.24626F
        f(1438) = 0.24625F
        f(1439) = 0.24624F
        f(1440) = 0.24623F
        f(1441) = 0.24622F
        f(1442) = 0.24621F
        f(1443) = 0.2462F
        f(1444) = 0.24619F
        f(1445) = 0.24618F
        f(1446) = 0.24617F
        f(1447) = 0.24616F
        f(1448) = 0.24615F
        f(1449) = 0.24614F
        f(1450) = 0.24613F
        f(1451) = 0.24612F
        f(1452) = 0.24611F
        f(1453) = 0.2461F
        f(1454) = 0.24609F
        f(1455) = 0.24608F
        f(1456) = 0.24607F
        f(1457) = 0.24606F
        f(1458) = 0.24605F
        f(1459) = 0.24604F
        f(1460) = 0.24603F
        f(1461) = 0.24602F
        f(1462) = 0.24601F
        f(1463) = 0.246F
        f(1464) = 0.24599F
        f(1465) = 0.24598F
        f(1466) = 0.24597F
        f(1467) = 0.24596F
        f(1468) = 0.24595F
        f(1469) = 0.24594F
        f(1470) = 0.24593F
        f(1471) = 0.24592F
        f(1472) = 0.24591F
        f(1473) = 0.2459F
        f(1474) = 0.24589F
        f(1475) = 0.24588F
        f(1476) = 0.24587F
        f(1477) = 0.24586F
        f(1478) = 0.24585F
        f(1479) = 0.24584F
        f(1480) = 0.24583F
        f(1481) = 0.24582F
        f(1482) = 0.24581F
        f(1483) = 0.2458F
        f(1484) = 0.24579F
        f(1485) = 0.24578F
        f(1486) = 0.24577F
        f(1487) = 0.24576F
        f(1488) = 0.24575F
        f(1489) = 0.24574F
        f(1490) = 0.24573F
        f(1491) = 0.24572F
        f(1492) = 0.24571F
        f(1493) = 0.2457F
        f(1494) = 0.24569F
        f(1495) = 0.24568F
        f(1496) = 0.24567F
        f(1497) = 0.24566F
        f(1498) = 0.24565F
        f(1499) = 0.24564F
        f(1500) = 0.24563F
        f(1501) = 0.24562F
        f(1502) = 0.24561F
        f(1503) = 0.2456F
        f(1504) = 0.24559F
        f(1505) = 0.24558F
        f(1506) = 0.24557F
        f(1507) = 0.24556F
        f(1508) = 0.24555F
        f(1509) = 0.24554F
        f(1510) = 0.24553F
        f(1511) = 0.24552F
        f(1512) = 0.24551F
        f(1513) = 0.2455F
        f(1514) = 0.24549F
        f(1515) = 0.24548F
        f(1516) = 0.24547F
        f(1517) = 0.24546F
        f(1518) = 0.24545F
        f(1519) = 0.24544F
        f(1520) = 0.24543F
        f(1521) = 0.24542F
        f(1522) = 0.24541F
        f(1523) = 0.2454F
        f(1524) = 0.24539F
        f(1525) = 0.24538F
        f(1526) = 0.24537F
        f(1527) = 0.24536F
        f(1528) = 0.24535F
        f(1529) = 0.24534F
        f(1530) = 0.24533F
        f(1531) = 0.24532F
        f(1532) = 0.24531F
        f(1533) = 0.2453F
        f(1534) = 0.24529F
        f(1535) = 0.24528F
        f(1536) = 0.24527F
        f(1537) = 0.24526F
        f(1538) = 0.24525F
        f(1539) = 0.24524F
        f(1540) = 0.24523F
        f(1541) = 0.24522F
        f(1542) = 0.24521F
        f(1543) = 0.2452F
        f(1544) = 0.24519F
        f(1545) = 0.24518F
        f(1546) = 0.24517F
        f(1547) = 0.24516F
        f(1548) = 0.24515F
        f(1549) = 0.24514F
        f(1550) = 0.24513F
        f(1551) = 0.24512F
        f(1552) = 0.24511F
        f(1553) = 0.2451F
        f(1554) = 0.24509F
        f(1555) = 0.24508F
        f(1556) = 0.24507F
        f(1557) = 0.24506F
        f(1558) = 0.24505F
        f(1559) = 0.24504F
        f(1560) = 0.24503F
        f(1561) = 0.24502F
        f(1562) = 0.24501F
        f(1563) = 0.245F
        f(1564) = 0.24499F
        f(1565) = 0.24498F
        f(1566) = 0.24497F
        f(1567) = 0.24496F
        f(1568) = 0.24496F
        f(1569) = 0.24495F
        f(1570) = 0.24494F
        f(1571) = 0.24493F
        f(1572) = 0.24492F
        f(1573) = 0.24491F
        f(1574) = 0.2449F
        f(1575) = 0.24489F
        ' The value drops by 0.00002 here, so the factors for Brix 15.84 and 15.85 are two steps
        ' apart.
        f(1576) = 0.24487F
        f(1577) = 0.24486F
        f(1578) = 0.24485F
        f(1579) = 0.24484F
        f(1580) = 0.24483F
        f(1581) = 0.24482F
        f(1582) = 0.24481F
        f(1583) = 0.2448F
        f(1584) = 0.24479F
        f(1585) = 0.24478F
        f(1586) = 0.24477F
        f(1587) = 0.24477F
        f(1588) = 0.24476F
        f(1589) = 0.24475F
        f(1590) = 0.24474F
        f(1591) = 0.24473F
        f(1592) = 0.24472F
        f(1593) = 0.24471F
        f(1594) = 0.2447F
        f(1595) = 0.24469F
        f(1596) = 0.24468F
        f(1597) = 0.24467F
        f(1598) = 0.24466F
        f(1599) = 0.24465F
        f(1600) = 0.24464F
        f(1601) = 0.24463F
        f(1602) = 0.24462F
        f(1603) = 0.24461F
        f(1604) = 0.2446F
        f(1605) = 0.24459F
        f(1606) = 0.24458F
        f(1607) = 0.24457F
        f(1608) = 0.24456F
        f(1609) = 0.24455F
        f(1610) = 0.24454F
        f(1611) = 0.24453F
        f(1612) = 0.24452F
        f(1613) = 0.24451F
        f(1614) = 0.2445F
        f(1615) = 0.24449F
        f(1616) = 0.24448F
        f(1617) = 0.24447F
        f(1618) = 0.24446F
        f(1619) = 0.24445F
        f(1620) = 0.24444F
        f(1621) = 0.24443F
        f(1622) = 0.24442F
        f(1623) = 0.24441F
        f(1624) = 0.2444F
        f(1625) = 0.24439F
        f(1626) = 0.24438F
        f(1627) = 0.24437F
        f(1628) = 0.24436F
        f(1629) = 0.24435F
        f(1630) = 0.24434F
        f(1631) = 0.24433F
        f(1632) = 0.24432F
        f(1633) = 0.24431F
        f(1634) = 0.2443F
        f(1635) = 0.24429F
        f(1636) = 0.24428F
        f(1637) = 0.24427F
        f(1638) = 0.24426F
        f(1639) = 0.24425F
        f(1640) = 0.24424F
        f(1641) = 0.24423F
        f(1642) = 0.24422F
        f(1643) = 0.24421F
        f(1644) = 0.2442F
        f(1645) = 0.24419F
        f(1646) = 0.24418F
        f(1647) = 0.24417F
        f(1648) = 0.24416F
        f(1649) = 0.24415F
        f(1650) = 0.24414F
        f(1651) = 0.24413F
        f(1652) = 0.24412F
        f(1653) = 0.24411F
        f(1654) = 0.2441F
        f(1655) = 0.24409F
        f(1656) = 0.24408F
        f(1657) = 0.24407F
        f(1658) = 0.24406F
        f(1659) = 0.24405F
        f(1660) = 0.24404F
        f(1661) = 0.24403F
        f(1662) = 0.24402F
        f(1663) = 0.24401F
        f(1664) = 0.244F
        f(1665) = 0.24399F
        f(1666) = 0.24398F
        f(1667) = 0.24397F
        f(1668) = 0.24396F
        f(1669) = 0.24395F
        f(1670) = 0.24394F
        f(1671) = 0.24393F
        f(1672) = 0.24392F
        f(1673) = 0.24391F
        f(1674) = 0.2439F
        f(1675) = 0.24389F
        f(1676) = 0.24388F
        f(1677) = 0.24387F
        f(1678) = 0.24386F
        f(1679) = 0.24385F
        f(1680) = 0.24384F
        f(1681) = 0.24383F
        f(1682) = 0.24382F
        f(1683) = 0.24381F
        f(1684) = 0.2438F
        f(1685) = 0.24379F
        f(1686) = 0.24378F
        f(1687) = 0.24377F
        f(1688) = 0.24376F
        f(1689) = 0.24375F
        f(1690) = 0.24374F
        f(1691) = 0.24373F
        f(1692) = 0.24372F
        f(1693) = 0.24371F
        f(1694) = 0.2437F
        f(1695) = 0.24369F
        f(1696) = 0.24368F
        f(1697) = 0.24367F
        f(1698) = 0.24366F
        f(1699) = 0.24365F
        f(1700) = 0.24364F
        f(1701) = 0.24363F
        f(1702) = 0.24362F
        f(1703) = 0.24361F
        f(1704) = 0.2436F
        f(1705) = 0.24359F
        f(1706) = 0.24358F
        f(1707) = 0.24357F
        f(1708) = 0.24356F
        f(1709) = 0.24355F
        f(1710) = 0.24354F
        f(1711) = 0.24353F
        f(1712) = 0.24352F
        f(1713) = 0.24351F
        f(1714) = 0.2435F
        f(1715) = 0.24349F
        f(1716) = 0.24348F
        f(1717) = 0.24347F
        f(1718) = 0.24346F
        f(1719) = 0.24345F
        f(1720) = 0.24344F
        f(1721) = 0.24343F
        f(1722) = 0.24342F
        f(1723) = 0.24341F
        f(1724) = 0.2434F
        f(1725) = 0.24339F
        f(1726) = 0.24338F
        f(1727) = 0.24337F
        f(1728) = 0.24336F
        f(1729) = 0.24335F
        f(1730) = 0.24334F
        f(1731) = 0.24333F
        f(1732) = 0.24332F
        f(1733) = 0.24331F
        f(1734) = 0.2433F
        f(1735) = 0.24329F
        f(1736) = 0.24328F
        f(1737) = 0.24327F
        f(1738) = 0.24326F
        f(1739) = 0.24325F
        f(1740) = 0.24324F
        f(1741) = 0.24324F
        ' Brix 17.49 and 17.50 share a value through f(1740) and f(1741), and this entry then
        ' drops by 0.00002 for 17.51.
        f(1742) = 0.24322F
        f(1743) = 0.24321F
        f(1744) = 0.2432F
        f(1745) = 0.24319F
        f(1746) = 0.24318F
        f(1747) = 0.24317F
        f(1748) = 0.24316F
        f(1749) = 0.24315F
        f(1750) = 0.24314F
        f(1751) = 0.24314F
        f(1752) = 0.24313F
        f(1753) = 0.24312F
        f(1754) = 0.24311F
        f(1755) = 0.2431F
        f(1756) = 0.24309F
        f(1757) = 0.24308F
        f(1758) = 0.24307F
        f(1759) = 0.24306F
        f(1760) = 0.24305F
        f(1761) = 0.24304F
        f(1762) = 0.24303F
        f(1763) = 0.24302F
        f(1764) = 0.24301F
        f(1765) = 0.243F
        f(1766) = 0.24299F
        f(1767) = 0.24298F
        f(1768) = 0.24297F
        f(1769) = 0.24296F
        f(1770) = 0.24295F
        f(1771) = 0.24294F
        f(1772) = 0.24293F
        f(1773) = 0.24292F
        f(1774) = 0.24291F
        f(1775) = 0.2429F
        f(1776) = 0.24289F
        f(1777) = 0.24288F
        f(1778) = 0.24287F
        f(1779) = 0.24286F
        f(1780) = 0.24285F
        f(1781) = 0.24284F
        f(1782) = 0.24283F
        f(1783) = 0.24282F
        f(1784) = 0.24281F
        f(1785) = 0.2428F
        f(1786) = 0.24279F
        f(1787) = 0.24278F
        f(1788) = 0.24277F
        f(1789) = 0.24276F
        f(1790) = 0.24275F
        f(1791) = 0.24274F
        f(1792) = 0.24273F
        f(1793) = 0.24272F
        f(1794) = 0.24271F
        f(1795) = 0.2427F
        f(1796) = 0.24269F
        f(1797) = 0.24268F
        f(1798) = 0.24267F
        f(1799) = 0.24266F
        f(1800) = 0.24265F
        f(1801) = 0.24264F
        f(1802) = 0.24263F
        f(1803) = 0.24262F
        f(1804) = 0.24261F
        f(1805) = 0.2426F
        f(1806) = 0.24259F
        f(1807) = 0.24258F
        f(1808) = 0.24257F
        f(1809) = 0.24256F
        f(1810) = 0.24255F
        f(1811) = 0.24254F
        f(1812) = 0.24253F
        f(1813) = 0.24252F
        f(1814) = 0.24251F
        f(1815) = 0.2425F
        f(1816) = 0.24249F
        f(1817) = 0.24248F
        f(1818) = 0.24247F
        f(1819) = 0.24246F
        f(1820) = 0.24245F
        f(1821) = 0.24244F
        f(1822) = 0.24243F
        f(1823) = 0.24242F
        f(1824) = 0.24241F
        f(1825) = 0.2424F
        f(1826) = 0.24239F
        f(1827) = 0.24238F
        f(1828) = 0.24237F
        f(1829) = 0.24236F
        f(1830) = 0.24235F
        f(1831) = 0.24234F
        f(1832) = 0.24233F
        f(1833) = 0.24232F
        f(1834) = 0.24231F
        f(1835) = 0.2423F
        f(1836) = 0.24229F
        f(1837) = 0.24228F
        f(1838) = 0.24227F
        f(1839) = 0.24226F
        f(1840) = 0.24225F
        f(1841) = 0.24224F
        f(1842) = 0.24223F
        f(1843) = 0.24222F
        f(1844) = 0.24221F
        f(1845) = 0.2422F
        f(1846) = 0.24219F
        f(1847) = 0.24218F
        f(1848) = 0.24217F
        f(1849) = 0.24216F
        f(1850) = 0.24215F
        f(1851) = 0.24215F
        ' Brix 18.59 and 18.60 share a value through f(1850) and f(1851), and this entry then
        ' drops by 0.00002 for 18.61.
        f(1852) = 0.24213F
        f(1853) = 0.24212F
        f(1854) = 0.24211F
        f(1855) = 0.2421F
        f(1856) = 0.24209F
        f(1857) = 0.24208F
        f(1858) = 0.24207F
        f(1859) = 0.24206F
        f(1860) = 0.24205F
        f(1861) = 0.24205F
        f(1862) = 0.24204F
        f(1863) = 0.24203F
        f(1864) = 0.24202F
        f(1865) = 0.24201F
        f(1866) = 0.242F
        f(1867) = 0.24199F
        f(1868) = 0.24198F
        f(1869) = 0.24197F
        f(1870) = 0.24196F
        f(1871) = 0.24195F
        f(1872) = 0.24194F
        f(1873) = 0.24193F
        f(1874) = 0.24192F
        f(1875) = 0.24191F
        f(1876) = 0.2419F
        f(1877) = 0.24189F
        f(1878) = 0.24188F
        f(1879) = 0.24187F
        f(1880) = 0.24186F
        f(1881) = 0.24185F
        f(1882) = 0.24184F
        f(1883) = 0.24183F
        f(1884) = 0.24182F
        f(1885) = 0.24181F
        f(1886) = 0.2418F
        f(1887) = 0.24179F
        f(1888) = 0.24178F
        f(1889) = 0.24177F
        f(1890) = 0.24176F
        f(1891) = 0.24175F
        f(1892) = 0.24174F
        f(1893) = 0.24173F
        f(1894) = 0.24172F
        f(1895) = 0.24171F
        f(1896) = 0.2417F
        f(1897) = 0.24169F
        f(1898) = 0.24168F
        f(1899) = 0.24167F
        f(1900) = 0.24166F
        f(1901) = 0.24165F
        f(1902) = 0.24164F
        f(1903) = 0.24163F
        f(1904) = 0.24162F
        f(1905) = 0.24161F
        f(1906) = 0.2416F
        f(1907) = 0.24159F
        f(1908) = 0.24158F
        f(1909) = 0.24157F
        f(1910) = 0.24156F
        f(1911) = 0.24155F
        f(1912) = 0.24154F
        f(1913) = 0.24153F
        f(1914) = 0.24152F
        f(1915) = 0.24151F
        f(1916) = 0.2415F
        f(1917) = 0.24149F
        f(1918) = 0.24148F
        f(1919) = 0.24147F
        f(1920) = 0.24146F
        f(1921) = 0.24145F
        f(1922) = 0.24144F
        f(1923) = 0.24143F
        f(1924) = 0.24142F
        f(1925) = 0.24141F
        f(1926) = 0.2414F
        f(1927) = 0.24139F
        f(1928) = 0.24138F
        f(1929) = 0.24137F
        f(1930) = 0.24136F
        f(1931) = 0.24135F
        f(1932) = 0.24134F
        f(1933) = 0.24133F
        f(1934) = 0.24132F
        f(1935) = 0.24131F
        f(1936) = 0.2413F
        f(1937) = 0.24129F
        f(1938) = 0.24128F
        f(1939) = 0.24127F
        f(1940) = 0.24126F
        f(1941) = 0.24125F
        f(1942) = 0.24124F
        f(1943) = 0.24123F
        f(1944) = 0.24122F
        f(1945) = 0.24121F
        f(1946) = 0.2412F
        f(1947) = 0.2412F
        f(1948) = 0.24119F
        f(1949) = 0.24118F
        f(1950) = 0.24117F
        f(1951) = 0.24116F
        f(1952) = 0.24115F
        f(1953) = 0.24114F
        f(1954) = 0.24113F
        f(1955) = 0.24112F
        f(1956) = 0.24111F
        f(1957) = 0.2411F
        f(1958) = 0.24109F
        f(1959) = 0.24108F
        f(1960) = 0.24107F
        f(1961) = 0.24106F
        f(1962) = 0.24105F
        f(1963) = 0.24104F
        f(1964) = 0.24103F
        f(1965) = 0.24102F
        f(1966) = 0.24101F
        f(1967) = 0.241F
        f(1968) = 0.24099F
        f(1969) = 0.24098F
        f(1970) = 0.24097F
        f(1971) = 0.24096F
        f(1972) = 0.24095F
        f(1973) = 0.24094F
        f(1974) = 0.24093F
        f(1975) = 0.24092F
        f(1976) = 0.24091F
        f(1977) = 0.2409F
        f(1978) = 0.24089F
        f(1979) = 0.24088F
        f(1980) = 0.24087F
        f(1981) = 0.24086F
        f(1982) = 0.24085F
        f(1983) = 0.24084F
        f(1984) = 0.24083F
        f(1985) = 0.24082F
        f(1986) = 0.24081F
        f(1987) = 0.2408F
        f(1988) = 0.24079F
        f(1989) = 0.24078F
        f(1990) = 0.24077F
        f(1991) = 0.24076F
        f(1992) = 0.24075F
        f(1993) = 0.24074F
        f(1994) = 0.24073F
        f(1995) = 0.24072F
        f(1996) = 0.24071F
        f(1997) = 0.2407F
        f(1998) = 0.24069F
        f(1999) = 0.24068F
        f(2000) = 0.24067F
        f(2001) = 0.24066F
        f(2002) = 0.24065F
        f(2003) = 0.24064F
        f(2004) = 0.24063F
        f(2005) = 0.24062F
        f(2006) = 0.24061F
        f(2007) = 0.2406F
        f(2008) = 0.24059F
        f(2009) = 0.24058F
        f(2010) = 0.24057F
        f(2011) = 0.24056F
        f(2012) = 0.24055F
        f(2013) = 0.24054F
        f(2014) = 0.24053F
        f(2015) = 0.24052F
        f(2016) = 0.24051F
        f(2017) = 0.2405F
        f(2018) = 0.24049F
        f(2019) = 0.24048F
        f(2020) = 0.24047F
        f(2021) = 0.24046F
        f(2022) = 0.24045F
        f(2023) = 0.24044F
        f(2024) = 0.24043F
        f(2025) = 0.24042F
        f(2026) = 0.24041F
        f(2027) = 0.2404F
        f(2028) = 0.24039F
        f(2029) = 0.24038F
        f(2030) = 0.24037F
        f(2031) = 0.24036F
        f(2032) = 0.24035F
        f(2033) = 0.24034F
        f(2034) = 0.24033F
        f(2035) = 0.24032F
        f(2036) = 0.24031F
        f(2037) = 0.2403F
        f(2038) = 0.24029F
        f(2039) = 0.24028F
        f(2040) = 0.24027F
        f(2041) = 0.24026F
        f(2042) = 0.24025F
        f(2043) = 0.24024F
        f(2044) = 0.24023F
        f(2045) = 0.24022F
        f(2046) = 0.24021F
        f(2047) = 0.2402F
        f(2048) = 0.24019F
        f(2049) = 0.24018F
        f(2050) = 0.24017F
        ' f(2051) repeats f(2050), so Brix 20.59 and 20.60 return the same factor.
        f(2051) = 0.24017F
        f(2052) = 0.24016F
        f(2053) = 0.24015F
        f(2054) = 0.24014F
        f(2055) = 0.24013F
        f(2056) = 0.24012F
        f(2057) = 0.24011F
        f(2058) = 0.2401F
        f(2059) = 0.24009F
        f(2060) = 0.24008F
        f(2061) = 0.24007F
        f(2062) = 0.24006F
        f(2063) = 0.24005F
        f(2064) = 0.24004F
        f(2065) = 0.24003F
        f(2066) = 0.24002F
        f(2067) = 0.24001F
        f(2068) = 0.24F
        f(2069) = 0.23999F
        f(2070) = 0.23998F
        f(2071) = 0.23997F
        f(2072) = 0.23996F
        f(2073) = 0.23995F
        f(2074) = 0.23994F
        f(2075) = 0.23993F
        f(2076) = 0.23992F
        f(2077) = 0.23991F
        f(2078) = 0.2399F
        f(2079) = 0.23989F
        f(2080) = 0.23988F
        f(2081) = 0.23987F
        f(2082) = 0.23986F
        f(2083) = 0.23985F
        f(2084) = 0.23984F
        f(2085) = 0.23983F
        f(2086) = 0.23982F
        f(2087) = 0.23981F
        f(2088) = 0.2398F
        f(2089) = 0.23979F
        f(2090) = 0.23978F
        f(2091) = 0.23977F
        f(2092) = 0.23976F
        f(2093) = 0.23975F
        f(2094) = 0.23974F
        f(2095) = 0.23973F
        f(2096) = 0.23972F
        f(2097) = 0.23971F
        f(2098) = 0.2397F
        f(2099) = 0.23969F
        f(2100) = 0.23968F
        f(2101) = 0.23967F
        f(2102) = 0.23966F
        f(2103) = 0.23965F
        f(2104) = 0.23964F
        f(2105) = 0.23963F
        f(2106) = 0.23962F
        f(2107) = 0.23961F
        f(2108) = 0.2396F
        f(2109) = 0.23959F
        f(2110) = 0.23958F
        f(2111) = 0.23957F
        f(2112) = 0.23956F
        f(2113) = 0.23955F
        f(2114) = 0.23954F
        f(2115) = 0.23953F
        f(2116) = 0.23952F
        f(2117) = 0.23951F
        f(2118) = 0.2395F
        f(2119) = 0.23949F
        f(2120) = 0.23948F
        f(2121) = 0.23948F
        f(2122) = 0.23947F
        f(2123) = 0.23946F
        f(2124) = 0.23945F
        f(2125) = 0.23944F
        f(2126) = 0.23943F
        f(2127) = 0.23942F
        f(2128) = 0.23941F
        f(2129) = 0.2394F
        f(2130) = 0.23939F
        f(2131) = 0.23938F
        f(2132) = 0.23937F
        f(2133) = 0.23936F
        f(2134) = 0.23935F
        f(2135) = 0.23934F
        f(2136) = 0.23933F
        f(2137) = 0.23932F
        f(2138) = 0.23931F
        f(2139) = 0.2393F
        f(2140) = 0.23929F
        f(2141) = 0.23928F
        f(2142) = 0.23927F
        f(2143) = 0.23926F
        f(2144) = 0.23925F
        f(2145) = 0.23924F
        f(2146) = 0.23923F
        f(2147) = 0.23922F
        f(2148) = 0.23921F
        f(2149) = 0.2392F
        f(2150) = 0.23919F
        f(2151) = 0.23918F
        f(2152) = 0.23917F
        f(2153) = 0.23916F
        f(2154) = 0.23915F
        f(2155) = 0.23914F
        f(2156) = 0.23913F
        f(2157) = 0.23912F
        f(2158) = 0.23911F
        f(2159) = 0.2391F
        f(2160) = 0.23909F
        f(2161) = 0.23908F
        f(2162) = 0.23907F
        f(2163) = 0.23906F
        f(2164) = 0.23905F
        f(2165) = 0.23904F
        f(2166) = 0.23903F
        f(2167) = 0.23902F
        f(2168) = 0.23901F
        f(2169) = 0.239F
        f(2170) = 0.23899F
        f(2171) = 0.23898F
        f(2172) = 0.23897F
        f(2173) = 0.23896F
        f(2174) = 0.23895F
        f(2175) = 0.23894F
        f(2176) = 0.23893F
        f(2177) = 0.23892F
        f(2178) = 0.23891F
        f(2179) = 0.2389F
        f(2180) = 0.23889F
        f(2181) = 0.23888F
        f(2182) = 0.23887F
        f(2183) = 0.23886F
        f(2184) = 0.23885F
        f(2185) = 0.23884F
        f(2186) = 0.23883F
        f(2187) = 0.23882F
        f(2188) = 0.23881F
        f(2189) = 0.2388F
        f(2190) = 0.23879F
        f(2191) = 0.23878F
        f(2192) = 0.23877F
        f(2193) = 0.23876F
        f(2194) = 0.23875F
        f(2195) = 0.23874F
        f(2196) = 0.23873F
        f(2197) = 0.23872F
        f(2198) = 0.23871F
        f(2199) = 0.2387F
        f(2200) = 0.23869F
        f(2201) = 0.23868F
        f(2202) = 0.23867F
        f(2203) = 0.23866F
        f(2204) = 0.23865F
        f(2205) = 0.23864F
        f(2206) = 0.23863F
        f(2207) = 0.23863F
        f(2208) = 0.23862F
        f(2209) = 0.23861F
        f(2210) = 0.2386F
        f(2211) = 0.23859F
        f(2212) = 0.23858F
        f(2213) = 0.23857F
        f(2214) = 0.23856F
        f(2215) = 0.23855F
        f(2216) = 0.23854F
        f(2217) = 0.23853F
        f(2218) = 0.23852F
        f(2219) = 0.23851F
        f(2220) = 0.2385F
        f(2221) = 0.23849F
        f(2222) = 0.23848F
        f(2223) = 0.23847F
        f(2224) = 0.23846F
        f(2225) = 0.23845F
        f(2226) = 0.23844F
        f(2227) = 0.23843F
        f(2228) = 0.23842F
        f(2229) = 0.23841F
        f(2230) = 0.2384F
        f(2231) = 0.23839F
        f(2232) = 0.23838F
        f(2233) = 0.23837F
        f(2234) = 0.23836F
        f(2235) = 0.23835F
        f(2236) = 0.23834F
        f(2237) = 0.23833F
        f(2238) = 0.23832F
        f(2239) = 0.23831F
        f(2240) = 0.2383F
        f(2241) = 0.23829F
        f(2242) = 0.23828F
        f(2243) = 0.23827F
        f(2244) = 0.23826F
        f(2245) = 0.23825F
        f(2246) = 0.23824F
        f(2247) = 0.23823F
        f(2248) = 0.23822F
        f(2249) = 0.23821F
        f(2250) = 0.2382F
        f(2251) = 0.23819F
        f(2252) = 0.23818F
        f(2253) = 0.23817F
        f(2254) = 0.23816F
        f(2255) = 0.23815F
        f(2256) = 0.23814F
        f(2257) = 0.23813F
        f(2258) = 0.23812F
        f(2259) = 0.23811F
        f(2260) = 0.2381F
        f(2261) = 0.23809F
        f(2262) = 0.23808F
        f(2263) = 0.23807F
        f(2264) = 0.23806F
        f(2265) = 0.23805F
        f(2266) = 0.23804F
        f(2267) = 0.23803F
        f(2268) = 0.23802F
        f(2269) = 0.23801F
        f(2270) = 0.238F
        f(2271) = 0.23799F
        f(2272) = 0.23798F
        f(2273) = 0.23797F
        f(2274) = 0.23796F
        f(2275) = 0.23795F
        f(2276) = 0.23794F
        f(2277) = 0.23793F
        f(2278) = 0.23792F
        f(2279) = 0.23791F
        f(2280) = 0.2379F
        f(2281) = 0.23789F
        f(2282) = 0.23788F
        f(2283) = 0.23787F
        f(2284) = 0.23786F
        f(2285) = 0.23785F
        f(2286) = 0.23784F
        f(2287) = 0.23784F
        f(2288) = 0.23783F
        f(2289) = 0.23782F
        f(2290) = 0.23781F
        f(2291) = 0.2378F
        f(2292) = 0.23779F
        f(2293) = 0.23778F
        f(2294) = 0.23777F
        f(2295) = 0.23776F
        f(2296) = 0.23775F
        f(2297) = 0.23774F
        f(2298) = 0.23773F
        ' From about here, many entries whose index ends in 9 repeat the value before them, and
        ' the entry after drops by 0.00002. Pairs such as Brix 23.07 and 23.08 therefore return
        ' the same factor.
        f(2299) = 0.23773F
        f(2300) = 0.23771F
        f(2301) = 0.2377F
        f(2302) = 0.23769F
        f(2303) = 0.23768F
        f(2304) = 0.23767F
        f(2305) = 0.23766F
        f(2306) = 0.23765F
        f(2307) = 0.23764F
        f(2308) = 0.23763F
        f(2309) = 0.23763F
        f(2310) = 0.23761F
        f(2311) = 0.2376F
        f(2312) = 0.23759F
        f(2313) = 0.23758F
        f(2314) = 0.23757F
        f(2315) = 0.23756F
        f(2316) = 0.23755F
        f(2317) = 0.23754F
        f(2318) = 0.23753F
        f(2319) = 0.23753F
        f(2320) = 0.23751F
        f(2321) = 0.2375F
        f(2322) = 0.23749F
        f(2323) = 0.23748F
        f(2324) = 0.23747F
        f(2325) = 0.23746F
        f(2326) = 0.23745F
        f(2327) = 0.23744F
        f(2328) = 0.23743F
        f(2329) = 0.23743F
        f(2330) = 0.23741F
        f(2331) = 0.2374F
        f(2332) = 0.23739F
        f(2333) = 0.23738F
        f(2334) = 0.23737F
        f(2335) = 0.23736F
        f(2336) = 0.23735F
        f(2337) = 0.23734F
        f(2338) = 0.23733F
        f(2339) = 0.23733F
        f(2340) = 0.23731F
        f(2341) = 0.2373F
        f(2342) = 0.23729F
        f(2343) = 0.23728F
        f(2344) = 0.23727F
        f(2345) = 0.23726F
        f(2346) = 0.23725F
        f(2347) = 0.23724F
        f(2348) = 0.23723F
        f(2349) = 0.23723F
        f(2350) = 0.23721F
        f(2351) = 0.2372F
        f(2352) = 0.23719F
        f(2353) = 0.23718F
        f(2354) = 0.23717F
        f(2355) = 0.23716F
        f(2356) = 0.23715F
        f(2357) = 0.23715F
        f(2358) = 0.23714F
        f(2359) = 0.23714F
        f(2360) = 0.23712F
        f(2361) = 0.23711F
        f(2362) = 0.2371F
        f(2363) = 0.23709F
        f(2364) = 0.23708F
        f(2365) = 0.23707F
        f(2366) = 0.23706F
        f(2367) = 0.23705F
        f(2368) = 0.23704F
        f(2369) = 0.23704F
        f(2370) = 0.23702F
        f(2371) = 0.23701F
        f(2372) = 0.237F
        f(2373) = 0.23699F
        f(2374) = 0.23698F
        f(2375) = 0.23697F
        f(2376) = 0.23696F
        f(2377) = 0.23695F
        f(2378) = 0.23694F
        f(2379) = 0.23694F
        f(2380) = 0.23692F
        f(2381) = 0.23691F
        f(2382) = 0.2369F
        f(2383) = 0.23689F
        f(2384) = 0.23688F
        f(2385) = 0.23687F
        f(2386) = 0.23686F
        f(2387) = 0.23685F
        f(2388) = 0.23684F
        f(2389) = 0.23684F
        f(2390) = 0.23682F
        f(2391) = 0.23681F
        f(2392) = 0.2368F
        f(2393) = 0.23679F
        f(2394) = 0.23678F
        f(2395) = 0.23677F
        f(2396) = 0.23676F
        f(2397) = 0.23675F
        f(2398) = 0.23674F
        f(2399) = 0.23674F
        f(2400) = 0.23672F
        f(2401) = 0.23671F
        f(2402) = 0.2367F
        f(2403) = 0.23669F
        f(2404) = 0.23668F
        f(2405) = 0.23667F
        f(2406) = 0.23666F
        f(2407) = 0.23665F
        f(2408) = 0.23664F
        f(2409) = 0.23664F
        f(2410) = 0.23662F
        f(2411) = 0.23661F
        f(2412) = 0.2366F
        f(2413) = 0.23659F
        f(2414) = 0.23658F
        f(2415) = 0.23657F
        f(2416) = 0.23656F
        f(2417) = 0.23655F
        f(2418) = 0.23654F
        f(2419) = 0.23654F
        f(2420) = 0.23652F
        f(2421) = 0.23651F
        f(2422) = 0.2365F
        f(2423) = 0.23649F
        f(2424) = 0.23648F
        f(2425) = 0.23647F
        f(2426) = 0.23646F
        f(2427) = 0.23646F
        f(2428) = 0.23645F
        f(2429) = 0.23645F
        f(2430) = 0.23643F
        f(2431) = 0.23642F
        f(2432) = 0.23641F
        f(2433) = 0.2364F
        f(2434) = 0.23639F
        f(2435) = 0.23638F
        f(2436) = 0.23637F
        f(2437) = 0.23636F
        f(2438) = 0.23635F
        f(2439) = 0.23635F
        f(2440) = 0.23633F
        f(2441) = 0.23632F
        f(2442) = 0.23631F
        f(2443) = 0.2363F
        f(2444) = 0.23629F
        f(2445) = 0.23628F
        f(2446) = 0.23627F
        f(2447) = 0.23626F
        f(2448) = 0.23625F
        f(2449) = 0.23625F
        f(2450) = 0.23623F
        f(2451) = 0.23622F
        f(2452) = 0.23621F
        f(2453) = 0.2362F
        f(2454) = 0.23619F
        f(2455) = 0.23618F
        f(2456) = 0.23617F
        f(2457) = 0.23616F
        f(2458) = 0.23615F
        f(2459) = 0.23615F
        f(2460) = 0.23613F
        f(2461) = 0.23612F
        f(2462) = 0.23611F
        f(2463) = 0.2361F
        f(2464) = 0.23609F
        f(2465) = 0.23608F
        f(2466) = 0.23607F
        f(2467) = 0.23606F
        f(2468) = 0.23605F
        f(2469) = 0.23605F
        f(2470) = 0.23603F
        f(2471) = 0.23602F
        f(2472) = 0.23601F
        f(2473) = 0.236F
        f(2474) = 0.23599F
        f(2475) = 0.23598F
        f(2476) = 0.23597F
        f(2477) = 0.23596F
        f(2478) = 0.23595F
        f(2479) = 0.23595F
        f(2480) = 0.23593F
        f(2481) = 0.23592F
        f(2482) = 0.23591F
        f(2483) = 0.2359F
        f(2484) = 0.23589F
        f(2485) = 0.23588F
        f(2486) = 0.23587F
        f(2487) = 0.23586F
        f(2488) = 0.23585F
        f(2489) = 0.23585F
        f(2490) = 0.23583F
        f(2491) = 0.23582F
        f(2492) = 0.23581F
        f(2493) = 0.2358F
        f(2494) = 0.23579F
        f(2495) = 0.23578F
        f(2496) = 0.23577F
        f(2497) = 0.23576F
        f(2498) = 0.23575F
        f(2499) = 0.23575F
        f(2500) = 0.23573F
        f(2501) = 0.23572F
        f(2502) = 0.23571F
        f(2503) = 0.2357F
        f(2504) = 0.23569F
        f(2505) = 0.23568F
        f(2506) = 0.23567F
        f(2507) = 0.23567F
        f(2508) = 0.23566F
        f(2509) = 0.23566F
        f(2510) = 0.23564F
        f(2511) = 0.23563F
        f(2512) = 0.23562F
        f(2513) = 0.23561F
        f(2514) = 0.2356F
        f(2515) = 0.23559F
        f(2516) = 0.23558F
        f(2517) = 0.23557F
        f(2518) = 0.23556F
        f(2519) = 0.23556F
        f(2520) = 0.23554F
        f(2521) = 0.23553F
        f(2522) = 0.23552F
        f(2523) = 0.23551F
        f(2524) = 0.2355F
        f(2525) = 0.23549F
        f(2526) = 0.23548F
        f(2527) = 0.23547F
        f(2528) = 0.23546F
        f(2529) = 0.23546F
        f(2530) = 0.23544F
        f(2531) = 0.23543F
        f(2532) = 0.23542F
        f(2533) = 0.23541F
        f(2534) = 0.2354F
        f(2535) = 0.23539F
        f(2536) = 0.23538F
        f(2537) = 0.23537F
        f(2538) = 0.23536F
        f(2539) = 0.23536F
        f(2540) = 0.23534F
        f(2541) = 0.23533F
        f(2542) = 0.23532F
        f(2543) = 0.23531F
        f(2544) = 0.2353F
        f(2545) = 0.23529F
        f(2546) = 0.23528F
        f(2547) = 0.23527F
        f(2548) = 0.23526F
        f(2549) = 0.23526F
        f(2550) = 0.23524F
        f(2551) = 0.23523F
        f(2552) = 0.23522F
        f(2553) = 0.23521F
        f(2554) = 0.2352F
        f(2555) = 0.23519F
        f(2556) = 0.23518F
        f(2557) = 0.23518F
        f(2558) = 0.23517F
        f(2559) = 0.23517F
        f(2560) = 0.23515F
        f(2561) = 0.23514F
        f(2562) = 0.23513F
        f(2563) = 0.23512F
        f(2564) = 0.23511F
        f(2565) = 0.2351F
        f(2566) = 0.23509F
        f(2567) = 0.23508F
        f(2568) = 0.23507F
        f(2569) = 0.23507F
        f(2570) = 0.23505F
        f(2571) = 0.23504F
        f(2572) = 0.23503F
        f(2573) = 0.23502F
        f(2574) = 0.23501F
        f(2575) = 0.235F
        f(2576) = 0.23499F
        f(2577) = 0.23498F
        f(2578) = 0.23497F
        f(2579) = 0.23497F
        f(2580) = 0.23495F
        f(2581) = 0.23494F
        f(2582) = 0.23493F
        f(2583) = 0.23492F
        f(2584) = 0.23491F
        f(2585) = 0.2349F
        f(2586) = 0.23489F
        f(2587) = 0.23488F
        f(2588) = 0.23487F
        f(2589) = 0.23487F
        f(2590) = 0.23485F
        f(2591) = 0.23484F
        f(2592) = 0.23483F
        f(2593) = 0.23482F
        f(2594) = 0.23481F
        f(2595) = 0.2348F
        f(2596) = 0.23479F
        f(2597) = 0.23478F
        f(2598) = 0.23477F
        f(2599) = 0.23476F
        ' From f(2600) to the end, each entry is 0.00001 below the one before. In this stretch the
        ' factor for a Brix b is 0.23475 less 0.00001 for every 0.01 above 26.09.
        f(2600) = 0.23475F
        f(2601) = 0.23474F
        f(2602) = 0.23473F
        f(2603) = 0.23472F
        f(2604) = 0.23471F
        f(2605) = 0.2347F
        f(2606) = 0.23469F
        f(2607) = 0.23468F
        f(2608) = 0.23467F
        f(2609) = 0.23466F
        f(2610) = 0.23465F
        f(2611) = 0.23464F
        f(2612) = 0.23463F
        f(2613) = 0.23462F
        f(2614) = 0.23461F
        f(2615) = 0.2346F
        f(2616) = 0.23459F
        f(2617) = 0.23458F
        f(2618) = 0.23457F
        f(2619) = 0.23456F
        f(2620) = 0.23455F
        f(2621) = 0.23454F
        f(2622) = 0.23453F
        f(2623) = 0.23452F
        f(2624) = 0.23451F
        f(2625) = 0.2345F
        f(2626) = 0.23449F
        f(2627) = 0.23448F
        f(2628) = 0.23447F
        f(2629) = 0.23446F
        f(2630) = 0.23445F
        f(2631) = 0.23444F
        f(2632) = 0.23443F
        f(2633) = 0.23442F
        f(2634) = 0.23441F
        f(2635) = 0.2344F
        f(2636) = 0.23439F
        f(2637) = 0.23438F
        f(2638) = 0.23437F
        f(2639) = 0.23436F
        f(2640) = 0.23435F
        f(2641) = 0.23434F
        f(2642) = 0.23433F
        f(2643) = 0.23432F
        f(2644) = 0.23431F
        f(2645) = 0.2343F
        f(2646) = 0.23429F
        f(2647) = 0.23428F
        f(2648) = 0.23427F
        f(2649) = 0.23426F
        f(2650) = 0.23425F
        f(2651) = 0.23424F
        f(2652) = 0.23423F
        f(2653) = 0.23422F
        f(2654) = 0.23421F
        f(2655) = 0.2342F
        f(2656) = 0.23419F
        f(2657) = 0.23418F
        f(2658) = 0.23417F
        f(2659) = 0.23416F
        f(2660) = 0.23415F
        f(2661) = 0.23414F
        f(2662) = 0.23413F
        f(2663) = 0.23412F
        f(2664) = 0.23411F
        f(2665) = 0.2341F
        f(2666) = 0.23409F
        f(2667) = 0.23408F
        f(2668) = 0.23407F
        f(2669) = 0.23406F
        f(2670) = 0.23405F
        f(2671) = 0.23404F
        f(2672) = 0.23403F
        f(2673) = 0.23402F
        f(2674) = 0.23401F
        f(2675) = 0.234F
        f(2676) = 0.23399F
        f(2677) = 0.23398F
        f(2678) = 0.23397F
        f(2679) = 0.23396F
        f(2680) = 0.23395F
        f(2681) = 0.23394F
        f(2682) = 0.23393F
        f(2683) = 0.23392F
        f(2684) = 0.23391F
        f(2685) = 0.2339F
        f(2686) = 0.23389F
        f(2687) = 0.23388F
        f(2688) = 0.23387F
        f(2689) = 0.23386F
        f(2690) = 0.23385F
        f(2691) = 0.23384F
        f(2692) = 0.23383F
        f(2693) = 0.23382F
        f(2694) = 0.23381F
        f(2695) = 0.2338F
        f(2696) = 0.23379F
        f(2697) = 0.23378F
        f(2698) = 0.23377F
        f(2699) = 0.23376F
        f(2700) = 0.23375F
        f(2701) = 0.23374F
        f(2702) = 0.23373F
        f(2703) = 0.23372F
        f(2704) = 0.23371F
        f(2705) = 0.2337F
        f(2706) = 0.23369F
        f(2707) = 0.23368F
        f(2708) = 0.23367F
        f(2709) = 0.23366F
        f(2710) = 0.23365F
        f(2711) = 0.23364F
        f(2712) = 0.23363F
        f(2713) = 0.23362F
        f(2714) = 0.23361F
        f(2715) = 0.2336F
        f(2716) = 0.23359F
        f(2717) = 0.23358F
        f(2718) = 0.23357F
        f(2719) = 0.23356F
        f(2720) = 0.23355F
        f(2721) = 0.23354F
        f(2722) = 0.23353F
        f(2723) = 0.23352F
        f(2724) = 0.23351F
        f(2725) = 0.2335F
        f(2726) = 0.23349F
        f(2727) = 0.23348F
        f(2728) = 0.23347F
        f(2729) = 0.23346F
        f(2730) = 0.23345F
        f(2731) = 0.23344F
        f(2732) = 0.23343F
        f(2733) = 0.23342F
        f(2734) = 0.23341F
        f(2735) = 0.2334F
        f(2736) = 0.23339F
        f(2737) = 0.23338F
        f(2738) = 0.23337F
        f(2739) = 0.23336F
        f(2740) = 0.23335F
        f(2741) = 0.23334F
        f(2742) = 0.23333F
        f(2743) = 0.23332F
        f(2744) = 0.23331F
        f(2745) = 0.2333F
        f(2746) = 0.23329F
        f(2747) = 0.23328F
        f(2748) = 0.23327F
        f(2749) = 0.23326F
        f(2750) = 0.23325F
        f(2751) = 0.23324F
        f(2752) = 0.23323F
        f(2753) = 0.23322F
        f(2754) = 0.23321F
        f(2755) = 0.2332F
        f(2756) = 0.23319F
        f(2757) = 0.23318F
        f(2758) = 0.23317F
        f(2759) = 0.23316F
        f(2760) = 0.23315F
        f(2761) = 0.23314F
        f(2762) = 0.23313F
        f(2763) = 0.23312F
        f(2764) = 0.23311F
        f(2765) = 0.2331F
        f(2766) = 0.23309F
        f(2767) = 0.23308F
        f(2768) = 0.23307F
        f(2769) = 0.23306F
        f(2770) = 0.23305F
        f(2771) = 0.23304F
        f(2772) = 0.23303F
        f(2773) = 0.23302F
        f(2774) = 0.23301F
        f(2775) = 0.233F
        f(2776) = 0.23299F
        f(2777) = 0.23298F
        f(2778) = 0.23297F
        f(2779) = 0.23296F
        f(2780) = 0.23295F
        f(2781) = 0.23294F
        f(2782) = 0.23293F
        f(2783) = 0.23292F
        f(2784) = 0.23291F
        f(2785) = 0.2329F
        f(2786) = 0.23289F
        f(2787) = 0.23288F
        f(2788) = 0.23287F
        f(2789) = 0.23286F
        f(2790) = 0.23285F
        f(2791) = 0.23284F
        f(2792) = 0.23283F
        f(2793) = 0.23282F
        f(2794) = 0.23281F
        f(2795) = 0.2328F
        f(2796) = 0.23279F
        f(2797) = 0.23278F
        f(2798) = 0.23277F
        f(2799) = 0.23276F
        f(2800) = 0.23275F
        f(2801) = 0.23274F
        f(2802) = 0.23273F
        f(2803) = 0.23272F
        f(2804) = 0.23271F
        f(2805) = 0.2327F
        f(2806) = 0.23269F
        f(2807) = 0.23268F
        f(2808) = 0.23267F
        f(2809) = 0.23266F
        f(2810) = 0.23265F
        f(2811) = 0.23264F
        f(2812) = 0.23263F
        f(2813) = 0.23262F
        f(2814) = 0.23261F
        f(2815) = 0.2326F
        f(2816) = 0.23259F
        f(2817) = 0.23258F
        f(2818) = 0.23257F
        f(2819) = 0.23256F
        f(2820) = 0.23255F
        f(2821) = 0.23254F
        f(2822) = 0.23253F
        f(2823) = 0.23252F
        f(2824) = 0.23251F
        f(2825) = 0.2325F
        f(2826) = 0.23249F
        f(2827) = 0.23248F
        f(2828) = 0.23247F
        f(2829) = 0.23246F
        f(2830) = 0.23245F
        f(2831) = 0.23244F
        f(2832) = 0.23243F
        f(2833) = 0.23242F
        f(2834) = 0.23241F
        f(2835) = 0.2324F
        f(2836) = 0.23239F
        f(2837) = 0.23238F
        f(2838) = 0.23237F
        f(2839) = 0.23236F
        f(2840) = 0.23235F
        f(2841) = 0.23234F
        f(2842) = 0.23233F
        f(2843) = 0.23232F
        f(2844) = 0.23231F
        f(2845) = 0.2323F
        f(2846) = 0.23229F
        f(2847) = 0.23228F
        f(2848) = 0.23227F
        f(2849) = 0.23226F
        f(2850) = 0.23225F
        f(2851) = 0.23224F
        f(2852) = 0.23223F
        f(2853) = 0.23222F
        f(2854) = 0.23221F
        f(2855) = 0.2322F
        f(2856) = 0.23219F
        f(2857) = 0.23218F
        f(2858) = 0.23217F
        f(2859) = 0.23216F
        f(2860) = 0.23215F
        f(2861) = 0.23214F
        f(2862) = 0.23213F
        f(2863) = 0.23212F
        f(2864) = 0.23211F
        f(2865) = 0.2321F
        f(2866) = 0.23209F
        f(2867) = 0.23208F
        f(2868) = 0.23207F
        f(2869) = 0.23206F
        f(2870) = 0.23205F
        f(2871) = 0.23204F
        f(2872) = 0.23203F
        f(2873) = 0.23202F
        f(2874) = 0.23201F
        f(2875) = 0.232F
        f(2876) = 0.23199F
        f(2877) = 0.23198F
        f(2878) = 0.23197F
        f(2879) = 0.23196F
        f(2880) = 0.23195F
        f(2881) = 0.23194F
        f(2882) = 0.23193F
        f(2883) = 0.23192F
        f(2884) = 0.23191F
        f(2885) = 0.2319F
        f(2886) = 0.23189F
        f(2887) = 0.23188F
        f(2888) = 0.23187F
        f(2889) = 0.23186F
        f(2890) = 0.23185F
        f(2891) = 0.23184F
        f(2892) = 0.23183F
        f(2893) = 0.23182F
        f(2894) = 0.23181F
        f(2895) = 0.2318F
        f(2896) = 0.23179F
        f(2897) = 0.23178F
        f(2898) = 0.23177F
        f(2899) = 0.23176F
        f(2900) = 0.23175F
        f(2901) = 0.23174F
        f(2902) = 0.23173F
        f(2903) = 0.23172F
        f(2904) = 0.23171F
        f(2905) = 0.2317F
        f(2906) = 0.23169F
        f(2907) = 0.23168F
        f(2908) = 0.23167F
        f(2909) = 0.23166F
        f(2910) = 0.23165F
        f(2911) = 0.23164F
        f(2912) = 0.23163F
        f(2913) = 0.23162F
        f(2914) = 0.23161F
        f(2915) = 0.2316F
        f(2916) = 0.23159F
        f(2917) = 0.23158F
        f(2918) = 0.23157F
        f(2919) = 0.23156F
        f(2920) = 0.23155F
        f(2921) = 0.23154F
        f(2922) = 0.23153F
        f(2923) = 0.23152F
        f(2924) = 0.23151F
        f(2925) = 0.2315F
        f(2926) = 0.23149F
        f(2927) = 0.23148F
        f(2928) = 0.23147F
        f(2929) = 0.23146F
        f(2930) = 0.23145F
        f(2931) = 0.23144F
        f(2932) = 0.23143F
        f(2933) = 0.23142F
        f(2934) = 0.23141F
        f(2935) = 0.2314F
        f(2936) = 0.23139F
        f(2937) = 0.23138F
        f(2938) = 0.23137F
        f(2939) = 0.23136F
        f(2940) = 0.23135F
        f(2941) = 0.23134F
        f(2942) = 0.23133F
        f(2943) = 0.23132F
        f(2944) = 0.23131F
        f(2945) = 0.2313F
        f(2946) = 0.23129F
        f(2947) = 0.23128F
        f(2948) = 0.23127F
        f(2949) = 0.23126F
        f(2950) = 0.23125F
        f(2951) = 0.23124F
        f(2952) = 0.23123F
        f(2953) = 0.23122F
        f(2954) = 0.23121F
        f(2955) = 0.2312F
        f(2956) = 0.23119F
        f(2957) = 0.23118F
        f(2958) = 0.23117F
        f(2959) = 0.23116F
        f(2960) = 0.23115F
        f(2961) = 0.23114F
        f(2962) = 0.23113F
        f(2963) = 0.23112F
        f(2964) = 0.23111F
        f(2965) = 0.2311F
        f(2966) = 0.23109F
        f(2967) = 0.23108F
        f(2968) = 0.23107F
        f(2969) = 0.23106F
        f(2970) = 0.23105F
        f(2971) = 0.23104F
        f(2972) = 0.23103F
        f(2973) = 0.23102F
        f(2974) = 0.23101F
        f(2975) = 0.231F
        f(2976) = 0.23099F
        f(2977) = 0.23098F
        f(2978) = 0.23097F
        f(2979) = 0.23096F
        f(2980) = 0.23095F
        f(2981) = 0.23094F
        f(2982) = 0.23093F
        f(2983) = 0.23092F
        f(2984) = 0.23091F
        f(2985) = 0.2309F
        f(2986) = 0.23089F
        f(2987) = 0.23088F
        f(2988) = 0.23087F
        f(2989) = 0.23086F
        f(2990) = 0.23085F
        f(2991) = 0.23084F
        f(2992) = 0.23083F
        f(2993) = 0.23082F
        f(2994) = 0.23081F
        f(2995) = 0.2308F
        f(2996) = 0.23079F
        f(2997) = 0.23078F
        f(2998) = 0.23077F
        f(2999) = 0.23076F
        f(3000) = 0.23075F
        f(3001) = 0.23074F
        f(3002) = 0.23073F
        f(3003) = 0.23072F
        f(3004) = 0.23071F
        f(3005) = 0.2307F
        f(3006) = 0.23069F
        f(3007) = 0.23068F
        f(3008) = 0.23067F
        f(3009) = 0.23066F
        f(3010) = 0.23065F
        f(3011) = 0.23064F
        f(3012) = 0.23063F
        f(3013) = 0.23062F
        f(3014) = 0.23061F
        f(3015) = 0.2306F
        f(3016) = 0.23059F
        f(3017) = 0.23058F
        f(3018) = 0.23057F
        f(3019) = 0.23056F
        f(3020) = 0.23055F
        f(3021) = 0.23054F
        f(3022) = 0.23053F
        f(3023) = 0.23052F
        f(3024) = 0.23051F
        f(3025) = 0.2305F
        f(3026) = 0.23049F
        f(3027) = 0.23048F
        f(3028) = 0.23047F
        f(3029) = 0.23046F
        f(3030) = 0.23045F
        f(3031) = 0.23044F
        f(3032) = 0.23043F
        f(3033) = 0.23042F
        f(3034) = 0.23041F
        f(3035) = 0.2304F
        f(3036) = 0.23039F
        f(3037) = 0.23038F
        f(3038) = 0.23037F
        f(3039) = 0.23036F
        f(3040) = 0.23035F
        f(3041) = 0.23034F
        f(3042) = 0.23033F
        f(3043) = 0.23032F
        f(3044) = 0.23031F
        f(3045) = 0.2303F
        f(3046) = 0.23029F
        f(3047) = 0.23028F
        f(3048) = 0.23027F
        f(3049) = 0.23026F
        f(3050) = 0.23025F
        f(3051) = 0.23024F
        f(3052) = 0.23023F
        f(3053) = 0.23022F
        f(3054) = 0.23021F
        f(3055) = 0.2302F
        f(3056) = 0.23019F
        f(3057) = 0.23018F
        f(3058) = 0.23017F
        f(3059) = 0.23016F
        f(3060) = 0.23015F
        f(3061) = 0.23014F
        f(3062) = 0.23013F
        f(3063) = 0.23012F
        f(3064) = 0.23011F
        f(3065) = 0.2301F
        f(3066) = 0.23009F
        f(3067) = 0.23008F
        f(3068) = 0.23007F
        f(3069) = 0.23006F
        f(3070) = 0.23005F
        f(3071) = 0.23004F
        f(3072) = 0.23003F
        f(3073) = 0.23002F
        f(3074) = 0.23001F
        f(3075) = 0.23F
        f(3076) = 0.22999F
        f(3077) = 0.22998F
        f(3078) = 0.22997F
        f(3079) = 0.22996F
        f(3080) = 0.22995F
        f(3081) = 0.22994F
        f(3082) = 0.22993F
        f(3083) = 0.22992F
        f(3084) = 0.22991F
        f(3085) = 0.2299F
        f(3086) = 0.22989F
        f(3087) = 0.22988F
        f(3088) = 0.22987F
        f(3089) = 0.22986F
        f(3090) = 0.22985F
        f(3091) = 0.22984F
        f(3092) = 0.22983F
        f(3093) = 0.22982F
        f(3094) = 0.22981F
        f(3095) = 0.2298F
        f(3096) = 0.22979F
        f(3097) = 0.22978F
        f(3098) = 0.22977F
        f(3099) = 0.22976F
        f(3100) = 0.22975F
        f(3101) = 0.22974F
        f(3102) = 0.22973F
        f(3103) = 0.22972F
        f(3104) = 0.22971F
        f(3105) = 0.2297F
        f(3106) = 0.22969F
        f(3107) = 0.22968F
        f(3108) = 0.22967F
        f(3109) = 0.22966F
        f(3110) = 0.22965F
        f(3111) = 0.22964F
        f(3112) = 0.22963F
        f(3113) = 0.22962F
        f(3114) = 0.22961F
        f(3115) = 0.2296F
        f(3116) = 0.22959F
        f(3117) = 0.22958F
        f(3118) = 0.22957F
        f(3119) = 0.22956F
        f(3120) = 0.22955F
        f(3121) = 0.22954F
        f(3122) = 0.22953F
        f(3123) = 0.22952F
        f(3124) = 0.22951F
        f(3125) = 0.2295F
        f(3126) = 0.22949F
        f(3127) = 0.22948F
        f(3128) = 0.22947F
        f(3129) = 0.22946F
        f(3130) = 0.22945F
        f(3131) = 0.22944F
        f(3132) = 0.22943F
        f(3133) = 0.22942F
        f(3134) = 0.22941F
        f(3135) = 0.2294F
        f(3136) = 0.22939F
        f(3137) = 0.22938F
        f(3138) = 0.22937F
        f(3139) = 0.22936F
        f(3140) = 0.22935F
        f(3141) = 0.22934F
        f(3142) = 0.22933F
        f(3143) = 0.22932F
        f(3144) = 0.22931F
        f(3145) = 0.2293F
        f(3146) = 0.22929F
        f(3147) = 0.22928F
        f(3148) = 0.22927F
        f(3149) = 0.22926F
        f(3150) = 0.22925F
        f(3151) = 0.22924F
        f(3152) = 0.22923F
        f(3153) = 0.22922F
        f(3154) = 0.22921F
        f(3155) = 0.2292F
        f(3156) = 0.22919F
        f(3157) = 0.22918F
        f(3158) = 0.22917F
        f(3159) = 0.22916F
        f(3160) = 0.22915F
        f(3161) = 0.22914F
        f(3162) = 0.22913F
        f(3163) = 0.22912F
        f(3164) = 0.22911F
        f(3165) = 0.2291F
        f(3166) = 0.22909F
        f(3167) = 0.22908F
        f(3168) = 0.22907F
        f(3169) = 0.22906F
        f(3170) = 0.22905F
        f(3171) = 0.22904F
        f(3172) = 0.22903F
        f(3173) = 0.22902F
        f(3174) = 0.22901F
        f(3175) = 0.229F
        f(3176) = 0.22899F
        f(3177) = 0.22898F
        f(3178) = 0.22897F
        f(3179) = 0.22896F
        f(3180) = 0.22895F
        f(3181) = 0.22894F
        f(3182) = 0.22893F
        f(3183) = 0.22892F
        f(3184) = 0.22891F
        f(3185) = 0.2289F
        f(3186) = 0.22889F
        f(3187) = 0.22888F
        f(3188) = 0.22887F
        f(3189) = 0.22886F
        f(3190) = 0.22885F
        f(3191) = 0.22884F
        f(3192) = 0.22883F
        f(3193) = 0.22882F
        f(3194) = 0.22881F
        f(3195) = 0.2288F
        f(3196) = 0.22879F
        f(3197) = 0.22878F
        f(3198) = 0.22877F
        f(3199) = 0.22876F
        f(3200) = 0.22875F
        f(3201) = 0.22874F
        f(3202) = 0.22873F
        f(3203) = 0.22872F
        f(3204) = 0.22871F
        f(3205) = 0.2287F
        f(3206) = 0.22869F
        f(3207) = 0.22868F
        f(3208) = 0.22867F
        f(3209) = 0.22866F
        f(3210) = 0.22865F
        f(3211) = 0.22864F
        f(3212) = 0.22863F
        f(3213) = 0.22862F
        f(3214) = 0.22861F
        f(3215) = 0.2286F
        f(3216) = 0.22859F
        f(3217) = 0.22858F
        f(3218) = 0.22857F
        f(3219) = 0.22856F
        f(3220) = 0.22855F
        f(3221) = 0.22854F
        f(3222) = 0.22853F
        f(3223) = 0.22852F
        f(3224) = 0.22851F
        f(3225) = 0.2285F
        f(3226) = 0.22849F
        f(3227) = 0.22848F
        f(3228) = 0.22847F
        f(3229) = 0.22846F
        f(3230) = 0.22845F
        f(3231) = 0.22844F
        f(3232) = 0.22843F
        f(3233) = 0.22842F
        f(3234) = 0.22841F
        f(3235) = 0.2284F
        f(3236) = 0.22839F
        f(3237) = 0.22838F
        f(3238) = 0.22837F
        f(3239) = 0.22836F
        f(3240) = 0.22835F
        f(3241) = 0.22834F
        f(3242) = 0.22833F
        f(3243) = 0.22832F
        f(3244) = 0.22831F
        f(3245) = 0.2283F
        f(3246) = 0.22829F
        f(3247) = 0.22828F
        f(3248) = 0.22827F
        f(3249) = 0.22826F
        f(3250) = 0.22825F
        f(3251) = 0.22824F
        f(3252) = 0.22823F
        f(3253) = 0.22822F
        f(3254) = 0.22821F
        f(3255) = 0.2282F
        f(3256) = 0.22819F
        f(3257) = 0.22818F
        f(3258) = 0.22817F
        f(3259) = 0.22816F
        f(3260) = 0.22815F
        f(3261) = 0.22814F
        f(3262) = 0.22813F
        f(3263) = 0.22812F
        f(3264) = 0.22811F
        f(3265) = 0.2281F
        f(3266) = 0.22809F
        f(3267) = 0.22808F
        f(3268) = 0.22807F
        f(3269) = 0.22806F
        f(3270) = 0.22805F
        f(3271) = 0.22804F
        f(3272) = 0.22803F
        f(3273) = 0.22802F
        f(3274) = 0.22801F
        f(3275) = 0.228F
        f(3276) = 0.22799F
        f(3277) = 0.22798F
        f(3278) = 0.22797F
        f(3279) = 0.22796F
        f(3280) = 0.22795F
        f(3281) = 0.22794F
        f(3282) = 0.22793F
        f(3283) = 0.22792F
        f(3284) = 0.22791F
        f(3285) = 0.2279F
        f(3286) = 0.22789F
        f(3287) = 0.22788F
        f(3288) = 0.22787F
        f(3289) = 0.22786F
        f(3290) = 0.22785F
        f(3291) = 0.22784F
        f(3292) = 0.22783F
        f(3293) = 0.22782F
        f(3294) = 0.22781F
        f(3295) = 0.2278F
        f(3296) = 0.22779F
        f(3297) = 0.22778F
        f(3298) = 0.22777F
        f(3299) = 0.22776F
        f(3300) = 0.22775F
        f(3301) = 0.22774F
        f(3302) = 0.22773F
        f(3303) = 0.22772F
        f(3304) = 0.22771F
        f(3305) = 0.2277F
        f(3306) = 0.22769F
        f(3307) = 0.22768F
        f(3308) = 0.22767F
        f(3309) = 0.22766F
        f(3310) = 0.22765F
        f(3311) = 0.22764F
        f(3312) = 0.22763F
        f(3313) = 0.22762F
        f(3314) = 0.22761F
        f(3315) = 0.2276F
        f(3316) = 0.22759F
        f(3317) = 0.22758F
        f(3318) = 0.22757F
        f(3319) = 0.22756F
        f(3320) = 0.22755F
        f(3321) = 0.22754F
        f(3322) = 0.22753F
        f(3323) = 0.22752F
        f(3324) = 0.22751F
        f(3325) = 0.2275F
        f(3326) = 0.22749F
        f(3327) = 0.22748F
        f(3328) = 0.22747F
        f(3329) = 0.22746F
        f(3330) = 0.22745F
        f(3331) = 0.22744F
        f(3332) = 0.22743F
        f(3333) = 0.22742F
        f(3334) = 0.22741F
        f(3335) = 0.2274F
        f(3336) = 0.22739F
        f(3337) = 0.22738F
        f(3338) = 0.22737F
        f(3339) = 0.22736F
        f(3340) = 0.22735F
        f(3341) = 0.22734F
        f(3342) = 0.22733F
        f(3343) = 0.22732F
        f(3344) = 0.22731F
        f(3345) = 0.2273F
        f(3346) = 0.22729F
        f(3347) = 0.22728F
        f(3348) = 0.22727F
        f(3349) = 0.22726F
        f(3350) = 0.22725F
        f(3351) = 0.22724F
        f(3352) = 0.22723F
        f(3353) = 0.22722F
        f(3354) = 0.22721F
        f(3355) = 0.2272F
        f(3356) = 0.22719F
        f(3357) = 0.22718F
        f(3358) = 0.22717F
        f(3359) = 0.22716F
        f(3360) = 0.22715F
        f(3361) = 0.22714F
        f(3362) = 0.22713F
        f(3363) = 0.22712F
        f(3364) = 0.22711F
        f(3365) = 0.2271F
        f(3366) = 0.22709F
        f(3367) = 0.22708F
        f(3368) = 0.22707F
        f(3369) = 0.22706F
        f(3370) = 0.22705F
        f(3371) = 0.22704F
        f(3372) = 0.22703F
        f(3373) = 0.22702F
        f(3374) = 0.22701F
        f(3375) = 0.227F
        f(3376) = 0.22699F
        f(3377) = 0.22698F
        f(3378) = 0.22697F
        f(3379) = 0.22696F
        f(3380) = 0.22695F
        f(3381) = 0.22694F
        f(3382) = 0.22693F
        f(3383) = 0.22692F
        f(3384) = 0.22691F
        f(3385) = 0.2269F
        f(3386) = 0.22689F
        f(3387) = 0.22688F
        f(3388) = 0.22687F
        f(3389) = 0.22686F
        f(3390) = 0.22685F
        f(3391) = 0.22684F
        f(3392) = 0.22683F
        f(3393) = 0.22682F
        f(3394) = 0.22681F
        f(3395) = 0.2268F
        f(3396) = 0.22679F
        f(3397) = 0.22678F
        f(3398) = 0.22677F
        f(3399) = 0.22676F
        f(3400) = 0.22675F
        f(3401) = 0.22674F
        f(3402) = 0.22673F
        f(3403) = 0.22672F
        f(3404) = 0.22671F
        f(3405) = 0.2267F
        f(3406) = 0.22669F
        f(3407) = 0.22668F
        f(3408) = 0.22667F
        f(3409) = 0.22666F
        f(3410) = 0.22665F
        f(3411) = 0.22664F
        f(3412) = 0.22663F
        f(3413) = 0.22662F
        f(3414) = 0.22661F
        f(3415) = 0.2266F
        f(3416) = 0.22659F
        f(3417) = 0.22658F
        f(3418) = 0.22657F
        f(3419) = 0.22656F
        f(3420) = 0.22655F
        f(3421) = 0.22654F
        f(3422) = 0.22653F
        f(3423) = 0.22652F
        f(3424) = 0.22651F
        f(3425) = 0.2265F
        f(3426) = 0.22649F
        f(3427) = 0.22648F
        f(3428) = 0.22647F
        f(3429) = 0.22646F
        f(3430) = 0.22645F
        f(3431) = 0.22644F
        f(3432) = 0.22643F
        f(3433) = 0.22642F
        f(3434) = 0.22641F
        f(3435) = 0.2264F
        f(3436) = 0.22639F
        f(3437) = 0.22638F
        f(3438) = 0.22637F
        f(3439) = 0.22636F
        f(3440) = 0.22635F
        f(3441) = 0.22634F
        f(3442) = 0.22633F
        f(3443) = 0.22632F
        f(3444) = 0.22631F
        f(3445) = 0.2263F
        f(3446) = 0.22629F
        f(3447) = 0.22628F
        f(3448) = 0.22627F
        f(3449) = 0.22626F
        f(3450) = 0.22625F
        f(3451) = 0.22624F
        f(3452) = 0.22623F
        f(3453) = 0.22622F
        f(3454) = 0.22621F
        f(3455) = 0.2262F
        f(3456) = 0.22619F
        f(3457) = 0.22618F
        f(3458) = 0.22617F
        f(3459) = 0.22616F
        f(3460) = 0.22615F
        f(3461) = 0.22614F
        f(3462) = 0.22613F
        f(3463) = 0.22612F
        f(3464) = 0.22611F
        f(3465) = 0.2261F
        f(3466) = 0.22609F
        f(3467) = 0.22608F
        f(3468) = 0.22607F
        f(3469) = 0.22606F
        f(3470) = 0.22605F
        f(3471) = 0.22604F
        f(3472) = 0.22603F
        f(3473) = 0.22602F
        f(3474) = 0.22601F
        f(3475) = 0.226F
        f(3476) = 0.22599F
        f(3477) = 0.22598F
        f(3478) = 0.22597F
        f(3479) = 0.22596F
        f(3480) = 0.22595F
        f(3481) = 0.22594F
        f(3482) = 0.22593F
        f(3483) = 0.22592F
        f(3484) = 0.22591F
        f(3485) = 0.2259F
        f(3486) = 0.22589F
        f(3487) = 0.22588F
        f(3488) = 0.22587F
        f(3489) = 0.22586F
        f(3490) = 0.22585F
        f(3491) = 0.22584F
        f(3492) = 0.22583F
        f(3493) = 0.22582F
        f(3494) = 0.22581F
        f(3495) = 0.2258F
        f(3496) = 0.22579F
        f(3497) = 0.22578F
        f(3498) = 0.22577F
        f(3499) = 0.22576F
        f(3500) = 0.22575F
        f(3501) = 0.22574F
        f(3502) = 0.22573F
        f(3503) = 0.22572F
        f(3504) = 0.22571F
        f(3505) = 0.2257F
        f(3506) = 0.22569F
        f(3507) = 0.22568F
        f(3508) = 0.22567F
        f(3509) = 0.22566F
        f(3510) = 0.22565F
        f(3511) = 0.22564F
        f(3512) = 0.22563F
        f(3513) = 0.22562F
        f(3514) = 0.22561F
        f(3515) = 0.2256F
        f(3516) = 0.22559F
        f(3517) = 0.22558F
        f(3518) = 0.22557F
        f(3519) = 0.22556F
        f(3520) = 0.22555F
        f(3521) = 0.22554F
        f(3522) = 0.22553F
        f(3523) = 0.22552F
        f(3524) = 0.22551F
        f(3525) = 0.2255F
        f(3526) = 0.22549F
        f(3527) = 0.22548F
        f(3528) = 0.22547F
        f(3529) = 0.22546F
        f(3530) = 0.22545F
        f(3531) = 0.22544F
        f(3532) = 0.22543F
        f(3533) = 0.22542F
        f(3534) = 0.22541F
        f(3535) = 0.2254F
        f(3536) = 0.22539F
        f(3537) = 0.22538F
        f(3538) = 0.22537F
        f(3539) = 0.22536F
        f(3540) = 0.22535F
        f(3541) = 0.22534F
        f(3542) = 0.22533F
        f(3543) = 0.22532F
        f(3544) = 0.22531F
        f(3545) = 0.2253F
        f(3546) = 0.22529F
        f(3547) = 0.22528F
        f(3548) = 0.22527F
        f(3549) = 0.22526F
        f(3550) = 0.22525F
        f(3551) = 0.22524F
        f(3552) = 0.22523F
        f(3553) = 0.22522F
        f(3554) = 0.22521F
        f(3555) = 0.2252F
        f(3556) = 0.22519F
        f(3557) = 0.22518F
        f(3558) = 0.22517F
        f(3559) = 0.22516F
        f(3560) = 0.22515F
        f(3561) = 0.22514F
        f(3562) = 0.22513F
        f(3563) = 0.22512F
        f(3564) = 0.22511F
        f(3565) = 0.2251F
        f(3566) = 0.22509F
        f(3567) = 0.22508F
        f(3568) = 0.22507F
        f(3569) = 0.22506F
        f(3570) = 0.22505F
        f(3571) = 0.22504F
        f(3572) = 0.22503F
        f(3573) = 0.22502F
        f(3574) = 0.22501F
        f(3575) = 0.225F
        f(3576) = 0.22499F
        f(3577) = 0.22498F
        f(3578) = 0.22497F
        f(3579) = 0.22496F
        f(3580) = 0.22495F
        f(3581) = 0.22494F
        f(3582) = 0.22493F
        f(3583) = 0.22492F
        f(3584) = 0.22491F
        f(3585) = 0.2249F
        f(3586) = 0.22489F
        f(3587) = 0.22488F
        f(3588) = 0.22487F
        f(3589) = 0.22486F
        f(3590) = 0.22485F
        f(3591) = 0.22484F
        f(3592) = 0.22483F
        f(3593) = 0.22482F
        f(3594) = 0.22481F
        f(3595) = 0.2248F
        f(3596) = 0.22479F
        f(3597) = 0.22478F
        f(3598) = 0.22477F
        f(3599) = 0.22476F
        f(3600) = 0.22475F
        f(3601) = 0.22474F
        f(3602) = 0.22473F
        f(3603) = 0.22472F
        f(3604) = 0.22471F
        f(3605) = 0.2247F
        f(3606) = 0.22469F
        f(3607) = 0.22468F
        f(3608) = 0.22467F
        ' yv refers to the same array as f, not a copy, so both names read the same values.
        yv = f
        ' The Brix value is turned into hundredths. 0.005 is added before scaling by 100, and CInt
        ' then rounds to the nearest whole number, with exact halves going to the even one. For a
        ' Brix of 20.004 this gives about 2000.9, so xv is 2001.
        xv = CInt((brix + 0.005) * 100)
        ' After the shift by 9, xv from 9 up to 3617 lands on f(0) through f(3608). So f(k)
        ' belongs to a Brix of (k + 9) / 100, and the last entry belongs to about 36.17. Values
        ' that round to 8 or below, or above 3617, take index 0. Continuing the example, xv 2001
        ' reads f(1992).
        If xv > 8 And xv <= 3617 Then
            ' index then runs from 0 to 3608, exactly the bounds of f, so the read below cannot go
            ' out of range.
            index = xv - 9
        Else
            ' A Brix of 0.08 scales to about 8.5 and CInt gives 8, so it lands here and returns
            ' f(0). A Brix of 36.18 scales to 3618 or more and lands here too.
            index = 0
        End If
        Return yv(index)
    End Function

    ''' <summary>
    ''' Records a zero calibration for the selected method's wavelength from the current averaged
    ''' result, saves it and logs it. The entry is created if missing.
    ''' </summary>
    Public Sub zeropol(ByRef sql_connection As SqlCeConnection, ByRef sql_command As SqlCeCommand, ByVal loggedinuser As String)
        ' One timestamp is taken and used for both the date and the time part, so the two cannot
        ' fall on either side of a minute boundary.
        Dim timenow As DateTime = Now
        Dim logdetails As String
        ' The object returned is the one held in newcalib.wavelength, so the changes below also
        ' change the cached copy, not just the database row.
        Dim calwavelen As classcalib.classcalibwavelen = newcalib.returncalibwavelen(methods.items(methods.selected).wavelength)

        ' The date part follows the format at index 0 of config.datetime.dateformatstring, and the
        ' time is always HH:mm on a 24-hour clock. Unlike executespan, the zero date comes from
        ' the clock, not from the averaged result's datenum.
        calwavelen.current_zero_date = timenow.ToString(config.datetime.dateformatstring(0)) & " " & timenow.ToString("HH:mm")
        ' The stored user and batch come from the result, while the log line names loggedinuser.
        calwavelen.current_zero_user = result.user
        calwavelen.current_zero_batch = result.batch
        ' The zero constant is the negated average phase: a phase of 0.123 stores -0.123.
        calwavelen.current_zero_const = 0 - result.average.workings.phase
        ' As with span, the undo fields are left unchanged here, so undo restores whatever backup
        ' last captured.
        calwavelen.save(sql_connection, sql_command)

        ' The method summary uses the same outputcsvbasic arguments as executespan's log line, so
        ' zero and span entries share a layout.
        logdetails = result.user & ", " & result.batch & ", " & result.method.outputcsvbasic(methods.usemethods, False, " ", False)
        ' The constant is logged to three decimals, so -0.1234 appears as -0.123.
        syslog.add(classsyslog.types.calibration, loggedinuser, "Zero (" & logdetails & "), " & calwavelen.current_zero_const.ToString("0.000"))
        ' Clearing the local reference does not drop the entry; it stays in newcalib.wavelength.
        calwavelen = Nothing
    End Sub

    Public Sub directcalibration(ByVal mode As Integer)

    End Sub

    ''' <summary>
    ''' Records a span calibration for the selected method's wavelength from the current averaged
    ''' result, saves it and writes a calibration log entry. The wavelength entry is created if it
    ''' does not exist yet.
    ''' </summary>
    Public Sub executespan(ByRef sql_connection As SqlCeConnection, ByRef sql_command As SqlCeCommand, ByVal loggedinuser As String)
        Dim spandetails, logdetails As String
        Dim dform As Integer
        Dim spanaim As String = ""

        ' dform, worked out for the selected method and the averaged result, sets how the aim is
        ' formatted for the details and the log.
        dform = calcdform(methods.items(methods.selected), result.average)
        logdetails = ""
        ' The entry is fetched, or created with defaults, before anything changes, so the first
        ' span on a new wavelength starts from the default aim of 60.95.
        Dim calwavelen As classcalib.classcalibwavelen = newcalib.returncalibwavelen(methods.items(methods.selected).wavelength)
        ' The aim is formatted before anything below changes it, so the details and the log show
        ' the aim this span was done against.
        spanaim = calwavelen.current_span_aim.ToString(dformToStringFormat(dform))
        ' This is set to 1 before the recalculation, so if the averaged reading then comes out as
        ' 0 the constant stays 1.
        calwavelen.current_span_const = 1
        ' The averaged result is recalculated as a span reading before its value is used below.
        result.recalc(classresult.readtypes.span)
        ' A zero reading would divide by zero, so the constant is only replaced when the reading
        ' is nonzero.
        If result.average.reading <> 0 Then
            ' Span constant = aim × method multiplier ÷ averaged reading. With aim 60.95,
            ' multiplier 1 and a reading of 60.0 it is about 1.01583.
            calwavelen.current_span_const = calwavelen.current_span_aim * methods.items(methods.selected).multi / result.average.reading
        End If
        ' The span time comes from the averaged result, not the clock. lastspanday is set
        ' directly, so spanoverdue sees the new span at once without a reload.
        calwavelen.lastspanday = result.average.datenum
        ' load parses this text back as dd/MM/yy HH:mm. If dateformatstring(0) produces another
        ' layout, the next load falls back to Now for lastspanday.
        calwavelen.current_span_date = calwavelen.lastspanday.ToString(config.datetime.dateformatstring(0)) & " " & calwavelen.lastspanday.ToString("HH:mm")
        calwavelen.current_span_user = result.user
        calwavelen.current_span_batch = result.batch

        ' The details join the formatted aim, temp(0) in the method's temperature format, and the
        ' scale and compensation ids in brackets, giving the shape 'aim temp (scaleid,tcid)'.
        spandetails = spanaim & " " & result.average.temp(0).ToString(methods.items(methods.selected).resoltempstring()) & " (" & _
            scales.items(scales.findindex(methods.items(methods.selected).scale, True)).id & "," & _
            tcs.items(tcs.findindex(methods.items(methods.selected).tc)).id & ")"
        calwavelen.current_span_details = spandetails
        ' The stored aim is divided by the scale's second constant after the span constant has
        ' been worked out from the undivided value. With consts(1) = 2, an aim of 60.95 is saved
        ' as 30.475, and the next span starts from that stored value.
        calwavelen.current_span_aim = calwavelen.current_span_aim / scales.items(scales.findindex(methods.items(methods.selected).scale, True)).consts(1)

        ' The log text repeats the aim and temperature from the details but puts user, batch and
        ' the method summary in the brackets instead of the ids.
        logdetails = spanaim & " " & result.average.temp(0).ToString(methods.items(methods.selected).resoltempstring()) & " (" & _
            result.user & ", " & result.batch & ", " & result.method.outputcsvbasic(methods.usemethods, False, " ", False) & ")"

        ' Nothing here copies the previous values into undo first, so undo gives back whatever
        ' backup last stored.
        calwavelen.save(sql_connection, sql_command)
        ' The local is cleared before logging. The log line uses only result and logdetails, so
        ' nothing after this needs the entry.
        calwavelen = Nothing
        ' This is logged after the save, with the averaged phase to three decimals.
        syslog.add(classsyslog.types.calibration, loggedinuser, "Span " & logdetails & ", " & result.average.workings.phase.ToString("0.000"))
    End Sub

#End Region

End Module
