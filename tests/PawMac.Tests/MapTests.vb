Imports System.IO
Imports System.Xml.Linq

''' <summary>
''' These tests drive the program's Create Map File function through the harness and then check the
''' Trizbort XML it writes.
''' </summary>
Public Class MapTests

    ''' <summary>
    ''' Loads output.trizbort from the harness folder. The test that moves the output folder loads
    ''' its file from that folder directly instead.
    ''' </summary>
    Private Shared Function Map(h As Harness) As XDocument
        Return XDocument.Load(Path.Combine(h.Folder, "output.trizbort"))
    End Function

    ''' <summary>The names of the map's rooms, in order.</summary>
    Private Shared Function RoomNames(doc As XDocument) As IEnumerable(Of String)
        ' Sorting by name makes the comparisons independent of the order the rooms appear in the
        ' XML, so the comparisons check names only, not layout order.
        Return doc...<room>.Select(Function(r) r.@name).OrderBy(Function(n) n)
    End Function

    <Fact>
    Public Sub UnQuillListingGivesMap()
        Using h As New Harness()
            h.Choose("Create Map File", h.Data("game.txt"))
            Dim doc = Map(h)
            Dim rooms = doc...<room>.ToList()
            Dim lines = doc...<line>.ToList()
            Assert.True(h.Said("Saved output to"), String.Join(vbLf, h.Shown))
            Assert.Equal({"L0", "L1", "L2", "L3"}, RoomNames(doc))
            Assert.Equal(4, lines.Count)
            Dim ids = rooms.Select(Function(r) r.@id).ToList()
            ' Each line must dock at exactly two ids that belong to rooms, so no connection may
            ' point at a room that isn't in the map.
            Assert.All(lines, Sub(l) Assert.Equal(2, l.<dock>.Where(Function(d) ids.Contains(d.@id)).Count()))
            ' Rooms and lines draw ids from one pool: with 4 rooms and 4 lines there must be 8
            ' distinct ids, so no id is reused within or across the two kinds.
            Assert.Equal(ids.Count + lines.Count, ids.Concat(lines.Select(Function(l) l.@id)).Distinct().Count())
            Assert.Equal(1, lines.Where(Function(l) l.@flow = "oneWay").Count())
            ' A connection labelled IN at both ends must survive as start and end text on the same
            ' line.
            Assert.Contains(lines, Function(l) l.@startText = "IN" AndAlso l.@endText = "IN")
            Assert.Equal(5, h.Ctl(Of DataGridView)("DataGridView1").Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub LegacyMappingLaysOutTheSameRoomsDifferently()
        Using h As New Harness()
            h.Tick("chkLegacy")
            ' Quotes, ampersand, apostrophe, angle brackets, backslash and brace are put into a
            ' room text so the legacy writer must still produce XML that XDocument.Load accepts.
            h.Choose("Create Map File", h.Data("game.txt", Function(t) t.Replace("rim of the crater", "rim of the ""crater"" & 'co' < > \ {")))
            Dim doc = Map(h)
            Dim rim = doc...<room>.Single(Function(r) r.@name = "L2")
            Assert.Equal({"L0", "L1", "L2", "L3"}, RoomNames(doc))
            Assert.Equal(4, doc...<line>.Count())
            ' The legacy layout places L2 at x 100, y -200; the test's name says the default
            ' layout places it differently.
            Assert.Equal({"100", "-200"}, {rim.@x, rim.@y})
            Assert.StartsWith("You are on the rim of the crater", rim.@description)
        End Using
    End Sub

    <Fact>
    Public Sub UnpawsListingGivesMap()
        Using h As New Harness()
            h.Choose("Create Map File", h.Data("unpaws.txt"))
            Dim doc = Map(h)
            Dim lines = doc...<line>.ToList()
            Assert.Equal({"L0", "L1", "L2"}, RoomNames(doc))
            ' The two description lines are joined with no space between them ("cellarwith"), and
            ' the test pins that joining.
            Assert.Equal("A cellarwith a draught.", doc...<room>.Single(Function(r) r.@name = "L2").@description)
            Assert.Equal(3, lines.Count)
            ' The single one-way line lists dock 1002 before 1001, so the test fixes which end the
            ' flow starts from.
            Assert.Equal({"1002", "1001"}, lines.Single(Function(l) l.@flow = "oneWay").<dock>.Select(Function(d) d.@id))
        End Using
    End Sub

    <Fact>
    Public Sub OptionsSetGapDeadRoomsAndOutputFolder()
        Using h As New Harness()
            ' With a gap of 100, L1 is expected at y 0.
            h.Ctl(Of TextBox)("txtmapinterval").Text = "100"
            ' With chkDead cleared, L4 is mapped and no dead rooms are counted. Ticking the box
            ' again drops L4 and reports one dead room.
            h.Tick("chkDead", False)
            h.Choose("Create Map File", h.Data("game.txt"))
            Dim doc = Map(h)
            Assert.Equal("0", doc...<room>.Single(Function(r) r.@name = "L1").@y)
            Assert.Contains("L4", RoomNames(doc))
            Assert.True(h.Said("Dead rooms not mapped: 0"))

            h.Tick("chkDead")
            Dim folder = IO.Directory.CreateDirectory(IO.Path.Combine(h.Folder, "maps")).FullName
            h.Ctl(Of TextBox)("txtOutput").Text = folder
            h.Choose("Create Map File", h.Data("game.txt"))
            ' Once txtOutput names a folder, the map is read from that folder rather than the
            ' harness folder.
            Assert.DoesNotContain("L4", RoomNames(XDocument.Load(IO.Path.Combine(folder, "output.trizbort"))))
            Assert.True(h.Said("Dead rooms not mapped: 1"))
        End Using
    End Sub

    <Fact>
    Public Sub ListingWithoutCommentsIsRejected()
        Using h As New Harness()
            ' Turning ": ;" into ":" strips the comment markers from the listing. The program must
            ' refuse such a listing and write no map.
            h.Choose("Create Map File", h.Data("game.txt", Function(t) t.Replace(": ;", ":")))
            Assert.Contains("wrong type of UnQuill file", h.Shown.Single())
            Assert.False(IO.File.Exists(IO.Path.Combine(h.Folder, "output.trizbort")))
        End Using
    End Sub

End Class
