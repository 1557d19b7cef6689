Imports System.IO
Imports System.Reflection
Imports TenSoR

''' <summary>The jobs of the main window, driven through its own handlers.</summary>
Public Class MainWindowTests

    Private Shared Sub Click(ByVal f As Form, ByVal pHandler As String)
        f.GetType.GetMethod(pHandler, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(f, New Object() {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>File > New Job: the file is made, listed in the audit, made the current job and opened in a job window.</summary>
    <Fact>
    Public Sub NewJobIsCreatedAndOpened()
        Dim root As String = NewTenderFolders()
        StartUp(root)
        Dim sFile As String = Path.Combine(root, "Jobs", "ROAD0001.mdb")
        Using main As New frmMain
            Using New ModalAnswers(ModalAnswers.Choose(sFile))
                Click(main, "mnusNewJob_Click")
            End Using
            Assert.True(File.Exists(sFile))
            Assert.Single(frmMain.tAud.dsTenSoR.Tables("Jobs").Select("JobFileName='ROAD0001.mdb'"))
            Dim f As frmJobs = Assert.IsType(Of frmJobs)(Assert.Single(main.MdiChildren))
            Assert.Equal("ROAD0001.mdb", f.myTenSorJobs.JobFile)
            Assert.Equal(5, f.myTenSorJobs.iCurrJobVersion)
        End Using
    End Sub

End Class
