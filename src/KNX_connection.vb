' Exposes a KNX bus gateway to COM clients as a fixed set of fourteen function codes, each holding
' its own name, write address, response address, enable flag and scene value. open must run first:
' it creates the event queues, the gateway and the DPT converter, and loads the per-function
' settings once. Commands such as read, toggle, sendScene, sendMusic and the volume calls look up
' a code's slot and write or read its address through the gateway. Bus events whose address
' matches a response address are converted and queued for clients to poll with newEvents and
' getNextEvent.
Imports System
Imports System.Collections
Imports System.Runtime.InteropServices
Imports DPT_info.DPT_info

<ComClass()> _
Public Class KNX_connection

    ''' <summary>
    ''' WithEvents lets eventHandler receive the gateway's KNX_event.
    ''' </summary>
    Private WithEvents knx As KNX_gateway.KNX_connection
    Private convert As DPT_conversion
    Private produkt As String = "mhvk10"
    Private prodFam As String = "My House Vista"

    ''' <summary>
    ''' queA holds function codes and queD their converted values; they are always enqueued and
    ''' dequeued together, so the two stay paired.
    ''' </summary>
    Private queA As Queue
    Private queD As Queue

    ''' <summary>
    ''' Slot positions carry meaning elsewhere: 0 is all-off, 1 to 3 are scenes, 4 to 7 are toggles,
    ''' 8 and 9 are music and 10 is volume. Every parallel array below uses the same index.
    ''' </summary>
    Private arrFunk() As String = New String(13) {"F0", "F1", "F2", "F3", _
                                                    "F4", "F5", "F6", "F7", _
                                                    "A1", "A2", "A3", "A4", "A5", "A6"}
    Private arrName() As String = New String(13) {"", "", "", "", "", "", "", "", "", "", "", "", "", ""}
    Private arrAdress() As String = New String(13) {"", "", "", "", "", "", "", "", "", "", "", "", "", ""}
    Private arrResponse() As String = New String(13) {"", "", "", "", "", "", "", "", "", "", "", "", "", ""}
    ''' <summary>
    ''' Declared as String, so the Boolean initial values and later assignments are stored as "True"
    ''' or "False".
    ''' </summary>
    Private arrEnable() As String = New String(13) {False, False, False, False, False, False, False, False, False, False, False, False, False, False}
    Private arrSceneValue() As String = New String(13) {"", "", "", "", "", "", "", "", "", "", "", "", "", ""}
    ''' <summary>
    ''' F4 to F7 and A3 start at "0", so the first toggle sends "1" and volume steps start from
    ''' zero.
    ''' </summary>
    Private arrStat() As String = New String(13) {"", "", "", "", "0", "0", "0", "0", "", "", "0", "", "", ""}

    ''' <summary>
    ''' Stops saveSettings from overwriting stored settings with blanks before they are loaded, and
    ''' lets open load them only once.
    ''' </summary>
    Private settingRead As Boolean = False

    ''' <summary>
    ''' Returns the gateway's own status string, or a distinct error code for whichever setup stage
    ''' threw.
    ''' </summary>
    <ComVisible(True)> Public Function open() As String
        Try
            queA = New Queue
            queD = New Queue
        Catch ex As Exception
            Return "Error 1001"
        End Try

        Try
            knx = New KNX_gateway.KNX_connection
            convert = New DPT_info.DPT_info.DPT_conversion
        Catch ex As Exception
            Return "Error 1002"
        End Try
        Try
            Dim st As String = ""
            st = knx.open("softDesk", prodFam, produkt, False)

            ' Loading only on the first open keeps unsaved saveFunkSetting changes across a close
            ' and reopen.
            If settingRead = False Then
                readSettings()
            End If

            Return st
        Catch ex As Exception
            Return "Error 1003"
        End Try
    End Function

    <ComVisible(True)> Public Function getDemo() As Boolean
        Return knx.getDemo()
    End Function

    <ComVisible(True)> Public Sub close()
        ' If open never created the gateway, the null reference is caught here as well.
        Try
            knx.close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each setting is one semicolon-separated string whose position i belongs to slot i, so every
    ''' setting needs at least fourteen entries or the copy loop throws.
    ''' </summary>
    <ComVisible(True)> Public Sub readSettings()
        Dim arrNameTmp(), arrAdressTmp(), arrResponseTmp(), arrEnableTmp(), arrSceneTmp() As String

        arrNameTmp = My.Settings.Name.Split(";")
        arrAdressTmp = My.Settings.Adress.Split(";")
        arrResponseTmp = My.Settings.Response.Split(";")
        arrEnableTmp = My.Settings.Enable.Split(";")
        arrSceneTmp = My.Settings.SceneValue.Split(";")

        For i As Integer = 0 To arrFunk.Length - 1
            arrName(i) = arrNameTmp(i)
            arrAdress(i) = arrAdressTmp(i)
            arrResponse(i) = arrResponseTmp(i)
            ' Only the exact text "True" enables a slot.
            If arrEnableTmp(i) = "True" Then
                arrEnable(i) = True
            Else
                arrEnable(i) = False
            End If
            arrSceneValue(i) = arrSceneTmp(i)
        Next
        settingRead = True
    End Sub

    ''' <summary>
    ''' Returns "enable;name;address;response;scene" for a known code, or "|x|" for an unknown one.
    ''' </summary>
    <ComVisible(True)> Public Function getFunkSetting(ByVal funk As String) As Object
        For i As Integer = 0 To arrFunk.Length - 1
            If funk = arrFunk(i) Then
                Return arrEnable(i) + ";" + arrName(i) + ";" + arrAdress(i) + ";" + arrResponse(i) + ";" + arrSceneValue(i)
            End If
        Next
        Return "|x|"
    End Function

    ''' <summary>
    ''' Changes memory only; saveSettings must be called to persist. An unknown code changes
    ''' nothing.
    ''' </summary>
    <ComVisible(True)> Public Sub saveFunkSetting(ByVal funk As String, ByVal enable As Boolean, ByVal name As String, ByVal address As String, ByVal response As String, ByVal sceneValue As String)
        For i As Integer = 0 To arrFunk.Length - 1
            If arrFunk(i) = funk Then
                arrEnable(i) = enable
                arrName(i) = name
                arrAdress(i) = address
                arrResponse(i) = response
                arrSceneValue(i) = sceneValue
            End If
        Next
    End Sub

    ''' <summary>
    ''' Joins each array with ";" in slot order, which is the layout readSettings splits, so
    ''' fourteen entries give thirteen separators.
    ''' </summary>
    <ComVisible(True)> Public Sub saveSettings()
        If settingRead = True Then
            Dim arrAdressTmp, arrResponseTmp, arrEnableTmp, arrNameTmp, arrSceneTmp As String
            arrEnableTmp = arrEnable(0)
            arrNameTmp = arrName(0)
            arrAdressTmp = arrAdress(0)
            arrResponseTmp = arrResponse(0)
            arrSceneTmp = arrSceneValue(0)
            For i As Integer = 1 To arrFunk.Length - 1
                arrEnableTmp += ";" + arrEnable(i)
                arrNameTmp += ";" + arrName(i)
                arrAdressTmp += ";" + arrAdress(i)
                arrResponseTmp += ";" + arrResponse(i)
                arrSceneTmp += ";" + arrSceneValue(i)
            Next

            My.Settings.Enable = arrEnableTmp
            My.Settings.Name = arrNameTmp
            My.Settings.Adress = arrAdressTmp
            My.Settings.Response = arrResponseTmp
            My.Settings.SceneValue = arrSceneTmp
            My.Settings.Save()
        End If
    End Sub

    <ComVisible(True)> Public Function read(ByVal funk As String) As String
        Dim retur As String = "-"
        Dim adress As String
        Dim funkNr As Integer

        funkNr = getFunkNr(funk)

        ' Every function is read from the bus, and a value read is cached in arrStat so toggle can
        ' flip from the last known state. A failed read gives "-" and leaves the cache alone.
        If funkNr >= 0 And funkNr < arrFunk.Length Then
            adress = arrAdress(funkNr)
            Try
                ' Codes that konvertera has no type for come back as "-", which is then cached
                ' too.
                retur = konvertera(knx.read(adress), funk)
                arrStat(funkNr) = retur

            Catch ex As Exception
                retur = "-"
            End Try
        End If
        Return (retur)
    End Function

    <ComVisible(True)> Public Sub sendScene(ByVal funk As String)
        Dim funkNr As Integer
        funkNr = getFunkNr(funk)
        If funkNr >= 1 And funkNr <= 3 Then
            ' The stored scene value is sent one lower, so a setting of "2" goes out as 1 (DPT
            ' 17.001, scene number). Only F1 to F3 send scenes.
            knx.write(arrAdress(funkNr), convert.toDPT("17.001", CDbl(arrSceneValue(funkNr)) - 1), False)
        End If
    End Sub

    ''' <summary>
    ''' The all-off command goes to F0's address.
    ''' </summary>
    <ComVisible(True)> Public Sub sendAllOff()
        knx.write(arrAdress(0), "0", True)
    End Sub

    ''' <summary>
    ''' Only F4 to F7 can be toggled. Any cached state other than "0", including "-", toggles to
    ''' "0". The cache is set from the value sent, not read back.
    ''' </summary>
    <ComVisible(True)> Public Function toggle(ByVal funk As String) As String
        Dim toggleTo As String
        Dim funkNr As Integer
        funkNr = getFunkNr(funk)
        If funkNr >= 4 And funkNr <= 7 Then
            If arrStat(funkNr) = "0" Then
                toggleTo = "1"
            Else
                toggleTo = "0"
            End If
            knx.write(arrAdress(funkNr), toggleTo, True)
            arrStat(funkNr) = toggleTo
            Return (toggleTo)

        Else
            Return ("-")

        End If

    End Function

    ''' <summary>
    ''' PLAY and STOP share A1's address as 1 and 0, and NEXT and PREV share A2's address the same
    ''' way. Matching ignores case, and any other text sends nothing.
    ''' </summary>
    <ComVisible(True)> Public Sub sendMusic(ByVal funk As String)
        Dim funkNr As Integer = -1
        Dim value As String = "-"
        Select Case UCase(funk)
            Case "PLAY"
                funkNr = 8
                value = "1"
            Case "STOP"
                funkNr = 8
                value = "0"
            Case "NEXT"
                funkNr = 9
                value = "1"
            Case "PREV"
                funkNr = 9
                value = "0"
        End Select


        If value <> "-" And funkNr <> -1 Then
            knx.write(arrAdress(funkNr), value, True)
        End If
    End Sub

    ''' <summary>
    ''' Returns the volume cached after the step, not a value read from the bus.
    ''' </summary>
    <ComVisible(True)> Public Function volUp() As String
        sendVol(+10)
        Return arrStat(10)
    End Function

    <ComVisible(True)> Public Function volDown() As String
        sendVol(-10)
        Return arrStat(10)
    End Function

    Private Sub sendVol(ByVal delta As Integer)
        ' The cached string converts implicitly to Integer. From 95, +10 gives 105, which is
        ' clamped to 100; from 5, -10 gives -5, which is clamped to 0.
        Dim target As Integer = arrStat(10) + delta
        If target > 100 Then
            target = 100
        ElseIf target < 0 Then
            target = 0
        End If
        knx.write(arrAdress(10), convert.toDPT("5.001", target), False)
        arrStat(10) = target
    End Sub

