''' <summary>
''' Drives clsConsole as a host does: each byte of a stream goes to PassByte, and what comes back
''' is read from the events. Packets are written with ' for " to keep them readable.
''' </summary>
Public Class clsConsoleTests
    Private WithEvents myConsole As New clsConsole
    Private myReady As New List(Of String())        'A copy of Data_Fields at each DataReady
    Private myEvents As New List(Of String)
    Private myDrawSpeeds As New List(Of Boolean)

    Private Sub Feed(sStream As String)
        For Each bPass As Byte In Encoding.ASCII.GetBytes(sStream.Replace("'", """"))
            myConsole.PassByte(bPass)
        Next
    End Sub

    Private Sub myConsole_DataReady(Data_Fields() As String) Handles myConsole.DataReady
        myReady.Add(CType(Data_Fields.Clone, String()))
    End Sub

    Private Sub myConsole_DataEvent(EventDescription As String) Handles myConsole.DataEvent
        ' A host picks the events it acts on from AvailableDataEvents, so every raised name must be there
        Assert.Contains(EventDescription, myConsole.AvailableDataEvents)
        myEvents.Add(EventDescription)
    End Sub

    Private Sub myConsole_ChangeDrawSpeed(HighSpeed As Boolean) Handles myConsole.ChangeDrawSpeed
        myDrawSpeeds.Add(HighSpeed)
    End Sub

    <Fact>
    Public Sub DataReady_GivesLabelledFieldsAndKeepsTheFieldRules()
        Feed("noise}{x" & vbCrLf & "{'period':1,'home_score':2,'guest_score':3,'minutes':12,'seconds':5,'tenths':0," &
             "'home_shots':4,'guest_shots':5,'home_saves':6,'guest_saves':7,'horn':0,'time_flag':'ON'," &
             "'home_corner_kicks':8,'guest_corner_kicks':9,'home_penalties':10,'guest_penalties':11}" & vbCrLf)
        Assert.Single(myReady)
        Assert.Equal(myConsole.AvailableDataFields.Length, myReady(0).Length)
        Assert.Equal({"1", "2", "3", "12:05", "4", "5", "6", "7", "0", "ON", "8", "9", "10", "11"}, myReady(0))

        ' "255" blanks a field, "" clears shots, saves, horn, corner kicks and penalties, a missing key keeps its value
        Feed("{'period':255,'home_score':'','guest_score':255,'minutes':12,'seconds':5,'time_flag':'ON'," &
             "'home_shots':'','guest_shots':255,'home_saves':'','horn':'','home_corner_kicks':'','home_penalties':''}")
        Assert.Equal(2, myReady.Count)
        Assert.Equal({"", "2", "", "12:05", "", "", "", "7", "", "ON", "", "9", "", "11"}, myReady(1))

        ' A packet that changes nothing raises no DataReady
        Feed("{'period':255,'minutes':12,'seconds':5,'time_flag':'ON','horn':''}")
        Assert.Equal(2, myReady.Count)
        Assert.Empty(myEvents)
    End Sub

    <Fact>
    Public Sub GameClock_SwitchesBetweenMinutesAndTenthsWithDrawSpeed()
        Feed("{'minutes':12,'seconds':5,'tenths':0}")
        Assert.Equal("12:05", myConsole.Data_Fields(3))
        Assert.Empty(myDrawSpeeds)

        Feed("{'minutes':0,'seconds':7,'tenths':3}")
        Assert.Equal("07.3", myConsole.Data_Fields(3))
        Feed("{'minutes':0,'seconds':7,'tenths':2}")
        Assert.Equal({True}, myDrawSpeeds)

        Feed("{'minutes':1,'seconds':0,'tenths':0}")
        Assert.Equal("1:00", myConsole.Data_Fields(3))
        Assert.Equal({True, False}, myDrawSpeeds)
    End Sub

    <Fact>
    Public Sub Goals_OnlyOnARiseOfOne()
        Feed("{'home_score':0,'guest_score':0}")
        Feed("{'home_score':1,'guest_score':0}")
        Feed("{'home_score':1,'guest_score':1}")
        Feed("{'home_score':3,'guest_score':1}")
        Assert.Equal({"HomeGoal_LORDARIOSoccer", "GuestGoal_LORDARIOSoccer"}, myEvents)
        Assert.Equal("3", myConsole.Data_Fields(1))
    End Sub

    <Fact>
    Public Sub Periods_RaiseOddEvenThenTheNumberedEvent()
        ' The first period after "#" raises nothing
        Feed("{'period':1}")
        Assert.Empty(myEvents)

        Feed("{'period':2}{'period':3}")
        Assert.Equal({"EvenPeriod_LORDARIOSoccer", "2ndPeriodStarted_LORDARIOSoccer",
                      "OddPeriod_LORDARIOSoccer", "3rdPeriodStarted_LORDARIOSoccer"}, myEvents)

        ' Above 9 only the odd/even event is raised
        myEvents.Clear()
        Feed("{'period':10}")
        Assert.Equal({"EvenPeriod_LORDARIOSoccer"}, myEvents)
    End Sub

    <Fact>
    Public Sub HornAndClock_RaiseOnTheirTransitions()
        ' The first values after "#" raise nothing
        Feed("{'horn':1,'time_flag':'ON'}")
        Feed("{'horn':0,'time_flag':255}")
        Assert.Equal("OFF", myConsole.Data_Fields(9))
        Feed("{'horn':1,'time_flag':'ON'}")
        Assert.Equal({"ClockOff_LORDARIOSoccer", "HornOn_LORDARIOSoccer", "ClockOn_LORDARIOSoccer"}, myEvents)
    End Sub

    <Fact>
    Public Sub BadPackets_ChangeNothing()
        Feed("{'home_score':0,'minutes':5,'seconds':0}")
        Dim sBefore() As String = CType(myConsole.Data_Fields.Clone, String())

        Feed("{'home_score':1,'minutes':}")
        Feed("{}")
        Assert.Single(myReady)
        Assert.Equal(sBefore, myConsole.Data_Fields)

        ' A '{' inside a packet throws away what came before it
        Feed("{'home_score':7,{'home_score':1,'minutes':5,'seconds':0}")
        Assert.Equal("1", myConsole.Data_Fields(1))
        Assert.Equal({"HomeGoal_LORDARIOSoccer"}, myEvents)
    End Sub
End Class
