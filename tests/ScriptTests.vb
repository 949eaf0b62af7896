' Tests each job of Script through a real ListView, as a caller fills and edits it.
Public Class ScriptTests
    ''' <summary>
    ''' Display names end in a pipe, so each test row reads as "Name|Parameter", which Make splits
    ''' and Rows rebuilds in the same shape.
    ''' </summary>
    Const D As String = "Delay (Milliseconds)|", MP As String = "Mouse Position|", MS As String = "Mouse Event|"
    Const KD As String = "Key Down|", KU As String = "Key Up|"
    Private ReadOnly Log As New List(Of String)

    ''' <summary>
    ''' Builds a Script over a throwaway ListView. Each row's text before the pipe goes through
    ''' StringToEvent, and the text after it becomes the parameter.
    ''' </summary>
    Private Function Make(ParamArray Rows As String()) As Script
        Dim S As New Script(New ListView)
        For Each R As String In Rows
            Dim P As String() = R.Split("|"c)
            S.AddScriptItem(New Script.ScriptItem(Script.Convert.StringToEvent(P(0)), P(1)))
        Next
        Return S
    End Function

    ''' <summary>
    ''' Reads a script's rows back through Save rather than the ListView. Skip(1) drops the version
    ''' tag line that Save writes first, and each remaining line is decoded back into
    ''' "Name|Parameter" for comparison with the constants.
    ''' </summary>
    Private Shared Function Rows(S As Script) As String()
        Dim F As String = IO.Path.GetTempFileName()
        S.Save(F)
        Return IO.File.ReadAllLines(F).Skip(1).Select(Function(L) Script.Convert.EventToString(Script.DecryptToScriptItem(L).EventType) & "|" & Script.DecryptToScriptItem(L).EventParameter).ToArray()
    End Function

    Private Sub OnStarted(Maximum As Integer)
        Log.Add("start " & Maximum)
    End Sub
    Private Sub OnProgress(Index As Integer, Maximum As Integer)
        Log.Add(Index & "/" & Maximum)
    End Sub
    Private Sub OnEnded()
        Log.Add("end")
    End Sub
    ''' <summary>
    ''' Attaches the shared Script events only while Job runs. Finally detaches them even if Job
    ''' throws, because handlers left on the shared events would keep logging into this instance
    ''' from later Script calls.
    ''' </summary>
    Private Function Watch(Job As Action) As String
        AddHandler Script.Progress_Started, AddressOf OnStarted
        AddHandler Script.Progress, AddressOf OnProgress
        AddHandler Script.Progress_Ended, AddressOf OnEnded
        Try
            Job()
        Finally
            RemoveHandler Script.Progress_Started, AddressOf OnStarted
            RemoveHandler Script.Progress, AddressOf OnProgress
            RemoveHandler Script.Progress_Ended, AddressOf OnEnded
        End Try
        Return String.Join(" ", Log)
    End Function

    Private Shared Function WriteFile(ParamArray Lines As String()) As String
        Dim F As String = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(F, Lines)
        Return F
    End Function

    <Fact>
    Sub RemoveEvents_RemovesEveryMatchingRowAndReportsEachPosition()
        Dim S As Script = Make(D & "100", MP & "10,10", D & "200", D & "300", KD & "A")
        Dim Removed As Integer
        ' RemoveEvents reports maximum 5, one step for each of the five rows with zero-based
        ' indices, and then removes the three delays.
        Assert.Equal("start 5 0/5 1/5 2/5 3/5 4/5 end", Watch(Sub() Removed = S.RemoveEvents(Script.Events.Delay)))
        Assert.Equal(3, Removed)
        Assert.Equal({MP & "10,10", KD & "A"}, Rows(S))
    End Sub

    <Fact>
    Sub RemoveUselessEvents_KeepsOnlyPositionsLeadingToAMouseEvent()
        ' Positions 0,0 and 1,1 reach Left Down through a delay, so they stay. Position 2,2 is
        ' followed only by a delay and a key down, and 3,3 has nothing after it, so both are
        ' dropped.
        Dim S As Script = Make(MP & "0,0", MP & "1,1", D & "10", MS & "Left Down", MP & "2,2", D & "10", KD & "A", MP & "3,3")
        S.RemoveUselessEvents()
        Assert.Equal({MP & "0,0", MP & "1,1", D & "10", MS & "Left Down", D & "10", KD & "A"}, Rows(S))
    End Sub

    <Fact>
    Sub ReduceIncreaseSpeed_ScalesAndTruncatesDelays()
        Dim S As Script = Make(D & "400", KD & "A", D & "333")
        ' A 25 percent reduction turns 400 into 300 and 333 into 249.75, which truncates to 249.
        ' Two delay rows change. Increasing by 100 percent then doubles 300 and 249 to 600 and
        ' 498.
        Assert.Equal(2, S.ReduceIncreaseSpeed(True, 25))
        Assert.Equal({D & "300", KD & "A", D & "249"}, Rows(S))
        S.ReduceIncreaseSpeed(False, 100)
        Assert.Equal({D & "600", KD & "A", D & "498"}, Rows(S))
    End Sub

    <Fact>
    Sub MergeWithAScript_InsertsInFileOrderOrAppends()
        ' A tagged file holding a key down and a key up for X. The merge with index 1 places them
        ' between the existing rows in file order, and the merge without an index appends them as
        ' rows 4 and 5.
        Dim F As String = WriteFile(Script.VersionTag, "3" & vbTab & "X", "4" & vbTab & "X")
        Dim S As Script = Make(KD & "A", KU & "A")
        S.MergeWithAScript(F, 1)
        Assert.Equal({KD & "A", KD & "X", KU & "X", KU & "A"}, Rows(S))
        S.MergeWithAScript(F)
        Assert.Equal({KD & "X", KU & "X"}, Rows(S).Skip(4).ToArray())
    End Sub

    <Fact>
    Sub CombineDelays_FoldsEachRunIntoItsFirstRow()
        ' Each run folds into its first row: 100+50+20 gives 170, and 5+5 gives 10, so three rows
        ' are removed.
        Dim S As Script = Make(D & "100", D & "50", D & "20", KD & "A", D & "5", D & "5")
        Assert.Equal(3, S.CombineDelays())
        Assert.Equal({D & "170", KD & "A", D & "10"}, Rows(S))
    End Sub

    <Fact>
    Sub ReplaceEventsParameter_SetsEveryRowOfThatEvent()
        Dim S As Script = Make(KD & "A", D & "1", KD & "B")
        Assert.Equal(2, S.ReplaceEventsParameter(Script.Events.KeyDown, "C"))
        Assert.Equal({KD & "C", D & "1", KD & "C"}, Rows(S))
    End Sub

    <Fact>
    Sub AddDelayAfterEachEvent_PutsDelaysBetweenRowsOnly()
        Dim S As Script = Make(KD & "A", KD & "B", KD & "C")
        ' N rows get N-1 delays, so a single row gets none.
        Assert.Equal(2, S.AddDelayAfterEachEvent(7))
        Assert.Equal({KD & "A", D & "7", KD & "B", D & "7", KD & "C"}, Rows(S))
        Assert.Equal(0, Make(KD & "A").AddDelayAfterEachEvent(7))
    End Sub

    ''' <summary>
    ''' Key A and Left Down are never released. Key B and the right button are already paired, so
    ''' they need nothing.
    ''' </summary>
    Private ReadOnly OpenRows As String() = {KD & "A", MS & "Left Down", D & "10", KD & "B", KU & "B", MS & "Right Down", MS & "Right Up"}

    <Fact>
    Sub CloseOpenEvents_InsertsEachMissingUpAfterItsDown()
        Dim S As Script = Make(OpenRows)
        Assert.Equal(2, S.CloseOpenEvents())
        Assert.Equal({KD & "A", KU & "A", MS & "Left Down", MS & "Left Up", D & "10", KD & "B", KU & "B", MS & "Right Down", MS & "Right Up"}, Rows(S))
    End Sub

    <Fact>
    Sub CloseOpenEvents_OnlyLimitsToOneKind()
        Dim S As Script = Make(OpenRows)
        ' Limiting the job to KeyDown closes only A. Limiting it to MouseEvent closes only Left
        ' Down, whose Left Up lands right after it at index 2.
        Assert.Equal(1, S.CloseOpenEvents(Script.Events.KeyDown))
        Assert.Equal(KU & "A", Rows(S)(1))
        S = Make(OpenRows)
        Assert.Equal(1, S.CloseOpenEvents(Script.Events.MouseEvent))
        Assert.Equal({MS & "Left Down", MS & "Left Up"}, Rows(S).Skip(1).Take(2).ToArray())
    End Sub

    <Fact>
    Sub RequiresUpdate_AndUpdate_UpgradeAnUntaggedFile()
        ' An untagged file needs an update, and so does a missing one. Update writes the tag and
        ' puts a 10 ms delay line between neighbouring rows, but not after the last row.
        Dim F As String = WriteFile("3" & vbTab & "A", "4" & vbTab & "A", "3" & vbTab & "B")
        Assert.True(Script.RequiresUpdate(F))
        Assert.True(Script.RequiresUpdate(F & ".missing"))
        Script.Update(F)
        Assert.False(Script.RequiresUpdate(F))
        Assert.Equal({Script.VersionTag, "3" & vbTab & "A", "5" & vbTab & "10", "4" & vbTab & "A", "5" & vbTab & "10", "3" & vbTab & "B"}, IO.File.ReadAllLines(F))
    End Sub

    <Fact>
    Sub SharedFileRoutines_SaveReadAndCount()
        Dim F As String = IO.Path.GetTempFileName()
        Dim Items As New List(Of Script.ScriptItem) From {New Script.ScriptItem(Script.Events.StartProcess, "a.exe"), New Script.ScriptItem(Script.Events.Delay, "5")}
        ' Saving two items reports one-based steps 1/2 and 2/2, unlike the zero-based indices of
        ' RemoveEvents.
        Assert.Equal("start 2 1/2 2/2 end", Watch(Sub() Script.SaveScriptItems(Items, F)))
        ' The count includes the tag line, so two items give 3. A missing file gives 0 for the
        ' count and Nothing for the items.
        Assert.Equal(3, Script.GetScriptItemsCount(F))
        Assert.Equal(Items, Script.GetScriptItems(F))
        Assert.Equal(0, Script.GetScriptItemsCount(F & ".missing"))
        Assert.Null(Script.GetScriptItems(F & ".missing"))
    End Sub

    <Fact>
    Sub RowEditing_AddInsertRemoveCountClearAndName()
        Dim S As Script = Make(KD & "A")
        S.InsertScriptItem(0, New Script.ScriptItem(Script.Events.KeyUp, "B"))
        S.AddScriptItem(New Script.ScriptItem(Script.Events.Delay, "3"))
        S.RemoveScriptItem(1)
        Assert.Equal(2, S.ScriptItemsCount())
        Assert.Equal({KU & "B", D & "3"}, Rows(S))
        ' Name drops both the directory and the extension of Location, and Clear resets Location
        ' to Nothing.
        S.Location = IO.Path.Combine("dir", "macro.mrp")
        Assert.Equal("macro", S.Name)
        S.Clear()
        Assert.Equal(0, S.ScriptItemsCount())
        Assert.Null(S.Location)
    End Sub

    <Fact>
    Sub SaveLoad_RoundTripsThroughTheTaggedFormat()
        Dim F As String = IO.Path.GetTempFileName()
        Dim S As Script = Make(MP & "10,20", MS & "Left Down", D & "15", KD & "Enter")
        S.Save(F)
        ' Line format is the tag, then the event number, a tab and the parameter. Here 1 is Mouse
        ' Position, 2 is Mouse Event, 5 is Delay and 3 is Key Down.
        Assert.Equal({Script.VersionTag, "1" & vbTab & "10,20", "2" & vbTab & "Left Down", "5" & vbTab & "15", "3" & vbTab & "Enter"}, IO.File.ReadAllLines(F))
        ' T starts with an unrelated row to show that Load replaces rows rather than adding to
        ' them.
        Dim T As Script = Make(KD & "old")
        T.Load(F)
        Assert.Equal({MP & "10,20", MS & "Left Down", D & "15", KD & "Enter"}, Rows(T))
        Assert.Throws(Of IO.FileNotFoundException)(Sub() T.Load(F & ".missing"))
        ' An empty script saves only the tag line, which loads back as zero rows.
        Make().Save(F)
        T.Load(F)
        Assert.Equal(0, T.ScriptItemsCount())
    End Sub

    <Fact>
    Sub EncryptDecrypt_UseNumberTabParameter()
        Assert.Equal("5" & vbTab & "100", Script.EncryptScriptItem(New Script.ScriptItem(Script.Events.Delay, "100")))
        ' Fields after the second tab are ignored, and 6 decodes to StartProcess.
        Dim Item As Script.ScriptItem = Script.DecryptToScriptItem("6" & vbTab & "notepad" & vbTab & "extra")
        Assert.Equal(Script.Events.StartProcess, Item.EventType)
        Assert.Equal("notepad", Item.EventParameter)
    End Sub

    <Fact>
    Sub Convert_MapsDisplayNamesBothWays()
        For Each E As Script.Events In [Enum].GetValues(GetType(Script.Events))
            Assert.Equal(E, Script.Convert.StringToEvent(Script.Convert.EventToString(E)))
        Next
        For Each M As Script.MouseEvents In [Enum].GetValues(GetType(Script.MouseEvents))
            Assert.Equal(M, Script.Convert.StringToMouseEvent(Script.Convert.MouseEventToString(M)))
        Next
        ' An unknown display name maps to the enum value 0 instead of throwing.
        Assert.Equal(0, CInt(Script.Convert.StringToEvent("Nothing like it")))
        Assert.Equal(0, CInt(Script.Convert.StringToMouseEvent("Nothing like it")))
    End Sub

    <Fact>
    Sub Progress_IsRaisedByLoadAndBulkEdits()
        Dim F As String = WriteFile(Script.VersionTag, "3" & vbTab & "A", "5" & vbTab & "10")
        Dim S As Script = Make()
        ' Loading a tag plus two rows reports maximum 3 and steps from 2 onward. Log is cleared
        ' next because both Watch calls share it.
        Assert.Equal("start 3 2/3 3/3 end", Watch(Sub() S.Load(F)))
        Log.Clear()
        Assert.Equal("start 3 1/3 end", Watch(Sub() S.AddDelayAfterEachEvent(1)))
    End Sub
End Class
