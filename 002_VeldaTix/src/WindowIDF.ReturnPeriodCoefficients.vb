' Holds single-precision window state in matched two-year and hundred-year pairs: an hour
' intensity plus coefficients A, B and Z.
Partial Public Class WindowIDF
    Inherits System.Windows.Window

    Dim _twoYearHourIntensity As Single
    Dim _hundredYearHourIntensity As Single
    Dim _twoYearCoeffA As Single
    Dim _twoYearCoeffB As Single
    Dim _hundredYearCoeffA As Single
    Dim _hundredYearCoeffB As Single
    Dim _twoYearCoeffZ As Single
    Dim _hundredYearCoeffZ As Single

End Class
