Imports System.IO
Imports System.Xml.Linq

Public Class MapTests

    Private Shared Function Map(h As Harness) As XDocument
        Return XDocument.Load(Path.Combine(h.Folder, "output.trizbort"))
    End Function

    <Fact>
    Public Sub UnQuillListingGivesMap()
        Using h As New Harness()
            h.Choose("Create Map File", h.Data("game.txt"))
            Dim doc = Map(h)
            Dim rooms = doc...<room>.ToList()
            Dim lines = doc...<line>.ToList()
            Assert.True(h.Said("Saved output to"), String.Join(vbLf, h.Shown))
            Assert.Equal({"L0", "L1", "L2", "L3"}, rooms.Select(Function(r) r.@name).OrderBy(Function(n) n))
            Assert.Equal(4, lines.Count)
            Dim ids = rooms.Select(Function(r) r.@id).ToList()
            Assert.All(lines, Sub(l) Assert.Equal(2, l.<dock>.Where(Function(d) ids.Contains(d.@id)).Count()))
            Assert.Equal(ids.Count + lines.Count, ids.Concat(lines.Select(Function(l) l.@id)).Distinct().Count())
            Assert.Equal(1, lines.Where(Function(l) l.@flow = "oneWay").Count())
            Assert.Contains(lines, Function(l) l.@startText = "IN" AndAlso l.@endText = "IN")
            Assert.Equal(5, h.Ctl(Of DataGridView)("DataGridView1").Rows.Count)
        End Using
    End Sub

End Class
