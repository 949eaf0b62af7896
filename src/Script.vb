' Keeps script steps as rows of a ListView and edits them in place; each row holds the event name
' as its text and the parameter in the second column. Script files start with a version tag line,
' followed by one tab-separated line per step holding the numeric event type and the parameter.
' Load and GetScriptItems read that format, while Save and SaveScriptItems write it, and Convert
' maps between rows, ScriptItem values and display names. The file routines and several bulk edits
' raise the shared Progress_Started, Progress and Progress_Ended events in that order, so a
' listener receives these events from every instance and from the shared methods.
Imports System.Threading
Public Class Script
    ''' <summary>
    ''' These events are Shared, so a handler attached once receives progress from every Script
    ''' instance and from the shared file methods alike.
    ''' </summary>
    Public Shared Event Progress_Started(ByVal Maximum As Integer)
    Public Shared Event Progress(ByVal ScriptItem_Index As Integer, ByVal Maximum As Integer)
    Public Shared Event Progress_Ended()
    ''' <summary>
    ''' Save and SaveScriptItems write this as the first line. Load and GetScriptItems skip a first
    ''' line only when it equals this text exactly, while RequiresUpdate only checks that the first
    ''' line contains it.
    ''' </summary>
    Public Const VersionTag As String = "**Script version 2.0.2.0**"
    Dim ListView As ListView
    Dim Context As SynchronizationContext
    Public Location As String
    ''' <summary>
    ''' Every edit reads and writes the rows of this ListView directly, so the script has no
    ''' separate copy of its steps.
    ''' </summary>
    Sub New(ByRef ListViewObject As ListView)
        ListView = ListViewObject
        Context = SynchronizationContext.Current
    End Sub
    ''' <summary>
    ''' The numeric values are what EncryptScriptItem writes to files, so renumbering a member would
    ''' change how saved scripts are read back.
    ''' </summary>
    Enum Events
        MousePosition = 1
        MouseEvent
        KeyDown
        KeyUp
        Delay
        StartProcess
    End Enum
    ''' <summary>
    ''' Each Up value is its Down value plus one (1/2, 3/4, 5/6), and CloseOpenEvents depends on
    ''' that to pair them.
    ''' </summary>
    Enum MouseEvents
        LeftDown = 1
        LeftUp
        RightDown
        RightUp
        ScrollDown
        ScrollUp
    End Enum
    ''' <summary>
    ''' Removes every row whose text matches the display name of e and returns how many were
    ''' removed. Progress reports the zero-based position reached, out of the count taken before any
    ''' removal.
    ''' </summary>
    Function RemoveEvents(ByVal e As Events) As Integer
        Dim Index As Integer = -1
        Dim Removed As Integer = 0
        Dim EventsCount As Integer = ListView.Items.Count
        'Event Progress_Started
        RaiseEvent Progress_Started(EventsCount)
        ' Walks a copy of the rows, since removing from the live collection would skip the next row.
        For Each Item As ListViewItem In New ArrayList(ListView.Items)
            Index += 1
            If Item.Text = Convert.EventToString(e) Then
                Item.Remove()
                Removed += 1
            End If
            RaiseEvent Progress(Index, EventsCount)
        Next
        'Event Progress_Ended
        RaiseEvent Progress_Ended()
        Return Removed
    End Function
    ''' <summary>
    ''' Starting from the second row, removes each Mouse Position row unless the first row after it
    ''' that is not a Delay is a Mouse Event. For example, Mouse Position, Delay, Mouse Event keeps
    ''' the position, while Mouse Position, Delay, Key Down drops it.
    ''' </summary>
    Sub RemoveUselessEvents()
        Dim Index As Integer = 0
        Dim IsRemoving As Boolean = False
        Dim NextIndex As Integer = 0
        While Index < ListView.Items.Count - 1
            Index += 1
            If ListView.Items.Item(Index).Text = Convert.EventToString(Events.MousePosition) Then
                NextIndex = Index + 1
                IsRemoving = False
                ' Steps over any run of Delay rows. If the list ends while still inside delays,
                ' IsRemoving stays False and the position row is removed.
                Do While NextIndex <= ListView.Items.Count - 1
                    If ListView.Items.Item(NextIndex).Text = Convert.EventToString(Events.Delay) Then
                        NextIndex += 1
                    Else
                        If ListView.Items.Item(NextIndex).Text = Convert.EventToString(Events.MouseEvent) Then
                            IsRemoving = True
                            Exit Do
                        Else
                            IsRemoving = False
                            Exit Do
                        End If
                    End If
                Loop
                If IsRemoving = False Then
                    ListView.Items.RemoveAt(Index)
                    ' Steps back so that the next pass re-increments onto the row that moved into
                    ' the removed slot.
                    Index -= 1
                End If
            End If
        End While
        Index = 0
        IsRemoving = False
        NextIndex = 0
    End Sub
    ''' <summary>
    ''' Scales every Delay value by a factor and returns how many delays changed. Reduce with Per 25
    ''' gives 0.75, so 400 becomes 300; otherwise Per 25 gives 1.25, so 400 becomes 500.
    ''' </summary>
    Function ReduceIncreaseSpeed(ByVal Reduce As Boolean, ByVal Per As Integer) As Integer
        Dim Value As Single
        If Reduce = True Then
            Value = CSng(1 - (Per / 100))
        Else
            Value = CSng((Per + 100) / 100)
        End If
        Dim Updated As Integer = 0
        Dim Index As Integer = -1

        'Event Progress_Started
        RaiseEvent Progress_Started(ListView.Items.Count)
        For Each Item As ListViewItem In ListView.Items
            Index += 1
            If Item.Text = Convert.EventToString(Events.Delay) Then
                Updated += 1
                ' Int truncates the scaled value, so 333 reduced by 25 percent gives 249.75, which
                ' is stored as 249.
                Item.SubItems.Item(1).Text = CStr(Int(CDbl(Item.SubItems.Item(1).Text) * Value))
            End If
            RaiseEvent Progress(Index, ListView.Items.Count)
        Next
        'Event Progress_Ended
        RaiseEvent Progress_Ended()
        Return Updated
    End Function
    ''' <summary>
    ''' Reads another script file and inserts its steps in file order at StartIndex. A negative
    ''' StartIndex, the default, appends them after the last row.
    ''' </summary>
    Sub MergeWithAScript(ByVal Location As String, Optional ByVal StartIndex As Integer = -1)
        If StartIndex < 0 Then StartIndex = ListView.Items.Count
        Dim ScriptItems As List(Of ScriptItem) = GetScriptItems(Location)
        If ScriptItems Is Nothing Then Throw New IO.IOException("Cannot read the script " & Location)
        Dim Index As Integer = 0
        'Event Progress_Started
        RaiseEvent Progress_Started(ScriptItems.Count)
        For Each Item As ScriptItem In ScriptItems
            ListView.Items.Insert(StartIndex, Convert.ScriptItemToListViewItem(Item))
            ' Moving the insert point forward after each row keeps the merged steps in the same
            ' order as in the file.
            StartIndex += 1
            Index += 1
            RaiseEvent Progress(Index, ScriptItems.Count)
        Next
        'Event Progress_Ended
        RaiseEvent Progress_Ended()
    End Sub
    ''' <summary>
    ''' Folds each run of consecutive Delay rows into the first row of the run by summing their
    ''' values, and returns how many rows were deleted. For example, delays 100, 50 and 20 in a row
    ''' become a single delay of 170.
    ''' </summary>
    Function CombineDelays() As Integer
        Dim LastItem As ListViewItem = Nothing
        Dim Index As Integer = 0
        Dim Deleted As Integer = 0
        For Index = 0 To ListView.Items.Count - 1
            If Not LastItem Is Nothing Then
                If LastItem.Text = Convert.EventToString(Events.Delay) Then
                    If ListView.Items.Item(Index).Text = Convert.EventToString(Events.Delay) Then
                        LastItem.SubItems.Item(1).Text = _
                        CStr(System.Convert.ToInt32(LastItem.SubItems.Item(1).Text) + System.Convert.ToInt32(ListView.Items.Item(Index).SubItems.Item(1).Text))
                        ListView.Items.Item(Index).Remove()
                        ' After the removal, the row at Index - 1 is the merged delay, so LastItem
                        ' stays on it and the next pass compares it with the row that followed the
                        ' removed one.
                        Index -= 1
                        Deleted += 1
                    End If
                End If
            End If
            ' The For bound is taken once at the start, so this check ends the loop once Index
            ' reaches the last row of the shrinking list.
            If Index >= ListView.Items.Count - 1 Then Exit For
            LastItem = ListView.Items.Item(Index)
        Next
        Return Deleted
    End Function
    ''' <summary>
    ''' Sets the parameter column of every row whose event type is e to the given text, and returns
    ''' the number of rows changed.
    ''' </summary>
    Function ReplaceEventsParameter(ByVal e As Events, ByVal ReplacedParameter As String) As Integer
        Dim Index As Integer = -1
        Dim Replaced As Integer = 0
        'Event Progress_Started
        RaiseEvent Progress_Started(ListView.Items.Count)
        For Each Item As ListViewItem In ListView.Items
            Index += 1
            If Convert.StringToEvent(Item.Text) = e Then
                Item.SubItems(1).Text = ReplacedParameter
                Replaced += 1
            End If
            RaiseEvent Progress(Index, ListView.Items.Count)
        Next
        'Event Progress_Ended
        RaiseEvent Progress_Ended()
        Return Replaced
    End Function
    ''' <summary>
    ''' Inserts a Delay of the given value between each pair of neighbouring rows but not after the
    ''' last one, and returns the count added. Three rows A B C become A, Delay, B, Delay, C, which
    ''' adds 2; a list of one row or none is left unchanged and 0 is returned.
    ''' </summary>
    Function AddDelayAfterEachEvent(ByVal value As Integer) As Integer
        Dim I As Integer = ListView.Items.Count
        If I > 1 Then
            Dim Added As Integer = 0
            'Event Progress_Started
            RaiseEvent Progress_Started(I * 2 - 1)
            ' Each earlier insert shifts the rest of the list by one, so odd positions 1, 3, 5
            ' always fall between the original rows.
            For Index As Integer = 1 To I * 2 - 1 Step 2
                If Index >= I * 2 - 1 Then Exit For
                Added += 1
                ListView.Items.Insert(Index, Convert.ScriptItemToListViewItem(New ScriptItem(Events.Delay, CStr(value))))
                'Event Progress
                RaiseEvent Progress(Index, I * 2 - 1)
            Next
            'Event Progress_Ended
            RaiseEvent Progress_Ended()
            'OutPut RESULTS
            Return Added
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Scans the rows for key and mouse down events that have no matching up event, then inserts
    ''' the missing up right after each unmatched down and returns the number inserted. Only limits
    ''' the work to key events (KeyDown) or mouse events (MouseEvent); 0 handles both.
    ''' </summary>
    Function CloseOpenEvents(Optional ByVal Only As Events = 0) As Integer
        If ListView.Items.Count > 0 Then
            Dim SItem As ScriptItem
            Dim Outs As List(Of DataIndex) = New List(Of DataIndex)
            Dim Ins As List(Of DataIndex) = New List(Of DataIndex)
            Dim Inserted As Integer = 0
            Dim Index As Integer = 0
            Do
                SItem = Convert.ListViewItemToScriptItem(ListView.Items.Item(Index))
                If SItem.EventType = Events.KeyDown Or SItem.EventType = Events.KeyUp Then
                    If Only = 0 Or (Only <> 0 And Only = Events.KeyDown) Then
                        Select Case SItem.EventType
                            Case Events.KeyDown
                                ' Records the position and key of a down that is still open.
                                Outs.Add(New Mrp2.DataIndex(Index, SItem.EventParameter))
                            Case Events.KeyUp
                                If Outs.Count > 0 Then
                                    ' A Key Up closes the recorded down that has the same key, and
                                    ' the chosen entry is then dropped from the open list.
                                    Dim O As DataIndex = Mrp2.GetDataIndexEntry(Index, SItem.EventParameter, Outs)
                                    If Not O.Data Is Nothing Then
                                        Dim DI As Integer = O.Index
                                        Outs.Remove(O)
                                        For Each DX As DataIndex In Outs
                                            If DX.Index < DI Then
                                                DX.Index -= 1
                                            End If
                                        Next
                                    End If
                                End If
                        End Select
                    End If
                Else
                    If Only = 0 Or (Only <> 0 And Only = Events.MouseEvent) Then
                        If SItem.EventType = Events.MouseEvent Then
                            Dim M As MouseEvents = Convert.StringToMouseEvent(SItem.EventParameter)
                            If M = MouseEvents.LeftDown Or M = MouseEvents.RightDown Or M = MouseEvents.ScrollDown Then
                                ' Records the numeric Down value, so that a later Up can find it
                                ' by subtracting one.
                                Ins.Add(New Mrp2.DataIndex(Index, CStr(CInt(M))))
                            Else
                                ' For example, RightUp (4) looks for an open entry "3", which is
                                ' RightDown.
                                Dim I As Mrp2.DataIndex = Mrp2.GetDataIndexEntry(Index, CStr(CInt(M) - 1), Ins)
                                If Not I.Data Is Nothing Then
                                    Dim DX As Integer = I.Index
                                    Ins.Remove(I)
                                    For Each Z As DataIndex In Ins
                                        If Z.Index < DX Then
                                            Z.Index -= 1
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If

                Index += 1
            Loop Until Index > ListView.Items.Count - 1
            Dim DXx As Integer = 1
            If Outs.Count > 0 Then
                For Each DX As DataIndex In Outs
                    ' DXx grows by one with each insert to allow for the rows already added before
                    ' it. Open downs at 2 and 5 get their ups at 3 and then at 7, because the
                    ' first insert moved the row at 5 to 6.
                    InsertScriptItem(DX.Index + DXx, New ScriptItem(Events.KeyUp, DX.Data))
                    Inserted += 1
                    DXx += 1
                Next
            End If
            DXx = 1
            If Ins.Count > 0 Then
                For Each DX As DataIndex In Ins
                    ' Adding one to the stored Down value yields the matching Up, so an open
                    ' ScrollDown (5) gets a ScrollUp (6). The index also counts the Key Ups
                    ' already inserted before this Down.
                    InsertScriptItem(DX.Index + DXx + Outs.FindAll(Function(O) O.Index < DX.Index).Count, New ScriptItem(Events.MouseEvent, Convert.MouseEventToString(CType(CInt(CDbl(DX.Data) + 1), MouseEvents))))
                    Inserted += 1
                    DXx += 1
                Next
            End If
            Return Inserted
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Returns False only when the first line of the file contains VersionTag. A file that is
    ''' missing or cannot be read counts as needing an update.
    ''' </summary>
    Shared Function RequiresUpdate(ByVal Location As String) As Boolean
        Dim Require As Boolean = True
        Try
            Dim SR As IO.StreamReader = IO.File.OpenText(Location)
            Dim Line As String = SR.ReadLine()
            If InStr(Line, VersionTag) > 0 Then
                Require = False
            End If
            SR.Close()
            Line = Nothing
        Catch ex As Exception
        End Try
        Return Require
    End Function
    ''' <summary>
    ''' Rewrites the file in the current format by putting a Delay of 10 between each pair of
    ''' neighbouring steps, then saving with the version tag. Three steps become five.
    ''' </summary>
    Shared Sub Update(ByVal Location As String)
        Dim Items As List(Of ScriptItem) = GetScriptItems(Location)
        If Items Is Nothing Then Throw New IO.IOException("Cannot read the script " & Location)
        Dim C As Integer = Items.Count
        For Index As Integer = 1 To C * 2 - 1 Step 2
            If Index < C * 2 - 1 Then
                Items.Insert(Index, New ScriptItem(Events.Delay, "10"))
            End If
        Next
        SaveScriptItems(Items, Location)
    End Sub
    ''' <summary>
    ''' Builds the whole file in memory as the tag line plus one encoded line per item, then writes
    ''' it in a single call that replaces any existing file.
    ''' </summary>
    Shared Sub SaveScriptItems(ByVal ScriptItems As List(Of ScriptItem), ByVal Location As String)
        Dim Buffer As String = VersionTag & vbNewLine
        Dim Index As Integer = 0
        'Event Progress_Started
        RaiseEvent Progress_Started(ScriptItems.Count)
        For Each I As ScriptItem In ScriptItems
            Buffer &= Script.EncryptScriptItem(I) & vbNewLine
            Index += 1
            'Event Progress
            RaiseEvent Progress(Index, ScriptItems.Count)
        Next
        'Event Progress_Ended
        RaiseEvent Progress_Ended()
        IO.File.WriteAllText(Location, Buffer)
        Buffer = Nothing
    End Sub
    ''' <summary>
    ''' Reads a script file into ScriptItem values and returns Nothing if anything throws. Progress
    ''' counts file lines, and the tag line, when present, is counted as already read.
    ''' </summary>
    Shared Function GetScriptItems(ByVal Location As String) As List(Of ScriptItem)
        Try
            ' This counts every line in the file, including the tag line, so the maximum matches
            ' Index, which starts at 1 when a tag line is present.
            Dim ItemsCount As Integer = GetScriptItemsCount(Location)
            Dim Items As List(Of ScriptItem) = New List(Of ScriptItem)
            Using SR As IO.StreamReader = IO.File.OpenText(Location)
                Dim Line As String = SR.ReadLine
                Dim Index As Integer = 0
                If Line = VersionTag Then
                    Line = SR.ReadLine()
                    Index = 1
                End If
                'Event Progress_Started
                RaiseEvent Progress_Started(ItemsCount)
                Do Until Line = Nothing
                    Items.Add(DecryptToScriptItem(Line))
                    Index += 1
                    'Event Progress
                    RaiseEvent Progress(Index, ItemsCount)
                    Line = SR.ReadLine()
                Loop
                'Event Progress_Ended
                RaiseEvent Progress_Ended()
                SR.Close()
                Line = Nothing
            End Using
            Return Items
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Shared Function GetScriptItemsCount(ByVal Location As String) As Integer
        Try
            Return IO.File.ReadAllLines(Location).Length
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Sub AddScriptItem(ByVal SItem As ScriptItem)
        ListView.Items.Add(Convert.ScriptItemToListViewItem(SItem))
    End Sub
    Public Sub InsertScriptItem(ByVal SItem_Index As Integer, ByVal SItem As ScriptItem)
        ListView.Items.Insert(SItem_Index, Convert.ScriptItemToListViewItem(SItem))
    End Sub
    Public Sub RemoveScriptItem(ByVal SItem_Index As Integer)
        ListView.Items.RemoveAt(SItem_Index)
    End Sub
    Public Function ScriptItemsCount() As Integer
        Return ListView.Items.Count
    End Function
    ''' <summary>
    ''' Gives the file name of Location without its folder or extension.
    ''' </summary>
    ReadOnly Property Name() As String
        Get
            Return IO.Path.GetFileNameWithoutExtension(Location)
        End Get
    End Property
    Public Sub Clear()
        Location = Nothing
        ListView.Items.Clear()
    End Sub
    ''' <summary>
    ''' Writes the rows to Location, or first moves Location to NewLocation. Because an empty string
    ''' equals Nothing in this comparison, passing empty text also keeps the current Location.
    ''' </summary>
    Public Sub Save(Optional ByVal NewLocation As String = Nothing)
        If NewLocation <> Nothing Then
            Location = NewLocation
        End If
        Dim Buffer As String = VersionTag & vbNewLine
        Dim Index As Integer = 0
        'Event Progress_Started
        RaiseEvent Progress_Started(ListView.Items.Count)
        For Each Item As ListViewItem In ListView.Items
            Buffer &= EncryptScriptItem(Convert.ListViewItemToScriptItem(Item)) & vbNewLine
            Index += 1
            'Event Progress
            RaiseEvent Progress(Index, ListView.Items.Count)
        Next
        'Event Progress_Ended
        RaiseEvent Progress_Ended()
        IO.File.WriteAllText(Location, Buffer)
        Buffer = Nothing
    End Sub
    ''' <summary>
    ''' Replaces all rows with the steps read from ScriptLocation, or from the current Location when
    ''' none is given. Unlike GetScriptItems, it catches no errors, so a read failure reaches the
    ''' caller after the list has already been cleared.
    ''' </summary>
    Public Sub Load(Optional ByVal ScriptLocation As String = Nothing)
        ListView.Items.Clear()
        If ScriptLocation <> Nothing Then
            Location = ScriptLocation
        End If
        Using SR As IO.StreamReader = IO.File.OpenText(Location)
            Dim Line As String = SR.ReadLine
            Dim Index As Integer = 0
            If Line = VersionTag Then
                Line = SR.ReadLine()
                Index = 1
            End If
            Dim ItemsCount As Integer = GetScriptItemsCount(Location)
            'Event Progress_Started
            RaiseEvent Progress_Started(ItemsCount)
            Dim SI As ScriptItem
            Do Until Line = Nothing
                SI = DecryptToScriptItem(Line)
                ListView.Items.Add(Convert.ScriptItemToListViewItem(SI))
                Index += 1
                'Event Progress
                RaiseEvent Progress(Index, ItemsCount)
                Line = SR.ReadLine
            Loop
            'Event Progress_Ended
            RaiseEvent Progress_Ended()
            SR.Close()
            Line = Nothing
        End Using
    End Sub
    '*****************************************************************************
    Shared Function EncryptScriptItem(ByVal SItem As ScriptItem) As String
        ' A Delay (5) with parameter "100" is encoded as "5", a tab, then "100".
        Return CInt(SItem.EventType) & vbTab & SItem.EventParameter
    End Function
    Shared Function DecryptToScriptItem(ByVal Input As String) As ScriptItem
        ' Only the first two tab-separated fields are used: the event number and the parameter.
        Dim Str As String() = Input.Split(CChar(vbTab))
        Return New ScriptItem(CType(CInt(Str(0)), Events), Str(1))
    End Function
    ''' <summary>
    ''' These display names are both what the rows show and the key that every edit uses to match
    ''' rows, so a name changed in one direction must also be changed in the other.
    ''' </summary>
    Class Convert
        Shared Function StringToEvent(ByVal e As String) As Events
            Select Case e
                Case "Mouse Position"
                    Return Events.MousePosition
                Case "Mouse Event"
                    Return Events.MouseEvent
                Case "Key Down"
                    Return Events.KeyDown
                Case "Key Up"
                    Return Events.KeyUp
                Case "Delay (Milliseconds)"
                    Return Events.Delay
                Case "Start Process"
                    Return Events.StartProcess
            End Select
            ' Unknown text returns Nothing, which as Events is 0 and matches no member.
            Return Nothing
        End Function
        Shared Function EventToString(ByVal e As Events) As String
            Select Case e
                Case Events.MousePosition
                    Return "Mouse Position"
                Case Events.MouseEvent
                    Return "Mouse Event"
                Case Events.KeyDown
                    Return "Key Down"
                Case Events.KeyUp
                    Return "Key Up"
                Case Events.Delay
                    Return "Delay (Milliseconds)"
                Case Events.StartProcess
                    Return "Start Process"
            End Select
            Return Nothing
        End Function
        Shared Function MouseEventToString(ByVal e As MouseEvents) As String
            Select Case e
                Case MouseEvents.LeftDown
                    Return "Left Down"
                Case MouseEvents.LeftUp
                    Return "Left Up"
                Case MouseEvents.RightDown
                    Return "Right Down"
                Case MouseEvents.RightUp
                    Return "Right Up"
                Case MouseEvents.ScrollDown
                    Return "Scroll Down"
                Case MouseEvents.ScrollUp
                    Return "Scroll Up"
            End Select
            Return Nothing
        End Function
        ''' <summary>
        ''' Text that is not listed falls through without a Return, so it yields the default value
        ''' 0, which is no member of MouseEvents.
        ''' </summary>
        Shared Function StringToMouseEvent(ByVal e As String) As MouseEvents
            Select Case e
                Case "Left Down"
                    Return MouseEvents.LeftDown
                Case "Left Up"
                    Return MouseEvents.LeftUp
                Case "Right Down"
                    Return MouseEvents.RightDown
                Case "Right Up"
                    Return MouseEvents.RightUp
                Case "Scroll Down"
                    Return MouseEvents.ScrollDown
                Case "Scroll Up"
                    Return MouseEvents.ScrollUp
            End Select
        End Function
        Shared Function ListViewItemToScriptItem(ByVal ListViewItem As ListViewItem) As ScriptItem
            ' Reads the text as the event type and the second column as the parameter, the same
            ' layout that ScriptItemToListViewItem builds.
            Return New ScriptItem(StringToEvent(ListViewItem.Text), ListViewItem.SubItems(1).Text)
        End Function
        Shared Function ScriptItemToListViewItem(ByVal ScriptItem As ScriptItem) As ListViewItem
            Dim LVI As New ListViewItem
            LVI.Text = EventToString(ScriptItem.EventType)
            LVI.SubItems.Add(ScriptItem.EventParameter)
            Return LVI
        End Function
    End Class
    ''' <summary>
    ''' Holds one step in memory as its event type and its parameter text; what the parameter means
    ''' depends on the event type.
    ''' </summary>
    Structure ScriptItem
        Public EventType As Events
        Public EventParameter As String
        Sub New(ByVal Event_Type As Events, ByVal Event_Parameter As String)
            EventType = Event_Type
            EventParameter = Event_Parameter
        End Sub
    End Structure
End Class
