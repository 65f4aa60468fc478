' Saves the project's shared arrays to a text project file and handles the Save, Save As, New and
' Open menu items and the window's Closing event. Save and Save As reach SaveDialog, which sets
' CSTFilename and CSTFilePath, or call SaveProjectFile directly when a path is already known.
' SaveProjectFile writes the sections in a fixed order, so the file has no keys and a reader must
' take values back in exactly this sequence. New and Open both run Startup first, then either
' reset or load the project, select culvert 1 and channel 1, and refresh the grids and plot.
Imports System.DateTime
Imports SelleRel.MainMod
Imports SelleRel.MainWindow
Imports System.IO
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports C1.WPF.C1Chart

Partial Public Class MainWindow
    Inherits Global.System.Windows.Window

    ''' <summary>
    ''' Writes to CSTFilePath, so a caller must set that path first. PrintLine writes plain text,
    ''' while WriteLine writes each value in comma-delimited form with strings in quotes; a reader
    ''' has to match which call each value used.
    ''' </summary>
    Sub SaveProjectFile()
        Dim OutputFileNum As Integer

        ' The wait cursor is cleared in Finally, so it is reset even when writing fails.
        Mouse.OverrideCursor = Cursors.Wait
        Try
            ' FreeFile returns an unused file number, which every later write and close refers to.
            OutputFileNum = FreeFile()
            ' OpenMode.Output creates the file or overwrites an existing one.
            FileOpen(OutputFileNum, CSTFilePath, OpenMode.Output)
            PrintLine(OutputFileNum, "Culvert Studio Project File " & AppVersion)
            PrintLine(OutputFileNum, ProjTitle)
            ' GoMetric is written immediately after the title, before any item blocks.
            PrintLine(OutputFileNum, GoMetric)
            ' ----------------------------------------------------------------------------
            ' Write Culvert Data
            For ItemIndex = 1 To Max
                ' Every slot from 1 to Max is written, whether or not it is in use, so the file
                ' always holds Max culvert blocks. Each block begins with a label such as "Culvert
                ' 3", because Format(3, "0") gives "3".
                PrintLine(OutputFileNum, "Culvert " & Format(ItemIndex, "0"))
                ' The ID is written with PrintLine so it is stored as unquoted text.
                PrintLine(OutputFileNum, CulvId(ItemIndex))
                WriteLine(OutputFileNum, CuShape(ItemIndex))
                WriteLine(OutputFileNum, InlEdge(ItemIndex))
                WriteLine(OutputFileNum, CulvMat(ItemIndex))
                WriteLine(OutputFileNum, CulvertManningN(ItemIndex))
                WriteLine(OutputFileNum, PRise(ItemIndex))
                WriteLine(OutputFileNum, CulvLength(ItemIndex))
                WriteLine(OutputFileNum, SLInv(ItemIndex))
                WriteLine(OutputFileNum, PSpan(ItemIndex))
                WriteLine(OutputFileNum, InvD(ItemIndex))
                WriteLine(OutputFileNum, InvU(ItemIndex))
                WriteLine(OutputFileNum, BarrelCount(ItemIndex))
                WriteLine(OutputFileNum, SkewAng(ItemIndex))
                WriteLine(OutputFileNum, TopElev(ItemIndex))
                WriteLine(OutputFileNum, TopWidth(ItemIndex))
                WriteLine(OutputFileNum, CrestLength(ItemIndex))
                WriteLine(OutputFileNum, CuQMethod(ItemIndex))
                WriteLine(OutputFileNum, QMin(ItemIndex))
                WriteLine(OutputFileNum, QMax(ItemIndex))
                WriteLine(OutputFileNum, QIncr(ItemIndex))
                ' StartHG is written with PrintLine, not WriteLine like the values around it, so
                ' it is stored without the write-form formatting.
                PrintLine(OutputFileNum, StartHG(ItemIndex))
                WriteLine(OutputFileNum, KnownElev(ItemIndex))
                ' The user flows start at index 0, so each block holds MaxUserQs + 1 pairs of an
                ' ID line followed by a value line.
                For QIndex = 0 To MaxUserQs
                    PrintLine(OutputFileNum, CuUserQsID(QIndex, ItemIndex))
                    WriteLine(OutputFileNum, CuUserQs(QIndex, ItemIndex))
                Next QIndex
                WriteLine(OutputFileNum, DAreaCu(ItemIndex))
                WriteLine(OutputFileNum, CulvertRunoffCoefficient(ItemIndex))
                WriteLine(OutputFileNum, CulvertTimeOfConcentration(ItemIndex))
                ' One value is written for each IDF entry from 1 to IdfCount, so the length of
                ' this block depends on IdfCount at save time.
                For QIndex = 1 To IdfCount
                    WriteLine(OutputFileNum, CulvertRationalFlowTable(ItemIndex, QIndex))
                Next QIndex
            Next ItemIndex
            ' ----------------------------------------------------------------------------
            ' Write Channel Data
            For ItemIndex = 1 To Max
                ' The channel blocks follow all the culvert blocks and use the same label-then-ID
                ' layout, again for every slot up to Max.
                PrintLine(OutputFileNum, "Channel " & Format(ItemIndex, "0"))
                PrintLine(OutputFileNum, ChannelId(ItemIndex))
                WriteLine(OutputFileNum, ChType(ItemIndex))
                WriteLine(OutputFileNum, ChBWidth(ItemIndex))
                WriteLine(OutputFileNum, SideSlopeL(ItemIndex))
                WriteLine(OutputFileNum, SideSlopeR(ItemIndex))
                WriteLine(OutputFileNum, ChDepthDia(ItemIndex))
                WriteLine(OutputFileNum, ChSlinv(ItemIndex))
                WriteLine(OutputFileNum, ChInvEl(ItemIndex))
                WriteLine(OutputFileNum, ChannelManningN(ItemIndex))
                WriteLine(OutputFileNum, ChMethod(ItemIndex))
                WriteLine(OutputFileNum, ChQMin(ItemIndex))
                WriteLine(OutputFileNum, ChQMax(ItemIndex))
                WriteLine(OutputFileNum, ChQIncr(ItemIndex))
                WriteLine(OutputFileNum, ChKnownD(ItemIndex))
                For QIndex = 0 To MaxUserQs
                    PrintLine(OutputFileNum, ChUserQsID(QIndex, ItemIndex))
                    WriteLine(OutputFileNum, ChUserQs(QIndex, ItemIndex))
                Next QIndex
                ' Points run from 0 to MaxUserPts, and each point writes both columns of
                ' StationElevation followed by its own Manning n.
                For QIndex = 0 To MaxUserPts
                    WriteLine(OutputFileNum, StationElevation(QIndex, 0, ItemIndex))
                    WriteLine(OutputFileNum, StationElevation(QIndex, 1, ItemIndex))
                    WriteLine(OutputFileNum, ChannelUserManningN(QIndex, ItemIndex))
                Next QIndex
                WriteLine(OutputFileNum, DAreaCh(ItemIndex))
                WriteLine(OutputFileNum, ChannelRunoffCoefficient(ItemIndex))
                WriteLine(OutputFileNum, ChannelTimeOfConcentration(ItemIndex))
                For QIndex = 1 To IdfCount
                    WriteLine(OutputFileNum, ChannelRationalFlowTable(ItemIndex, QIndex))
                Next QIndex
            Next ItemIndex

            ' ----------------------------------------------------------------------------
            ' Write idf data
            PrintLine(OutputFileNum, "Rainfall IDF --------------------")
            ' The IDF section is written once for the whole project, after the text marker line.
            PrintLine(OutputFileNum, IdfFilename)
            PrintLine(OutputFileNum, IDFFilePath)
            WriteLine(OutputFileNum, IDFDevMethod)
            PrintLine(OutputFileNum, IdfType)
            PrintLine(OutputFileNum, IDFChartTitle)
            ' The following add for v2.3 was to allow documentation of the IDF equation form and coefficient names in the comma delimited IDF file
            Select Case IdfType
                ' Only "FHA" and "Poly" add two descriptive lines. Any other IdfType writes none
                ' here, so the number of lines in this section varies with IdfType.
                Case "FHA"
                    PrintLine(OutputFileNum, "I = B/(Tc + D)^E)")
                    PrintLine(OutputFileNum, "Equation Coefficients = B, D, E, n/a")
                Case "Poly"
                    PrintLine(OutputFileNum, "I = A + BX + CX^2 + DX^3")
                    PrintLine(OutputFileNum, "Equation Coefficients = A, B, C, D")
            End Select

            For ItemIndex = 1 To IdfCount
                ' A WriteLine call with several arguments puts them all on one comma-delimited
                ' line, so each IDF entry takes exactly one line.
                WriteLine(OutputFileNum, IdfScaleFactor(ItemIndex), CoeffB(ItemIndex), CoeffD(ItemIndex), CoeffE(ItemIndex), CoeffF(ItemIndex))
            Next ItemIndex
            PrintLine(OutputFileNum, "Intermediate Intensity Values = 5-min, 15-min, 30-min, 60-min")
            'Last Line Added for v2.3 to document the IDF columns in the comma delimited file
            For ItemIndex = 1 To IdfCount
                ' Each IDF entry gets one line holding its four intermediate intensity values.
                WriteLine(OutputFileNum, Min5(ItemIndex), Min15(ItemIndex), Min30(ItemIndex), Min60(ItemIndex))
            Next ItemIndex

            ' ----------------------------------------------------------------------------
            ' Write Cross-Section Data
            For ItemIndex = 1 To Max
                ' The cross-section data has no label line and follows the intensity lines
                ' directly. Its points run from 1 to MaxSecPts and write both columns for each
                ' point.
                WriteLine(OutputFileNum, TopType(ItemIndex))
                WriteLine(OutputFileNum, CenterlineStation(ItemIndex))
                For QIndex = 1 To MaxSecPts
                    WriteLine(OutputFileNum, TopStaEl(QIndex, 0, ItemIndex))
                    WriteLine(OutputFileNum, TopStaEl(QIndex, 1, ItemIndex))
                Next QIndex
            Next ItemIndex

            ' Each scour block writes five values per item, for all slots up to Max.
            PrintLine(OutputFileNum, "Scour Geometry Inputs")
            For ItemIndex = 1 To Max
                WriteLine(OutputFileNum, ScourDropHt(ItemIndex))
                WriteLine(OutputFileNum, ScourSoilType(ItemIndex))
                WriteLine(OutputFileNum, ScourStdDev(ItemIndex))
                WriteLine(OutputFileNum, ScourShear(ItemIndex))
                WriteLine(OutputFileNum, ScourPI(ItemIndex))
            Next ItemIndex

            ' The most-recent-files list and the window title are updated only after all writing
            ' has finished without an error.
            FileClose(OutputFileNum)
            UpdateMRF()
            SetWindowTitle()

        Catch ex As Exception
            ' On an exception the message is shown and the method exits, which skips the
            ' INeedSaved reset below, so the project still counts as unsaved. The Finally block
            ' still runs.
            Mouse.OverrideCursor = Nothing
            MsgBox(ex.Message)
            Exit Sub
        Finally
            FileClose(OutputFileNum)
            Mouse.OverrideCursor = Nothing
        End Try
        Mouse.OverrideCursor = Nothing
        ' The unsaved flag is cleared only after a save completes.
        INeedSaved = False

    End Sub

    ''' <summary>
    ''' Proposes the current file name. If the dialog is cancelled, the name, the path and the file
    ''' all stay unchanged.
    ''' </summary>
    Sub SaveDialog()

        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.DefaultExt = ".cst"
        dlg.Filter = "Culvert Studio file (.cst)|*.cst"
        dlg.FileName = CSTFilename

        Dim result = dlg.ShowDialog()
        ' ShowDialog returns a nullable Boolean, and comparing it with True is false for both a
        ' cancel and Nothing.
        If result = True Then
            ' Save document
            Dim filename As String = dlg.FileName
            ' The bare file name and the full path are stored separately, and SaveProjectFile
            ' writes to the full path.
            CSTFilename = System.IO.Path.GetFileName(dlg.FileName)
            CSTFilePath = dlg.FileName
            SaveProjectFile()
        End If
    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Dim Result As Object
        If Not ExitFromMenu Then        ' ExitFromMenu means user chose exit from the File menus, so don't ask if sure
            Result = MessageBox.Show("Exit Culvert Studio?", "Close Culvert Studio", MessageBoxButton.YesNo, MessageBoxImage.Question)
            Select Case Result
                ' 7 and 6 are the MessageBoxResult values for No and Yes. No cancels the close,
                ' and Yes falls through to the save prompt.
                Case 7          ' answered no
                    e.Cancel = True
                    Exit Sub
                Case 6          ' answered yes
            End Select
        End If

        ' SaveProjectDialog can set LetsCancel. The flag is reset before the close is cancelled,
        ' so the next close attempt starts clean.
        SaveProjectDialog()
        If LetsCancel Then
            LetsCancel = False
            e.Cancel = True
        Else
            ' RestoreBounds gives the normal-state bounds even when the window is maximized or
            ' minimized.
            My.Settings.WindowPosition = Me.RestoreBounds
            My.Settings.GoMetric = GoMetric
            My.Settings.HGLCulv = CheckHGLCulv.IsChecked.Value
            My.Settings.Save()
            Windows.Application.Current.Shutdown()
        End If
    End Sub

    Private Sub MenuSaveAs_Click(sender As Object, e As RoutedEventArgs) Handles MenuSaveAs.Click
        ' While the app is unregistered, the Register dialog is shown instead and nothing is
        ' saved.
        If Not My.Settings.IsReg Then
            Dim regDia = New Register
            regDia.ShowDialog()
        Else
            SaveDialog()
        End If
    End Sub

    Private Sub MenuSave_Click(sender As Object, e As RoutedEventArgs) Handles MenuSave.Click
        If Not My.Settings.IsReg Then
            Dim regDia = New Register
            regDia.ShowDialog()
        Else
            ' In VB an empty string equals Nothing, so the "" values that NewProject assigns also
            ' send the save through SaveDialog.
            If CSTFilename = Nothing Or CSTFilePath = Nothing Then
                SaveDialog()
            Else
                SaveProjectFile()
            End If
        End If

    End Sub

    Private Sub MenuNew_Click(sender As Object, e As RoutedEventArgs) Handles MenuNew.Click
        ' The save prompt runs before the reset, while the current project's data still exists.
        SaveProjectDialog()
        NewProject()
    End Sub

    Sub NewProject()
        Startup()

        ' These scour view flags and apron widths are reset here for a new project, after Startup
        ' has run.
        ScourPlanView = False
        ApronSectionView = True
        ScourApronWUp = 0
        ScourApronWd = 0

        ' Clearing the name and path makes the next Save ask for a location.
        CSTFilename = ""
        CSTFilePath = ""
        ProjTitle = "New Project"
        SetWindowTitle()

        SetupCulvInputGrid()

        SetupCulvOutputGrid()

        SetupChannelInputGrid()

        SetupChOutputGrid()

        ' The first culvert and channel are selected before the grids are refreshed, so the
        ' refresh shows item 1.
        CulvNo = 1
        ChannelNumber = 1
        Culv.IsSelected = True
        CulvTab.IsSelected = True
        RadButCulvProfile.IsChecked = True
        UpdateCulvInputGrid()
        UpdateCulvOutputGrid()
        UpdateChInputGrid()
        PlotDirectorCulv()
        ' A freshly created project counts as having nothing to save.
        INeedSaved = False
    End Sub

    Private Sub MenuOpen_Click(sender As Object, e As RoutedEventArgs) Handles MenuOpen.Click
        ' Only registered users are offered the save prompt before another file is opened.
        If My.Settings.IsReg Then SaveProjectDialog()
        OpenCSDialog()
    End Sub

    Sub OpenCSDialog()
        Dim dlg As New Microsoft.Win32.OpenFileDialog()
        dlg.DefaultExt = ".cst"
        dlg.Filter = "Culvert Studio file (.cst)|*.cst"

        Dim result = dlg.ShowDialog()
        If result = True Then
            Dim filename As String = dlg.FileName
            ' The name and path are set before Startup and OpenProjectFile run. A cancelled dialog
            ' leaves the current project untouched.
            CSTFilename = System.IO.Path.GetFileName(dlg.FileName)
            CSTFilePath = dlg.FileName

            Startup()
            OpenProjectFile()

            CulvNo = 1
            ChannelNumber = 1
            Culv.IsSelected = True
            CulvTab.IsSelected = True
            RadButCulvProfile.IsChecked = True
            UpdateCulvInputGrid()
            UpdateChInputGrid()
            PlotDirectorCulv()
        End If
    End Sub

End Class