#Region "Eventhandling"
    ''' <summary>
    ''' Incoming addresses are matched against response addresses, not write addresses. Unmatched
    ''' addresses are dropped, and a matched slot without a DPT mapping queues "-".
    ''' </summary>
    Private Sub eventHandler(ByVal adr As String, ByVal data As Object) Handles knx.KNX_event
        Dim funk As String = ""
        funk = getFunk(adr)
        If funk <> "-" Then
            queA.Enqueue(funk)
            queD.Enqueue(konvertera(data, funk))
        End If
    End Sub

    <ComVisible(True)> Public Function newEvents() As Boolean
        If queA.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns events as "code|value", for example "F5|1", or "-" when the queue is empty.
    ''' </summary>
    <ComVisible(True)> Public Function getNextEvent() As String
        If queA.Count > 0 Then
            Return queA.Dequeue & "|" & queD.Dequeue
        Else
            Return "-"
        End If

    End Function

#End Region

#Region "Translations"

    ''' <summary>
    ''' F4 to F7 are decoded as DPT 1.001, A3 as 5.001 and A4 to A6 as 16.000. Every other code
    ''' yields "-".
    ''' </summary>
    Private Function konvertera(ByVal data As Object, ByVal funk As String) As String
        Select Case funk
            Case "F4"
                Return convert.fromDPT("1.001", data)
            Case "F5"
                Return convert.fromDPT("1.001", data)
            Case "F6"
                Return convert.fromDPT("1.001", data)
            Case "F7"
                Return convert.fromDPT("1.001", data)
            Case "A3" ' Volume
                Return convert.fromDPT("5.001", data, False)
            Case "A4" ' Artist
                Return convert.fromDPT("16.000", data)
            Case "A5"
                Return convert.fromDPT("16.000", data)
            Case "A6"
                Return convert.fromDPT("16.000", data)
            Case Else
                Return ("-")
        End Select

    End Function

    Private Function getFunk(ByVal address As String) As String
        Dim retur As String = "-"
        ' The loop does not stop at a match, so if two slots share a response address, the later
        ' slot's code is returned.
        For i As Integer = 0 To arrFunk.Length - 1
            If address = arrResponse(i) Then
                retur = arrFunk(i)
            End If
        Next
        Return retur
    End Function

    ''' <summary>
    ''' The code's index in arrFunk, so "F4" returns 4 and "A3" 10; an unknown code returns -1.
    ''' </summary>
    Private Function getFunkNr(ByVal funk As String) As Integer
        Return Array.IndexOf(arrFunk, funk)
    End Function

#End Region

End Class
