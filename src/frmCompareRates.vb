' Shows the ranked contractor results for a job in a grid, lets the user confirm one, and then
' writes four Excel workbooks for that contractor from templates: a MiniBill and a BoQ, each with
' and without rates. SetupDataGrid binds a sorted view of JobResults on load. The Choose button
' confirms the row through CheckContrChosen, sets the paths, clears old outputs and copies the
' templates, then fills the MiniBill sheet and the BoQ sheet over OleDb. The job version picks the
' route: from version 15 a Minibill_Job tree of sites, subsites, rates and markups is built and
' exported, and older versions fill the sheet row by row with running subtotals. Form fields such
' as the chosen contractor ID, the output paths, the OleDb adapter and connection, and a
' three-level dictionary of site, subsite and code to sheet rows are shared between these steps,
' so the steps must run in the order the button handler calls them.
Option Explicit On

Partial Public Class frmCompareRates

  Inherits System.Windows.Forms.Form
  ''' <summary>
  ''' Must be assigned by the caller before the form loads: SetupDataGrid, which runs from Load,
  ''' already reads t.iCurrJobVersion and t.dsTenSoR, and nothing in this form assigns t.
  ''' </summary>
  Public t As TenSoR
  ''' <summary>
  ''' Settings read from the private config file; here they are used only once, at load, to seed
  ''' tWhichContr.
  ''' </summary>
  Dim M_AppSett As New AppSettings(AppSettings.Config.PrivateFile)
  ''' <summary>
  ''' Contractor ID. Load seeds it from the stored preference, and CheckContrChosen overwrites it
  ''' with column 0 of the confirmed grid row. The spreadsheet steps build the rate column name from
  ''' it, e.g. ID 4 selects column "Col4".
  ''' </summary>
  Friend tWhichContr As Integer
  ''' <summary>
  ''' Name of the confirmed contractor, set together with tWhichContr in CheckContrChosen; here it
  ''' is read only by debug output.
  ''' </summary>
  Friend tWhichContrName As String
  ''' <summary>
  ''' When True the MiniBill lists sites and subsites by name rather than by ID, through
  ''' Job.SortBySiteName in the object route and through the SN/SSN sort columns in the row-by-row
  ''' route. Nothing in this form sets it.
  ''' </summary>
  Friend SitesSorted As Boolean
  ''' <summary>
  ''' Grid row index from the last MouseDown on a cell; popDrillDown_Popup reselects this row and
  ''' moves myBMB to it before building its menu items.
  ''' </summary>
  Private CurrDGRow As Integer
  ''' <summary>
  ''' Currency manager for the grid's DataView, set in SetupDataGrid; moving its Position to a
  ''' clicked row makes Current return that row's DataRowView.
  ''' </summary>
  Friend WithEvents myBMB As System.Windows.Forms.BindingManagerBase
  ''' <summary>
  ''' Job file name without ".mdb" and the spreadsheet subfolder "\JobSS\", both set by
  ''' ChooseThis_SetVariables before any file work starts.
  ''' </summary>
  Dim tFileName As String, sSSPath As String
  Dim sPathAndFile As String
  ''' <summary>
  ''' Template paths under frmMain.t.TenderPath, set in ChooseThis_SetVariables; step 1 refuses to
  ''' continue unless all four exist.
  ''' </summary>
  Dim sTemplateMiniBill As String
  Dim sTemplateBoQ As String
  Dim sTemplateMiniBillWithRates As String
  Dim sTemplateBoQWithRates As String
  ''' <summary>
  ''' Output paths in DataPath plus the JobSS folder, named after the job file. RenameOldSS clears
  ''' them, the two fill steps write them, and the explorer prompt selects the with-rates MiniBill.
  ''' </summary>
  Dim sCreatedMiniBill As String
  Dim sCreatedBoQ As String
  Dim sCreatedMiniBillWithRates As String
  Dim sCreatedBoQWithRates As String
  ''' <summary>
  ''' Adapter, DataSet and connection shared by the row-by-row MiniBill step and the BoQ step. The
  ''' Finally of btnChooseThis_Click drops them and closes whatever connection was assigned last.
  ''' </summary>
  Dim DS As DataSet, MyCommand As OleDb.OleDbDataAdapter
  Dim myDeleteCommand As OleDb.OleDbCommand, MyConnection As OleDb.OleDbConnection = Nothing
  ''' <summary>
  ''' Maps site ID to subsite ID to rate code to a MiniBill sheet row. A fresh instance is made for
  ''' each run, and it is filled only on the with-rates pass of the row-by-row MiniBill step. This
  ''' lets markup amounts be added to the row that holds a given code even before the main loop
  ''' reaches that code.
  ''' </summary>
  Dim dictSiteTOSSiteTOMarkUpRate As Dictionary(Of String, Dictionary(Of String, Dictionary(Of Decimal, DataRow)))
  ''' <summary>
  ''' JobSheet table captured before the fill steps; the Compute calls in the version 13-and-below
  ''' value formulas read it.
  ''' </summary>
  Dim dtJobsheet As DataTable = Nothing
  Dim dr As DataRowView
  ''' <summary>
  ''' Scratch values for Compute results and recomputed line values in the version 13-and-below
  ''' branches.
  ''' </summary>
  Dim oSum As Object
  Dim dSumVal As Decimal, dSumCheck As Decimal

  ''' <summary>
  ''' Val returns 0 for a missing or non-numeric setting, so tWhichContr then starts at 0 until a
  ''' row is confirmed. The grid is built after this so the user can pick from it.
  ''' </summary>
  Private Sub frmCompareRates_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    tWhichContr = CInt(Val(M_AppSett.GetSetting(TenSoRPrefs.WhichContrToShow)))
    SetupDataGrid()
  End Sub

  ''' <summary>
  ''' Also triggered by btnChooseThis_Click through PerformClick, so the form closes after every run
  ''' that gets past the confirmation prompt.
  ''' </summary>
  Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
    Me.Close()
  End Sub

  ''' <summary>
  ''' Describes the grid's current row (name, price, counts and rank) and asks for confirmation. On
  ''' Yes it stores the row's ID and name in tWhichContr and tWhichContrName and returns True.
  ''' Otherwise it returns False and leaves both fields as they were. The rank is the row index plus
  ''' one within the sorted view, so the third row of eight reads "ranked 3 of 8".
  ''' </summary>
  Private Function CheckContrChosen() As Boolean
    Dim rowView As DataRowView = DirectCast(dgJobResults.DataSource, DataView).Item(dgJobResults.CurrentRowIndex)
    Dim sAsk As String
    sAsk = "The Contractor details you selected were:" & ControlChars.Cr
    sAsk = sAsk & "Name: " & rowView("ContName") & ControlChars.Cr
    ' Version 13 jobs have a second price column, Price2, which that version's grid also sorts by;
    ' every other version shows Price.
    If t.iCurrJobVersion = 13 Then
      sAsk = sAsk & "Price: " & Format(rowView("Price2"), "£#,##0.00") & ControlChars.Cr
    Else
      sAsk = sAsk & "Price: " & Format(rowView("Price"), "£#,##0.00") & ControlChars.Cr
    End If
    sAsk = sAsk & "No.Of Rates Not done but Still available: " & rowView("cntDoesntDo") & ControlChars.Cr
    sAsk = sAsk & "No.Of Rates Not done and Disqualifying: " & rowView("cntDisqual") & ControlChars.Cr
    sAsk = sAsk & ControlChars.Cr & "This Contractor was ranked " & CStr(dgJobResults.CurrentRowIndex + 1) & " of " & rowView.DataView.Count & ControlChars.Cr
    sAsk = sAsk & ControlChars.CrLf & "Press 'Yes' to accept this, 'No' to choose again."
    Dim sTitle As String
    sTitle = "TenSoR Contractor Choosing"
    Dim iRval As Int16
    ' The DialogResult is converted to an integer and compared by number below.
    iRval = CInt(MessageBox.Show(sAsk, sTitle, MessageBoxButtons.YesNo))
    ' 7 is the numeric value of DialogResult.No. Only Yes and No are offered, so any other value
    ' is treated as acceptance.
    If iRval = 7 Then
      'no - so don't close - just drop back to the user
      Return False
    Else
      tWhichContr = CInt(rowView.Item(0)) 'sets the variable to the tenderer's ID
      tWhichContrName = CStr(rowView("ContName")) 'sets the variable to the tenderer's name
      Return True
    End If
  End Function

  ''' <summary>
  ''' Prepares one output pair, the file without rates and the file with rates, for new copies. It
  ''' returns OK when the without-rates file does not exist, and in that case nothing is touched. It
  ''' returns Abort when a file is locked and the user cancels, or when an IO error occurs, and Yes
  ''' after deleting or renaming. Callers only test the result for Abort.
  ''' </summary>
  Private Function RenameOldSS(ByVal pTypeOfFile As String, ByVal pNonRatesName As String, ByVal pRatesName As String, ByVal pSSPath As String) As DialogResult
    If System.IO.File.Exists(pNonRatesName) Then
      ' Only Abort stops here. CheckIfFileInUse returns OK when the file opened and Retry when the
      ' user pressed OK on the prompt, and both carry on to the overwrite question.
      If CheckIfFileInUse(pNonRatesName, pSSPath) = DialogResult.Abort Then
        Return DialogResult.Abort
      End If
      If System.IO.File.Exists(pRatesName) AndAlso CheckIfFileInUse(pRatesName, pSSPath) = DialogResult.Abort Then
        Return DialogResult.Abort
      End If
      Try
        'Check if the new files already exist
        Dim DialRes As DialogResult
        ' Yes deletes both files. No keeps each file under a numbered name, and the new copies are
        ' then made under the original names.
        DialRes = MessageBox.Show("The " & pTypeOfFile & " spreadsheet already exists. Do you want to overwrite it?" & ControlChars.CrLf & "Pressing 'Yes' will overwrite, pressing 'No' will rename the old file.", "TenSoR - Overwrite?", MessageBoxButtons.YesNo)
        Select Case DialRes
          Case DialogResult.Yes
            ' File.Delete does not throw for a missing file, so deleting a with-rates file that
            ' was never created is harmless.
            System.IO.File.Delete(pNonRatesName)
            System.IO.File.Delete(pRatesName)
          Case DialogResult.No
            'rename old files - no rates
            'Locate the highest numbered file
            Dim strFilename As String = String.Empty
            ' The "???" pattern matches existing numbered copies such as "Job1 MiniBill004.xls".
            ' Dir returns only file names, one per call, and returns an empty string once no more
            ' remain.
            strFilename = Dir(pNonRatesName.Replace(".xls", "???.xls"), vbNormal)
            Dim intCount As Integer = 1
            While strFilename <> String.Empty
              ' Removes the base name and extension from the match to leave its digits, so "Job1
              ' MiniBill004.xls" gives 4. intCount ends as the number from the last match Dir
              ' returns, and stays 1 when there are no matches.
              intCount = CInt(Val(strFilename.Replace(pNonRatesName.Replace(t.DataPath & pSSPath, String.Empty).Replace(".xls", String.Empty), String.Empty).Replace(".xls", String.Empty)))
              strFilename = Dir()
            End While
            'Processing of file here
            System.IO.File.Copy(pNonRatesName, pNonRatesName.Replace(".xls", (intCount + 1).ToString("000") & ".xls"))
            System.IO.File.Delete(pNonRatesName)

            'rename old files with rates
            'Locate the highest numbered file
            strFilename = Dir(pRatesName.Replace(".xls", "???.xls"), vbNormal)
            intCount = 1
            While strFilename <> String.Empty
              intCount = CInt(Val(strFilename.Replace(pRatesName.Replace(t.DataPath & pSSPath, String.Empty).Replace(".xls", String.Empty), String.Empty).Replace(".xls", String.Empty)))
              strFilename = Dir()
            End While
            'Processing of file here
            If System.IO.File.Exists(pRatesName) Then
              System.IO.File.Copy(pRatesName, pRatesName.Replace(".xls", (intCount + 1).ToString("000") & ".xls"))
              System.IO.File.Delete(pRatesName)
            End If
        End Select
      Catch ex As System.IO.IOException
        ' Any IO failure while deleting or copying makes the whole spreadsheet run stop before the
        ' templates are copied.
        Return DialogResult.Abort
      End Try
      Return DialogResult.Yes
    End If
    Return DialogResult.OK
  End Function

  ''' <summary>
  ''' Tests for a lock by opening the file for read/write with FileShare.None; the open fails with
  ''' IOException while another process holds the file. The user is then asked to close it. Cancel
  ''' returns Abort, and OK returns Retry without testing the file again.
  ''' </summary>
  Private Function CheckIfFileInUse(ByVal pfileName As String, ByVal pSSPath As String) As DialogResult
    Dim myTestStream As System.IO.FileStream = Nothing
    Dim myFileInfo As New System.IO.FileInfo(pfileName)
    Try
      myTestStream = myFileInfo.Open(System.IO.FileMode.Open, _
        System.IO.FileAccess.ReadWrite, _
        System.IO.FileShare.None)
      ' Returning from inside Try still runs the Finally block, so the test stream is closed
      ' before the caller deletes or copies the file.
      Return DialogResult.OK
    Catch myexception As System.IO.IOException
      Dim DialRes As DialogResult
      DialRes = _
      MessageBox.Show(pfileName.Replace(t.DataPath & pSSPath, String.Empty) & " is open." & _
       " Please close it, then press OK to continue." & _
       "Press Cancel to abort spreadsheet productiuon.", _
       "TenSoR - file is open", _
       MessageBoxButtons.OKCancel)
      If DialRes = DialogResult.Cancel Then
        Return DialogResult.Abort
      End If
      Return DialogResult.Retry
    Finally
      ' The stream is Nothing when the open failed, so only a stream that was actually opened is
      ' closed.
      If Not (myTestStream Is Nothing) Then
        myTestStream.Close()
      End If
    End Try
    Return DialogResult.OK
  End Function

  ''' <summary>
  ''' Runs the whole production: confirmation, paths, button lock, calculation check, template copy,
  ''' MiniBill fill, then BoQ fill. Each step returns False on failure, and the AndAlso chains skip
  ''' the later steps. Once the user has confirmed, the form closes at the end whatever the outcome.
  ''' </summary>
  Private Sub btnChooseThis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseThis.Click
    If CheckContrChosen() = False Then
      Exit Sub
    End If
    Me.Cursor = Cursors.WaitCursor
    Try
      ' Captured here and again in step 1; dtJobsheet feeds the Compute calls in the value
      ' formulas.
      dtJobsheet = t.dsTenSoR.Tables("JobSheet") : dr = CType(dgJobResults.DataSource, DataView).Item(dgJobResults.CurrentRowIndex)
      ChooseThis_SetVariables()
      btnChooseThis.Text = "Producing Spreadsheets..."
      btnChooseThis.Enabled = False
      btnExit.Enabled = False
      ' A new dictionary for each run, because the rows it holds belong to the DataTable of one
      ' fill pass.
      dictSiteTOSSiteTOMarkUpRate = New Dictionary(Of String, Dictionary(Of String, Dictionary(Of Decimal, DataRow)))
      t.CheckCalculations()
      ' The spreadsheets read the chosen contractor's rates through ThisRate, as the reports do.
      t.dsTenSoR.Tables("JobSheet").Columns("ThisRate").Expression = "Col" & tWhichContr
      ' Versions from 15 use the object-based MiniBill route; older ones use the row-by-row
      ' writer. Both then run the BoQ step, which makes its own version checks.
      If ChooseThis_Step1_CopyTemplates() Then
        If t.iCurrJobVersion >= 15 Then
          ' AndAlso runs the BoQ step only after the MiniBill step succeeds, and the folder prompt
          ' appears only when both succeed.
          If ChooseThis_Step2_MiniBillNEW() AndAlso ChooseThis_Step3_BoQ() Then
            If MessageBox.Show("Would you like to open the folder where the spreadsheets have been created?", "TenSoR - Quick Open", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
              ' "/select," opens Explorer on the folder with the with-rates MiniBill highlighted.
              ' Any doubled backslash from joining DataPath and the subfolder is collapsed first.
              Process.Start("explorer.exe", "/select," & sCreatedMiniBillWithRates.Replace("\\", "\"))
            End If
          End If
        Else
          If ChooseThis_Step2_MiniBillOLD() AndAlso ChooseThis_Step3_BoQ() Then
            If MessageBox.Show("Would you like to open the folder where the spreadsheets have been created?", "TenSoR - Quick Open", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
              Process.Start("explorer.exe", "/select," & sCreatedMiniBillWithRates.Replace("\\", "\"))
            End If
          End If
        End If
      End If
    Catch ex As Exception
      ' An exception ends the run here and is reported to the user. Finally still restores the
      ' cursor and the Exit button.
      If Debugger.IsAttached Then Stop
      ' ex.Message is shown to the user; the debugger break before it fires only when a debugger
      ' is attached.
      MessageBox.Show("The spreadsheets could not be produced." & ControlChars.CrLf & ex.Message, "TenSoR - Halt Error", MessageBoxButtons.OK)
    Finally
      ' Clears the shared OleDb objects left by whichever fill step ran last, and closes that
      ' connection if one was opened.
      DS = Nothing
      MyCommand = Nothing
      If MyConnection IsNot Nothing Then
        MyConnection.Close()
      End If
      MyConnection = Nothing
      Me.Cursor = Cursors.Default
      btnExit.Enabled = True
    End Try
    ' Closes the form. btnExit was re-enabled in Finally, and PerformClick raises Click only on an
    ' enabled button.
    btnExit.PerformClick()
  End Sub

  ''' <summary>
  ''' Shows progress text on the Choose button, which stays disabled during production; it is
  ''' enabled only around the text change.
  ''' </summary>
  Private Sub ChooseThis_SetButton(ByVal pS As String)
    btnChooseThis.Enabled = True
    btnChooseThis.Text = pS
    btnChooseThis.Enabled = False
  End Sub

  ''' <summary>
  ''' Builds all eight paths from the job file name. For example, JobFile "Job1.mdb" gives outputs
  ''' under DataPath plus "\JobSS\": "Job1 MiniBill.xls", "Job1 BoQ.xls", "Job1 MiniBill(Rates).xls"
  ''' and "Job1 BoQ(Rates).xls". The templates come from frmMain.t.TenderPath.
  ''' </summary>
  Private Sub ChooseThis_SetVariables()
    tFileName = t.JobFile.Replace(".mdb", String.Empty)
    sSSPath = "\JobSS\"
    sTemplateMiniBill = frmMain.t.TenderPath & "Template MiniBill.xls"
    sTemplateBoQ = frmMain.t.TenderPath & "Template BoQ.xls"
    sTemplateMiniBillWithRates = frmMain.t.TenderPath & "Template MiniBill(Rates).xls"
    sTemplateBoQWithRates = frmMain.t.TenderPath & "Template BoQ(Rates).xls"
    sPathAndFile = t.DataPath & sSSPath & tFileName
    sCreatedMiniBill = sPathAndFile & " MiniBill.xls"
    sCreatedBoQ = sPathAndFile & " BoQ.xls"
    sCreatedMiniBillWithRates = sPathAndFile & " MiniBill(Rates).xls"
    sCreatedBoQWithRates = sPathAndFile & " BoQ(Rates).xls"
  End Sub

  ''' <summary>
  ''' Checks that the four templates exist and creates the JobSS folder if needed. It then clears
  ''' old outputs through RenameOldSS, the MiniBill pair first and then the BoQ pair, copies each
  ''' template to its output name and clears read-only flags. Any failure returns False, so no data
  ''' is written.
  ''' </summary>
  Private Function ChooseThis_Step1_CopyTemplates() As Boolean
    dtJobsheet = t.dsTenSoR.Tables("JobSheet") : dr = CType(dgJobResults.DataSource, DataView).Item(dgJobResults.CurrentRowIndex)
    Dim myfile As System.IO.StreamWriter
    Dim di As New System.IO.DirectoryInfo(t.DataPath & sSSPath)
    Dim dictSiteIdToPriceInfo As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of Decimal, DataRow)))
    Dim DialResMiniBill As DialogResult, DialResBoQ As DialogResult
    Try 'check that we still have the template files, and that the right path and directories exist.
      ' Or evaluates all four checks; a single missing template is enough to stop the run.
      If Not System.IO.File.Exists(sTemplateMiniBill) Or Not System.IO.File.Exists(sTemplateBoQ) Or Not System.IO.File.Exists(sTemplateMiniBillWithRates) Or Not System.IO.File.Exists(sTemplateBoQWithRates) Then
        MessageBox.Show("The Template files are missing. Please contact your System Administrator to have them re-instated.", "TenSoR - Halt Error", MessageBoxButtons.OK)
        Me.Cursor = Cursors.Default
        Return False
      End If
      If di.Exists = False Then
        Try
          di.Create()
        Catch
          ' A folder that cannot be created stops the run here, before any existing output is
          ' renamed or deleted.
          MessageBox.Show("The Sub-folder for Spreadsheets does not exist and could not be created. Please contact your System Administrator to have it created.", "TenSoR - Halt Error", MessageBoxButtons.OK)
          Me.Cursor = Cursors.Default
          Return False
        End Try
      End If
      'check if the new files already exist
      DialResMiniBill = RenameOldSS("MiniBill", sCreatedMiniBill, sCreatedMiniBillWithRates, sSSPath)
      ' The BoQ pair is checked only when the MiniBill pair did not abort. Otherwise DialResBoQ
      ' keeps its default value, None, and the Abort test below still catches the MiniBill result.
      If DialResMiniBill <> DialogResult.Abort Then 'if something wasn't locked, continue.
        DialResBoQ = RenameOldSS("BoQ", sCreatedBoQ, sCreatedBoQWithRates, sSSPath)
      End If
      ' Restores the buttons and the cursor. The caller still runs its Finally block and closes
      ' the form after this returns.
      If DialResMiniBill = DialogResult.Abort Or DialResBoQ = DialogResult.Abort Then
        'leave process as something is locked
        btnChooseThis.Text = "Produce Spreadsheet"
        btnChooseThis.Enabled = True
        btnExit.Enabled = True
        Me.Cursor = Cursors.Default
        Return False
      End If

      'if we get this far then the old files have either been renamed or deleted, so new
      'ones can now be created from the template.
      '
      'Set up MiniBill with rates
      System.IO.File.Copy(sTemplateMiniBill, sCreatedMiniBill)
      System.IO.File.Copy(sTemplateMiniBillWithRates, sCreatedMiniBillWithRates)
      System.IO.File.Copy(sTemplateBoQ, sCreatedBoQ)
      System.IO.File.Copy(sTemplateBoQWithRates, sCreatedBoQWithRates)
      'remove the read only attributes if they exist.
      System.IO.File.SetAttributes(sCreatedMiniBill, System.IO.FileAttributes.Normal)
      System.IO.File.SetAttributes(sCreatedMiniBillWithRates, System.IO.FileAttributes.Normal)
      System.IO.File.SetAttributes(sCreatedBoQ, System.IO.FileAttributes.Normal)
      System.IO.File.SetAttributes(sCreatedBoQWithRates, System.IO.FileAttributes.Normal)
    Catch ex As Exception
      ' Any exception in this step, including a failed copy, returns False after an optional
      ' debugger break.
      If Debugger.IsAttached Then Stop
      Return False
    End Try
    myfile = Nothing
    Return True
  End Function

  ''' <summary>
  ''' Builds a Minibill_Job tree from the Sites, SubSites and JobSheet tables. For each rate it
  ''' attaches the chosen contractor's rate, the line value and the markup contributions found in
  ''' t.CalculateJobValue. It then sorts and calculates the tree and exports it to both MiniBill
  ''' files. It returns False when the contractor is missing from the calculation or on any
  ''' exception.
  ''' </summary>
  Private Function ChooseThis_Step2_MiniBillNEW() As Boolean
    Dim bNoErrors As Boolean = True
    ' Column names in the job tables; names starting "sNew" are also read from the job tables in
    ' this route, not from the sheet.
    Dim sOrigSiteName As String = "SiteID"
    Dim sOrigSSiteName As String = "SSiteID"
    Dim sOrigCodeName As String = "Code"
    Dim sOrigQtyName As String = "Quantity"
    Dim sOrigDescName As String = "Description"
    Dim sNewSiteName As String = "SiteName"
    Dim sNewSSiteName As String = "SSiteName"
    Dim sNewEngName As String = "English"
    Dim sNewUnitName As String = "Unit"
    Dim sNewCommName As String = "Comments"
    Try
      Dim sRateCol As String = "Col" & tWhichContr

      ' CalculateJobValue returns one entry per contractor; the loop keeps the last entry whose
      ' ContID equals tWhichContr.
      Dim RetData As List(Of ContractorJobCalc2017) = t.CalculateJobValue
      Dim ThisContractor As ContractorJobCalc2017 = Nothing
      For Each ContractorJob As ContractorJobCalc2017 In RetData
        If ContractorJob.ContID = tWhichContr Then
          ThisContractor = ContractorJob
        End If
      Next

      If ThisContractor Is Nothing Then
        Return False
      End If

      ChooseThis_SetButton("Calculating Job Value")
      RetData = t.CalculateJobValue
      Dim Job As New Minibill_Job
      ' Only the first JobDetails row is read; with no row, both header fields become "n/k".
      If t.dsTenSoR.Tables("JobDetails").Rows.Count >= 1 Then
        Job.JobDetails = CStr(t.dsTenSoR.Tables("JobDetails").Rows(0).Item("Description"))
        Job.JobName = CStr(t.dsTenSoR.Tables("JobDetails").Rows(0).Item("RoadNames"))
      Else
        Job.JobDetails = "n/k"
        Job.JobName = "n/k"
      End If
      Job.t = t
      Job.Sites = New List(Of Minibill_Site)
      Dim Site As Minibill_Site, Subsite As Minibill_Subsite, SiteRow As DataRow, SubsiteRow As DataRow, Rate As Minibill_Rate, RateRow As DataRow
      ' Deleted rows are skipped at every level, because reading the items of a deleted DataRow
      ' throws.
      For Each SiteRow In t.dsTenSoR.Tables("Sites").Rows
        If SiteRow.RowState <> DataRowState.Deleted Then
          Site = New Minibill_Site
          Site.SiteID = CStr(SiteRow.Item(sOrigSiteName))
          Site.SiteName = CStr(SiteRow.Item(sNewSiteName))
          Site.Subsites = New List(Of Minibill_Subsite)
          ' Subsites and then rates are matched by filter strings on SiteID and SSiteID, so each
          ' rate is nested only under the site and subsite whose IDs it carries.
          For Each SubsiteRow In t.dsTenSoR.Tables("SubSites").Select("SiteID='" & Site.SiteID & "'")
            If SubsiteRow.RowState <> DataRowState.Deleted Then
              Subsite = New Minibill_Subsite
              Subsite.SubSiteID = CStr(SubsiteRow.Item(sOrigSSiteName))
              Subsite.SubSiteName = CStr(SubsiteRow.Item(sNewSSiteName))
              Subsite.Rates = New List(Of Minibill_Rate)
              For Each RateRow2 As DataRow In t.dsTenSoR.Tables("JobSheet").Select("SiteID='" & Site.SiteID & "' AND SSiteID='" & Subsite.SubSiteID & "'")
                If RateRow2.RowState <> DataRowState.Deleted Then
                  Rate = New Minibill_Rate
                  With Rate
                    .RateCode = CDbl(RateRow2.Item(sOrigCodeName))
                    ' The first RateDescs child row supplies the text fields; a JobSheet row
                    ' without one throws here, and the whole step returns False.
                    RateRow = RateRow2.GetChildRows("RateDescs")(0)
                    .Description = CStr(RateRow.Item(sOrigDescName))
                    .English = CStr(RateRow.Item(sNewEngName))
                    ' A rate is a heading when its Heads text is not empty after "RG" is removed.
                    ' So "RG" alone or an empty value is not a heading, while "H1" is. Headings
                    ' export with blank Rate, Value and Qty.
                    .IsHeading = Not String.IsNullOrEmpty(RateRow.Item("Heads").ToString.Replace("RG", String.Empty))
                    .Comments = RateRow2(sNewCommName).ToString
                    .Unit = CStr(IIf(IsDBNull(RateRow.Item(sNewUnitName)), String.Empty, RateRow.Item(sNewUnitName)))
                    ' A null Unit becomes an empty string and a null Quantity becomes 0, so the
                    ' object tree never holds DBNull.
                    .Qty = CDec(IIf(IsDBNull(RateRow2.Item(sOrigQtyName)), 0, RateRow2.Item(sOrigQtyName)))
                    ' A null rate and the two special values tested next are all exported as 0;
                    ' any other value is converted to Decimal.
                    If IsDBNull(RateRow2.Item(sRateCol)) Then
                      .Rate = 0
                    ElseIf RateRow2.Item(sRateCol) = -214747.99 OrElse RateRow2.Item(sRateCol) = -214747.77 Then
                      .Rate = 0
                    Else
                      .Rate = CDec(RateRow2.Item(sRateCol))
                    End If
                    Dim ThisRate As RowWithMarkup2017 = Nothing
                    ' Finds the contractor's calculated line with the same code, site and subsite,
                    ' and the last match wins. With no match, the rate's Value is 0 and it carries
                    ' no markup.
                    For Each x As RowWithMarkup2017 In ThisContractor.IndividualRates
                      If CDbl(x.RateCode) = .RateCode AndAlso x.SiteID = Site.SiteID AndAlso x.SubSiteID = Subsite.SubSiteID Then
                        ThisRate = x
                      End If
                    Next

                    .Markup = New Dictionary(Of Double, Minibill_Markup)
                    If ThisRate Is Nothing Then
                      .Value = 0
                    Else
                      .Value = ThisRate.Value
                      ' Each entry pairs a markup code with the amount this line contributes to
                      ' it, and becomes a Minibill_Markup keyed by that code.
                      For Each y As KeyValuePair(Of Decimal, Decimal) In ThisRate.dictRateAndMarkup
                        Dim thisMarkup As New Minibill_Markup
                        thisMarkup.RateCode = CDbl(y.Key)
                        thisMarkup.Value = y.Value
                        ' Where the markup applies is read from the RateDescs child of the first
                        ' JobSheet row with that code: "J" gives Job, "S" gives Site, "U" gives
                        ' Subsite, and anything else gives NoneOfTheAbove. If no JobSheet row has
                        ' the code, indexing (0) throws and the step returns False.
                        Select Case t.dsTenSoR.Tables("JobSheet").Select("[" & sOrigCodeName & "]=" & thisMarkup.RateCode)(0).GetChildRows("RateDescs")(0).Item("ApplyTo").ToString
                          Case "J"
                            thisMarkup.ApplicableTo = Minibill_AppliesTo.Job
                          Case "S"
                            thisMarkup.ApplicableTo = Minibill_AppliesTo.Site
                          Case "U"
                            thisMarkup.ApplicableTo = Minibill_AppliesTo.Subsite
                          Case Else
                            thisMarkup.ApplicableTo = Minibill_AppliesTo.NoneOfTheAbove
                        End Select
                        thisMarkup.MinMax = t.GetRanges(thisMarkup.RateCode)
                        .Markup.Add(CDbl(y.Key), thisMarkup)
                      Next y
                    End If
                  End With
                  Subsite.Rates.Add(Rate)
                End If
              Next RateRow2
              Site.Subsites.Add(Subsite)
            End If
          Next SubsiteRow
          Job.Sites.Add(Site)
        End If
      Next SiteRow

      ' Sorting is done before Calculate and Export, so the sheet rows come out in the same order
      ' as the lists.
      If SitesSorted Then
        Job.SortBySiteName()
      Else
        Job.SortByID()
      End If
      ' Calculate must run before Export. It sets the job, site and subsite Value totals that the
      ' with-rates export prints.
      Job.Calculate()

      If Debugger.IsAttached Then Console.WriteLine("Job value for " & tWhichContrName & " = " & CStr(Job.Value))

      'Add data to spreadsheets
      ChooseThis_SetButton("Copying Data(Minibill 1 of 2 - With Rates)...")
      ' Exports to the two template copies: with rates it writes Rate, Value and the totals, and
      ' without rates only the descriptive columns. Export rethrows any error, and the Catch below
      ' turns it into False.
      Job.Export(sCreatedMiniBillWithRates, True)
      ChooseThis_SetButton("Copying Data(Minibill 2 of 2 - Without Rates)...")
      Job.Export(sCreatedMiniBill, False)
    Catch ex As Exception
      If Debugger.IsAttached Then Stop
      bNoErrors = False
    End Try
    ChooseThis_Step2_MiniBillNEW = bNoErrors
  End Function

  ''' <summary>
  ''' Fills the MiniBill sheet of each copied workbook in two passes, pass 0 without rates and pass
  ''' 1 with Rate and Value. JobSheet rows are walked in site, subsite and code order, and a heading
  ''' row is written whenever the site or subsite changes, before the rate row. On pass 1, each
  ''' rate's value and markup shares are added to rows found through dictSiteTOSSiteTOMarkUpRate and
  ''' to the heading rows held in dictSiteIDTOName. Heading totals build up as numbers and are
  ''' turned into currency text before saving.
  ''' </summary>
  Private Function ChooseThis_Step2_MiniBillOLD() As Boolean
    'New version designed to follow the same structure as the BoQ - everything in alphabetical order.
    Dim bNoErrors As Boolean = True, RowUnique As DataRow, sSite As String, sSSite As String
    Dim RowRateCalcArr() As DataRow
    Dim RowRateCalc As DataRow, iSheet As Integer
    Dim dThisRowLabour As Decimal, dTotSum As Decimal
    Dim RowSubTot() As DataRow, ExpThisMarkup As RowWithMarkup, Rowdata As DataRow, MaxSSite As String = String.Empty
    Dim arr() As JobCalc, iSiteID As String, tSubID As String, rRowCodeInt As Decimal, doAppendRow As Boolean
    Dim rowData2 As DataRow() = Nothing, RowJobMarkup As DataRow, MaxSSiteID As String
    Dim sOrigSiteName As String = "SiteID"
    Dim sOrigSSiteName As String = "SSiteID"
    Dim sOrigValueName As String = "Value"
    Dim sOrigCodeName As String = "Code"
    Dim sOrigRateName As String = "Rate"
    Dim sOrigQtyName As String = "Quantity"
    Dim sOrigThemRateName As String = "ThismRate"
    Dim sNewSiteName As String = "Site Name"
    Dim sNewSSiteName As String = "Subsite Name"
    Dim sNewCodeName As String = "Rate Code"
    Dim sNewDescName As String = "Description"
    Dim sOrigSiteLabel As String = "SiteName"
    Dim sOrigSSiteLabel As String = "SSiteName"
    Dim sNewEngName As String = "English"
    Dim sNewQtyName As String = "Qty"
    Dim sNewUnitName As String = "Unit"
    Dim sNewCommName As String = "Comments"
    ' Heading rows keyed by site ID, or by site ID followed by subsite ID, and filled only on pass
    ' 1. Their Description cell collects value totals, and their English cell collects markup that
    ' went to rows in other subsites.
    Dim dictSiteIDTOName As New Dictionary(Of String, DataRow)
    Try
      For iSheet = 0 To 1 'iSheet = 0(values only) /= 1(with values and rates)
        'setup the spreadsheets for adding data in this suboutine.
        sSite = String.Empty : sSSite = String.Empty
        If iSheet = 1 Then
          ' Each pass opens its own workbook, pass 1 the with-rates copy.
          MyConnection = New OleDb.OleDbConnection(frmMain.t.GiveMeAConnectionString(sCreatedMiniBillWithRates, False))
        Else
          MyConnection = New OleDb.OleDbConnection(frmMain.t.GiveMeAConnectionString(sCreatedMiniBill, False))
        End If
        dTotSum = 0
        ' The adapter reads the sheet only to learn its columns. Rows.Clear removes the template
        ' rows from the table without marking them deleted, so Update issues inserts only.
        MyCommand = New OleDb.OleDbDataAdapter("select * from [MiniBill$]", MyConnection)
        ' The command builder derives the INSERT from the select; square-bracket quoting allows
        ' column names with spaces such as "Site Name".
        Dim builder As OleDb.OleDbCommandBuilder = New OleDb.OleDbCommandBuilder(MyCommand)
        builder.QuotePrefix = "["
        builder.QuoteSuffix = "]"
        MyCommand.InsertCommand = builder.GetInsertCommand()
        DS = New DataSet()
        MyCommand.Fill(DS)
        Dim myTable As DataTable = DS.Tables(0)
        myTable.Rows.Clear()

        ChooseThis_SetButton("Copying Data(Minibill " & CStr(iSheet + 1) & " of 2)...")
        ' Adds expression columns holding the site and subsite names so JobSheet can be sorted by
        ' name. The test on JobSheet's SN column keeps the columns from being added twice, since a
        ' duplicate column name would throw. Once they exist, rows take the ID sort in the Else
        ' branch.
        If SitesSorted = True And t.dsTenSoR.Tables("JobSheet").Columns.Contains("SN") = False Then
          t.dsTenSoR.Tables("SubSites").Columns.Add("SN", GetType(String), "Parent(rSites).SiteName")
          t.dsTenSoR.Tables("JobSheet").Columns.Add("SSN", GetType(String), "Parent(rSSites).SSiteName")
          t.dsTenSoR.Tables("JobSheet").Columns.Add("SN", GetType(String), "Parent(rSSites).SN")
          ' Sorts by site name, subsite name and then code; CurrentRows leaves out deleted rows.
          RowRateCalcArr = t.dsTenSoR.Tables("JobSheet").Select(String.Empty, "SN , SSN , [Code]", DataViewRowState.CurrentRows)
        Else
          RowRateCalcArr = t.dsTenSoR.Tables("JobSheet").Select(String.Empty, "SiteId , SSiteID , [Code]", DataViewRowState.CurrentRows)
        End If
        For rRow As Integer = 0 To RowRateCalcArr.GetLength(0) - 1
          RowRateCalc = RowRateCalcArr(rRow)
          iSiteID = CStr(RowRateCalc(sOrigSiteName))
          tSubID = CStr(RowRateCalc(sOrigSSiteName))
          rRowCodeInt = CDec(RowRateCalc(sOrigCodeName))
          doAppendRow = True
          ' Finds or creates the sheet row for this site, subsite and code. A row already in the
          ' dictionary, created earlier when another rate's markup pointed at this code, is
          ' reused. It is added to the table only if its Rate Code cell is still empty, meaning it
          ' has not been written yet. New rows enter the dictionary only on pass 1.
          If dictSiteTOSSiteTOMarkUpRate.ContainsKey(iSiteID) Then
            'we've already seen the sitename
            If dictSiteTOSSiteTOMarkUpRate(iSiteID).ContainsKey(tSubID) Then
              'we've already seen the subsite
              If dictSiteTOSSiteTOMarkUpRate(iSiteID)(tSubID).ContainsKey(rRowCodeInt) Then
                'we've already seen the ratecode
                Rowdata = dictSiteTOSSiteTOMarkUpRate(iSiteID)(tSubID)(rRowCodeInt)
                doAppendRow = IsDBNull(Rowdata.Item(sNewCodeName))
              Else
                'add the Rate to the dictionary (all except code will be filled later)
                Rowdata = myTable.NewRow
                If iSheet = 1 Then
                  Rowdata.Item(sOrigValueName) = 0
                  dictSiteTOSSiteTOMarkUpRate(iSiteID)(tSubID).Add(rRowCodeInt, Rowdata)
                End If
              End If
            Else
              'add the subsite to the dictionary (all except rate will be filled later)
              Rowdata = myTable.NewRow
              If iSheet = 1 Then
                Rowdata.Item(sOrigValueName) = 0
                dictSiteTOSSiteTOMarkUpRate(iSiteID).Add(tSubID, New Dictionary(Of Decimal, DataRow))
                dictSiteTOSSiteTOMarkUpRate(iSiteID)(tSubID).Add(rRowCodeInt, Rowdata)
              End If
            End If
          Else
            'add the Site to the dictionary (all except subsite and rate will be filled later)
            Rowdata = myTable.NewRow
            If iSheet = 1 Then
              Rowdata.Item(sOrigValueName) = 0
              dictSiteTOSSiteTOMarkUpRate.Add(iSiteID, New Dictionary(Of String, Dictionary(Of Decimal, DataRow)))
              dictSiteTOSSiteTOMarkUpRate(iSiteID).Add(tSubID, New Dictionary(Of Decimal, DataRow))
              dictSiteTOSSiteTOMarkUpRate(iSiteID)(tSubID).Add(rRowCodeInt, Rowdata)
            End If
          End If
          ' sSite and sSSite hold the names of the last heading written. Comparing them with this
          ' row's names picks one of three cases: the same subsite, a new subsite in the same
          ' site, or a new site.
          RowUnique = RowRateCalc.GetParentRow("rSSites")
          ' Same site and subsite: the rate row gets blank Site Name and Subsite Name cells.
          If sSite = RowUnique.GetParentRow("rSites").Item(sOrigSiteLabel) And sSSite = RowUnique.Item(sOrigSSiteLabel) Then
            'Code here is still in an existing Site/SSite
            Rowdata.Item(sNewSiteName) = String.Empty
            Rowdata.Item(sNewSSiteName) = String.Empty
          ElseIf sSite = RowUnique.GetParentRow("rSites").Item(sOrigSiteLabel) And sSSite <> RowUnique.Item(sOrigSSiteLabel) Then
            'Code is in a new SSite
            'so print the Subtotal for the last SSite
            sSSite = CStr(RowUnique.Item(sOrigSSiteLabel))
            Rowdata.Item(sNewSiteName) = String.Empty
            Rowdata.Item(sNewSSiteName) = sSSite
            Rowdata.Item(sNewCodeName) = String.Empty
            ' Labour for this single subsite, from t.CalcJob filtered to its SSiteID; the "2"
            ' variants are used from version 13.
            arr = t.CalcJob(tWhichContr, "SSiteID IN ('" & RowUnique.Item(sOrigSSiteName) & "')")
            If t.iCurrJobVersion >= 13 Then
              dThisRowLabour = t.AddUpJobCalc2(arr) 'puts in the labour but not the markup.
            Else
              dThisRowLabour = t.AddUpJobCalc(arr) 'puts in the labour but not the markup.
            End If
            If RowUnique.Item(sOrigSSiteLabel) = t.sNameOfMarkupSSite Then
              If dTotSum = 0 Then 'no Job markup but we still need to knw what this is.
                If t.iCurrJobVersion >= 13 Then
                  dThisRowLabour = dThisRowLabour + t.AddUpJobMarkup2(t.CalcJob(tWhichContr, "SiteID IN ('" & RowUnique.Item(sOrigSiteName) & "')")) 'puts in the subsite's portion of the Job Markup
                Else
                  dThisRowLabour = dThisRowLabour + t.AddUpJobMarkup(t.CalcJob(tWhichContr, "SiteID IN ('" & RowUnique.Item(sOrigSiteName) & "')")) 'puts in the subsite's portion of the Job Markup
                End If
              Else
                dThisRowLabour = dThisRowLabour + dTotSum
              End If
            Else
              If t.iCurrJobVersion >= 13 Then
                dThisRowLabour = dThisRowLabour - t.AddUpJobMarkup2(arr) 'puts in the subsite's portion of the Job Markup
                dTotSum = dTotSum + t.AddUpJobMarkup2(arr) 'put the markup value aside until an MSS is encountered
              Else
                dThisRowLabour = dThisRowLabour - t.AddUpJobMarkup(arr) 'puts in the subsite's portion of the Job Markup
                dTotSum = dTotSum + t.AddUpJobMarkup(arr) 'put the markup value aside until an MSS is encountered
              End If
            End If

            'First of all print the subsite line
            Rowdata.Item(sNewEngName) = String.Empty
            Rowdata.Item(sNewUnitName) = String.Empty
            Rowdata.Item(sNewQtyName) = DBNull.Value
            Rowdata.Item(sNewCommName) = String.Empty
            If iSheet = 1 Then
              Rowdata.Item(sOrigValueName) = DBNull.Value
            End If
            If doAppendRow Then
              myTable.Rows.Add(Rowdata)
            End If
            doAppendRow = False
            If iSheet = 1 Then
              ' These zeros start the numeric totals that later rate rows add to; they are
              ' converted to text after the walk.
              Rowdata.Item(sNewDescName) = 0
              Rowdata.Item(sNewEngName) = 0
              ' Registered under site ID plus subsite ID, so later rate rows in this subsite can
              ' add to its totals.
              dictSiteIDTOName.Add(iSiteID & tSubID, Rowdata)
            End If
            'Then print the Rate Line
            Rowdata = myTable.NewRow
            If iSheet = 1 Then
              ' The new rate row replaces whatever row the dictionary held for this site, subsite
              ' and code.
              dictSiteTOSSiteTOMarkUpRate(iSiteID)(tSubID)(rRowCodeInt) = Rowdata
            End If
            If iSheet = 1 Then
              Rowdata.Item(sOrigValueName) = 0
            End If
            Rowdata.Item(sNewSiteName) = String.Empty
            Rowdata.Item(sNewSSiteName) = String.Empty
          Else
            'Code is in a new Site
            'so print the Subtotal for the last SSite
            RowUnique = RowRateCalc.GetParentRow("rSSites")
            sSite = CStr(RowUnique.GetParentRow("rSites").Item(sOrigSiteLabel))
            sSSite = CStr(RowUnique.Item(sOrigSSiteLabel))
            Rowdata.Item(sNewSiteName) = sSite
            Rowdata.Item(sNewSSiteName) = String.Empty
            Rowdata.Item(sNewCodeName) = String.Empty
            ' Builds an IN list of every subsite ID in the site. For subsites 1 and 2 the loop
            ' produces "( '1' , '2' ,", the trailing comma is removed and ")" is appended. The ID
            ' of the subsite named t.sNameOfMarkupSSite is kept in MaxSSite for the Compute
            ' filter.
            RowSubTot = t.dsTenSoR.Tables("SubSites").Select("SiteID = '" & RowUnique.GetParentRow("rSites").Item(sOrigSiteName) & "'")
            'to total up to the subsite actual being worked on
            MaxSSiteID = "("
            For Each DataRow_Subsite As DataRow In RowSubTot
              MaxSSiteID &= " '" & DataRow_Subsite.Item(sOrigSSiteName).ToString & "' ,"
              If DataRow_Subsite.Item(sOrigSSiteLabel) = t.sNameOfMarkupSSite Then
                MaxSSite = DataRow_Subsite.Item(sOrigSSiteName).ToString
              End If
            Next DataRow_Subsite
            MaxSSiteID = MaxSSiteID.Remove(MaxSSiteID.Length - 1, 1)
            MaxSSiteID &= ")"
            'Code is in a new Site so need to pick up linemarkup for all of the subsites listed above
            arr = t.CalcJob(tWhichContr, "SSiteID IN " & MaxSSiteID) 'select all the lines in the subsite
            If t.iCurrJobVersion >= 13 Then
              dThisRowLabour = t.AddUpJobCalc2(arr) 'put in the labour
              dThisRowLabour = dThisRowLabour - t.AddUpJobMarkup2(arr) 'puts in the subsite's portion of the Job Markup
              dTotSum = dTotSum + t.AddUpJobMarkup2(arr) 'put the markup value aside until an MSS is encountered
            Else
              dThisRowLabour = t.AddUpJobCalc(arr) 'put in the labour
            End If

            dTotSum = 0

            'First of all print the subsite line
            Rowdata.Item(sNewEngName) = String.Empty
            Rowdata.Item(sNewUnitName) = String.Empty
            Rowdata.Item(sNewQtyName) = DBNull.Value
            Rowdata.Item(sNewCommName) = String.Empty
            If iSheet = 1 Then
              Rowdata.Item(sOrigValueName) = DBNull.Value
            End If
            If doAppendRow Then
              myTable.Rows.Add(Rowdata)
            End If
            If iSheet = 1 Then
              Rowdata.Item(sNewDescName) = 0
              Rowdata.Item(sNewEngName) = 0
              ' The site heading is keyed by site ID alone, so site totals and subsite totals stay
              ' on separate rows.
              dictSiteIDTOName.Add(iSiteID, Rowdata)
            End If

            'Then print the Rate Line
            Rowdata = myTable.NewRow
            If iSheet = 1 Then
              dictSiteTOSSiteTOMarkUpRate(iSiteID)(tSubID)(rRowCodeInt) = Rowdata
            End If
            If iSheet = 1 Then
              Rowdata.Item(sOrigValueName) = 0
            End If
            Rowdata.Item(sNewSiteName) = String.Empty
            Rowdata.Item(sNewSSiteName) = sSSite
            Rowdata.Item(sNewCodeName) = String.Empty

            arr = t.CalcJob(tWhichContr, "SSiteID IN ('" & RowUnique.Item(sOrigSSiteName) & "')")
            If t.iCurrJobVersion >= 13 Then
              dThisRowLabour = t.AddUpJobCalc2(arr) 'puts in the labour but not the markup.
            Else
              dThisRowLabour = t.AddUpJobCalc(arr) 'puts in the labour but not the markup.
            End If
            If RowUnique.Item(sOrigSSiteLabel) = t.sNameOfMarkupSSite Then
              If dTotSum = 0 Then 'no Job markup but we still need to knw what this is.
                If t.iCurrJobVersion >= 13 Then
                  dThisRowLabour = dThisRowLabour + t.AddUpJobMarkup2(t.CalcJob(tWhichContr, "SiteID IN ('" & RowUnique.Item(sOrigSiteName) & "')")) 'puts in the subsite's portion of the Job Markup
                Else
                  dThisRowLabour = dThisRowLabour + t.AddUpJobMarkup(t.CalcJob(tWhichContr, "SiteID IN ('" & RowUnique.Item(sOrigSiteName) & "')")) 'puts in the subsite's portion of the Job Markup
                End If
              Else
                dThisRowLabour = dThisRowLabour + dTotSum
              End If
            Else
              If t.iCurrJobVersion >= 13 Then
                dThisRowLabour = dThisRowLabour - t.AddUpJobMarkup2(arr) 'puts in the subsite's portion of the Job Markup
                dTotSum = dTotSum + t.AddUpJobMarkup2(arr) 'put the markup value aside until an MSS is encountered
              Else
                dThisRowLabour = dThisRowLabour - t.AddUpJobMarkup(arr) 'puts in the subsite's portion of the Job Markup
                dTotSum = dTotSum + t.AddUpJobMarkup(arr) 'put the markup value aside until an MSS is encountered
              End If
            End If

            'First of all print the subsite line
            Rowdata.Item(sNewEngName) = String.Empty
            Rowdata.Item(sNewUnitName) = String.Empty
            Rowdata.Item(sNewQtyName) = DBNull.Value
            Rowdata.Item(sNewCommName) = String.Empty
            If iSheet = 1 Then
              Rowdata.Item(sOrigValueName) = DBNull.Value
            End If
            ' The site heading and the subsite heading are each added only while doAppendRow is
            ' True.
            If doAppendRow Then
              myTable.Rows.Add(Rowdata)
            End If
            doAppendRow = False
            If iSheet = 1 Then
              Rowdata.Item(sNewDescName) = 0
              Rowdata.Item(sNewEngName) = 0
              dictSiteIDTOName.Add(iSiteID & tSubID, Rowdata)
            End If
            'Then print the Rate Line
            Rowdata = myTable.NewRow
            If iSheet = 1 Then
              dictSiteTOSSiteTOMarkUpRate(iSiteID)(tSubID)(rRowCodeInt) = Rowdata
            End If
            If iSheet = 1 Then
              Rowdata.Item(sOrigValueName) = 0
            End If
            Rowdata.Item(sNewSiteName) = String.Empty
            Rowdata.Item(sNewSSiteName) = String.Empty
          End If

          'Next we'll copy across the info from the original

          'reset variables Rate, Qty, Value, unit and english
          Rowdata.Item(sNewCodeName) = RowRateCalc.Item(sOrigCodeName)
          Rowdata.Item(sNewDescName) = RowRateCalc.GetChildRows("RateDescs")(0).Item(sNewDescName)
          Rowdata.Item(sNewEngName) = RowRateCalc.GetChildRows("RateDescs")(0).Item(sNewEngName)
          Rowdata.Item(sNewUnitName) = IIf(IsDBNull(RowRateCalc.GetChildRows("RateDescs")(0).Item(sNewUnitName)), DBNull.Value, RowRateCalc.GetChildRows("RateDescs")(0).Item(sNewUnitName))
          Rowdata.Item(sNewQtyName) = IIf(IsDBNull(RowRateCalc.Item(sOrigQtyName)), DBNull.Value, RowRateCalc.Item(sOrigQtyName))
          Rowdata.Item(sNewCommName) = RowRateCalc.Item(sNewCommName)
          If iSheet = 1 Then
            If t.iCurrJobVersion >= 13 Then
              ' Rate is filled from ThismRate only when Quantity is not null; a line with no
              ' quantity shows no rate.
              Rowdata.Item(sOrigRateName) = IIf(IsDBNull(RowRateCalc.Item(sOrigQtyName)), DBNull.Value, RowRateCalc.Item(sOrigThemRateName))

              ' The line value for the chosen contractor is added to the rate row, the site
              ' heading total and the subsite heading total.
              ExpThisMarkup = t.CalculateRowAndMarkup(RowRateCalc, tWhichContr, CStr(RowRateCalc.Item(sOrigSiteName)), CStr(RowRateCalc.Item(sOrigSSiteName)))
              Rowdata.Item(sOrigValueName) += ExpThisMarkup.Value
              ' These lookups need the site and subsite headings to have been registered on this
              ' pass; a missing key throws KeyNotFoundException and the step returns False.
              dictSiteIDTOName.Item(iSiteID).Item(sNewDescName) += ExpThisMarkup.Value
              dictSiteIDTOName.Item(iSiteID & tSubID).Item(sNewDescName) += ExpThisMarkup.Value
              If IsDBNull(Rowdata.Item(sOrigRateName)) And ExpThisMarkup.Value = 0 Then
                Rowdata.Item(sOrigRateName) = DBNull.Value
              End If

              'now add the markups if necc.
              For Each KeyValuesPair As KeyValuePair(Of Decimal, Decimal) In ExpThisMarkup.dictRateAndMarkup
                If KeyValuesPair.Key = RowRateCalc.Item(sOrigCodeName) Then
                  'this says apply the markup to itself
                  Rowdata.Item(sOrigValueName) += ExpThisMarkup.Value
                  dictSiteIDTOName.Item(iSiteID & tSubID).Item(sNewDescName) += ExpThisMarkup.Value
                Else
                  'this row shouldn't be left to run riot as it won't have the geo bt. on it, so we need the pattern
                  'we use the approach of getting the first occurrence of KeyValuesPair.Key into the dictionary
                  rowData2 = RowRateCalc.Table.Select("Code=" & KeyValuesPair.Key & " AND SSiteID='" & RowRateCalc(sOrigSSiteName) & "'")
                  If rowData2.Length > 0 Then
                    RowJobMarkup = rowData2(0)
                    If dictSiteTOSSiteTOMarkUpRate.ContainsKey(RowJobMarkup.Item(sOrigSiteName)) = False Then
                      dictSiteTOSSiteTOMarkUpRate.Add(RowJobMarkup.Item(sOrigSiteName), New Dictionary(Of String, Dictionary(Of Decimal, DataRow)))
                    End If
                    If dictSiteTOSSiteTOMarkUpRate(RowJobMarkup.Item(sOrigSiteName)).ContainsKey(RowJobMarkup(sOrigSSiteName)) = False Then
                      dictSiteTOSSiteTOMarkUpRate(RowJobMarkup.Item(sOrigSiteName)).Add(RowJobMarkup(sOrigSSiteName), New Dictionary(Of Decimal, DataRow))
                    End If
                    If dictSiteTOSSiteTOMarkUpRate(RowJobMarkup.Item(sOrigSiteName))(RowJobMarkup(sOrigSSiteName)).ContainsKey(KeyValuesPair.Key) = False Then
                      ' The new row is not added to the table here. When the main loop later
                      ' reaches that site, subsite and code, it finds this row with an empty Rate
                      ' Code and adds it, with the markup already in Value.
                      Dim RowToAdd As DataRow = myTable.NewRow
                      If iSheet = 1 Then
                        RowToAdd.Item(sOrigValueName) = 0
                      End If
                      dictSiteTOSSiteTOMarkUpRate(RowJobMarkup.Item(sOrigSiteName))(RowJobMarkup(sOrigSSiteName)).Add(KeyValuesPair.Key, RowToAdd)
                    End If
                    'append markup value to markup subtotal, then to subsite thing markup cell(hence why we need 2 dictionaries)
                    dictSiteTOSSiteTOMarkUpRate(RowJobMarkup.Item(sOrigSiteName))(RowJobMarkup(sOrigSSiteName))(KeyValuesPair.Key).Item(sOrigValueName) += KeyValuesPair.Value
                    If dictSiteIDTOName.ContainsKey(RowJobMarkup.Item(sOrigSiteName)) Then
                      dictSiteIDTOName.Item(RowJobMarkup.Item(sOrigSiteName)).Item(sNewDescName) += KeyValuesPair.Value
                    End If
                    If dictSiteIDTOName.ContainsKey(RowJobMarkup.Item(sOrigSiteName) & RowJobMarkup.Item(sOrigSSiteName)) Then
                      dictSiteIDTOName.Item(RowJobMarkup.Item(sOrigSiteName) & RowJobMarkup.Item(sOrigSSiteName)).Item(sNewDescName) += KeyValuesPair.Value
                    End If
                    If Not (RowJobMarkup.Item(sOrigSiteName) = iSiteID And RowJobMarkup.Item(sOrigSSiteName) = tSubID) Then
                      dictSiteIDTOName.Item(iSiteID & tSubID).Item(sNewEngName) += KeyValuesPair.Value
                    End If
                  Else
                    ' Second choice: any JobSheet row with the markup code in the same site.
                    rowData2 = RowRateCalc.Table.Select("Code=" & KeyValuesPair.Key & " AND SiteID='" & RowRateCalc.Item(sOrigSiteName) & "'")
                    If rowData2.Length > 0 Then
                      RowJobMarkup = rowData2(0)
                      If dictSiteTOSSiteTOMarkUpRate.ContainsKey(RowJobMarkup.Item(sOrigSiteName)) = False Then
                        dictSiteTOSSiteTOMarkUpRate.Add(RowJobMarkup.Item(sOrigSiteName), New Dictionary(Of String, Dictionary(Of Decimal, DataRow)))
                      End If
                      If dictSiteTOSSiteTOMarkUpRate(RowJobMarkup.Item(sOrigSiteName)).ContainsKey(RowJobMarkup.Item(sOrigSSiteName)) = False Then
                        dictSiteTOSSiteTOMarkUpRate(RowJobMarkup.Item(sOrigSiteName)).Add(RowJobMarkup.Item(sOrigSSiteName), New Dictionary(Of Decimal, DataRow))
                      End If
                      If dictSiteTOSSiteTOMarkUpRate(RowJobMarkup.Item(sOrigSiteName))(RowJobMarkup.Item(sOrigSSiteName)).ContainsKey(KeyValuesPair.Key) = False Then
                        Dim RowToAdd As DataRow = myTable.NewRow
                        If iSheet = 1 Then
                          RowToAdd.Item(sOrigValueName) = 0
                        End If
                        dictSiteTOSSiteTOMarkUpRate(RowJobMarkup.Item(sOrigSiteName))(RowJobMarkup.Item(sOrigSSiteName)).Add(KeyValuesPair.Key, RowToAdd)
                      End If
                      'append markup value to markup subtotal, then to subsite thing markup cell(hence why we need 2 dictionaries)
                      dictSiteTOSSiteTOMarkUpRate(RowJobMarkup.Item(sOrigSiteName))(RowJobMarkup.Item(sOrigSSiteName))(KeyValuesPair.Key).Item(sOrigValueName) += KeyValuesPair.Value
                      If dictSiteIDTOName.ContainsKey(RowJobMarkup.Item(sOrigSiteName)) Then
                        dictSiteIDTOName.Item(RowJobMarkup.Item(sOrigSiteName)).Item(sNewDescName) += KeyValuesPair.Value
                      End If
                      If dictSiteIDTOName.ContainsKey(RowJobMarkup.Item(sOrigSiteName) & RowJobMarkup.Item(sOrigSSiteName)) Then
                        dictSiteIDTOName.Item(RowJobMarkup.Item(sOrigSiteName) & RowJobMarkup.Item(sOrigSSiteName)).Item(sNewDescName) += KeyValuesPair.Value
                      End If
                      If Not (RowJobMarkup.Item(sOrigSiteName) = iSiteID And RowJobMarkup.Item(sOrigSSiteName) = tSubID) Then
                        dictSiteIDTOName.Item(iSiteID & tSubID).Item(sNewEngName) += KeyValuesPair.Value
                      End If
                    Else
                      ' Last choice: the first JobSheet row anywhere with the markup code. If none
                      ' exists, the amount is not recorded anywhere.
                      rowData2 = RowRateCalc.Table.Select("Code=" & KeyValuesPair.Key)
                      If rowData2.Length > 0 Then
                        RowJobMarkup = rowData2(0)
                        If dictSiteTOSSiteTOMarkUpRate.ContainsKey(RowJobMarkup.Item(sOrigSiteName)) = False Then
                          dictSiteTOSSiteTOMarkUpRate.Add(RowJobMarkup.Item(sOrigSiteName), New Dictionary(Of String, Dictionary(Of Decimal, DataRow)))
                        End If
                        If dictSiteTOSSiteTOMarkUpRate(RowJobMarkup.Item(sOrigSiteName)).ContainsKey(RowJobMarkup.Item(sOrigSSiteName)) = False Then
                          dictSiteTOSSiteTOMarkUpRate(RowJobMarkup.Item(sOrigSiteName)).Add(RowJobMarkup.Item(sOrigSSiteName), New Dictionary(Of Decimal, DataRow))
                        End If
                        If dictSiteTOSSiteTOMarkUpRate(RowJobMarkup.Item(sOrigSiteName))(RowJobMarkup.Item(sOrigSSiteName)).ContainsKey(KeyValuesPair.Key) = False Then
                          Dim RowToAdd As DataRow = myTable.NewRow
                          If iSheet = 1 Then
                            RowToAdd.Item(sOrigValueName) = 0
                          End If
                          dictSiteTOSSiteTOMarkUpRate(RowJobMarkup.Item(sOrigSiteName))(RowJobMarkup.Item(sOrigSSiteName)).Add(KeyValuesPair.Key, RowToAdd)
                        End If
                        'append markup value to markup subtotal, then to subsite thing markup cell(hence why we need 2 dictionaries)
                        dictSiteTOSSiteTOMarkUpRate(RowJobMarkup.Item(sOrigSiteName))(RowJobMarkup.Item(sOrigSSiteName))(KeyValuesPair.Key).Item(sOrigValueName) += KeyValuesPair.Value
                        If dictSiteIDTOName.ContainsKey(RowJobMarkup.Item(sOrigSiteName)) Then
                          dictSiteIDTOName.Item(RowJobMarkup.Item(sOrigSiteName)).Item(sNewDescName) += KeyValuesPair.Value
                        End If
                        If dictSiteIDTOName.ContainsKey(RowJobMarkup.Item(sOrigSiteName) & RowJobMarkup.Item(sOrigSSiteName)) Then
                          dictSiteIDTOName.Item(RowJobMarkup.Item(sOrigSiteName) & RowJobMarkup.Item(sOrigSSiteName)).Item(sNewDescName) += KeyValuesPair.Value
                        End If
                        If Not (RowJobMarkup.Item(sOrigSiteName) = iSiteID And RowJobMarkup.Item(sOrigSSiteName) = tSubID) Then
                          dictSiteIDTOName.Item(iSiteID & tSubID).Item(sNewEngName) += KeyValuesPair.Value
                        End If
                      Else
                        'debugging code for if the code being added isn't on jobsheet
                        If Debugger.IsAttached Then Stop
                      End If
                    End If
                  End If
                End If
              Next
            End If

            ' For version 13 and below the line value is recomputed by formula. Below 13 the
            ' result is written to Value; at 13 it is only compared with the calculated Value and
            ' any difference is logged, when debugging.
            If t.iCurrJobVersion <= 13 Then
              'puts in the subsite's line markup by multiplying rate by qty for THIS site/ssite.
              If t.iCurrJobVersion < 13 Then
                Rowdata.Item(sOrigRateName) = IIf(IsDBNull(RowRateCalc.Item(sOrigQtyName)), DBNull.Value, RowRateCalc.Item(sOrigThemRateName))
              End If
              If Not IsDBNull(Rowdata.Item(sOrigRateName)) And Not IsDBNull(Rowdata.Item(sNewQtyName)) Then
                Select Case CDbl(RowRateCalc(sOrigCodeName))
                  ' For these codes the value is ThisSum / 10000 times the site's ThisSum total,
                  ' leaving out the markup subsite and the listed codes. For example, ThisSum 250
                  ' with a site total of 40,000 gives 250 / 10000 × 40000 = 1,000.
                  Case 3110123, 3110126, 3110129, 3110233, 3130123, 3130126, 3130129
                    oSum = dtJobsheet.Compute("Sum(ThisSum)", "SiteID='" & RowRateCalc(sOrigSiteName) & "' AND NOT SSiteID='" & MaxSSite & "' AND NOT (Code IN (2710123,2710126,2710129,3110123,3110126,3110200,3110233,3130123,3130126))")
                    If IsDBNull(oSum) Then dSumVal = 0 Else dSumVal = CDec(oSum)
                    oSum = RowRateCalc.Item("Thissum")
                    If IsDBNull(oSum) Then oSum = 0
                    dSumCheck = ((CDec(oSum) / 10000I) * dSumVal)
                  ' For these codes the quantity itself is taken as the value.
                  Case 2710123, 2710126, 2710129, 2730123, 2730126, 2730129
                    dSumCheck = CDec(RowRateCalc.Item(sOrigQtyName))
                  ' Every other code gives ThismRate × Quantity, e.g. 12.50 × 4 = 50.
                  Case Else
                    dSumCheck = CDec(RowRateCalc.Item(sOrigThemRateName) * RowRateCalc.Item(sOrigQtyName))
                End Select
                If t.iCurrJobVersion < 13 Then
                  Rowdata.Item(sOrigValueName) = dSumCheck
                Else
                  If Debugger.IsAttached AndAlso dSumCheck <> Rowdata.Item(sOrigValueName) Then
                    Console.WriteLine("btnChooseThis:Rate " & RowRateCalc.Item(sOrigCodeName) & " = (O)" & dSumCheck.ToString("C") & "; (N)" & Rowdata.Item(sOrigValueName))
                  End If
                End If
              End If
              If IsDBNull(Rowdata.Item(sOrigRateName)) And ExpThisMarkup.Value = 0 Then
                Rowdata.Item(sOrigRateName) = DBNull.Value
                Rowdata.Item(sOrigValueName) = DBNull.Value
              End If
            End If
          End If ' to see if we are looking at a 13 spreadsheet (if so, ignore the rate as this is the same as the value at tender)

          ' The rate row is added to the table here only while doAppendRow is still True.
          If doAppendRow Then
            DS.Tables(0).Rows.Add(Rowdata)
          End If
          ' Progress is shown every 25 rows as a share of the last index, e.g. row 50 of 101 rows
          ' shows 50 / 100, which is 50.00 %. With a single row the Double division is 0 / 0, and
          ' NaN is shown.
          If rRow Mod 25 = 0 Then
            ChooseThis_SetButton("Minibill " & CStr(iSheet + 1) & " of 2..." & (rRow / (RowRateCalcArr.GetLength(0) - 1)).ToString("P"))
          End If
        Next
        ChooseThis_SetButton("MiniBill " & CStr(iSheet + 1) & " of 2.Writing")

        ' Turns the heading totals into text. Val reads each number back, zero becomes blank, and
        ' any other amount becomes currency text, with English amounts prefixed by "other Markup
        ' =". On pass 0 the dictionary is still empty, so nothing changes.
        Dim sTemp As String, dVal As Decimal
        For Each pair As KeyValuePair(Of String, DataRow) In dictSiteIDTOName
          dVal = CDec(Val(pair.Value.Item(sNewDescName)))
          If dVal = 0 Then
            pair.Value.Item(sNewDescName) = String.Empty
          Else
            pair.Value.Item(sNewDescName) = dVal.ToString("C")
          End If
          dVal = CDec(Val(pair.Value.Item(sNewEngName)))
          If dVal = 0 Then
            pair.Value.Item(sNewEngName) = String.Empty
          Else
            sTemp = "other Markup ="
            pair.Value.Item(sNewEngName) = sTemp & Val(pair.Value.Item(sNewEngName)).ToString("C")
          End If
        Next

        'Then copy the DS to file and finish this process.
        MyCommand.Update(DS)
      Next iSheet

      If Debugger.IsAttached Then
        'output some debug info to allow us to check the XML file.
        DS.WriteXml(My.Computer.FileSystem.SpecialDirectories.Desktop & "\MiniBilldata.xml")
      End If
    Catch ex As Exception
      If Debugger.IsAttached Then Stop
      bNoErrors = False
    Finally
      ' The dictionary dump runs in Finally when a debugger is attached, so it also prints after a
      ' failure.
      If Debugger.IsAttached Then
        OutputDictionary()
      End If
    End Try
    ChooseThis_Step2_MiniBillOLD = bNoErrors
  End Function

  ''' <summary>
  ''' Fills the BoQ sheet of each copied workbook in two passes, 0 without rates and 1 with them.
  ''' From version 13, JobSheet rows sorted by code become one sheet row per code. Codes whose
  ''' CalcMethod is neither "A" nor empty get one row per JobSheet row, tagged in Comments with the
  ''' site or subsite. A second walk adds quantities and, on pass 1, values and markups to those
  ''' rows, and keeps a rolling job total that blanks job-level rows falling outside their range.
  ''' Older versions use a separate per-code writer that splits long comments.
  ''' </summary>
  Private Function ChooseThis_Step3_BoQ() As Boolean
    Dim bNoErrors As Boolean = True
    Dim sNoSiteIDMessage As String = String.Empty
    Dim RowUnique As DataRow, sSite As String, sSSite As String, RowRateCalcArr() As DataRow, RowRateCalc As DataRow
    Dim rowdataTest As DataRow, iSheet As Integer, dPartRateID As Double = 0, dPartRateQty As Double = 0
    Dim RowSubTot() As DataRow = Nothing
    Dim builder As OleDb.OleDbCommandBuilder
    Dim myTable As DataTable
    Dim descQueueStr As String = String.Empty
    Dim iRowID As Integer, iQueueIndex As Integer
    Dim lCodesWithComments As List(Of DataRow) = Nothing
    Dim dRollingTotal As Decimal = 0D
    Dim dictRateandMarkup As Dictionary(Of Decimal, Decimal)
    Try
      Dim sRateCol As String = "Col" & tWhichContr
      For iSheet = 0 To 1 'iSheet = 0(values only) /= 1(with values and rates)
        'setup the spreadsheets for adding data in this suboutine.
        dRollingTotal = 0D
        If iSheet = 1 Then
          MyConnection = New OleDb.OleDbConnection(frmMain.t.GiveMeAConnectionString(sCreatedBoQWithRates, False))
          lCodesWithComments = New List(Of DataRow)
        Else
          MyConnection = New OleDb.OleDbConnection(frmMain.t.GiveMeAConnectionString(sCreatedBoQ, False))
        End If
        ' As in the MiniBill step, the sheet is read only to learn its columns, and Rows.Clear
        ' leaves an empty table so Update only inserts.
        MyCommand = New OleDb.OleDbDataAdapter("select * from [BoQ$]", MyConnection)
        builder = New OleDb.OleDbCommandBuilder(MyCommand)
        builder.QuotePrefix = "["
        builder.QuoteSuffix = "]"
        MyCommand.InsertCommand = builder.GetInsertCommand()
        DS = New DataSet()
        MyCommand.Fill(DS)
        myTable = DS.Tables(0)
        myTable.Rows.Clear()

        ChooseThis_SetButton("Copying Data(BoQ " & CStr(iSheet + 1) & " of 2)...")
        ' Sorting by code first keeps all rows of one code next to each other, which the
        ' first-occurrence test on dPartRateQty depends on.
        RowRateCalcArr = t.dsTenSoR.Tables("JobSheet").Select(String.Empty, " [Code] , SiteId , SSiteID ", DataViewRowState.CurrentRows)
        If t.iCurrJobVersion >= 13 Then
          For rRow As Integer = 0 To RowRateCalcArr.GetLength(0) - 1
            RowRateCalc = RowRateCalcArr(rRow)
            rowdataTest = myTable.NewRow
            rowdataTest.Item("Rate Code") = RowRateCalc.Item("Code")
            rowdataTest.Item("Description") = RowRateCalc.GetChildRows("RateDescs")(0).Item("Description")
            rowdataTest.Item("English") = RowRateCalc.GetChildRows("RateDescs")(0).Item("English")
            rowdataTest.Item("Unit") = If(IsDBNull(RowRateCalc.GetChildRows("RateDescs")(0).Item("Unit")), DBNull.Value, RowRateCalc.GetChildRows("RateDescs")(0).Item("Unit"))
            rowdataTest.Item("Comments") = RowRateCalc.Item("Comments")

            'For V13 onwards there is only to be ONE row for ALL RATES and thus the first occurrence.
            RowUnique = RowRateCalc.GetParentRow("rSSites")
            sSite = CStr(RowUnique.GetParentRow("rSites").Item("SiteName"))
            sSSite = CStr(RowUnique.Item("SSiteName"))

            ' CalcMethod "A" or empty gives one sheet row per code, added only when the code
            ' differs from the previous row's. Any other method adds a row for every JobSheet row,
            ' its Comments prefixed with the site and subsite names when ApplyTo is "U" or empty,
            ' and with the site name otherwise, e.g. "('North' - 'Area 2') " followed by the row's
            ' own comment.
            Select Case RowRateCalc.Item("CalcMethod").ToString

              Case "A", String.Empty
                'site level add up, so the row only needs adding once(not per subsite) - 
                'i.e. we ignore any RatePair only to be assigned to 
                'the first instance of each Rate if there are two or more.
                If dPartRateQty <> RowRateCalc.Item("Code") Then
                  'no preference so it's on the Rollup or by default - so the first occurrence per site may be added.
                  myTable.Rows.Add(rowdataTest) 'add the sheet on a new row now
                End If

              Case Else
                Select Case RowRateCalc.Item("ApplyTo").ToString
                  Case "U", String.Empty
                    'Any of these three as can all have geos, but U must bepart geos and need sub-site reference.
                    rowdataTest.Item("Comments") = "('" & sSite & "' - '" & sSSite & "') " & RowRateCalc.Item("Comments")
                  Case Else
                    'Any of these three as can all have geos, but U must bepart geos and need sub-site reference.
                    rowdataTest.Item("Comments") = "('" & sSite & "') " & RowRateCalc.Item("Comments")
                End Select
                myTable.Rows.Add(rowdataTest) 'add the sheet on a new row now
            End Select
            ' Remembers this code so the next row's first-occurrence test can compare against it.
            dPartRateQty = CDbl(RowRateCalc.Item("Code"))
            If iSheet = 1 Then
              ' Rows whose ApplyTo is "J" are collected for the job-level range check, which runs
              ' after every value has been summed.
              If RowRateCalc.Item("ApplyTo").ToString = "J" Then
                'Job level add up of valueas so we need to add up the VALUE cells accordingly.
                'now add to the list of rates that need special handling once we've got the total for the entire job
                lCodesWithComments.Add(rowdataTest)
              End If

            End If
          Next rRow
          'Now start the real process of adding things up and putting the figures in.
          For rRow As Integer = 0 To RowRateCalcArr.GetLength(0) - 1
            RowRateCalc = RowRateCalcArr(rRow)
            RowUnique = RowRateCalc.GetParentRow("rSSites")
            ' Finds the sheet row or rows for this code. With one row it is used. With several,
            ' the first whose Comments contain this subsite's name is used. With none, this
            ' JobSheet row is skipped.
            Dim thisData As DataRow() = myTable.Select("[Rate Code]='" & RowRateCalc.Item("Code").ToString & "'")
            'now if this Rate we're working on HERE is already on the row and only ONCE
            ' if is is on the table twice or more then selecting on available preference order of SSite->Site->Anything
            Select Case thisData.Length
              Case 1
                'nothing to do here so just proceed onwards and do nothing
                rowdataTest = thisData(0)
              Case Is > 1
                sSSite = CStr(RowUnique.Item("SSiteName"))
                rowdataTest = Nothing
                For Each specificData As DataRow In thisData
                  If specificData.Item("Comments").ToString.Contains(sSSite) Then
                    'found
                    rowdataTest = specificData
                    Exit For
                  End If
                Next
                If rowdataTest Is Nothing Then Continue For
              Case Else
                Continue For
            End Select
            ' Quantities of all JobSheet rows mapped to one sheet row are summed: the first sets
            ' the cell and later ones add to it.
            If IsDBNull(rowdataTest.Item("Qty")) Then
              rowdataTest.Item("Qty") = RowRateCalc.Item("Quantity")
            Else
              rowdataTest.Item("Qty") += RowRateCalc.Item("Quantity")
            End If

            If iSheet = 1 Then

              ' Below version 15, the value and markup shares come from CalculateRowAndMarkup and
              ' Rate comes from ThismRate. From 15 they come from GetRateWithMarkup filling a
              ' fresh RowWithMarkup2017, and Rate comes from the contractor's Col column, with
              ' null or the two special values written as 0.
              If t.iCurrJobVersion < 15 Then
                Dim RowWithMarkup As RowWithMarkup = t.CalculateRowAndMarkup(RowRateCalc, tWhichContr, CStr(RowRateCalc.Item("SiteID")), CStr(RowRateCalc.Item("SSiteID")))
                If IsDBNull(rowdataTest.Item("Value")) Then
                  rowdataTest.Item("Value") = RowWithMarkup.Value
                Else
                  rowdataTest.Item("Value") += RowWithMarkup.Value
                End If
                dRollingTotal += RowWithMarkup.Value
                rowdataTest.Item("Rate") = If(IsDBNull(RowRateCalc.Item("Quantity")), DBNull.Value, RowRateCalc.Item("ThismRate"))
                dictRateandMarkup = RowWithMarkup.dictRateAndMarkup
              Else
                Dim RowWithMarkup As New RowWithMarkup2017
                RowWithMarkup.dictRateAndMarkup = New Dictionary(Of Decimal, Decimal)
                t.GetRateWithMarkup(RowRateCalc, 0, RowWithMarkup, tWhichContr)
                If IsDBNull(rowdataTest.Item("Value")) Then
                  rowdataTest.Item("Value") = RowWithMarkup.Value
                Else
                  rowdataTest.Item("Value") += RowWithMarkup.Value
                End If
                dRollingTotal += RowWithMarkup.Value
                If IsDBNull(RowRateCalc.Item("Quantity")) Then
                  rowdataTest.Item("Rate") = DBNull.Value
                ElseIf IsDBNull(RowRateCalc.Item(sRateCol)) OrElse RowRateCalc.Item(sRateCol) = -214747.99 OrElse RowRateCalc.Item(sRateCol) = -214747.77 Then
                  rowdataTest.Item("Rate") = 0
                Else
                  rowdataTest.Item("Rate") = RowRateCalc.Item(sRateCol)
                End If
                dictRateandMarkup = RowWithMarkup.dictRateAndMarkup
              End If

              ' rowdataOwn keeps this code's row, because rowdataTest is reused below for the rows
              ' that receive markup.
              Dim rowdataOwn As DataRow = rowdataTest
              For Each KeyValuesPair As KeyValuePair(Of Decimal, Decimal) In dictRateandMarkup
                ' An entry for this row's own code adds to its Value and to the rolling total.
                If KeyValuesPair.Key = RowRateCalc.Item("Code") Then
                  'this says apply the markup to itself
                  rowdataOwn.Item("Value") += KeyValuesPair.Value
                  dRollingTotal += KeyValuesPair.Value
                Else
                  'this row shouldn't be left to run riot as it won't have the geo bt. on it, so we need the pattern
                  thisData = myTable.Select("[Rate Code]='" & CStr(KeyValuesPair.Key) & "'")
                  Select Case thisData.Length
                    Case 1
                      rowdataTest = thisData(0)
                    Case Is > 1
                      sSSite = CStr(RowUnique.Item("SSiteName"))
                      rowdataTest = Nothing
                      For Each specificData As DataRow In thisData
                        If specificData.Item("Comments").ToString.Contains(sSSite) Then
                          'found
                          rowdataTest = specificData
                          Exit For
                        End If
                      Next
                      If rowdataTest Is Nothing Then
                        sSite = CStr(RowUnique.GetParentRow("rSites").Item("SiteName"))
                        rowdataTest = Nothing
                        For Each specificData As DataRow In thisData
                          If specificData.Item("Comments").ToString.Contains(sSite) Then
                            'found
                            rowdataTest = specificData
                            Exit For
                          End If
                        Next
                      End If
                      If rowdataTest Is Nothing Then
                        Continue For
                      End If
                    Case Else
                      Continue For
                  End Select

                  'Now we deal with rate co-ordination for 2017 or higher
                  ' Just add it when MARKUP (and GREEN BOMBS).  CHANGE MADE On the 23rd Feb 2017
                  If IsDBNull(rowdataTest.Item("Value")) Then
                    rowdataTest.Item("Value") = KeyValuesPair.Value
                  Else
                    rowdataTest.Item("Value") += KeyValuesPair.Value
                  End If
                  ' From version 15, markup on codes that apply to the job ("J") stays out of the
                  ' rolling total, while all other markup is counted. Below 15, markup moved to
                  ' other rows is never counted in the total.
                  If t.iCurrJobVersion >= 15 Then
                    'this needs to be done in a fresh way BUT ALSO include the Green Bomb markups.
                    Select Case t.dsTenSoR.Tables("JobSheet").Select("[Code]=" & KeyValuesPair.Key)(0).GetChildRows("RateDescs")(0).Item("ApplyTo").ToString
                      Case "J"
                        'with MARKUPS don't add it to this one!!
                      Case Else
                        dRollingTotal += KeyValuesPair.Value
                    End Select

                  End If


                End If
              Next
            End If
          Next
          ' On pass 1, a row with no Rate and a Value of exactly 0 has its Value blanked so the
          ' cell prints empty. The loop variable hides the form field of the same name.
          For Each dr As DataRow In myTable.Rows
            If iSheet = 1 AndAlso Not IsDBNull(dr.Item("Value")) AndAlso (IsDBNull(dr.Item("Rate")) And dr.Item("Value") = 0) Then
              dr.Item("Value") = DBNull.Value
            End If
          Next

          '
          'Code chunk to change the Justification here.
          '
          If lCodesWithComments IsNot Nothing Then
            ' For each job-level row, GetRanges gives a range. When Min is set, meaning it is not
            ' Decimal.MinValue, and Between rejects the rolling total, the row's Value is blanked.
            ' For example, with a range of 10,000 to 50,000 and a total of 62,000 that Between
            ' rejects, the Value is cleared.
            For Each drCodeWithComments As DataRow In lCodesWithComments
              Dim rowMaxMin As MaxMin = t.GetRanges(CDbl(drCodeWithComments.Item("Rate Code")))
              If rowMaxMin.Min <> Decimal.MinValue Then
                If Not rowMaxMin.Between(dRollingTotal) Then
                  'Within the ranges?  No.  The Green Bombs aren't needed then.
                  drCodeWithComments.Item("Value") = DBNull.Value
                End If
              End If
            Next
          End If
        End If

        'Put values from the datasource in a string, then split that string into sections of less than 254 characters.
        ' Then to add each section as a new row of the same code
        If t.iCurrJobVersion < 13 Or (t.iCurrJobVersion = 13 And CBool(Control.ModifierKeys And Keys.Alt) And CBool(Control.ModifierKeys And Keys.Control) And Environment.UserName = "Sam Tester") Then
          For rRow As Integer = 0 To RowRateCalcArr.GetLength(0) - 1
            RowRateCalc = RowRateCalcArr(rRow)
            RowUnique = RowRateCalc.GetParentRow("rSSites")
            'add a line on each row for ALL codes
            rowdataTest = myTable.NewRow
            oSum = 0
            ' Codes in the first list are written once per JobSheet row, with Quantity as the
            ' value. The second list is also written once per row, with the site-based formula
            ' below. Every other code is written once per code, with a summed quantity and its
            ' comments split over extra rows.
            Select Case CDbl(RowRateCalc.Item("Code"))
              Case 2710123, 2710126, 2710129, 2730123, 2730126, 2730129
                rowdataTest.Item("Rate Code") = RowRateCalc.Item("Code")
                rowdataTest.Item("Description") = RowRateCalc.GetChildRows("RateDescs")(0).Item("Description")
                rowdataTest.Item("English") = RowRateCalc.GetChildRows("RateDescs")(0).Item("English")
                rowdataTest.Item("Unit") = If(IsDBNull(RowRateCalc.GetChildRows("RateDescs")(0).Item("Unit")), DBNull.Value, RowRateCalc.GetChildRows("RateDescs")(0).Item("Unit"))
                rowdataTest.Item("Qty") = RowRateCalc.Item("Quantity")
                If iSheet = 1 Then
                  rowdataTest.Item("Value") = RowRateCalc.Item("Quantity")
                End If
                sSite = CStr(RowUnique.GetParentRow("rSites").Item("SiteName"))
                sSSite = CStr(RowUnique.Item("SSiteName"))
                rowdataTest.Item("Comments") = "('" & sSite & "' - '" & sSSite & "') " & RowRateCalc.Item("Comments")
                myTable.Rows.Add(rowdataTest) 'add the sheet on a new row now
              Case 3110123, 3110126, 3110129, 3110233, 3130123, 3130126, 3130129
                rowdataTest.Item("Rate Code") = RowRateCalc.Item("Code")
                rowdataTest.Item("Description") = RowRateCalc.GetChildRows("RateDescs")(0).Item("Description")
                rowdataTest.Item("English") = RowRateCalc.GetChildRows("RateDescs")(0).Item("English")
                rowdataTest.Item("Unit") = If(IsDBNull(RowRateCalc.GetChildRows("RateDescs")(0).Item("Unit")), DBNull.Value, RowRateCalc.GetChildRows("RateDescs")(0).Item("Unit"))
                rowdataTest.Item("Qty") = RowRateCalc.Item("Quantity")
                If iSheet = 1 Then
                  rowdataTest.Item("Rate") = If(IsDBNull(RowRateCalc.Item("Quantity")), DBNull.Value, RowRateCalc.Item("ThismRate"))
                  If Not IsDBNull(rowdataTest.Item("Rate")) And Not IsDBNull(rowdataTest.Item("Qty")) Then
                    ' The value is ThismRate × Quantity / 10000 times the site's ThisSum total
                    ' without the listed codes, e.g. 2.5 × 100 = 250, / 10000 = 0.025, × 40,000 =
                    ' 1,000.
                    oSum = dtJobsheet.Compute("Sum(ThisSum)", "SiteID='" & RowRateCalc.Item("SiteID") & "' AND NOT (Code IN (2710123,2710126,2710129,3110123,3110126,3110129,3110200,3110233,3120000,3120123,3120126,3120129,3130123,3130126))")
                    If IsDBNull(oSum) Then dSumVal = 0 Else dSumVal = CDec(oSum)
                    If IsDBNull(RowRateCalc.Item("ThismRate")) Then
                      oSum = 0
                    Else
                      oSum = RowRateCalc.Item("ThismRate") * RowRateCalc.Item("Quantity")
                    End If
                    rowdataTest.Item("Value") = ((CDec(oSum) / 10000I) * dSumVal)
                  End If
                End If
                sSite = CStr(RowUnique.GetParentRow("rSites").Item("SiteName"))
                rowdataTest.Item("Comments") = "('" & sSite & "') " & RowRateCalc.Item("Comments")
                myTable.Rows.Add(rowdataTest) 'add the sheet on a new row now
              Case Else
                'so rows with green bombs...
                If dPartRateID <> RowRateCalc.Item("Code") Then
                  'this totals ALL of those coding sheets that match each bomb row, even the 000s
                  rowdataTest.Item("Rate Code") = RowRateCalc.Item("Code")
                  rowdataTest.Item("Description") = RowRateCalc.GetChildRows("RateDescs")(0).Item("Description")
                  rowdataTest.Item("English") = RowRateCalc.GetChildRows("RateDescs")(0).Item("English")
                  rowdataTest.Item("Unit") = If(IsDBNull(RowRateCalc.GetChildRows("RateDescs")(0).Item("Unit")), DBNull.Value, RowRateCalc.GetChildRows("RateDescs")(0).Item("Unit"))
                  ' Qty is the sum of Quantity over every JobSheet row with this code, or null
                  ' when this row's own Quantity is null.
                  oSum = t.dsTenSoR.Tables("JobSheet").Compute("Sum (Quantity)", "Code = " & RowRateCalc.Item("Code"))
                  rowdataTest.Item("Qty") = If(IsDBNull(RowRateCalc.Item("Quantity")), DBNull.Value, oSum)
                  'Then add the lines off per-line
                  RowSubTot = t.dsTenSoR.Tables("JobSheet").Select("Code=" & Math.Round(CDbl(RowRateCalc.Item("Code")), 3))
                  Dim DescQueueTEMP As Queue = New Queue
                  iQueueIndex = 1
                  descQueueStr = String.Empty
                  For iRowID = 0 To RowSubTot.Length - 1
                    If IsDBNull(RowSubTot(iRowID).Item("Comments")) = False Then
                      'split up the comments box into queue entities when it's more than 255 ch.
                      If descQueueStr.Length + ("(" & iQueueIndex.ToString & "):" & RowSubTot(iRowID).Item("Comments") & vbLf).length > 254 Then
                        'We'll have to make a new entry as the original was as long as can be.
                        DescQueueTEMP.Enqueue(descQueueStr.Clone)
                        descQueueStr = String.Empty
                      End If
                      descQueueStr &= "(" & iQueueIndex.ToString & "):" & RowSubTot(iRowID).Item("Comments") & vbLf
                      iQueueIndex += 1
                    End If
                  Next
                  'Add the last set.
                  DescQueueTEMP.Enqueue(descQueueStr)
                  descQueueStr = DescQueueTEMP.Dequeue
                  If descQueueStr.Equals(String.Empty) = False Then
                    descQueueStr = descQueueStr.Substring(0, descQueueStr.Length - 1)
                  End If
                  rowdataTest.Item("Comments") = descQueueStr

                  If iSheet = 1 Then
                    rowdataTest.Item("Rate") = If(IsDBNull(RowRateCalc.Item("Quantity")), DBNull.Value, RowRateCalc.Item("ThismRate"))
                    If Not IsDBNull(rowdataTest.Item("Rate")) And Not IsDBNull(rowdataTest.Item("Qty")) Then
                      ' The value is the summed quantity times ThismRate, e.g. 12 × 3.50 = 42.
                      rowdataTest.Item("Value") = oSum * RowRateCalc.Item("ThismRate")
                    End If
                  End If
                  myTable.Rows.Add(rowdataTest)
                  'What about the overflow (1)? - loop while it hasn't yet emptied

                  While DescQueueTEMP.Count > 0
                    rowdataTest = myTable.NewRow
                    rowdataTest.Item("Comments") = DescQueueTEMP.Dequeue
                    rowdataTest.Item("Comments") = rowdataTest.Item("Comments").ToString.Substring(0, rowdataTest.Item("Comments").ToString.Length - 1)
                    myTable.Rows.Add(rowdataTest)
                  End While
                  dPartRateID = CDbl(RowRateCalc.Item("Code"))
                End If
            End Select
            ' Progress every 25 rows, computed as in the MiniBill step.
            If rRow Mod 25 = 0 Then
              ChooseThis_SetButton("BoQ " & CStr(iSheet + 1) & " of 2..." & (rRow / (RowRateCalcArr.GetLength(0) - 1)).ToString("P"))
            End If
          Next rRow
        End If

        ChooseThis_SetButton("BoQ " & CStr(iSheet + 1) & " of 2.Writing")
        '
        MyCommand.Update(DS)

      Next iSheet
    Catch ex As Exception
      If Debugger.IsAttached Then Stop
      bNoErrors = False
    End Try
    ChooseThis_Step3_BoQ = bNoErrors
  End Function

  ''' <summary>
  ''' Debug dump of the site, subsite and code dictionary to the console, one tab deeper per level,
  ''' followed by each row's cell values. Any exception is caught here, so the dump cannot fail the
  ''' caller.
  ''' </summary>
  Private Sub OutputDictionary()
    Try
      Console.WriteLine("Dictionary Output:")
      Console.WriteLine("=========================")
      For Each KVP1 As KeyValuePair(Of String, Dictionary(Of String, Dictionary(Of Decimal, DataRow))) In dictSiteTOSSiteTOMarkUpRate
        Console.WriteLine(vbTab & KVP1.Key)
        For Each KVP2 As KeyValuePair(Of String, Dictionary(Of Decimal, DataRow)) In KVP1.Value
          Console.WriteLine(vbTab & vbTab & KVP2.Key)
          For Each KVP3 As KeyValuePair(Of Decimal, DataRow) In KVP2.Value
            Console.WriteLine(vbTab & vbTab & vbTab & CStr(KVP3.Key))
            Dim ary() As Object
            ary = KVP3.Value.ItemArray
            Dim item As Object
            For Each item In ary
              Console.Write(vbTab & item.ToString)
            Next
            Console.WriteLine()
          Next
        Next
      Next
      Console.WriteLine("=========================")
      Console.WriteLine("End of Dictionary Output:")
      Console.WriteLine("=========================")
    Catch ex As Exception
      If Debugger.IsAttached Then Stop
    End Try
  End Sub

  ''' <summary>
  ''' Ranks the results, removes any earlier "JobResults" style, and binds a sorted DataView of
  ''' JobResults to the grid with a new style whose columns depend on the version. Ascending sort
  ''' puts the fewest disqualifications first, then the fewest missing rates, then the lowest price;
  ''' Rank leads from version 15, and version 13 sorts by Price2. The Choose button is enabled only
  ''' when the view has rows.
  ''' </summary>
  Private Sub SetupDataGrid()
    ' The old style is removed first, because adding a second style with the same MappingName
    ' throws.
    If dgJobResults.TableStyles.Contains("JobResults") Then
      Dim myds As DataGridTableStyle = dgJobResults.TableStyles("JobResults")
      dgJobResults.TableStyles.Remove(myds)
    End If
    t.SetRankIntoJobResults()
    Dim dataView1 As DataView
    If t.iCurrJobVersion = 13 Then
      dataView1 = New DataView(t.dsTenSoR.Tables("JobResults"), String.Empty, "cntDisQual , cntDoesntDo , Price2", DataViewRowState.CurrentRows)
    ElseIf t.iCurrJobVersion >= 15 Then
      'ranks introduced with 15
      dataView1 = New DataView(t.dsTenSoR.Tables("JobResults"), String.Empty, "Rank , cntDisQual , cntDoesntDo , Price", DataViewRowState.CurrentRows)
    Else
      dataView1 = New DataView(t.dsTenSoR.Tables("JobResults"), String.Empty, "cntDisQual , cntDoesntDo , Price", DataViewRowState.CurrentRows)
    End If

    Dim tableStyle1 As DataGridTableStyle, sortTextBoxColumn As DataGridTextBoxColumn
    tableStyle1 = New DataGridTableStyle()
    ' MappingName must equal the table name for the style to apply to the bound view.
    tableStyle1.MappingName = "JobResults"

    If t.iCurrJobVersion >= 15 Then
      sortTextBoxColumn = New DataGridTextBoxColumn()
      sortTextBoxColumn.Alignment = HorizontalAlignment.Left
      sortTextBoxColumn.HeaderText = "Rank"
      sortTextBoxColumn.MappingName = "Rank"
      sortTextBoxColumn.NullText = String.Empty
      sortTextBoxColumn.ReadOnly = True
      With sortTextBoxColumn
        .TextBox.WordWrap = True
        .Width = 45
      End With
      tableStyle1.GridColumnStyles.Add(sortTextBoxColumn)
    End If

    sortTextBoxColumn = New DataGridTextBoxColumn()
    sortTextBoxColumn.Alignment = HorizontalAlignment.Left
    sortTextBoxColumn.HeaderText = "Contractor"
    sortTextBoxColumn.MappingName = "ContName"
    sortTextBoxColumn.NullText = String.Empty
    sortTextBoxColumn.ReadOnly = True
    With sortTextBoxColumn
      .TextBox.WordWrap = True
      .Width = 130
    End With
    tableStyle1.GridColumnStyles.Add(sortTextBoxColumn)

    sortTextBoxColumn = New DataGridTextBoxColumn()
    With sortTextBoxColumn
      .Alignment = HorizontalAlignment.Right
      ' For version 13 this column is labelled "Price(O)" but still shows Price, and Price2
      ' follows as "Price(N)".
      If t.iCurrJobVersion = 13 Then
        .HeaderText = "Price(O)"
      Else
        .HeaderText = "Price"
      End If
      .MappingName = "Price"
      .Format = "£#,##0.00"
      .NullText = String.Empty
      .ReadOnly = True
      .TextBox.WordWrap = True
      .Width = 80
    End With
    tableStyle1.GridColumnStyles.Add(sortTextBoxColumn)

    If t.iCurrJobVersion = 13 Then
      sortTextBoxColumn = New DataGridTextBoxColumn()
      sortTextBoxColumn.Alignment = HorizontalAlignment.Right
      sortTextBoxColumn.HeaderText = "Price(N)"
      sortTextBoxColumn.MappingName = "Price2"
      sortTextBoxColumn.Format = "£#,##0.00"
      sortTextBoxColumn.NullText = String.Empty
      sortTextBoxColumn.ReadOnly = True
      With sortTextBoxColumn
        .TextBox.WordWrap = True
        .Width = 80
      End With
      tableStyle1.GridColumnStyles.Add(sortTextBoxColumn)
    End If

    sortTextBoxColumn = New DataGridTextBoxColumn()
    sortTextBoxColumn.Alignment = HorizontalAlignment.Right
    sortTextBoxColumn.HeaderText = "No Rate"
    sortTextBoxColumn.MappingName = "cntDoesntDo"
    sortTextBoxColumn.NullText = String.Empty
    sortTextBoxColumn.ReadOnly = True
    With sortTextBoxColumn
      .TextBox.WordWrap = True
      .Width = 65
    End With
    tableStyle1.GridColumnStyles.Add(sortTextBoxColumn)

    sortTextBoxColumn = New DataGridTextBoxColumn()
    sortTextBoxColumn.Alignment = HorizontalAlignment.Right
    sortTextBoxColumn.HeaderText = "Disqual."
    sortTextBoxColumn.MappingName = "cntDisQual"
    sortTextBoxColumn.NullText = String.Empty
    sortTextBoxColumn.ReadOnly = True
    With sortTextBoxColumn
      .TextBox.WordWrap = True
      .Width = 55
    End With
    tableStyle1.GridColumnStyles.Add(sortTextBoxColumn)

    sortTextBoxColumn = New DataGridTextBoxColumn()
    sortTextBoxColumn.Alignment = HorizontalAlignment.Right
    sortTextBoxColumn.HeaderText = "Interested"
    sortTextBoxColumn.MappingName = "Interested"
    sortTextBoxColumn.NullText = String.Empty
    sortTextBoxColumn.ReadOnly = True
    With sortTextBoxColumn
      .TextBox.WordWrap = True
      .Width = 55
    End With
    tableStyle1.GridColumnStyles.Add(sortTextBoxColumn)

    tableStyle1.AlternatingBackColor = SystemColors.InactiveBorder
    dgJobResults.TableStyles.Add(tableStyle1)
    ' With AllowNew False the grid shows no empty row for new entries.
    dataView1.AllowNew = False
    dgJobResults.SetDataBinding(dataView1, String.Empty)
    ' myBMB is the grid's own currency manager for this view, so moving its Position moves the
    ' grid's current row, which CheckContrChosen reads through CurrentRowIndex.
    myBMB = CType(BindingContext(dataView1, String.Empty), BindingManagerBase)
    btnChooseThis.Enabled = myBMB.Count > 0
  End Sub

  ''' <summary>
  ''' On a click inside a cell, this selects only that row and makes it current. The drill-down
  ''' context menu is attached only when the contractor has disqualifying or not-done rates, so a
  ''' right-click on a row with neither shows no menu. Clicks outside cells remove the menu.
  ''' </summary>
  Private Sub dgJobResults_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgJobResults.MouseDown
    ' test to see where the user clicked.
    Dim j As Integer
    Dim hti As DataGrid.HitTestInfo
    hti = dgJobResults.HitTest(e.X, e.Y)

    If hti.Type = DataGrid.HitTestType.Cell Then
      CurrDGRow = hti.Row
      ' Only visible rows are unselected, since VisibleRowCount bounds the loop.
      For j = 0 To dgJobResults.VisibleRowCount - 1
        dgJobResults.UnSelect(j)
      Next
      dgJobResults.Select(CurrDGRow)
      myBMB.Position = CurrDGRow
      Dim rowView As DataRowView = CType(myBMB.Current, DataRowView)
      If rowView("cntDisQual") = 0 And rowView("cntDoesntDo") = 0 Then
        dgJobResults.ContextMenu = Nothing
      Else
        dgJobResults.ContextMenu = popDrillDown
      End If
    Else
      dgJobResults.ContextMenu = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Rebuilds the menu each time it opens: the contractor name, a separator, one entry per
  ''' JobErrorDetail row for this contractor ordered by RelatesTo, a separator and "Done". An entry
  ''' reads "DD" for RelatesTo 0 or "DQ" for 1, with the count of JobSheet rows for the code and its
  ''' TheBigTable description; other RelatesTo values add no entry.
  ''' </summary>
  Private Sub popDrillDown_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles popDrillDown.Popup
    'puts in our custom drilldown items
    popDrillDown.MenuItems.Clear()
    Dim j As Integer
    For j = 0 To dgJobResults.VisibleRowCount - 1
      dgJobResults.UnSelect(j)
    Next
    dgJobResults.Select(CurrDGRow)
    myBMB.Position = CurrDGRow
    Dim rowView As DataRowView = CType(myBMB.Current, DataRowView)
    popDrillDown.MenuItems.Add(New MenuItem(CStr(rowView("ContName"))))
    popDrillDown.MenuItems.Add(New MenuItem("-"))
    Dim aRows() As DataRow, myRow As DataRow
    Dim sCode As String, sType As String
    aRows = t.dsTenSoR.Tables("JobErrorDetail").Select("ContID=" & rowView.Item(0), "RelatesTo")
    For Each myRow In aRows
      sType = "DD"
      Dim bRow() As DataRow
      Dim sSSiteCount As Object
      bRow = t.dsTenSoR.Tables("TheBigTable").Select("Coding=" & myRow("Code"))
      sSSiteCount = t.dsTenSoR.Tables("JobSheet").Compute("COUNT(Code)", "Code=" & myRow("Code"))
      Dim dCode As Decimal
      dCode = CDec(myRow("Code"))
      ' Codes with no fractional part show as seven digits, and others with three decimals, e.g.
      ' 1234567 shows "1234567" and 1234567.12 shows "1234567.120".
      If dCode.ToString("0000000.000").EndsWith("000") Then
        sCode = Format(dCode, "0000000")
      Else
        sCode = Format(dCode, "0000000.000")
      End If
      Select Case CInt(myRow("RelatesTo"))
        Case 0 '"drilldown"
          sType = "DD"
          popDrillDown.MenuItems.Add(New MenuItem(sType & " - " & sSSiteCount & " of " & sCode & " (" & bRow(0).Item("Description") & ")"))
        Case 1 '"disqual"
          sType = "DQ"
          popDrillDown.MenuItems.Add(New MenuItem(sType & " - " & sSSiteCount & " of " & sCode & " (" & bRow(0).Item("Description") & ")"))
      End Select
    Next
    popDrillDown.MenuItems.Add(New MenuItem("-"))
    popDrillDown.MenuItems.Add(New MenuItem("Done", AddressOf mnuDone))
  End Sub

  ''' <summary>
  ''' Handler for the "Done" item; it takes no action, so choosing it only dismisses the menu.
  ''' </summary>
  Friend Sub mnuDone(ByVal sender As Object, ByVal e As System.EventArgs)
  End Sub

  ''' <summary>
  ''' After confirmation it closes the form with DialogResult.Retry. The caller can then read
  ''' tWhichContr and tWhichContrName, which CheckContrChosen has just set.
  ''' </summary>
  Private Sub btnAwardJob_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAwardJob.Click
    Me.Cursor = Cursors.WaitCursor
    If CheckContrChosen() Then
      Me.DialogResult = DialogResult.Retry
      Me.Close()
      Me.Cursor = Cursors.Default
    End If
  End Sub

  ''' <summary>
  ''' Root of the object model that the version 15 MiniBill is exported from: sites holding
  ''' subsites, which hold rates with their markup shares. Calculate must run after the tree is
  ''' filled and before Export, because it sets Value at every level. t must be set, because
  ''' AddToValue matches sites by the markup subsite names read from it.
  ''' </summary>
  Public Class Minibill_Job
    Friend Property JobName As String
    Friend Property JobDetails As String
    Friend Property Sites As List(Of Minibill_Site)
    Friend Property Value As Decimal
    Friend t As TenSoR

    ''' <summary>
    ''' Sorts in place at three levels: sites by name, subsites by name within each site, and rates
    ''' by numeric code within each subsite.
    ''' </summary>
    Friend Sub SortBySiteName()
      Sites.Sort(Function(a, b) a.SiteName.CompareTo(b.SiteName))
      For Each ThisSite As Minibill_Site In Sites
        ThisSite.Subsites.Sort(Function(a, b) a.SubSiteName.CompareTo(b.SubSiteName))
        For Each SubSite As Minibill_Subsite In ThisSite.Subsites
          SubSite.Rates.Sort(Function(a, b) a.RateCode.CompareTo(b.RateCode))
        Next
      Next
    End Sub
    ''' <summary>
    ''' Like SortBySiteName but by ID. IDs are strings compared with CompareTo, so "10" sorts before
    ''' "9".
    ''' </summary>
    Friend Sub SortByID()
      Sites.Sort(Function(a, b) a.SiteID.CompareTo(b.SiteID))
      For Each ThisSite As Minibill_Site In Sites
        ThisSite.Subsites.Sort(Function(a, b) a.SubSiteID.CompareTo(b.SubSiteID))
        For Each SubSite As Minibill_Subsite In ThisSite.Subsites
          SubSite.Rates.Sort(Function(a, b) a.RateCode.CompareTo(b.RateCode))
        Next
      Next
    End Sub

    ''' <summary>
    ''' Job.Value is every rate value plus every markup amount, e.g. rates 1,000 plus markups 50 and
    ''' 30 give 1,080. SumOfRates first resets each site and subsite Value to its rate total, and
    ''' AddToValue then adds each rate's markups to the site and subsite they apply to.
    ''' </summary>
    Friend Sub Calculate()
      Dim rates As Decimal = SumOfRates()
      Dim markups As Dictionary(Of Double, Minibill_Markup) = SumOfMarkups()
      Dim dValue As Decimal
      Dim ranges As MaxMin
      For Each item As KeyValuePair(Of Double, Minibill_Markup) In markups
        ranges = item.Value.MinMax
        dValue = item.Value.Value
        rates += dValue
      Next
      Value = rates
      'Then add to the value
      For Each ThisSite As Minibill_Site In Sites
        For Each ThisSubsite As Minibill_Subsite In ThisSite.Subsites
          For Each ThisRate As Minibill_Rate In ThisSubsite.Rates
            For Each MarkupKVP As KeyValuePair(Of Double, Minibill_Markup) In ThisRate.Markup
              AddToValue(ThisSite, ThisSubsite, ThisRate, MarkupKVP.Value)
            Next
          Next
        Next
      Next
    End Sub

    ''' <summary>
    ''' Adds up the sites' SumOfRates, which also overwrites each site and subsite Value with its
    ''' rate total.
    ''' </summary>
    Friend Function SumOfRates() As Decimal
      Dim retsum As Decimal = 0
      For Each ThisSite As Minibill_Site In Sites
        retsum += ThisSite.SumOfRates
      Next
      Return retsum
    End Function

    ''' <summary>
    ''' Merges each site's markup dictionary into one entry per code, adding the amounts. The
    ''' ApplicableTo and MinMax of the first site seen are kept, and a debugger stops if a later
    ''' site disagrees on ApplicableTo.
    ''' </summary>
    Friend Function SumOfMarkups() As Dictionary(Of Double, Minibill_Markup)
      Dim dictSum As New Dictionary(Of Double, Minibill_Markup)
      Dim thisMarkup As Minibill_Markup
      For Each ThisSite As Minibill_Site In Sites
        For Each item As KeyValuePair(Of Double, Minibill_Markup) In ThisSite.SumOfMarkups
          If dictSum.ContainsKey(item.Key) = False Then
            thisMarkup = New Minibill_Markup
            thisMarkup.RateCode = item.Value.RateCode
            thisMarkup.MinMax = item.Value.MinMax
            thisMarkup.ApplicableTo = item.Value.ApplicableTo
            dictSum.Add(item.Key, thisMarkup)
          End If
          If Debugger.IsAttached AndAlso dictSum(item.Key).ApplicableTo <> item.Value.ApplicableTo Then Stop
          dictSum(item.Key).Value += item.Value.Value
        Next
      Next
      Return dictSum
    End Function

    ''' <summary>
    ''' Job markup goes to the site named t.sNameOfJobLevelMarkupSSite and to its subsite of the
    ''' same name. Site markup goes to the rate's site and to that site's subsite named
    ''' t.sNameOfMarkupSSite. Subsite markup goes to the rate's own subsite but not to its site.
    ''' Matching is by name, so every site with an equal name receives the amount.
    ''' </summary>
    Private Sub AddToValue(ByVal pSite As Minibill_Site, ByVal pSubsite As Minibill_Subsite, ByVal pRate As Minibill_Rate, ByVal pMarkup As Minibill_Markup)
      Select Case pMarkup.ApplicableTo

        Case Minibill_AppliesTo.Job
          'add to the Job line
          For Each ThisSite As Minibill_Site In Sites
            If ThisSite.SiteName = t.sNameOfJobLevelMarkupSSite Then
              For Each ThisSubsite As Minibill_Subsite In ThisSite.Subsites
                If ThisSubsite.SubSiteName = t.sNameOfJobLevelMarkupSSite Then
                  ThisSubsite.Value += pMarkup.Value
                End If
              Next
              ThisSite.Value += pMarkup.Value
            End If
          Next

        Case Minibill_AppliesTo.Site
          'add to the Site line
          For Each ThisSite As Minibill_Site In Sites
            If ThisSite.SiteName = pSite.SiteName Then
              For Each ThisSubsite As Minibill_Subsite In ThisSite.Subsites
                If ThisSubsite.SubSiteName = t.sNameOfMarkupSSite Then
                  ThisSubsite.Value += pMarkup.Value
                End If
              Next
              ThisSite.Value += pMarkup.Value
            End If
          Next

        Case Minibill_AppliesTo.Subsite
          'add to the Subsite line
          For Each ThisSite As Minibill_Site In Sites
            If ThisSite.SiteName = pSite.SiteName Then
              For Each ThisSubsite As Minibill_Subsite In ThisSite.Subsites
                If ThisSubsite.SubSiteName = pSubsite.SubSiteName Then
                  ThisSubsite.Value += pMarkup.Value
                End If
              Next
            End If
          Next

        Case Minibill_AppliesTo.NoneOfTheAbove
          If Debugger.IsAttached Then Stop 'this shouldn't happen!
      End Select
    End Sub

    ''' <summary>
    ''' Writes to the "MiniBill" sheet of pPathAndFilename. It adds one job row, then a row for each
    ''' site, a row for each subsite, and that subsite's rate rows. Errors are passed back to the
    ''' caller.
    ''' </summary>
    Friend Sub Export(pPathAndFilename As String, IncludeRates As Boolean)
      'takes all the names and rows from JobName down to Rates 
      Dim ds2TenSoR As DataSet = Nothing, MyConnection2 As OleDb.OleDbConnection = Nothing, MyCommand2 As OleDb.OleDbDataAdapter
      Dim MyData As DataRow, SiteData As DataRow, SubsiteData As DataRow, RateData As DataRow
      Dim builder2 As OleDb.OleDbCommandBuilder, thisMyTable As DataTable
      Dim dictMarkups As Dictionary(Of Double, Minibill_Markup), dictMarkupsForSites As Dictionary(Of Double, Minibill_Markup), dictMarkupsForSubsites As Dictionary(Of Double, Minibill_Markup)
      Dim dThis As Decimal, dSiteAdder As Decimal
      Const sSiteName As String = "Site Name", sSubsiteName As String = "Subsite Name", sRateCode As String = "Rate Code", sDescription As String = "Description"
      Const sEnglish As String = "English", sQty As String = "Qty", sUnit As String = "Unit", sComments As String = "Comments", sValue As String = "Value", sRate As String = "Rate"
      Dim MySite As Minibill_Site, MySubsite As Minibill_Subsite, MyRate As Minibill_Rate
      Try
        ' Uses its own connection and adapter, separate from the form fields, and reads the sheet
        ' only for its columns; after Rows.Clear, Update only inserts.
        MyConnection2 = New OleDb.OleDbConnection(frmMain.t.GiveMeAConnectionString(pPathAndFilename, False))
        MyCommand2 = New OleDb.OleDbDataAdapter("select * from [MiniBill$]", MyConnection2)
        builder2 = New OleDb.OleDbCommandBuilder(MyCommand2)
        builder2.QuotePrefix = "["
        builder2.QuoteSuffix = "]"
        MyCommand2.InsertCommand = builder2.GetInsertCommand()
        ds2TenSoR = New DataSet()
        MyCommand2.Fill(ds2TenSoR)
        thisMyTable = ds2TenSoR.Tables(0)
        thisMyTable.Rows.Clear()
        MyData = thisMyTable.NewRow
        MyData.Item(sSiteName) = JobName
        MyData.Item(sSubsiteName) = JobDetails
        ' The job total is written only to the with-rates file, in the Description column of the
        ' first row.
        If IncludeRates Then MyData.Item(sDescription) = Value.ToString("C")
        thisMyTable.Rows.Add(MyData)
        ' Markup totals per code at job, site and subsite level decide what each rate row carries.
        dictMarkups = SumOfMarkups()
        dThis = SumOfRates()
        For Each MySite In Sites
          SiteData = thisMyTable.NewRow : SiteData.Item(sSiteName) = MySite.SiteName
          thisMyTable.Rows.Add(SiteData)
          dictMarkupsForSites = MySite.SumOfMarkups
          For Each MySubsite In MySite.Subsites
            SubsiteData = thisMyTable.NewRow
            SubsiteData.Item(sSubsiteName) = MySubsite.SubSiteName
            thisMyTable.Rows.Add(SubsiteData)
            dictMarkupsForSubsites = MySubsite.SumOfMarkups
            For Each MyRate In MySubsite.Rates
              RateData = thisMyTable.NewRow
              RateData.Item(sRateCode) = MyRate.RateCode
              RateData.Item(sDescription) = MyRate.Description
              RateData.Item(sEnglish) = MyRate.English
              If IncludeRates Then
                ' For a rate whose own code is a markup code, the markup total at the level it
                ' applies to is added to the rate's Value and to its subsite and site totals. All
                ' three dictionaries carry the same ApplicableTo for a code, so only one branch
                ' adds. For example, a subsite markup totalling 20 in this subsite makes the row
                ' show its Value + 20.
                dSiteAdder = 0
                'if the rate has a markup with the criteria applied as Subsite then handle it here.
                If dictMarkupsForSubsites.ContainsKey(MyRate.RateCode) Then
                  With dictMarkupsForSubsites(MyRate.RateCode)
                    If .ApplicableTo = Minibill_AppliesTo.Subsite Then
                      dSiteAdder += .Value
                      MySubsite.Value += dSiteAdder
                      MySite.Value += dSiteAdder
                    End If
                  End With
                End If
                'if the rate has a markup with the criteria applied as Site then handle it here.
                If dictMarkupsForSites.ContainsKey(MyRate.RateCode) Then
                  With dictMarkupsForSites(MyRate.RateCode)
                    If .ApplicableTo = Minibill_AppliesTo.Site Then
                      dSiteAdder += .Value
                      MySubsite.Value += dSiteAdder
                      MySite.Value += dSiteAdder
                    End If
                  End With
                End If
                'if the rate has a markup with the criteria applied as Job then handle it here.
                If dictMarkups.ContainsKey(MyRate.RateCode) Then
                  With dictMarkups(MyRate.RateCode)
                    If .ApplicableTo = Minibill_AppliesTo.Job Then
                      dSiteAdder += .Value
                      MySubsite.Value += dSiteAdder
                      MySite.Value += dSiteAdder
                    End If
                  End With
                End If
                ' Heading rates show blank Rate, Value and Qty, even in the with-rates file.
                If MyRate.IsHeading Then
                  RateData.Item(sRate) = DBNull.Value
                  RateData.Item(sValue) = DBNull.Value
                Else
                  RateData.Item(sRate) = MyRate.Rate
                  RateData.Item(sValue) = MyRate.Value + dSiteAdder
                End If
              End If
              RateData.Item(sUnit) = MyRate.Unit
              RateData.Item(sComments) = MyRate.Comments
              If MyRate.IsHeading Then
                RateData.Item(sQty) = DBNull.Value
              Else
                RateData.Item(sQty) = MyRate.Qty
              End If

              thisMyTable.Rows.Add(RateData)
            Next
            If IncludeRates Then
              ' Subsite and site totals are written after their rate rows, so they include markup
              ' added while those rows were written.
              SubsiteData.Item(sDescription) = MySubsite.Value.ToString("C")
            End If
          Next
          If IncludeRates Then
            SiteData.Item(sDescription) = MySite.Value.ToString("C")
          End If
        Next

        MyCommand2.Update(ds2TenSoR)
      Catch ex As Exception
        ' The error is rethrown to ChooseThis_Step2_MiniBillNEW, whose Catch returns False.
        If Debugger.IsAttached Then Stop
        Throw
      End Try
      If Debugger.IsAttached Then
        If ds2TenSoR IsNot Nothing Then
          If IncludeRates Then
            ds2TenSoR.WriteXml(My.Computer.FileSystem.SpecialDirectories.Desktop & "\MiniBilldata-Rates.xml")
          Else
            ds2TenSoR.WriteXml(My.Computer.FileSystem.SpecialDirectories.Desktop & "\MiniBilldata-No Rates.xml")
          End If
        Else
          Console.WriteLine("DS was nothing in job.Export")
        End If
      End If

    End Sub

    Public Overrides Function ToString() As String
      Return ("JN:" & JobName & "; JD:" & JobDetails & "; Value=" & Value.ToString("C") & "; " & Sites.Count & " Sites")
    End Function

  End Class

  ''' <summary>
  ''' One MiniBill site: its subsites, its Value (the rate total, plus markup from AddToValue and
  ''' Export), and markup totals split by where they apply, refreshed by SumOfMarkups.
  ''' </summary>
  Public Class Minibill_Site
    Friend Property SiteName As String
    Friend Property SiteID As String
    Friend Property Subsites As List(Of Minibill_Subsite)
    Friend Property Value As Decimal
    Friend Property SubsiteMarkup As Decimal
    Friend Property SiteMarkup As Decimal
    Friend Property JobMarkup As Decimal
    Friend Property OtherMarkup As Decimal

    ''' <summary>
    ''' Stores the subsites' rate total in Value, replacing any markup added to it earlier.
    ''' </summary>
    Friend Function SumOfRates() As Decimal
      Dim retsum As Decimal = 0
      For Each ThisSubsite As Minibill_Subsite In Subsites
        retsum += ThisSubsite.SumOfRates
      Next
      Value = retsum
      Return retsum
    End Function

    ''' <summary>
    ''' Merges the subsites' markup dictionaries by code and sets JobMarkup, SiteMarkup,
    ''' SubsiteMarkup and their sum OtherMarkup; e.g. job 10, site 5 and subsite 2 give OtherMarkup
    ''' 17.
    ''' </summary>
    Friend Function SumOfMarkups() As Dictionary(Of Double, Minibill_Markup)
      Dim dictSum As New Dictionary(Of Double, Minibill_Markup), thisMarkup As Minibill_Markup
      Dim jmtot As Decimal, smtot As Decimal, sbsmtot As Decimal
      For Each ThisSubsite As Minibill_Subsite In Subsites
        For Each item As KeyValuePair(Of Double, Minibill_Markup) In ThisSubsite.SumOfMarkups
          If dictSum.ContainsKey(item.Key) = False Then
            thisMarkup = New Minibill_Markup
            thisMarkup.RateCode = item.Value.RateCode
            thisMarkup.MinMax = item.Value.MinMax
            thisMarkup.ApplicableTo = item.Value.ApplicableTo
            dictSum.Add(item.Key, thisMarkup)
          End If
          dictSum(item.Key).Value += item.Value.Value
          Select Case dictSum(item.Key).ApplicableTo
            Case Minibill_AppliesTo.Job
              jmtot += item.Value.Value
            Case Minibill_AppliesTo.Site
              smtot += item.Value.Value
            Case Minibill_AppliesTo.Subsite
              sbsmtot += item.Value.Value
            Case Minibill_AppliesTo.NoneOfTheAbove
              If Debugger.IsAttached Then Stop
          End Select
        Next
      Next
      JobMarkup = jmtot
      SiteMarkup = smtot
      SubsiteMarkup = sbsmtot
      OtherMarkup = JobMarkup + SiteMarkup + SubsiteMarkup
      Return dictSum
    End Function

    ''' <summary>
    ''' Removes a markup code from every rate in the site, then refreshes the markup totals; the
    ''' returned dictionary is not used.
    ''' </summary>
    Friend Sub RemoveMarkup(pRateCode As Double)
      For Each ThisSubsite As Minibill_Subsite In Subsites
        ThisSubsite.RemoveMarkup(pRateCode)
      Next
      SumOfMarkups()
    End Sub

    Public Overrides Function ToString() As String
      Return ("SN:" & SiteName & "; Value=" & Value.ToString("C") & "; Other=" & OtherMarkup.ToString("C") & "; " & Subsites.Count & " Subsites")
    End Function

  End Class

  ''' <summary>
  ''' Same shape as Minibill_Site one level down: its rates, its Value and its markup totals.
  ''' </summary>
  Public Class Minibill_Subsite
    Friend Property SubSiteName As String
    Friend Property SubSiteID As String
    Friend Property Rates As List(Of Minibill_Rate)
    Friend Property Value As Decimal
    Friend Property OtherMarkup As Decimal
    Friend Property SubsiteMarkup As Decimal
    Friend Property SiteMarkup As Decimal
    Friend Property JobMarkup As Decimal

    ''' <summary>
    ''' Stores the sum of the rates' values in Value, replacing any markup added to it earlier.
    ''' </summary>
    Friend Function SumOfRates() As Decimal
      Dim retsum As Decimal = 0
      For Each ThisRate As Minibill_Rate In Rates
        retsum += ThisRate.Value
      Next
      Value = retsum
      Return retsum
    End Function

    ''' <summary>
    ''' Merges the rates' Markup dictionaries by code and sets the subsite's split markup totals and
    ''' their sum, as Minibill_Site does.
    ''' </summary>
    Friend Function SumOfMarkups() As Dictionary(Of Double, Minibill_Markup)
      Dim dictSum As New Dictionary(Of Double, Minibill_Markup), thisMarkup As Minibill_Markup
      Dim jmtot As Decimal, smtot As Decimal, sbsmtot As Decimal
      For Each ThisRate As Minibill_Rate In Rates
        For Each item As KeyValuePair(Of Double, Minibill_Markup) In ThisRate.Markup
          If dictSum.ContainsKey(item.Key) = False Then
            thisMarkup = New Minibill_Markup
            thisMarkup.RateCode = item.Value.RateCode
            thisMarkup.MinMax = item.Value.MinMax
            thisMarkup.ApplicableTo = item.Value.ApplicableTo
            dictSum.Add(item.Key, thisMarkup)
          End If
          dictSum(item.Key).Value += item.Value.Value
          Select Case dictSum(item.Key).ApplicableTo
            Case Minibill_AppliesTo.Job
              jmtot += item.Value.Value
            Case Minibill_AppliesTo.Site
              smtot += item.Value.Value
            Case Minibill_AppliesTo.Subsite
              sbsmtot += item.Value.Value
            Case Minibill_AppliesTo.NoneOfTheAbove
              If Debugger.IsAttached Then Stop
          End Select
        Next
      Next

      JobMarkup = jmtot
      SiteMarkup = smtot
      SubsiteMarkup = sbsmtot
      OtherMarkup = JobMarkup + SiteMarkup + SubsiteMarkup
      Return dictSum
    End Function

    Friend Sub RemoveMarkup(pRateCode As Double)
      For Each ThisRate As Minibill_Rate In Rates
        ThisRate.RemoveMarkup(pRateCode)
      Next
      SumOfMarkups()
    End Sub

    Public Overrides Function ToString() As String
      Return ("SSN:" & SubSiteName & "; Value=" & Value.ToString("C") & "; Other=" & OtherMarkup.ToString("C") & "; " & Rates.Count & " Rates")
    End Function

  End Class

  ''' <summary>
  ''' One rate line: code, texts, unit, quantity, the exported Rate, the contractor's Value for the
  ''' line, and the markup amounts it contributes, keyed by markup code.
  ''' </summary>
  Public Class Minibill_Rate
    Friend Property RateCode As Double
    Friend Property Description As String
    Friend Property English As String
    Friend Property Unit As String
    Friend Property Value As Decimal
    Friend Property Rate As Decimal
    Friend Property Qty As Decimal
    Friend Property Comments As String
    Friend Property IsHeading As Boolean
    Friend Property Markup As Dictionary(Of Double, Minibill_Markup)

    Friend Sub RemoveMarkup(pRateCode As Double)
      ' Dictionary.Remove returns False for a missing key, so removing a code the rate does not
      ' carry does nothing.
      Markup.Remove(pRateCode)
    End Sub
    Public Overrides Function ToString() As String
      Return ("RateCode:" & RateCode & "; Rate=" & Rate & "; Qty=" & Qty & "; Value=" & Value.ToString("C") & "; " & Markup.Count & " Markups")
    End Function
  End Class

  ''' <summary>
  ''' An amount for one markup code, where it applies, and its range from t.GetRanges.
  ''' </summary>
  Public Class Minibill_Markup
    Friend Property RateCode As Double
    Friend Property Value As Decimal
    Friend Property ApplicableTo As Minibill_AppliesTo
    Friend Property MinMax As MaxMin
    Public Overrides Function toString() As String
      Return ("RateCode:" & RateCode & "; Value=" & Value.ToString("C") & "; Applicable=" & ApplicableTo.ToString & "; " & MinMax.ToString)
    End Function
  End Class

  ''' <summary>
  ''' Filled from the ApplyTo letter: "J" gives Job, "S" Site, "U" Subsite, and any other value
  ''' NoneOfTheAbove.
  ''' </summary>
  Public Enum Minibill_AppliesTo
    Job
    Site
    Subsite
    NoneOfTheAbove
  End Enum

End Class
