Imports System.IO
Imports TenSoR

''' <summary>The jobs of the job window and the valuations window, driven through their own handlers.</summary>
Public Class JobWindowTests

    ''' <summary>A priced Series 31 job (version 5) in its window: Alpha covers every line, Bravo doesn't do one; the subsite IDs.</summary>
    Private Shared Function PricedJob(ByVal root As String, ByVal main As frmMain, ByVal f As frmJobs) As String()
        Dim t As Global.TenSoR.TenSoR = frmMain.t
        CalcTests.AddItem(t, 5, 2000000, "S", "Series 20", 0)
        CalcTests.AddItem(t, 5, 2010100, "", "Excavation", 2000000)
        CalcTests.AddItem(t, 5, 2010200, "", "Backfill", 2000000)
        CalcTests.AddContractors(t, 5, {2010100, 2010200}, New Dictionary(Of String, Double()) From {{"Alpha", {10, 4}}, {"Bravo", {8, -1}}})
        Dim ss() As String = CalcTests.OpenJobWithSite(f, main, root)
        CalcTests.PriceJob(f, New Dictionary(Of Double, Object()) From {{2010100, {ss(0), 10}}, {2010200, {ss(0), 5}}})
        Return ss
    End Function

    ''' <summary>Compare > Award Job starts the first valuation for the chosen contractor; a valuation is recorded under number 1.</summary>
    <Fact>
    Public Sub JobIsAwardedAndAValuationRecorded()
        OnOwnThread(AddressOf AwardAndValue)
    End Sub

    Private Sub AwardAndValue()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Using main As frmMain = NewMain()
            Dim f As New frmJobs
            PricedJob(root, main, f)
            Dim answers As New ModalAnswers(Sub(d)
                                                Dim cmp As frmCompareRates = CType(d, frmCompareRates)
                                                Dim dv As DataView = CType(cmp.dgJobResults.DataSource, DataView)
                                                cmp.dgJobResults.CurrentRowIndex = Enumerable.Range(0, dv.Count).First(Function(i) CStr(dv(i)("ContName")) = "Alpha")
                                                ModalAnswers.Press("Award Job")(d)
                                            End Sub, ModalAnswers.Press("Yes"), ModalAnswers.Type("Kerbs laid"))
            Using answers
                f.mnusCompareRates_Click(Nothing, EventArgs.Empty)
            End Using
            Dim v As frmValuations = main.MdiChildren.OfType(Of frmValuations).Single()
            Dim alpha As Integer = CInt(frmMain.t.dsTenSoR.Tables("Contractors").Select("ContName='Alpha'")(0)("ContID"))
            Assert.Equal(alpha, CInt(frmMain.tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='CALC.mdb'")(0)("ContID")))
            Dim line As DataRow = v.myTenSorJobs.dsTenSoR.Tables("JobSheet").Select("Code=2010100")(0)
            line("Valuation") = 4
            v.mnusSaveJob_Click(Nothing, EventArgs.Empty)
            Dim job As New Global.TenSoR.TenSoR With {.DataPath = Path.Combine(root, "Jobs") & "\", .JobFile = "CALC.mdb"}
            job.Connect(WhichTensor.JobFile)
            Assert.True(CBool(job.dsTenSoR.Tables("JobDetails").Rows(0)("Awarded")))
            Assert.Equal(alpha, CInt(job.dsTenSoR.Tables("JobDetails").Rows(0)("AwardedTo")))
            Assert.Equal(1, CInt(job.dsTenSoR.Tables("ValDetail").Rows(0)("ValuationNo")))
            Assert.Equal(4.0, CDbl(Assert.Single(job.dsTenSoR.Tables("Valuations").Select("ValuationNo=1 AND Item='" & CStr(line("Item")) & "'"))("Qty")))
        End Using
    End Sub

End Class
