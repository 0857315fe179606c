''' <summary>
''' The library's registry jobs, under a key of the tests' own that each test removes.
''' </summary>
Public Class RegistryTests
    Implements IDisposable

    ''' <summary>
    ''' Each test works under TestKey, and the constructor runs Dispose first so that no key left by
    ''' an earlier run remains; the job subkey is deleted before TestKey itself.
    ''' </summary>
    Private Const TestKey As String = "cav6tests"

    Public Sub New()
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        cav6_prereq.CaRegDeleteKey(TestKey, "job")
        cav6_prereq.CaRegDeleteKey("", TestKey)
    End Sub

    <Fact>
    Public Sub ReadOfAMissingValueGivesTheDefaultAndCreatesTheKey()
        ' Setting fails while the key is missing; the read then returns the default and creates
        ' the key, so the second set succeeds.
        Assert.False(cav6_prereq.CaRegSetValue(TestKey & "\job", "colour", "red"))
        Assert.Equal("none", cav6_prereq.CaRegGetValue(TestKey & "\job", "colour", "none"))
        Assert.True(cav6_prereq.CaRegSetValue(TestKey & "\job", "colour", "red"))
        Assert.Equal("red", cav6_prereq.CaRegGetValue(TestKey & "\job", "colour", "none"))
    End Sub

    <Fact>
    Public Sub DeleteGivesTrueThenFalseOnceTheKeyIsGone()
        ' The read only creates the key, so the first delete has something to remove.
        cav6_prereq.CaRegGetValue(TestKey & "\job", "colour")
        Assert.True(cav6_prereq.CaRegDeleteKey(TestKey, "job"))
        Assert.False(cav6_prereq.CaRegDeleteKey(TestKey, "job"))
    End Sub

End Class
