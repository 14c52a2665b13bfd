Imports System.IO
Imports System.Reflection

Public Class UnQuillTests

    ''' <summary>
    ''' The stub UnQuill is built under the repository's stubs folder; the tests point the settings
    ''' at it.
    ''' </summary>
    Private Shared ReadOnly UnQuill As String = Path.Combine(Harness.Root, "stubs", "UnQuill", "bin", "Debug", "net48", "unquill.exe")

    ''' <summary>Drops the files on the window, as the user does from a file manager.</summary>
    Private Shared Sub Drop(h As Harness, ParamArray files As String())
        ' The data object carries the paths in FileDrop format. OnDragDrop is protected and is
        ' invoked through reflection, so no drag-enter step takes place.
        Dim args As New DragEventArgs(New DataObject(DataFormats.FileDrop, files), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
        GetType(Form).GetMethod("OnDragDrop", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(h.Form, {args})
    End Sub

    Private Shared Function Snapshot(h As Harness, name As String, size As Integer) As String
        Dim file As String = Path.Combine(h.Folder, name)
        ' Writes a zero-filled file of the given size; only the size is expected to matter here.
        IO.File.WriteAllBytes(file, New Byte(size - 1) {})
        Return file
    End Function

    <Fact>
    Public Sub DroppedSnapshotIsUnQuilledAndConverted()
        Using h As New Harness()
            Harness.Settings("UnQuillOutputPath") = Path.Combine(h.Folder, "listing.txt")
            ' Every message box gets Yes, accepting both the UnQuill and the conversion prompts.
            ' The settings dialog that opens in between gets the stub's path and Done, and None is
            ' returned for it.
            h.Answer = Function(f)
                           If f.Name <> "frmSettings" Then Return DialogResult.Yes
                           f.Controls("txtUnQuillPath").Text = UnQuill
                           CType(f.Controls("btnClose"), Button).PerformClick()
                           Return DialogResult.None
                       End Function
            Drop(h, Snapshot(h, "mygame.sna", 49179))
            Assert.True(h.WaitFor(Function() h.Said("Saved output to")), String.Join(vbLf, h.Shown) & h.Log())
            ' The prompts must come in this order: UnQuill question, settings dialog, then the
            ' conversion question.
            Assert.Contains("Do you want to UnQuill", h.Shown(0))
            Assert.StartsWith("Settings |", h.Shown(1))
            Assert.Contains("Do you want to convert the UnQuilled file?", h.Shown(2))
            Assert.True(File.Exists(Path.Combine(h.Folder, "listing.txt")))
            Assert.Contains("""You are in the world of mygame."";", File.ReadAllText(Path.Combine(h.Folder, "output.paw")))
        End Using
    End Sub

    <Fact>
    Public Sub DropMistakesAreReported()
        Using h As New Harness(settingsChange:=Sub(s) s("UnQuillLocation") = UnQuill)
            ' The .z80 name is refused by its extension; the file is never created.
            Drop(h, Path.Combine(h.Folder, "game.z80"))
            Assert.Contains("UnQuill needs an .sna file", h.Shown.Last())
            ' A 100-byte snapshot reaches UnQuill, whose failure and error text appear in the
            ' message and the log.
            Drop(h, Snapshot(h, "small.sna", 100))
            Assert.True(h.WaitFor(Function() h.Said("UnQuill failed")))
            Assert.Contains("is not a 48K snapshot", h.Log())
            ' Changing the shared settings in mid-test makes the next drop fail to find UnQuill,
            ' although the snapshot is the same size as in the successful test.
            Harness.Settings("UnQuillLocation") = "/nowhere/unquill.exe"
            Drop(h, Snapshot(h, "mygame.sna", 49179))
            Assert.Contains("cannot locate UnQuill", h.Shown.Last())
        End Using
    End Sub

End Class
