' Every test shares one in-memory bus and My.Settings, so none runs in parallel.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Checks the house library against the in-memory demo bus. Each test opens a new house connection
''' and a raw bus connection whose handler logs every telegram's address. Dispose closes both so the
''' shared connection list keeps no stale listeners. Tests either drive house methods and read the
''' stored bytes back with bus.read, or write to the bus directly and inspect the house's event
''' queue.
''' </summary>
Public Class KNX_connectionTests
    Implements IDisposable

    Private ReadOnly house As New MyHouse.MyHouse.KNX_connection
    Private ReadOnly bus As New KNX_gateway.KNX_connection
    Private ReadOnly status As String
    Private ReadOnly telegrams As New List(Of String)

    Public Sub New()
        status = house.open()
        bus.open("tests", "bus", "none", False)
        ' Only the group address is kept, which is enough to tell whether a command sent anything.
        AddHandler bus.KNX_event, Sub(address, data) telegrams.Add(address)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        house.close()
        bus.close()
    End Sub

    <Fact>
    Public Sub ConnectRunsInDemoModeAndCloseLeavesTheBus()
        Assert.Contains("Demo", status)
        Assert.True(house.getDemo())
        house.close()
        ' With bit True the text "1" goes out as byte 1; the house was closed just before, so it
        ' no longer receives bus events.
        bus.write("15/7/1", "1", True)
        Assert.False(house.newEvents())
    End Sub

    <Fact>
    Public Sub FunctionSettingsSurviveSaveSettingsIntoAFreshConnection()
        Assert.Equal("True;Outlet 2;15/7/2;15/7/2;", CStr(house.getFunkSetting("F5")))
        Assert.Equal("|x|", CStr(house.getFunkSetting("X9")))
        Try
            house.saveFunkSetting("F5", False, "Lamp", "1/2/3", "1/2/4", "")
            house.saveSettings()
            Dim fresh As New MyHouse.MyHouse.KNX_connection
            fresh.open()
            Assert.Equal("False;Lamp;1/2/3;1/2/4;", CStr(fresh.getFunkSetting("F5")))
            fresh.close()
        Finally
            ' Saved settings outlast this test, so the defaults are written back even when an
            ' assertion fails.
            house.saveFunkSetting("F5", True, "Outlet 2", "15/7/2", "15/7/2", "")
            house.saveSettings()
        End Try
    End Sub

    <Fact>
    Public Sub ReadGivesTheConvertedValueOnTheBus()
        house.toggle("F4")
        Assert.Equal("1", house.read("F4"))
        house.volUp()
        Assert.Equal("10", house.read("A3"))
        Assert.Equal("-", house.read("A6"))
        Assert.Equal("-", house.read("X9"))
    End Sub

    <Fact>
    Public Sub SendSceneWritesTheSceneNumberOneLower()
        house.sendScene("F2")
        ' bus.read throws a time-out for an address never written, so this also proves a telegram
        ' went out.
        Assert.Equal(New Byte() {1}, bus.read("15/7/6"))
    End Sub

    <Fact>
    Public Sub SendAllOffWritesZeroOnF0()
        house.sendAllOff()
        Assert.Equal(New Byte() {0}, bus.read("15/7/0"))
    End Sub

    <Fact>
    Public Sub ToggleFlipsAnOutletAndRefusesOtherCodes()
        Assert.Equal("1", house.toggle("F4"))
        Assert.Equal(New Byte() {1}, bus.read("15/7/1"))
        Assert.Equal("0", house.toggle("F4"))
        Assert.Equal(New Byte() {0}, bus.read("15/7/1"))
        Assert.Equal("-", house.toggle("F1"))
    End Sub

    <Fact>
    Public Sub SendMusicWritesPlayAndSkipButNotAnUnknownCommand()
        house.sendMusic("play")
        Assert.Equal(New Byte() {1}, bus.read("15/7/10"))
        house.sendMusic("PREV")
        Assert.Equal(New Byte() {0}, bus.read("15/7/11"))
        ' Clearing drops earlier telegrams, leaving only what PAUSE sends.
        telegrams.Clear()
        house.sendMusic("PAUSE")
        Assert.Empty(telegrams)
    End Sub

    <Fact>
    Public Sub VolumeStepsByTenBetweenZeroAndHundred()
        Assert.Equal("0", house.volDown())
        Assert.Equal("10", house.volUp())
        ' DPT 5.001 encodes 10 % as 10 × 255 / 100 = 25.5, rounded away from zero to 26.
        Assert.Equal(New Byte() {26}, bus.read("15/7/12"))
        For i As Integer = 1 To 10
            house.volUp()
        Next
        ' Ten steps from 10 already reach the 100 cap, so one more stays at 100, encoded as 255.
        Assert.Equal("100", house.volUp())
        Assert.Equal(New Byte() {255}, bus.read("15/7/12"))
    End Sub

    <Fact>
    Public Sub BusEventsOnAResponseAddressAreQueued()
        Assert.Equal("-", house.getNextEvent())
        ' Bit False sends the ASCII bytes unchanged.
        bus.write("15/7/21", System.Text.Encoding.ASCII.GetBytes("Abba"), False)
        Assert.True(house.newEvents())
        Assert.Equal("A4|Abba", house.getNextEvent())
        Assert.False(house.newEvents())
    End Sub

End Class
