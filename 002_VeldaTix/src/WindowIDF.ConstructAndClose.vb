' Sets up and tears down the IDF window. The constructor restores the saved window rectangle from
' user settings or places a default 1025 by 700 window. The ribbon handler switches between the
' IDF, precipitation and storm pages. The Closing handler offers to save each of three kinds of
' unsaved data, then writes the window bounds back to settings. The three Save dialogs share one
' pattern: on OK they store the chosen name and full path in the shared filename fields and call
' the matching save routine, so later saves in Closing can skip the dialog.
#Region "Imports"

Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Microsoft.Windows.Controls.Ribbon

#End Region

Partial Public Class WindowIDF
    Inherits Window

#Region "Local Variables"
    Private WithEvents LocationCombo As New ComboBox
    Private WithEvents textbox As New TextBox

    Private PowerEq As Boolean = False
    Private FHAEq As Boolean = False

#End Region

#Region "Custom Commands"

#End Region

#Region " Initialize Window"
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Dim screen_height As Double = SystemParameters.WorkArea.Height
        Dim screen_width As Double = SystemParameters.WorkArea.Width
        Try
            With My.Settings
                ' If there is a default size saved
                Dim myRect As Rect = My.Settings.IDFWindowPosition
                ' A saved rectangle counts as present when either dimension is positive; a
                ' zero-sized or empty rectangle falls through to the default layout.
                If (myRect.Width > 0.0# Or myRect.Height > 0.0#) Then
                    Me.Top = myRect.Top
                    Me.Left = myRect.Left
                    ' Size is restored only when the window is not sized to its content; otherwise
                    ' the content keeps control of width and height and only the position is
                    ' reused.
                    If Me.SizeToContent = Windows.SizeToContent.Manual Then
                        Me.Width = myRect.Width
                        Me.Height = myRect.Height
                    End If

                Else

                    Me.Width = 1025
                    Me.Height = 700
                    ' Example: on a 1920 by 1040 work area, Left = (1920 − 1025) × 0.5 = 447.5 and
                    ' Top = (1040 − 700) × 0.4 = 136, slightly above centre. On a work area
                    ' smaller than the window, the negative offset is clamped to 5.
                    Me.Left = (screen_width - Me.Width) * 0.5
                    Me.Top = (screen_height - Me.Height) * 0.4
                    If Me.Top < 0.0# Then Me.Top = 5
                    If Me.Left < 0.0# Then Me.Left = 5

                End If

            End With

        Catch ex As Exception

            ' Any failure while reading the setting falls back to the same default layout used for
            ' an unset rectangle.
            Me.Width = 1025
            Me.Height = 700
            Me.Left = (screen_width - Me.Width) * 0.5
            Me.Top = (screen_height - Me.Height) * 0.4
            If Me.Top < 0.0# Then Me.Top = 5
            If Me.Left < 0.0# Then Me.Left = 5

        End Try

    End Sub


    Private Sub RibbonRain_MouseUp(sender As Object, e As MouseButtonEventArgs)
        ' Each ribbon index maps to a MainTab page: 0 shows the IDF plot and table on page 0, 1
        ' the precipitation table on page 6, and 2 the storm builder on page 7. Each case also
        ' retitles the window with its current file name.
        Select Case RibbonRain.SelectedIndex
            Case 0
                PlotIDF()
                SetupIDFTable()
                MainTab.SelectedIndex = 0
                Me.Title = "Rainfall IDF Wizard - " + IdfFilename
            Case 1
                MainTab.SelectedIndex = 6
                SetUpPrecipTable()
                Me.Title = "Precipitation Manager - " + PrecipFilename
            Case 2
                MainTab.SelectedIndex = 7
                ' An out-of-range StormIndex is reset, first to 1 with Index01 selected, then to
                ' the first storm flagged in ActiveStorm. That storm's tree item is found by name
                ' as "Index" plus a two-digit number, so storm 3 gives Index03.
                If StormIndex <= 0 Or StormIndex > NoStorms Then
                    StormIndex = 1
                    WaitAMinute = True
                    Index01.IsSelected = True
                    For X = 1 To NoStorms
                        If ActiveStorm(X) = True Then
                            Dim xx As String = "Index" + Format(X, "00")
                            Dim ti As TreeViewItem = Me.FindName(xx)
                            ti.IsSelected = True
                            StormIndex = X
                            Exit For
                        End If
                    Next
                Else
                    Dim xx As String = "Index" + Format(StormIndex, "00")
                    Dim ti As TreeViewItem = Me.FindName(xx)
                    ti.IsSelected = True
                End If
                ' WaitAMinute is raised around the tree selections and lowered before the storm
                ' table and plot are rebuilt for the chosen index.
                WaitAMinute = False
                SetupStormTable()
                PlotStorm()
                If CustomStormFilename <> "" Then
                    Me.Title = "Storm Builder - " + CustomStormFilename
                Else
                    Me.Title = "Storm Builder"
                End If


        End Select


    End Sub


#End Region

#Region "  Close Window"


    Private Sub WindowIDF_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing

        ' The three file kinds are checked in turn. With auto-save on, the file is saved without
        ' asking. Otherwise, Cancel at any prompt aborts the close at once, so later files are not
        ' offered and the window bounds are not written.
        If INeedSaved.IDFFile = True Then
            If AutoSaveIDF = False Then
                Dim result As Object = MessageBox.Show("Save changes to IDF File?", "VeldaTix", MessageBoxButton.YesNoCancel)

                Select Case result
                    Case MessageBoxResult.Cancel
                        e.Cancel = True
                        Exit Sub
                    Case MessageBoxResult.No
                        'do nothing, they will remain unsaved
                    Case MessageBoxResult.Yes
                        ' Without both a name and a path the Save dialog is shown; cancelling it
                        ' leaves the file unsaved and the window open.
                        If IdfFilename <> Nothing And IDFFilePath <> Nothing Then
                            SaveIDFCurves()
                        Else
                            SaveIDFDialog()
                        End If
                        ' The flag is checked rather than a result, so both the direct save and
                        ' the dialog route are covered: a flag still set after Yes stops the
                        ' close.
                        If INeedSaved.IDFFile Then e.Cancel = True : Exit Sub
                End Select

            Else
                SaveIDFCurves()
            End If

        End If

        If INeedSaved.PrecipFile = True Then
            If AutoSavePrecip = False Then
                Dim result As Object = MessageBox.Show("Save changes to Precipitation File?", "VeldaTix", MessageBoxButton.YesNoCancel)
                Select Case result
                    Case MessageBoxResult.Cancel
                        e.Cancel = True
                        Exit Sub
                    Case MessageBoxResult.No
                        'do nothing, they will remain unsaved
                    Case MessageBoxResult.Yes

                        If PrecipFilename <> Nothing And PrecipFilePath <> Nothing Then
                            SavePrecipFile()
                        Else

                            SavePrecipDialog()

                        End If
                        If INeedSaved.PrecipFile Then e.Cancel = True : Exit Sub
                End Select
            Else
                SavePrecipFile()

            End If
            INeedSaved.PrecipFile = False
        End If

        If INeedSaved.CustomStormFile = True Then
            If AutoSaveCustomStorm = False Then
                Dim result As Object = MessageBox.Show("Save changes to Custom Design Storm File?", "VeldaTix", MessageBoxButton.YesNoCancel)
                Select Case result
                    Case MessageBoxResult.Cancel
                        e.Cancel = True
                        Exit Sub
                    Case MessageBoxResult.No
                        'do nothing, they will remain unsaved
                    Case MessageBoxResult.Yes
                        If CustomStormFilename <> Nothing And CustomStormFilePath <> Nothing Then
                            SaveCustomStorm()
                        Else
                            SaveCustomDialog()
                        End If
                        ' The same rule as for the IDF and precipitation files: an unsaved custom
                        ' storm after Yes keeps the window open.
                        If INeedSaved.CustomStormFile Then e.Cancel = True : Exit Sub
                End Select

            Else
                SaveCustomStorm()

            End If
        End If

        ' Before closing, StormIndex moves to the first active storm. If none is active and the
        ' current index lies outside 1 to NoStorms, it becomes 1 and that storm is marked active;
        ' with NoStorms at zero this also yields storm 1.
        For X = 1 To NoStorms
            If ActiveStorm(X) = True Then
                StormIndex = X
                Exit For
            End If
        Next
        If StormIndex < 1 Or StormIndex > NoStorms Then
            StormIndex = 1
            ActiveStorm(StormIndex) = True
        End If

        ' RestoreBounds is stored so that a maximized or minimized window saves its normal
        ' rectangle, which the constructor reads back on the next opening.
        My.Settings.IDFWindowPosition = Me.RestoreBounds
        My.Settings.Save()

    End Sub

    ''' <summary>
    ''' Seeds the dialog with the current name. Only on OK are IdfFilename (name part only) and
    ''' IDFFilePath (full path) replaced and the curves saved. Cancelling leaves both fields
    ''' unchanged and saves nothing.
    ''' </summary>
    Public Sub SaveIDFDialog()

        Dim dlg As New Microsoft.Win32.SaveFileDialog
        dlg.DefaultExt = ".idf"
        dlg.Filter = "Rainfall file (.idf)|*.idf"
        dlg.FileName = IdfFilename
        Dim result? As Boolean = dlg.ShowDialog()


        ' Process save file dialog box results 
        If result = True Then
            ' Save document 
            Dim filename As String = dlg.FileName
            IdfFilename = Path.GetFileName(dlg.FileName)
            IDFFilePath = dlg.FileName
            SaveIDFCurves()
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as SaveIDFDialog for precipitation files with the .pcp extension, updating
    ''' PrecipFilename and PrecipFilePath before SavePrecipFile runs.
    ''' </summary>
    Public Sub SavePrecipDialog()

        Dim dlg As New Microsoft.Win32.SaveFileDialog
        dlg.DefaultExt = ".pcp"
        dlg.Filter = "Precipitation file (.pcp)|*.pcp"
        dlg.FileName = PrecipFilename
        Dim result? As Boolean = dlg.ShowDialog()


        ' Process save file dialog box results 
        If result = True Then
            ' Save document 
            Dim filename As String = dlg.FileName
            PrecipFilename = Path.GetFileName(dlg.FileName)
            PrecipFilePath = dlg.FileName
            SavePrecipFile()
        End If

    End Sub

    ''' <summary>
    ''' Same pattern for custom design storm files with the .cds extension, updating
    ''' CustomStormFilename and CustomStormFilePath before SaveCustomStorm runs.
    ''' </summary>
    Public Sub SaveCustomDialog()

        Dim dlg As New Microsoft.Win32.SaveFileDialog
        dlg.DefaultExt = ".cds"
        dlg.Filter = "Custom Design Storm file (.cds)|*.cds"
        dlg.FileName = CustomStormFilename
        Dim result? As Boolean = dlg.ShowDialog()

        ' Process save file dialog box results 
        If result = True Then
            ' Save document 
            Dim filename As String = dlg.FileName
            CustomStormFilename = Path.GetFileName(dlg.FileName)
            CustomStormFilePath = dlg.FileName
            SaveCustomStorm()
        End If

    End Sub

#End Region

End Class
