Imports Xunit

Public Class BlockJobTests
    Inherits FormTest

    <Fact>
    Public Sub Main_ListsCarpetsByDisplayNameWithSizeColourAndUnits()
        Start()
        Assert.Equal("Wohnung.dwg", Form.TB_Current.Text)
        Dim keys = Form.LB_Blocks.Items.Cast(Of String)().ToList()
        Assert.Equal(4, keys.Count)
        Assert.Contains("Flur", keys)
        Assert.Contains("Flur#001", keys)
        Assert.Contains("Gang", keys)
        Assert.Equal("Rot", Carpet("Flur").Color)
        Assert.Equal(4000, Carpet("Flur").Length, 6)
        Assert.Equal(3000, Carpet("Flur#001").Width, 6)
        Assert.Equal(15000, Carpet("Gang").Length, 4)
        Assert.Equal(2000, Carpet("Gang").Width, 4)
        Assert.Equal("mm", Carpet("Gang").Units)
        Dim unnamed = keys.Except({"Flur", "Flur#001", "Gang"}).Single()
        Assert.Equal(unnamed, Carpet(unnamed).ID)
        Assert.Equal(20000, Carpet(unnamed).Length, 6)
    End Sub
End Class
