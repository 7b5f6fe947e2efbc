''' <summary>
''' Checks the shared helpers directly: the character cipher, parameter updates in comma-separated
''' lines, the nth match in a string, and a timed wait.
''' </summary>
Public Class GlobaleTests
    <Fact>
    Public Sub CriptaMapsEachCharacterThroughTheKey()
        Assert.Equal("!à", fCripta(" !"))
        Assert.Equal("Text 123", fDeCripta(fCripta("Text 123")))
        Assert.Equal(Chr(31), fDeCripta("~"))
    End Sub

    <Fact>
    Public Sub UpdateParSetsTheParameterFoundAfterTheHeader()
        Dim lbList As New ListBox
        lbList.Items.AddRange({"P01,Speed,120", "P02,Ramp,5"})
        Dim intHeaderPos As Integer = 0
        boolErrorImport = False
        ' The expected 300 matches the two bytes after the header read high byte first: 1 × 256 +
        ' 44.
        sUpdatePar("P02", "ab" & Chr(1) & Chr(44), 2, intHeaderPos, lbList)
        Assert.Equal("P02,Ramp,300", lbList.Items(1))
        Assert.Equal(2, intHeaderPos)
        Assert.False(boolErrorImport)
        Using boxes As New MessageBoxCloser
            ' An unknown name shows one message box, sets boolErrorImport and leaves the list
            ' unchanged.
            sUpdatePar("P99", Chr(0) & Chr(7), 0, 0, lbList)
            Assert.Equal(1, boxes.intClosed)
        End Using
        Assert.True(boolErrorImport)
        Assert.Equal({"P01,Speed,120", "P02,Ramp,300"}, lbList.Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub InstrNFindsTheNthOccurrence()
        ' Positions are 1-based and matching ignores case: B at 3 is the first match, b at 7 the
        ' second.
        Assert.Equal(7, InstrN("a,B,c,b", "b", 2))
        Assert.Equal(0, InstrN("a,b", ",", 2))
    End Sub

    <Fact>
    Public Sub WaitLastsTheInterval()
        Dim swTime As Stopwatch = Stopwatch.StartNew()
        sWait(200)
        Assert.True(swTime.ElapsedMilliseconds >= 200)
    End Sub
End Class
