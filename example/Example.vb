' A caller of the library: loads a script file into a ListView through Script, folds its delays,
' closes its open key and mouse downs, prints the rows and saves them to another file.
Module Example
    Function Main(ByVal Args As String()) As Integer
        If Args.Length < 2 Then
            Console.WriteLine("usage: MRP2.Example.exe SCRIPT_FILE OUTPUT_FILE")
            Return 1
        End If
        Dim Form As New Form
        Dim List As New ListView With {.View = View.Details, .Dock = DockStyle.Fill}
        List.Columns.Add("Event")
        List.Columns.Add("Parameter")
        Form.Controls.Add(List)
        Dim S As New Script(List)
        AddHandler Script.Progress_Started, Sub(Maximum) Console.WriteLine("progress started, maximum " & Maximum)
        AddHandler Script.Progress, Sub(Index, Maximum) Console.WriteLine("progress " & Index & "/" & Maximum)
        AddHandler Script.Progress_Ended, Sub() Console.WriteLine("progress ended")
        Try
            If Script.RequiresUpdate(Args(0)) Then
                Console.WriteLine("updating " & Args(0))
                Script.Update(Args(0))
            End If
            S.Load(Args(0))
            Console.WriteLine("delays combined, rows removed: " & S.CombineDelays())
            Console.WriteLine("open events closed, rows inserted: " & S.CloseOpenEvents())
            For Each Item As ListViewItem In List.Items
                Console.WriteLine(Item.Text & vbTab & Item.SubItems(1).Text)
            Next
            S.Save(Args(1))
            Console.WriteLine(S.ScriptItemsCount() & " steps saved to " & Args(1))
        Catch ex As Exception
            Console.WriteLine("error: cannot read or write the script: " & ex.Message)
            Return 2
        End Try
        Return 0
    End Function
End Module
