''' <summary>
''' Checks that Lefts, Mids and Rights clip to the string: a count past the end gives the rest, a
''' start at or past the end gives "", and Mids counts its start from zero.
''' </summary>
Public Class StringHelperTests
    <Fact>
    Public Sub Helpers_KeepWithinTheString()
        Assert.Equal("LR", LoRa_Updater.Lefts("LR1110", 2))
        Assert.Equal("LR1110", LoRa_Updater.Lefts("LR1110", 9))
        Assert.Equal("1110", LoRa_Updater.Mids("LR1110", 2))
        Assert.Equal("", LoRa_Updater.Mids("LR1110", 6))
        Assert.Equal("11", LoRa_Updater.Mids("LR1110", 2, 2))
        Assert.Equal("1110", LoRa_Updater.Mids("LR1110", 2, 9))
        Assert.Equal("", LoRa_Updater.Mids("LR1110", 7, 1))
        Assert.Equal("10", LoRa_Updater.Rights("LR1110", 2))
        Assert.Equal("LR1110", LoRa_Updater.Rights("LR1110", 9))
    End Sub
End Class
