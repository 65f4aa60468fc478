' Reads the header of the file named by ImportFilename and lets the user choose which columns, or
' which reach, feed the import that follows. Import_Loaded branches on the shared ImportType
' string, shows or hides the matching controls and calls one of the four PreImport routines. For
' Reach, Sections and Surface, these routines take the first comma-separated line as column names
' and preselect the columns whose names match expected ones; for RASGIS, the routine scans the
' header block and the REACH ID lines. ButImport_Click copies the selections into shared import
' settings and sets LetsImport, and Import_Closing clears ImportType when the window closes any
' other way.
Imports C1.WPF.FlexGrid
Public Class Import

    ''' <summary>
    ''' Set to True only by ButImport_Click, and read by Import_Closing to decide whether ImportType
    ''' keeps its value.
    ''' </summary>
    Dim LetsImport As Boolean = False
    ''' <summary>
    ''' Reach count parsed from a RASGIS header, kept as a field because Import_Loaded reads it
    ''' after PreImportRASGIS returns to decide whether to show the reach chooser.
    ''' </summary>
    Dim NoRchs As Integer = 0
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim ScreenHeight = SystemParameters.WorkArea.Height
        Dim ScreenWidth = SystemParameters.WorkArea.Width

        Me.WindowState = Windows.WindowState.Normal
        Me.Left = (ScreenWidth - Me.Width) * 0.5
        Me.Top = (ScreenHeight - Me.Height) * 0.3

        ' A window larger than the work area gives a negative offset, so centre-screen placement
        ' is requested instead.
        If Me.Top < 0 Or Me.Left < 0 Then
            Me.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
        End If

    End Sub

    Private Sub Expander_Collapsed(sender As Object, e As RoutedEventArgs) Handles Expander.Collapsed
        ' The collapsed height is the same for every import type.
        Me.Height = 300
    End Sub

    Private Sub Expander_Expanded(sender As Object, e As RoutedEventArgs) Handles Expander.Expanded
        ' When expanded, RASGIS uses 410 and every other type uses 500.
        If ImportType = "RASGIS" Then
            Me.Height = 410
        Else
            Me.Height = 500
        End If
    End Sub

    ''' <summary>
    ''' Reads only the first line of the file and splits it on commas, so each header cell becomes
    ''' an item in CmbFeature, CmbX and CmbY. Matching ignores case but must be exact, and the last
    ''' matching column wins. For example, "Easting,Northing,Elevation,FeatureCode" selects index 3
    ''' for the feature, 0 for X and 1 for Y. A combo with no matching column falls back to the
    ''' first column.
    ''' </summary>
    Private Sub PreImportReach(filename As String)

        Dim fnum As Integer
        Dim FeatureCode = -1
        Dim xx = -1
        Dim yy = -1

        Dim Str As String = ""

        Try
            ' FreeFile returns an unused file number for the legacy VB file functions. An empty
            ' file makes LineInput throw, which is reported through MsgBox.
            fnum = FreeFile()
            FileOpen(fnum, filename, OpenMode.Input)
            Dim line As String = LineInput(fnum)
            Dim S() As String

            ' An empty header line still yields one empty item, so each combo gets a single blank
            ' entry and index 0 stays valid.
            S = line.Split(",")

            For X = 0 To UBound(S)
                Me.CmbFeature.Items.Add(S(X))
                If LCase(S(X)) = "featurecode" Then
                    FeatureCode = X
                End If
            Next

            If FeatureCode <> -1 Then
                Me.CmbFeature.SelectedIndex = FeatureCode
            Else
                Me.CmbFeature.SelectedIndex = 0
            End If

            For X = 0 To UBound(S)
                Me.CmbX.Items.Add(S(X))
                If LCase(S(X)) = "easting" Or LCase(S(X)) = "x" Then
                    xx = X
                End If
            Next

            If xx <> -1 Then
                Me.CmbX.SelectedIndex = xx
            Else
                Me.CmbX.SelectedIndex = 0
            End If

            For X = 0 To UBound(S)
                Me.CmbY.Items.Add(S(X))
                If LCase(S(X)) = "northing" Or LCase(S(X)) = "y" Then
                    yy = X
                End If
            Next

            If yy <> -1 Then
                Me.CmbY.SelectedIndex = yy
            Else
                Me.CmbY.SelectedIndex = 0
            End If

            FileClose(fnum)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            FileClose(fnum)
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same first-line scan as PreImportReach, but fills X, Y and elevation and no feature
    ''' column. An elevation column matches if its lower-cased name contains "elev" or equals "z",
    ''' so "Elev_ft" qualifies. For example, "ID,X,Y,Z" selects indexes 1, 2 and 3.
    ''' </summary>
    Private Sub PreImportPoints(filename As String)
        Dim fnum As Integer
        Dim xx = -1
        Dim yy = -1
        Dim ee = -1

        Try
            fnum = FreeFile()
            FileOpen(fnum, filename, OpenMode.Input)
            Dim line As String = LineInput(fnum)
            Dim S() As String

            S = line.Split(",")

            For X = 0 To UBound(S)
                Me.CmbX.Items.Add(S(X))
                If LCase(S(X)) = "easting" Or LCase(S(X)) = "x" Then
                    xx = X
                End If
            Next

            If xx <> -1 Then
                Me.CmbX.SelectedIndex = xx
            Else
                Me.CmbX.SelectedIndex = 0
            End If

            For X = 0 To UBound(S)
                Me.CmbY.Items.Add(S(X))
                If LCase(S(X)) = "northing" Or LCase(S(X)) = "y" Then
                    yy = X
                End If
            Next

            If yy <> -1 Then
                Me.CmbY.SelectedIndex = yy
            Else
                Me.CmbY.SelectedIndex = 0
            End If


            For X = 0 To UBound(S)
                Me.CmbElev.Items.Add(S(X))
                ' Because this test uses Contains, a later column such as "ElevDatum" would
                ' override an earlier "Elevation", since the last match is kept.
                If (LCase(S(X)).Contains("elev") Or LCase(S(X)) = "z") Then
                    ee = X
                End If
            Next

            If ee <> -1 Then
                Me.CmbElev.SelectedIndex = ee
            Else
                Me.CmbElev.SelectedIndex = 0
            End If

            FileClose(fnum)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            FileClose(fnum)
        End Try
    End Sub

    ''' <summary>
    ''' Combines the two scans above: feature code, X and Y with exact names, and elevation with the
    ''' "elev"/"z" rule, so all four combos are filled from the first line.
    ''' </summary>
    Private Sub PreImportSections(filename As String)
        Dim fnum As Integer
        Dim FeatureCode = -1
        Dim xx = -1
        Dim yy = -1
        Dim zz = -1

        Dim Str As String = ""

        Try
            fnum = FreeFile()
            FileOpen(fnum, filename, OpenMode.Input)
            Dim line As String = LineInput(fnum)
            Dim S() As String

            S = line.Split(",")

            For X = 0 To UBound(S)
                Me.CmbFeature.Items.Add(S(X))
                If LCase(S(X)) = "featurecode" Then
                    FeatureCode = X
                End If
            Next

            If FeatureCode <> -1 Then
                Me.CmbFeature.SelectedIndex = FeatureCode
            Else
                Me.CmbFeature.SelectedIndex = 0
            End If

            For X = 0 To UBound(S)
                Me.CmbX.Items.Add(S(X))
                If LCase(S(X)) = "easting" Or LCase(S(X)) = "x" Then
                    xx = X
                End If
            Next

            If xx <> -1 Then
                Me.CmbX.SelectedIndex = xx
            Else
                Me.CmbX.SelectedIndex = 0
            End If

            For X = 0 To UBound(S)
                Me.CmbY.Items.Add(S(X))
                If LCase(S(X)) = "northing" Or LCase(S(X)) = "y" Then
                    yy = X
                End If
            Next

            If yy <> -1 Then
                Me.CmbY.SelectedIndex = yy
            Else
                Me.CmbY.SelectedIndex = 0
            End If


            For X = 0 To UBound(S)
                Me.CmbElev.Items.Add(S(X))
                If (LCase(S(X)).Contains("elev") Or LCase(S(X)) = "z") Then
                    zz = X
                End If
            Next

            If zz <> -1 Then
                Me.CmbElev.SelectedIndex = zz
            Else
                Me.CmbElev.SelectedIndex = 0
            End If

            FileClose(fnum)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            FileClose(fnum)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the whole file line by line. A line equal to "BEGIN HEADER:" starts an inner read up
    ''' to the exact line "END HEADER:", taking keys from the text before the first colon. Outside
    ''' the header, each line whose first part contains "REACH ID" adds the text after the colon to
    ''' CmbFeature once. If no "END HEADER:" line follows, the inner loop reads past the end of the
    ''' file, and the resulting exception is shown through MsgBox.
    ''' </summary>
    Private Sub PreImportRASGIS(filename As String)
        Dim fnum As Integer
        Dim NoCrs As Integer = 0
        Dim RasGeoUnits As String = ""
        Dim AssumedGeoUnits As String = ""
        Dim LineParts() As String

        Dim Line As String
        Dim CurrFeature As String = ""

        ' Reset here because the field would otherwise carry a count over from an earlier call.
        NoRchs = 0

        ' Fallback unit label, chosen from the shared GoMetric flag and used only when the header
        ' gives no recognisable unit.
        If GoMetric Then
            AssumedGeoUnits = "Meters (assumed)"
        Else
            AssumedGeoUnits = "Feet (assumed)"
        End If

        Try
            fnum = FreeFile()
            FileOpen(fnum, filename, OpenMode.Input)

            Do While EOF(fnum) = False
                Line = LineInput(fnum)
                If Line = "BEGIN HEADER:" Then
                    Do
                        Line = LineInput(fnum)
                        LineParts = Line.Split(":")
                        If LineParts(0).TrimStart = "NUMBER OF REACHES" Then
                            ' Val reads the leading number and skips leading spaces, so " 3" gives
                            ' 3, and text that is not a number gives 0.
                            NoRchs = Val(LineParts(1))
                        End If
                        If LineParts(0).TrimStart = "NUMBER OF CROSS-SECTIONS" Then
                            NoCrs = Val(LineParts(1))
                        End If
                        If LineParts(0).TrimStart = "UNITS" Then
                            RasGeoUnits = LineParts(1)
                            With RasGeoUnits
                                ' The test is case-sensitive: "feet" or "METERS" would be replaced
                                ' by the assumed unit. A recognised value keeps its leading space
                                ' from the split.
                                If Not .Contains("Feet") And Not .Contains("Meters") Then
                                    RasGeoUnits = AssumedGeoUnits
                                End If
                            End With
                        End If

                        If Line = "END HEADER:" Then
                            Exit Do
                        End If

                    Loop
                    ' With zero reaches the scan stops after the header, so no REACH ID lines are
                    ' collected and CmbFeature stays empty.
                    If NoRchs <= 0 Then
                        Exit Do
                    End If
                Else
                    Dim FeatureAdded = False

                    LineParts = Line.Split(":")

                    If LineParts(0).Contains("REACH ID") Then
                        ' Duplicate check by exact string comparison, so two IDs that differ only
                        ' in spacing or case are both added.
                        For Each mItem As String In CmbFeature.Items
                            If LineParts(1) = mItem Then
                                FeatureAdded = True
                            End If
                        Next
                        If Not FeatureAdded Then
                            CmbFeature.Items.Add(LineParts(1))
                        End If
                    End If

                End If
            Loop
            FileClose(fnum)

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            FileClose(fnum)
        End Try

        ' Runs even after a read error, so the labels show whatever values were parsed before the
        ' failure. The feature-code text blocks are reused to display the header.
        FeatureHeader.Text = "FILE HEADER INFO"
        FeatureCU.Text = "NUMBER OF REACHES: " & NoRchs.ToString
        FeatureRS.Text = "NUMBER OF CROSS-SECTIONS: " & NoCrs.ToString
        FeatureXS.Text = "UNITS: " & RasGeoUnits

    End Sub

    ''' <summary>
    ''' Runs on every close, including those started by ButImport and ButCancel, so only a completed
    ''' import keeps ImportType set.
    ''' </summary>
    Private Sub Import_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not LetsImport Then
            ImportType = ""
        End If
    End Sub

    Private Sub ButCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButCancel.Click
        ' Cleared here as well as in Import_Closing; the result is the same either way.
        ImportType = ""
        Me.Close()

    End Sub

    ''' <summary>
    ''' Copies the chosen combo items, which are the header strings or reach IDs, into shared
    ''' settings and then closes. A combo with no selection yields Nothing.
    ''' </summary>
    Private Sub ButImport_Click(sender As Object, e As RoutedEventArgs) Handles ButImport.Click

        Select Case ImportType
            Case "RASGIS"
                ' RASGIS always imports downstream. The three check boxes supply the
                ' bank-position, n-value and ineffective-area options.
                ImportDir = "Downstream"
                ImportReachID = CmbFeature.SelectedItem
                ImpBankPos = CheckBankPos.IsChecked
                ImpNValues = CheckNValues.IsChecked
                ImpIneff = CheckIneffAreas.IsChecked
                LetsImport = True


            Case "Surface"
                ImportXCode = CmbX.SelectedItem
                ImportYCode = CmbY.SelectedItem
                ImportElevCode = CmbElev.SelectedItem
                LetsImport = True


            ' Covers Reach and Sections. Only Sections records an elevation column, and the radio
            ' button chooses the direction.
            Case Else
                ImportFeatureCode = CmbFeature.SelectedItem
                ImportXCode = CmbX.SelectedItem
                ImportYCode = CmbY.SelectedItem
                If ImportType = "Sections" Then ImportElevCode = CmbElev.SelectedItem
                LetsImport = True
                If RadImpDnstream.IsChecked Then
                    ImportDir = "Downstream"
                Else
                    ImportDir = "Upstream"
                End If

        End Select
        Me.Close()
    End Sub

    Private Sub ButHelp_Click(sender As Object, e As RoutedEventArgs) Handles ButHelp.Click
        GetHelp()
    End Sub

    ''' <summary>
    ''' Configures the shared layout for the current ImportType and then runs the matching header
    ''' scan. Each case sets the visibility of every control it uses, because all types share one
    ''' layout. An ImportType that matches no case leaves the XAML defaults and only sets the title.
    ''' </summary>
    Private Sub Import_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Select Case ImportType
            Case "Reach"
                LabelMain.Content = "Import Reach"
                Text1.Text = "Please select column headers corresponding to reach geometry requirements."
                Expander.Header = "Feature Codes"

                FeatureHeader.Text = "FEATURE CODES"
                FeatureCU.Text = "CU - Centerline of Channel*"
                FeatureRS.Text = "RS - River Station Point*"
                FeatureXS.Text = "XS - Cross-section Point*"
                ' Black marks the feature codes that a reach import uses, and gray marks the ones
                ' it does not.
                FeatureCU.Foreground = System.Windows.Media.Brushes.Black
                FeatureRS.Foreground = System.Windows.Media.Brushes.Gray
                FeatureXS.Foreground = System.Windows.Media.Brushes.Gray
                FeatureLOB.Foreground = System.Windows.Media.Brushes.Gray
                FeatureROB.Foreground = System.Windows.Media.Brushes.Gray


                FeatureLOB.Visibility = Visibility.Visible
                FeatureROB.Visibility = Visibility.Visible
                FeatureFootnote.Visibility = Visibility.Visible
                CmbFeature.Visibility = Visibility.Visible
                CmbX.Visibility = Visibility.Visible
                CmbY.Visibility = Visibility.Visible
                CmbElev.Visibility = Visibility.Collapsed
                L1.Visibility = Visibility.Visible
                L1.Content = "Feature"
                L2.Visibility = Visibility.Visible
                L3.Visibility = Visibility.Visible
                ElevLabel.Visibility = Visibility.Collapsed
                DockOrder.Visibility = Visibility.Visible
                DockRasGeo.Visibility = Visibility.Collapsed

                PreImportReach(ImportFilename)


            Case "Sections"
                LabelMain.Content = "Import Cross-Sections"
                Text1.Text = "Please select column headers corresponding to cross-section geometry requirements."
                Expander.Header = "Feature Codes"

                FeatureHeader.Text = "FEATURE CODES"
                FeatureCU.Text = "CU - Centerline of Channel*"
                FeatureRS.Text = "RS - River Station Point*"
                FeatureXS.Text = "XS - Cross-section Point*"

                ' Cross-section imports reverse the emphasis: the centreline code is grayed and
                ' the station, cross-section and bank codes are shown in black.
                FeatureCU.Foreground = System.Windows.Media.Brushes.Gray
                FeatureRS.Foreground = System.Windows.Media.Brushes.Black
                FeatureXS.Foreground = System.Windows.Media.Brushes.Black
                FeatureLOB.Foreground = System.Windows.Media.Brushes.Black
                FeatureROB.Foreground = System.Windows.Media.Brushes.Black

                FeatureLOB.Visibility = Visibility.Visible
                FeatureROB.Visibility = Visibility.Visible
                FeatureFootnote.Visibility = Visibility.Visible
                CmbFeature.Visibility = Visibility.Visible
                CmbX.Visibility = Visibility.Visible
                CmbY.Visibility = Visibility.Visible
                CmbElev.Visibility = Visibility.Visible
                L1.Visibility = Visibility.Visible
                L1.Content = "Feature"
                L2.Visibility = Visibility.Visible
                L3.Visibility = Visibility.Visible
                ElevLabel.Visibility = Visibility.Visible
                DockOrder.Visibility = Visibility.Visible
                DockRasGeo.Visibility = Visibility.Collapsed

                PreImportSections(ImportFilename)


            Case "RASGIS"
                LabelMain.Content = "Import From RAS GIS"
                Text1.Text = "Imports Reaches and Cross-sections from HEC-RAS GIS file."
                Expander.Header = "Header Information"

                FeatureCU.Foreground = System.Windows.Media.Brushes.Black
                FeatureRS.Foreground = System.Windows.Media.Brushes.Black
                FeatureXS.Foreground = System.Windows.Media.Brushes.Black
                FeatureLOB.Visibility = Visibility.Collapsed
                FeatureROB.Visibility = Visibility.Collapsed
                FeatureFootnote.Visibility = Visibility.Collapsed

                CmbFeature.Visibility = Visibility.Collapsed
                CmbX.Visibility = Visibility.Collapsed
                CmbY.Visibility = Visibility.Collapsed
                CmbElev.Visibility = Visibility.Collapsed
                L1.Visibility = Visibility.Collapsed
                L2.Visibility = Visibility.Collapsed
                L3.Visibility = Visibility.Collapsed
                ElevLabel.Visibility = Visibility.Collapsed
                DockOrder.Visibility = Visibility.Collapsed
                DockRasGeo.Visibility = Visibility.Visible

                PreImportRASGIS(ImportFilename)

                ' The first reach is preselected and stored, so a file with a single reach needs
                ' no choice from the user.
                CmbFeature.SelectedIndex = 0
                ImportReachID = CmbFeature.SelectedItem

                ' The reach chooser appears only when the header reports more than one reach.
                If NoRchs > 1 Then
                    L1.Visibility = Visibility.Visible
                    L1.Foreground = System.Windows.Media.Brushes.White
                    L1.Content = "Choose Reach"
                    CmbFeature.Visibility = Visibility.Visible
                End If


            Case "Surface"
                LabelMain.Content = "Import X, Y, Elevation Coordinates"
                Text1.Text = "Please select column headers corresponding to coordinate requirements."
                Expander.IsExpanded = False
                Expander.Visibility = Visibility.Collapsed
                ' The window is shrunk after the constructor placed it, so Top is recalculated
                ' with the same 30% rule to keep the placement consistent.
                Me.Height = 250
                Me.Top = (SystemParameters.WorkArea.Height - Me.Height) * 0.3

                FeatureLOB.Visibility = Visibility.Collapsed
                FeatureROB.Visibility = Visibility.Collapsed
                FeatureFootnote.Visibility = Visibility.Collapsed
                CmbFeature.Visibility = Visibility.Collapsed
                CmbX.Visibility = Visibility.Visible
                CmbY.Visibility = Visibility.Visible
                CmbElev.Visibility = Visibility.Visible
                L1.Visibility = Visibility.Collapsed
                L2.Visibility = Visibility.Visible
                L3.Visibility = Visibility.Visible
                ElevLabel.Visibility = Visibility.Visible
                DockOrder.Visibility = Visibility.Collapsed
                DockRasGeo.Visibility = Visibility.Collapsed

                PreImportPoints(ImportFilename)

        End Select

        ' Runs for every ImportType, including those that match no case.
        Me.Title = "Import " & ImportFileTitle

    End Sub
End Class
