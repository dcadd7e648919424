Imports Xunit

Public Class ValreRioTests

    <Fact>
    Public Sub TakesNewestInstalledRuntimeOrSaysNoneFound()
        Try
            ' With CRYSTAL_RUNTIMES set, the runtime list comes from it: for "10,12" the highest
            ' entry wins; "10" gives that entry alone; "none" makes getCrystalTools throw the
            ' no-runtime message.
            Environment.SetEnvironmentVariable("CRYSTAL_RUNTIMES", "10,12")
            Assert.StartsWith("12", ValreRio.Tools.RuntimeCrystalReportVersion("B1-CrystalBox"))
            Environment.SetEnvironmentVariable("CRYSTAL_RUNTIMES", "10")
            Assert.StartsWith("10", ValreRio.Tools.RuntimeCrystalReportVersion("B1-CrystalBox"))
            Environment.SetEnvironmentVariable("CRYSTAL_RUNTIMES", "none")
            Dim ex = Assert.Throws(Of Exception)(Sub() ValreRio.Tools.getCrystalTools("B1-CrystalBox"))
            Assert.Equal("Aucun Runtime CrystalReport n'a été détecté sur le poste", ex.Message)
        Finally
            Environment.SetEnvironmentVariable("CRYSTAL_RUNTIMES", Nothing)
        End Try
        ' The variable is cleared in Finally so the other tests never see it; once it is unset,
        ' the lookup answers a version starting with 13.
        Assert.StartsWith("13", ValreRio.Tools.RuntimeCrystalReportVersion("B1-CrystalBox"))
    End Sub

End Class
