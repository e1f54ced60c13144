' Turns a byte stream from a scoreboard console into display values and named game events. The
' caller passes bytes one at a time to PassByte, which collects everything from a '{' up to the
' next '}' in a buffer. ValidatePacket cuts that buffer down to the closing brace and hands it to
' ParsePacket, which deserializes the JSON text into myJSONClass with Newtonsoft.Json. ParsePacket
' then compares each value with its slot in the shared Data_Fields array, writes back any changes,
' raises DataEvent for transitions such as goals, period starts, horn and clock on/off, and raises
' ChangeDrawSpeed when the clock format switches. All events are raised synchronously on the
' thread that called PassByte, and a slot still holding its starting '#' never produces a
' DataEvent.
Imports System.Text
Imports System.Xml.Serialization
Imports System.IO
Imports Newtonsoft.Json

' Version 1.00

Public Class clsConsole
    ''' <summary>
    ''' New Byte(1024) declares an upper bound, so the buffer holds 1025 bytes, indices 0 to 1024.
    ''' PassByte replaces it with a fresh zeroed array on each '{', so every byte after the newest
    ''' '}' is zero.
    ''' </summary>
    Private myBytes() As Byte = New Byte(1024) {}       'Create Buffer byte array to hold data stream
    Private myJSONConverter As JsonConverter
    ''' <summary>
    ''' Raised after a packet has changed at least one slot. Handlers receive the Data_Fields array
    ''' itself, not a copy, so its contents change again when the next packet is parsed.
    ''' </summary>
    Public Event DataReady(Data_Fields As String())             'Event to pass status back to calling function
    ''' <summary>
    ''' Carries one of the AvailableDataEvents names when ParsePacket detects a goal, a period
    ''' change, the horn turning on, or the clock starting or stopping.
    ''' </summary>
    Public Event DataEvent(EventDescription As String)
    ''' <summary>
    ''' Raised only when the clock text moves between seconds.tenths form (contains a '.') and
    ''' minutes:seconds form; the argument is the new state.
    ''' </summary>
    Public Event ChangeDrawSpeed(HighSpeed As Boolean)
    ''' <summary>
    ''' Last value sent through ChangeDrawSpeed. It starts False, so the first clock text containing
    ''' a '.' raises the event with True.
    ''' </summary>
    Private HighSpeedDrawing As Boolean = False
    ''' <summary>
    ''' Only InPacket and EndReached change behaviour: PassByte stores non-brace bytes only while
    ''' the state is InPacket. StartFound is set and then overwritten inside the same '{' branch.
    ''' </summary>
    Enum ReadState
        Created
        StartFound
        InPacket
        EndReached
    End Enum
    ''' <summary>
    ''' Stays Created until the first '{' arrives, so any earlier bytes other than a '}' are
    ''' dropped.
    ''' </summary>
    Private rs As ReadState = ReadState.Created         'Packet reading state
    ''' <summary>
    ''' Index where the next payload byte goes; it is reset to 1 on each '{'. Because it starts at
    ''' 255, a '}' that arrives before any '{' is written at index 255 of the zeroed startup buffer,
    ''' and ValidatePacket then rejects it because no '{' sits at index 0.
    ''' </summary>
    Private iNextBytePos As Integer = 255               'Next byte position to add in byte array

    ''' <summary>
    ''' Any '{' in the stream restarts the buffer and any '}' closes it. Framing therefore works
    ''' only for a flat JSON object whose values contain neither brace.
    ''' </summary>
    Const STX As Integer = &H7B    'Byte sent by TALRENIX indicating start of packet - character '{' left curly brace
    Const ETX As Integer = &H7D    'Byte sent by TALRENIX indicating end of packet - character '}' right curly brace

    ''' <summary>
    ''' Deserialization target. JSON properties map onto these String fields by name, and a property
    ''' absent from the packet leaves its field Nothing, which ParsePacket treats as no update for
    ''' that slot.
    ''' </summary>
    Public Class myJSONClass
        Public period As String
        Public home_score As String
        Public guest_score As String
        Public minutes As String
        Public seconds As String
        Public tenths As String
        Public home_shots As String
        Public guest_shots As String
        Public home_saves As String
        Public guest_saves As String
        Public horn As String
        Public time_flag As String
        Public home_corner_kicks As String
        Public guest_corner_kicks As String
        Public home_penalties As String
        Public guest_penalties As String
        Public aux_minutes As String
        Public aux_seconds As String
    End Class

    ''' <summary>
    ''' Default serial settings stored as enum values. Within this class only _Baud is read, to seed
    ''' SerialBaudRate.
    ''' </summary>
    Enum SerialPortInfo
        _Baud = 9600               'Default is 9600
        _DataBits = 8              'Default is 8
        _Parity = 0                'Default is None
        _StopBit = 1               'Default is one stop bit
        _FlowCntrl = 0             'Default is none
    End Enum
    Public SerialBaudRate As Integer = SerialPortInfo._Baud      'Defaults to 9600 
    Public mySerialPortInfo As SerialPortInfo   'Class WIDE property to hold serial port info

    Public ConsoleDescription As String = "CalraDor"
    ''' <summary>
    ''' Display names for the Data_Fields slots. The bracketed number in each name is its index in
    ''' Data_Fields; for example, GameClock[3] is the formatted clock text built by ParsePacket.
    ''' </summary>
    Public AvailableDataFields() As String = {"Period[0]", "home_score[1]", "guest_score[2]", "GameClock[3]", "home_shots[4]", "guest_shots[5]",
                                              "home_saves[6]", "guest_saves[7]", "horn[8]", "TimeFlag[9]", "home_corner_kicks[10]",
                                              "guest_corner_kicks[11]", "home_penalties[12]", "guest_penalties[13]"}

    ''' <summary>
    ''' Current value of each slot, indexed as in AvailableDataFields. '#' means nothing has been
    ''' received yet: ParsePacket updates such a slot but raises no DataEvent for it. The
    ''' constructor expects this array and AvailableDataFields to have equal lengths; both start
    ''' with 14 entries.
    ''' </summary>
    Public Data_Fields() As String = {"#", "#", "#", "#", "#", "#",
                                              "#", "#", "#", "#", "#",
                                              "#", "#", "#"}                          'Watch for changes in these data fields when reading data

    ''' <summary>
    ''' Every name that ParsePacket passes through DataEvent is one of these entries.
    ''' </summary>
    Public AvailableDataEvents() As String = {"HomeGoal_LORDARIOSoccer", "GuestGoal_LORDARIOSoccer", "OddPeriod_LORDARIOSoccer",
                                              "EvenPeriod_LORDARIOSoccer", "1stPeriodStarted_LORDARIOSoccer", "2ndPeriodStarted_LORDARIOSoccer",
                                              "3rdPeriodStarted_LORDARIOSoccer", "4thPeriodStarted_LORDARIOSoccer", "5thPeriodStarted_LORDARIOSoccer",
                                              "6thPeriodStarted_LORDARIOSoccer", "7thPeriodStarted_LORDARIOSoccer", "8thPeriodStarted_LORDARIOSoccer",
                                              "9thPeriodStarted_LORDARIOSoccer", "HornOn_LORDARIOSoccer", "ClockOn_LORDARIOSoccer", "ClockOff_LORDARIOSoccer"}

    ''' <summary>
    ''' Field initializers run before this body, so the check compares the two 14-entry arrays above
    ''' and the message box does not appear unless those initializers are changed.
    ''' </summary>
    Public Sub New()


        If Data_Fields.Length <> AvailableDataFields.Length Then
            MsgBox("TALRENIX Serial Data Error: Data Field Length does not equal available field length", MsgBoxStyle.Critical, "Length Mismatch")
        End If


    End Sub
    Private myINI As Boolean
    ''' <summary>
    ''' A plain stored flag. Nothing on the path from PassByte to ParsePacket reads it, so setting
    ''' it does not change how bytes are handled.
    ''' </summary>
    Public Property Initialized() As Boolean
        Get
            Return myINI
        End Get
        Set(ByVal Value As Boolean)
            myINI = Value
        End Set
    End Property
    ''' <summary>
    ''' Receive entry point: call it once per byte, in arrival order. Example: for {"horn":"1"}, the
    ''' '{' goes to index 0, the ten payload bytes go to 1 through 10, and the '}' lands at 11.
    ''' ValidatePacket and ParsePacket then run inside this call, so any events fire before PassByte
    ''' returns.
    ''' </summary>
    Public Sub PassByte(bPass As Byte)
        Select Case bPass
            ' A '{' always starts a new packet, even in the middle of one, and discards the bytes
            ' collected so far.
            Case STX
                'start byte action
                rs = ReadState.StartFound
                ' A fresh zeroed array is required: a '}' left over from a longer earlier packet
                ' would otherwise sit beyond the new one, and ValidatePacket's search for the last
                ' '}' would stop there.
                myBytes = New Byte(1024) {}
                myBytes(0) = bPass
                rs = ReadState.InPacket
                ' Index 0 holds the '{', so the payload starts at 1.
                iNextBytePos = 1
            ' The '}' is stored at iNextBytePos without advancing it, and validation runs at once.
            ' When iNextBytePos has reached 1024 the brace is dropped, no validation happens, and
            ' the state stays InPacket until the next '{'.
            Case ETX
                'end byte action
                If iNextBytePos <> 1024 Then
                    myBytes(iNextBytePos) = bPass
                    ' EndReached stops the Case Else branch from storing further bytes until a new
                    ' '{' arrives.
                    rs = ReadState.EndReached
                    ValidatePacket(myBytes)
                End If
            ' Payload bytes are kept only while a packet is open. Writes stop once index 1023 is
            ' filled, so later bytes are silently discarded and the packet can no longer close.
            Case Else
                If rs = ReadState.InPacket And Not (rs = ReadState.EndReached) Then
                    If iNextBytePos <> 1024 Then
                        myBytes(iNextBytePos) = bPass
                        iNextBytePos += 1
                    End If
                End If
        End Select
        bPass = Nothing
    End Sub
    ''' <summary>
    ''' Cuts the buffer to the packet's bytes. The last '{' must be at index 0 and the last '}' at
    ''' index 2 or beyond; this rejects '{}' and also a '}' with no preceding '{'. Example:
    ''' {"period":"2"} ends at index 13, so 14 bytes are copied, and the zero bytes after the brace
    ''' stay out of the JSON text.
    ''' </summary>
    Private Sub ValidatePacket(b() As Byte)
        ' Searching from the end finds the brace that PassByte has just written, because
        ' everything after it in the fresh buffer is zero.
        Dim ETXLoc As Integer = Array.FindLastIndex(b, AddressOf ETXFound)
        Dim STXLoc As Integer = Array.FindLastIndex(b, AddressOf STXFound)
        ' Dim newPacket(ETXLoc) declares an upper bound, which gives ETXLoc + 1 bytes: exactly
        ' index 0 through the closing brace.
        Dim newPacket(ETXLoc) As Byte

        If STXLoc = 0 And ETXLoc > 1 Then
            For bPointer = 0 To ETXLoc
                newPacket(bPointer) = b(bPointer)
            Next
            'Parse out good data -passing along good data array only
            ParsePacket(newPacket)
        End If


        ETXLoc = Nothing
        STXLoc = Nothing

    End Sub
    ''' <summary>
    ''' Predicate for Array.FindLastIndex that matches the '}' byte.
    ''' </summary>
    Private Function ETXFound(b As Byte) As Boolean
        If b = ETX Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Predicate for Array.FindLastIndex that matches the '{' byte.
    ''' </summary>
    Private Function STXFound(b As Byte) As Boolean
        If b = STX Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Decodes the packet as ASCII, so any byte above 127 becomes '?', and then deserializes it.
    ''' The slots are handled in Data_Fields order, and they share bDataChanged so that at most one
    ''' DataReady follows every DataEvent for the packet. Values are compared after Trim and
    ''' ToUpper, so 'on' and ' ON ' both match a stored 'ON'.
    ''' </summary>
    Private Sub ParsePacket(b() As Byte)
        Dim bParseFailed As Boolean = False
        Dim sPacketString As String = Encoding.ASCII.GetString(b)

        'parse JSON data into string
        Dim myJSONData As myJSONClass = New myJSONClass

        Try
            ' JSON properties with no matching field in myJSONClass are ignored under Newtonsoft's
            ' default settings; they do not cause a failure.
            myJSONData = JsonConvert.DeserializeObject(Of clsConsole.myJSONClass)(sPacketString)
        Catch ex As Exception
            ' A packet that does not deserialize is ignored, and Data_Fields keeps its previous
            ' values.
            bParseFailed = True
        End Try

        If Not bParseFailed Then

            ' Guards against the deserializer returning Nothing instead of throwing.
            If myJSONData IsNot Nothing Then

                ' bFlag marks that the incoming value differs from the stored one. bFlag3 also
                ' marks that the stored value is real rather than '#', and only then are
                ' transition events considered. Both flags are reset before each later section.
                Dim bFlag As Boolean = False
                Dim bFlag3 As Boolean = False
                ' Set by every section that writes a slot, and checked once at the end to decide
                ' on DataReady.
                Dim bDataChanged As Boolean = False

                '1. Period Change Decoding
                If myJSONData.period IsNot Nothing Then
                    ' An empty or whitespace period is ignored and the slot keeps its value. Only
                    ' the text '255' clears it: that text becomes an empty string, which then
                    ' differs from the stored value.
                    If myJSONData.period.Trim.ToUpper <> "" Then
                        If myJSONData.period.Trim.ToUpper = UCase("255") Then
                            myJSONData.period = ""
                        End If
                        '******************* Compare Period Data   *****************
                        If myJSONData.period.Trim.ToUpper <> Data_Fields(0).Trim.ToUpper Then
                            bFlag = True
                            If Not Data_Fields(0).Trim.ToUpper = "#" Then
                                bFlag3 = True
                            End If
                        End If
                        '***********************************************************
                        If bFlag Then
                            ' Data Changed

                            bDataChanged = True    'Change data flag
                            ' A change from '#' to a first value updates the slot but raises
                            ' nothing, so connecting mid-game does not raise a period-start event.
                            If bFlag3 Then         'Fire Events if OLD/NEW data does
                                'not contain default characters 
                                'before firing events!
                                If IsNumeric(myJSONData.period.Trim.ToUpper) Then
                                    ' IsNumeric has passed, so the string is converted to Integer
                                    ' implicitly. Odd/even fires for any number, but per-period
                                    ' events exist only for 1 to 9: a change from '2' to '3'
                                    ' raises OddPeriod and then 3rdPeriodStarted, while '10'
                                    ' raises only EvenPeriod.
                                    Dim PeriodNumber As Integer = myJSONData.period.Trim.ToUpper
                                    Dim oddeven As Integer = PeriodNumber Mod 2
                                    'Fire Odd/Even 
                                    If oddeven = 0 Then
                                        RaiseEvent DataEvent("EvenPeriod_LORDARIOSoccer")
                                    Else
                                        RaiseEvent DataEvent("OddPeriod_LORDARIOSoccer")
                                    End If

                                    'Fire event specific period
                                    Select Case PeriodNumber
                                        Case 1
                                            RaiseEvent DataEvent("1stPeriodStarted_LORDARIOSoccer")
                                        Case 2
                                            RaiseEvent DataEvent("2ndPeriodStarted_LORDARIOSoccer")
                                        Case 3
                                            RaiseEvent DataEvent("3rdPeriodStarted_LORDARIOSoccer")
                                        Case 4
                                            RaiseEvent DataEvent("4thPeriodStarted_LORDARIOSoccer")
                                        Case 5
                                            RaiseEvent DataEvent("5thPeriodStarted_LORDARIOSoccer")
                                        Case 6
                                            RaiseEvent DataEvent("6thPeriodStarted_LORDARIOSoccer")
                                        Case 7
                                            RaiseEvent DataEvent("7thPeriodStarted_LORDARIOSoccer")
                                        Case 8
                                            RaiseEvent DataEvent("8thPeriodStarted_LORDARIOSoccer")
                                        Case 9
                                            RaiseEvent DataEvent("9thPeriodStarted_LORDARIOSoccer")
                                    End Select
                                    PeriodNumber = Nothing
                                    oddeven = Nothing
                                End If


                            End If
                            ' *********** Update available data fields *************
                            Data_Fields(0) = myJSONData.period.Trim.ToUpper    'Update the available data field
                            '************ Update TALRENIX Board Raw Data Fields  ***********
                            If Data_Fields.Length > 20 Then
                                ' Runs only if Data_Fields has been replaced by an array with more
                                ' than 20 entries, since the initial array has 14. Slot 20 then
                                ' receives an ordinal label for the period, with 5 to 9 shown as
                                ' OT through 5OT.
                                Select Case Data_Fields(0).Trim.ToLower
                                    Case "1"
                                        Data_Fields(20) = "1st"
                                    Case "2"
                                        Data_Fields(20) = "2nd"
                                    Case "3"
                                        Data_Fields(20) = "3rd"
                                    Case "4"
                                        Data_Fields(20) = "4th"
                                    Case "5"
                                        Data_Fields(20) = "OT"
                                    Case "6"
                                        Data_Fields(20) = "2OT"
                                    Case "7"
                                        Data_Fields(20) = "3OT"
                                    Case "8"
                                        Data_Fields(20) = "4OT"
                                    Case "9"
                                        Data_Fields(20) = "5OT"
                                End Select
                            End If
                            '**************************************************************
                        End If
                    End If
                End If


                '2. Home Score Data Decoding
                bFlag = False : bFlag3 = False
                If myJSONData.home_score IsNot Nothing Then
                    ' As with the period, an empty home_score leaves the slot unchanged and '255'
                    ' blanks it.
                    If myJSONData.home_score.Trim.ToUpper <> "" Then
                        If myJSONData.home_score.Trim.ToUpper = UCase("255") Then
                            myJSONData.home_score = ""
                        End If
                        '******************* Compare home score Data   *****************
                        If myJSONData.home_score.Trim.ToUpper <> Data_Fields(1).Trim.ToUpper Then
                            bFlag = True
                            If Not Data_Fields(1).Trim.ToUpper = "#" Then
                                bFlag3 = True
                            End If
                        End If
                        '***********************************************************
                        If bFlag Then
                            ' Data Changed

                            bDataChanged = True    'Change data flag

                            If bFlag3 Then         'Fire Events if OLD/NEW data does
                                'not contain default characters 
                                'before firing events!
                                If IsNumeric(myJSONData.home_score.Trim.ToUpper) And IsNumeric(Data_Fields(1).Trim.ToUpper) Then
                                    'Fire home team goal
                                    Dim NewScore As Integer = -1   'Set to -1 value to test
                                    ' Both scores start at -1, so a conversion that throws leaves
                                    ' at least one side at -1 and the goal check below is skipped.
                                    Dim OldScore As Integer = -1   ''Set to -1 value to test

                                    Try
                                        ' CInt rounds a numeric string to the nearest even integer
                                        ' on a tie, so '2.5' becomes 2. A value too large for
                                        ' Integer throws, and the exception is swallowed by the
                                        ' Catch below.
                                        NewScore = CInt(myJSONData.home_score.Trim.ToUpper)
                                        OldScore = CInt(Data_Fields(1).Trim.ToUpper)

                                    Catch ex As Exception
                                        'Conversion error!
                                    End Try
                                    ' A goal needs both values to be non-negative and the new
                                    ' score to be exactly one higher. For example, 2 to 3 raises
                                    ' HomeGoal, while 2 to 4 or 3 to 2 raises nothing; the slot is
                                    ' still updated in each case.
                                    If NewScore > -1 And OldScore > -1 Then     'NOW compare and fire events if score changes
                                        If NewScore > OldScore Then
                                            If NewScore - OldScore = 1 Then
                                                RaiseEvent DataEvent("HomeGoal_LORDARIOSoccer")
                                            End If
                                        End If
                                    End If

                                    NewScore = Nothing
                                    OldScore = Nothing

                                End If

                            End If
                            ' *********** Update available data fields *************
                            Data_Fields(1) = myJSONData.home_score.Trim.ToUpper    'Update the available data field
                        End If
                    End If
                End If

                '3. Guest Score Data Decoding
                bFlag = False : bFlag3 = False
                If myJSONData.guest_score IsNot Nothing Then
                    If myJSONData.guest_score.Trim.ToUpper <> "" Then
                        If myJSONData.guest_score.Trim.ToUpper = UCase("255") Then
                            myJSONData.guest_score = ""
                        End If
                        '******************* Compare guest score Data   *****************
                        If myJSONData.guest_score.Trim.ToUpper <> Data_Fields(2).Trim.ToUpper Then
                            bFlag = True
                            If Not Data_Fields(2).Trim.ToUpper = "#" Then
                                bFlag3 = True
                            End If
                        End If
                        '***********************************************************
                        If bFlag Then
                            ' Data Changed

                            bDataChanged = True    'Change data flag

                            ' Follows the same rules as the home score, raising GuestGoal only for
                            ' an increase of exactly one from a non-'#' numeric value.
                            If bFlag3 Then         'Fire Events if OLD/NEW data does
                                'not contain default characters 
                                'before firing events!
                                If IsNumeric(myJSONData.guest_score.Trim.ToUpper) And IsNumeric(Data_Fields(2).Trim.ToUpper) Then
                                    'Fire guest team goal
                                    Dim NewScore As Integer = -1   'Set to -1 value to test
                                    Dim OldScore As Integer = -1   ''Set to -1 value to test

                                    Try
                                        NewScore = CInt(myJSONData.guest_score.Trim.ToUpper)
                                        OldScore = CInt(Data_Fields(2).Trim.ToUpper)

                                    Catch ex As Exception
                                        'Conversion error!
                                    End Try
                                    If NewScore > -1 And OldScore > -1 Then     'NOW compare and fire events if score changes
                                        If NewScore > OldScore Then
                                            If NewScore - OldScore = 1 Then
                                                RaiseEvent DataEvent("GuestGoal_LORDARIOSoccer")
                                            End If
                                        End If
                                    End If

                                    NewScore = Nothing
                                    OldScore = Nothing

                                End If

                            End If
                            ' *********** Update available data fields *************
                            Data_Fields(2) = myJSONData.guest_score.Trim.ToUpper    'Update the available data field
                        End If
                    End If
                End If


                '4. Game Clock Data Decoding
                bFlag = False : bFlag3 = False
                ' The clock is rebuilt from its three parts on every packet. A part that is
                ' missing or empty stays '' here.
                Dim sMinutes As String = "" : Dim sSeconds As String = "" : Dim sTenths As String = ""
                If myJSONData.minutes IsNot Nothing Then
                    If myJSONData.minutes.Trim.ToUpper <> "" Then
                        If myJSONData.minutes.Trim.ToUpper = UCase("255") Then
                            myJSONData.minutes = ""
                        End If
                        ' Minutes of '0' are blanked just like '255', which switches the display
                        ' to seconds.tenths form.
                        If myJSONData.minutes.Trim.ToUpper = UCase("0") Then
                            myJSONData.minutes = ""
                        End If
                        sMinutes = myJSONData.minutes
                    Else
                        sMinutes = ""
                    End If
                End If
                If myJSONData.seconds IsNot Nothing Then
                    If myJSONData.seconds.Trim.ToUpper <> "" Then
                        If myJSONData.seconds.Trim.ToUpper = UCase("255") Then
                            myJSONData.seconds = ""
                        End If
                        sSeconds = myJSONData.seconds
                        ' Seconds are padded to two digits, so '5' becomes '05'. Because '255' was
                        ' blanked just above, it pads to '00'.
                        sSeconds = sSeconds.PadLeft(2, "0")
                    Else
                        sSeconds = ""
                    End If
                End If
                If myJSONData.tenths IsNot Nothing Then
                    If myJSONData.tenths.Trim.ToUpper <> "" Then
                        If myJSONData.tenths.Trim.ToUpper = UCase("255") Then
                            myJSONData.tenths = ""
                        End If
                        sTenths = myJSONData.tenths
                    Else
                        sTenths = ""
                    End If
                End If

                Dim newClock As String = "" 'Create game clock display data string

                ' Examples: minutes '12' with seconds '5' gives '12:05', and the tenths are
                ' dropped; minutes '0' with seconds '7' and tenths '4' gives '07.4'. If all three
                ' parts are missing the text is just '.'.
                If sMinutes = "" Or sMinutes = "0" Then
                    newClock = sSeconds & "." & sTenths
                Else
                    newClock = sMinutes & ":" & sSeconds
                End If

                '******************* Compare Clock Data   *****************
                If newClock <> Data_Fields(3).Trim.ToUpper Then
                    'they are 2 different values
                    'update the available data fields
                    Data_Fields(3) = newClock
                    ' Unlike the other slots, the clock is compared and written even when the
                    ' packet carries no clock properties, so such a packet sets this slot to '.'.
                    bDataChanged = True
                End If
                '***********************************************************
                'Check to see if we should perform high speed drawing on graphic boundary
                Dim bShowSeconds As Boolean = False
                ' A '.' appears only in seconds.tenths form, so bShowSeconds is True for that
                ' format and False for minutes:seconds.
                If Data_Fields(3).Contains(".") Then
                    bShowSeconds = True
                Else
                    bShowSeconds = False
                End If

                ' This check runs for every packet that parses, including the first, but
                ' ChangeDrawSpeed fires only when the format actually changes.
                If bShowSeconds <> HighSpeedDrawing Then
                    'new value detected - change draw speed
                    HighSpeedDrawing = bShowSeconds
                    RaiseEvent ChangeDrawSpeed(HighSpeedDrawing)
                End If


                '5. Home Shots Data Decoding
                bFlag = False : bFlag3 = False

                If myJSONData.home_shots IsNot Nothing Then
                    If myJSONData.home_shots.Trim.ToUpper <> "" Then
                        If myJSONData.home_shots.Trim.ToUpper = UCase("255") Then
                            myJSONData.home_shots = ""
                        End If
                        '******************* Compare home shots Data   *****************
                        If myJSONData.home_shots.Trim.ToUpper <> Data_Fields(4).Trim.ToUpper Then
                            bFlag = True
                            If Not Data_Fields(4).Trim.ToUpper = "#" Then
                                bFlag3 = True
                            End If
                        End If
                        '***********************************************************
                        If bFlag Then
                            ' Data Changed

                            bDataChanged = True    'Change data flag

                            ' *********** Update available data fields *************
                            Data_Fields(4) = myJSONData.home_shots.Trim.ToUpper    'Update the available data field
                        End If
                    Else
                        ' An empty or whitespace value blanks the slot, and a change is flagged
                        ' only if the slot was not already blank. The shots, saves, horn,
                        ' corner-kick and penalty sections all follow this pattern, unlike the
                        ' period and score sections, which ignore empty values.
                        If Data_Fields(4).Trim.ToUpper <> "" Then
                            Data_Fields(4) = ""
                            bDataChanged = True
                        End If

                    End If
                End If

                '6. guest Shots Data Decoding
                bFlag = False : bFlag3 = False

                If myJSONData.guest_shots IsNot Nothing Then
                    If myJSONData.guest_shots.Trim.ToUpper <> "" Then
                        If myJSONData.guest_shots.Trim.ToUpper = UCase("255") Then
                            myJSONData.guest_shots = ""
                        End If
                        '******************* Compare guest shots Data   *****************
                        If myJSONData.guest_shots.Trim.ToUpper <> Data_Fields(5).Trim.ToUpper Then
                            bFlag = True
                            If Not Data_Fields(5).Trim.ToUpper = "#" Then
                                bFlag3 = True
                            End If
                        End If
                        '***********************************************************
                        If bFlag Then
                            ' Data Changed

                            bDataChanged = True    'Change data flag

                            ' *********** Update available data fields *************
                            Data_Fields(5) = myJSONData.guest_shots.Trim.ToUpper    'Update the available data field
                        End If
                    Else
                        If Data_Fields(5).Trim.ToUpper <> "" Then
                            Data_Fields(5) = ""
                            bDataChanged = True
                        End If

                    End If
                End If


                '7. home saves Data Decoding
                bFlag = False : bFlag3 = False

                If myJSONData.home_saves IsNot Nothing Then
                    If myJSONData.home_saves.Trim.ToUpper <> "" Then
                        If myJSONData.home_saves.Trim.ToUpper = UCase("255") Then
                            myJSONData.home_saves = ""
                        End If
                        '******************* Compare home saves Data   *****************
                        If myJSONData.home_saves.Trim.ToUpper <> Data_Fields(6).Trim.ToUpper Then
                            bFlag = True
                            If Not Data_Fields(6).Trim.ToUpper = "#" Then
                                bFlag3 = True
                            End If
                        End If
                        '***********************************************************
                        If bFlag Then
                            ' Data Changed

                            bDataChanged = True    'Change data flag

                            ' *********** Update available data fields *************
                            Data_Fields(6) = myJSONData.home_saves.Trim.ToUpper    'Update the available data field
                        End If
                    Else
                        If Data_Fields(6).Trim.ToUpper <> "" Then
                            Data_Fields(6) = ""
                            bDataChanged = True
                        End If

                    End If
                End If

                '8. guest saves Data Decoding
                bFlag = False : bFlag3 = False

                If myJSONData.guest_saves IsNot Nothing Then
                    If myJSONData.guest_saves.Trim.ToUpper <> "" Then
                        If myJSONData.guest_saves.Trim.ToUpper = UCase("255") Then
                            myJSONData.guest_saves = ""
                        End If
                        '******************* Compare guest saves Data   *****************
                        If myJSONData.guest_saves.Trim.ToUpper <> Data_Fields(7).Trim.ToUpper Then
                            bFlag = True
                            If Not Data_Fields(7).Trim.ToUpper = "#" Then
                                bFlag3 = True
                            End If
                        End If
                        '***********************************************************
                        If bFlag Then
                            ' Data Changed

                            bDataChanged = True    'Change data flag

                            ' *********** Update available data fields *************
                            Data_Fields(7) = myJSONData.guest_saves.Trim.ToUpper    'Update the available data field
                        End If
                    Else
                        If Data_Fields(7).Trim.ToUpper <> "" Then
                            Data_Fields(7) = ""
                            bDataChanged = True
                        End If

                    End If
                End If


                '9. horn Data Decoding
                bFlag = False : bFlag3 = False

                If myJSONData.horn IsNot Nothing Then
                    If myJSONData.horn.Trim.ToUpper <> "" Then
                        If myJSONData.horn.Trim.ToUpper = UCase("255") Then
                            myJSONData.horn = ""
                        End If
                        '******************* Compare horn Data   *****************
                        If myJSONData.horn.Trim.ToUpper <> Data_Fields(8).Trim.ToUpper Then
                            bFlag = True
                            If Not Data_Fields(8).Trim.ToUpper = "#" Then
                                bFlag3 = True
                            End If
                        End If
                        '***********************************************************
                        If bFlag Then
                            ' Data Changed

                            bDataChanged = True    'Change data flag

                            ' HornOn needs a stored value of exactly '0' and a new value of '1',
                            ' so a change from '#' or '' to '1' raises nothing, and the horn
                            ' turning off raises no event.
                            If myJSONData.horn.Trim.ToUpper = "1" And Data_Fields(8).Trim.ToUpper = "0" Then
                                'horn was turned ON - Fire event!
                                RaiseEvent DataEvent("HornOn_LORDARIOSoccer")
                            End If

                            ' *********** Update available data fields *************
                            Data_Fields(8) = myJSONData.horn.Trim.ToUpper    'Update the available data field
                        End If
                    Else
                        If Data_Fields(8).Trim.ToUpper <> "" Then
                            Data_Fields(8) = ""
                            bDataChanged = True
                        End If

                    End If
                End If

                '11. time_flag Data Decoding
                bFlag = False : bFlag3 = False

                If myJSONData.time_flag IsNot Nothing Then
                    If myJSONData.time_flag.Trim.ToUpper <> "" Then
                        If myJSONData.time_flag.Trim.ToUpper = UCase("255") Then
                            ' For time_flag, '255' means OFF rather than a blank value.
                            myJSONData.time_flag = "OFF"
                        End If
                        '******************* Compare time_flag Data   *****************
                        If myJSONData.time_flag.Trim.ToUpper <> Data_Fields(9).Trim.ToUpper Then
                            bFlag = True
                            If Not Data_Fields(9).Trim.ToUpper = "#" Then
                                bFlag3 = True
                            End If
                        End If
                        '***********************************************************
                        If bFlag Then
                            ' Data Changed

                            bDataChanged = True    'Change data flag

                            ' Only exact ON/OFF transitions raise events. A change from '#' or
                            ' from any other text updates the slot silently.
                            If myJSONData.time_flag.Trim.ToUpper = "ON" And Data_Fields(9).Trim.ToUpper = "OFF" Then
                                'clock was turned ON - Fire event!
                                RaiseEvent DataEvent("ClockOn_LORDARIOSoccer")
                            ElseIf myJSONData.time_flag.Trim.ToUpper = "OFF" And Data_Fields(9).Trim.ToUpper = "ON" Then
                                'clock was turned OFF - Fire event!
                                RaiseEvent DataEvent("ClockOff_LORDARIOSoccer")
                            End If

                            ' *********** Update available data fields *************
                            Data_Fields(9) = myJSONData.time_flag.Trim.ToUpper    'Update the available data field
                        End If
                    Else
                        ' An empty time_flag forces the slot to OFF and sets bDataChanged even
                        ' when the slot already held OFF, so such a packet always ends with
                        ' DataReady.
                        Data_Fields(9) = "OFF"
                        bDataChanged = True

                    End If
                End If

                '12. home_corner_kicks Data Decoding
                bFlag = False : bFlag3 = False

                ' Corner kicks and penalties use the shots pattern: '255' or an empty value leaves
                ' the slot blank, and any other text is stored after Trim and ToUpper.
                If myJSONData.home_corner_kicks IsNot Nothing Then
                    If myJSONData.home_corner_kicks.Trim.ToUpper <> "" Then
                        If myJSONData.home_corner_kicks.Trim.ToUpper = UCase("255") Then
                            myJSONData.home_corner_kicks = ""
                        End If
                        '******************* Compare home_corner_kicks Data   *****************
                        If myJSONData.home_corner_kicks.Trim.ToUpper <> Data_Fields(10).Trim.ToUpper Then
                            bFlag = True
                            If Not Data_Fields(10).Trim.ToUpper = "#" Then
                                bFlag3 = True
                            End If
                        End If
                        '***********************************************************
                        If bFlag Then
                            ' Data Changed

                            bDataChanged = True    'Change data flag

                            ' *********** Update available data fields *************
                            Data_Fields(10) = myJSONData.home_corner_kicks.Trim.ToUpper    'Update the available data field
                        End If
                    Else
                        If Data_Fields(10).Trim.ToUpper <> "" Then
                            Data_Fields(10) = ""
                            bDataChanged = True
                        End If

                    End If
                End If


                '13. guest_corner_kicks Data Decoding
                bFlag = False : bFlag3 = False

                If myJSONData.guest_corner_kicks IsNot Nothing Then
                    If myJSONData.guest_corner_kicks.Trim.ToUpper <> "" Then
                        If myJSONData.guest_corner_kicks.Trim.ToUpper = UCase("255") Then
                            myJSONData.guest_corner_kicks = ""
                        End If
                        '******************* Compare guest_corner_kicks Data   *****************
                        If myJSONData.guest_corner_kicks.Trim.ToUpper <> Data_Fields(11).Trim.ToUpper Then
                            bFlag = True
                            If Not Data_Fields(11).Trim.ToUpper = "#" Then
                                bFlag3 = True
                            End If
                        End If
                        '***********************************************************
                        If bFlag Then
                            ' Data Changed

                            bDataChanged = True    'Change data flag

                            ' *********** Update available data fields *************
                            Data_Fields(11) = myJSONData.guest_corner_kicks.Trim.ToUpper    'Update the available data field
                        End If
                    Else
                        If Data_Fields(11).Trim.ToUpper <> "" Then
                            Data_Fields(11) = ""
                            bDataChanged = True
                        End If

                    End If
                End If

                '14. home_penalties Data Decoding
                bFlag = False : bFlag3 = False

                If myJSONData.home_penalties IsNot Nothing Then
                    If myJSONData.home_penalties.Trim.ToUpper <> "" Then
                        If myJSONData.home_penalties.Trim.ToUpper = UCase("255") Then
                            myJSONData.home_penalties = ""
                        End If
                        '******************* Compare home_penalties Data   *****************
                        If myJSONData.home_penalties.Trim.ToUpper <> Data_Fields(12).Trim.ToUpper Then
                            bFlag = True
                            If Not Data_Fields(12).Trim.ToUpper = "#" Then
                                bFlag3 = True
                            End If
                        End If
                        '***********************************************************
                        If bFlag Then
                            ' Data Changed

                            bDataChanged = True    'Change data flag

                            ' *********** Update available data fields *************
                            Data_Fields(12) = myJSONData.home_penalties.Trim.ToUpper    'Update the available data field
                        End If
                    Else
                        If Data_Fields(12).Trim.ToUpper <> "" Then
                            Data_Fields(12) = ""
                            bDataChanged = True
                        End If

                    End If
                End If


                '15. guest_penalties Data Decoding
                bFlag = False : bFlag3 = False

                If myJSONData.guest_penalties IsNot Nothing Then
                    If myJSONData.guest_penalties.Trim.ToUpper <> "" Then
                        If myJSONData.guest_penalties.Trim.ToUpper = UCase("255") Then
                            myJSONData.guest_penalties = ""
                        End If
                        '******************* Compare guest_penalties Data   *****************
                        If myJSONData.guest_penalties.Trim.ToUpper <> Data_Fields(13).Trim.ToUpper Then
                            bFlag = True
                            If Not Data_Fields(13).Trim.ToUpper = "#" Then
                                bFlag3 = True
                            End If
                        End If
                        '***********************************************************
                        If bFlag Then
                            ' Data Changed

                            bDataChanged = True    'Change data flag

                            ' *********** Update available data fields *************
                            Data_Fields(13) = myJSONData.guest_penalties.Trim.ToUpper    'Update the available data field
                        End If
                    Else
                        If Data_Fields(13).Trim.ToUpper <> "" Then
                            Data_Fields(13) = ""
                            bDataChanged = True
                        End If

                    End If
                End If

                ' Raised at most once per packet, after every DataEvent and any ChangeDrawSpeed
                ' from the same packet, so handlers see the final slot values.
                If bDataChanged Then    'Notify of new data ready
                    RaiseEvent DataReady(Data_Fields)
                End If

            End If
        End If
        myJSONData = Nothing
        sPacketString = Nothing
        bParseFailed = Nothing

    End Sub



End Class
