' Fills one column description of a custom report from the text name of a report item, and writes
' it into three slots of the shared CustomColName array at the given report and column position.
' The first slot gets a two-line header split by a carriage return. The second gets a unit label,
' which is either a module-level unit string, a fixed literal or Nothing. The third gets a numeric
' value stored as text. Unit labels are read from the unit variables when the call runs, so the
' stored headers only match the units that were active then, and the item has to be looked up
' again after those variables change.
Option Explicit On
Imports System.Math
Partial Module MainMod

    ''' <summary>
    ''' Rep and index select which report and which column of that report get written, and item is
    ''' the key that is matched. Every path through the Select, including Case Else, assigns all
    ''' three slots 1 to 3, so earlier contents at that position are always replaced. CustomColName
    ''' must already be sized so that Rep, index and a third subscript of 3 are in range, or the
    ''' assignment raises an error. For example, Rep = 1, index = 3 and item "Flow Rate" store
    ''' "Flow" &amp; vbCr &amp; "Rate", the current UnitQ and "2" at (1, 3, 1..3).
    ''' </summary>
    Public Sub GetCustomReportItems(ByVal Rep As Integer, ByVal index As Integer, ByVal item As String)
        ' The key must match a Case label exactly as written, so spelling differences matter, for
        ' example "Area Id" here against "Inlet ID" and "Line ID" further down. Keys that match no
        ' label fall through to Case Else instead of raising an error.
        Select Case item
            ' Identifier columns carry no unit, so slot 2 is Nothing. Their third value of "4" is
            ' larger than the "2" used by most numeric items.
            Case "Area Id"
                CustomColName(Rep, index, 1) = "Area" & vbCr & "ID"
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "4"
            ' Both upstream and downstream area columns read UnitArea. The drainage and total area
            ' items further down read UnitAcre instead.
            Case "Area Dn"
                CustomColName(Rep, index, 1) = "Area" & vbCr & "Dn"
                CustomColName(Rep, index, 2) = UnitArea
                CustomColName(Rep, index, 3) = "2"
            Case "Area Up"
                CustomColName(Rep, index, 1) = "Area" & vbCr & "Up"
                CustomColName(Rep, index, 2) = UnitArea
                CustomColName(Rep, index, 3) = "2"
            ' Slot 2 is Nothing for items that have no unit, and that holds for every such item in
            ' this table.
            Case "Benching"
                CustomColName(Rep, index, 1) = "Bench-" & vbCr & "ing"
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "2"
            ' Line-number references such as bypass and downstream line are plain numbers with no
            ' unit.
            Case "Bypass Line No."
                CustomColName(Rep, index, 1) = "Bypass" & vbCr & "Line No."
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "2"
            ' Full capacity is a flow, so it reads the same UnitQ variable as the flow rate and Q
            ' items.
            Case "Capacity"
                CustomColName(Rep, index, 1) = "Capac." & vbCr & "Full"
                CustomColName(Rep, index, 2) = UnitQ
                CustomColName(Rep, index, 3) = "2"
            ' "%" is a literal, so this label stays the same whatever the unit variables hold.
            Case "Capacity %"
                CustomColName(Rep, index, 1) = "Percent" & vbCr & "Capac."
                CustomColName(Rep, index, 2) = "%"
                CustomColName(Rep, index, 3) = "2"
            Case "Clogging Factor"
                CustomColName(Rep, index, 1) = "Clog" & vbCr & "Factor"
                CustomColName(Rep, index, 2) = "%"
                CustomColName(Rep, index, 3) = "2"
            ' Lengths, depths and elevations throughout the table read UnitFeet, and that includes
            ' cover, the EGL and HGL values, and freeboard.
            Case "Cover Dn"
                CustomColName(Rep, index, 1) = "Cover" & vbCr & "Dn"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "Cover Up"
                CustomColName(Rep, index, 1) = "Cover" & vbCr & "Up"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "Critical Depth"
                CustomColName(Rep, index, 1) = "Critical" & vbCr & "Depth"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            ' The Sw and Sx cross-slope items differ only in the second header line, and both read
            ' UnitSlope.
            Case "Cross Slope, Sw"
                CustomColName(Rep, index, 1) = "Cross" & vbCr & "Sl, Sw"
                CustomColName(Rep, index, 2) = UnitSlope
                CustomColName(Rep, index, 3) = "2"
            Case "Cross Slope, Sx"
                CustomColName(Rep, index, 1) = "Cross" & vbCr & "Sl, Sx"
                CustomColName(Rep, index, 2) = UnitSlope
                CustomColName(Rep, index, 3) = "2"
            Case "Curb Length"
                CustomColName(Rep, index, 1) = "Curb" & vbCr & "Length"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            ' The angle unit is the fixed literal "Deg" rather than a unit variable.
            Case "Deflection Angle"
                CustomColName(Rep, index, 1) = "Defl." & vbCr & "Angle"
                CustomColName(Rep, index, 2) = "Deg"
                CustomColName(Rep, index, 3) = "2"
            Case "Depth Dn"
                CustomColName(Rep, index, 1) = "Depth" & vbCr & "Dn"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "Depth Up"
                CustomColName(Rep, index, 1) = "Depth" & vbCr & "Up"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            ' Depth over diameter is a ratio, so slot 2 is Nothing. The "/Dia" part moves to the
            ' header's second line.
            Case "Depth/Dia"
                CustomColName(Rep, index, 1) = "Depth" & vbCr & "/Dia"
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "2"
            Case "Downstream Line No."
                CustomColName(Rep, index, 1) = "DnStrm" & vbCr & "Line No."
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "2"
            ' Drainage area reads UnitAcre, the same variable as "Total Area", and not the
            ' UnitArea used by the Area Up/Dn and grate area items.
            Case "Drainage Area"
                CustomColName(Rep, index, 1) = "Drain" & vbCr & "Area"
                CustomColName(Rep, index, 2) = UnitAcre
                CustomColName(Rep, index, 3) = "2"
            ' Coordinate and elevation items get "2.5" in slot 3 instead of the usual "2".
            Case "Easting, X"
                CustomColName(Rep, index, 1) = "Easting" & vbCr & "X"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2.5"
            ' The "Efficiency" key produces a "Line Eff" header with the literal ratio label
            ' "q/Q". The "Inlet Efficiency" key uses "%" instead.
            Case "Efficiency"
                CustomColName(Rep, index, 1) = "Line" & vbCr & "Eff"
                CustomColName(Rep, index, 2) = "q/Q"
                CustomColName(Rep, index, 3) = "2"
            Case "EGL Dn"
                CustomColName(Rep, index, 1) = "EGL" & vbCr & "Dn"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "EGL Up"
                CustomColName(Rep, index, 1) = "EGL" & vbCr & "Up"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            ' The key is spelled "EGL Junction", while the matching HGL item below uses the key
            ' "HGL Jnct". Each key has to be passed exactly as it is written here.
            Case "EGL Junction"
                CustomColName(Rep, index, 1) = "EGL" & vbCr & "Jnct"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "Energy Loss"
                CustomColName(Rep, index, 1) = "Energy" & vbCr & "Loss"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "Flow Rate"
                CustomColName(Rep, index, 1) = "Flow" & vbCr & "Rate"
                CustomColName(Rep, index, 2) = UnitQ
                CustomColName(Rep, index, 3) = "2"
            Case "Freeboard"
                CustomColName(Rep, index, 1) = "Free-" & vbCr & "board"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            ' Average friction slope reads UnitSlope, while "Line Slope" below uses the literal
            ' "%". The two slope items can therefore show different labels.
            Case "Friction Slope Ave"
                CustomColName(Rep, index, 1) = "Sf" & vbCr & "Ave"
                CustomColName(Rep, index, 2) = UnitSlope
                CustomColName(Rep, index, 3) = "2"
            ' Grate area reads UnitArea, which matches the Area Up/Dn items and differs from the
            ' acre-based drainage area.
            Case "Grate Area"
                CustomColName(Rep, index, 1) = "Grate" & vbCr & "Area"
                CustomColName(Rep, index, 2) = UnitArea
                CustomColName(Rep, index, 3) = "2"
            Case "Grate Length"
                CustomColName(Rep, index, 1) = "Grate" & vbCr & "Len"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "Grate Width"
                CustomColName(Rep, index, 1) = "Grate" & vbCr & "Width"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            ' Ground/rim elevations get "2.5" in slot 3, the same as the easting and northing
            ' coordinates.
            Case "Ground/Rim Elev Dn"
                CustomColName(Rep, index, 1) = "Grnd/Rim" & vbCr & "Elev Dn"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2.5"
            Case "Ground/Rim Elev Up"
                CustomColName(Rep, index, 1) = "Grnd/Rim" & vbCr & "Elev Up"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2.5"
            Case "Gutter Depth"
                CustomColName(Rep, index, 1) = "Gutter" & vbCr & "Depth"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "Gutter Slope"
                CustomColName(Rep, index, 1) = "Gutter" & vbCr & "Slope"
                CustomColName(Rep, index, 2) = UnitSlope
                CustomColName(Rep, index, 3) = "2"
            Case "Gutter Spread"
                CustomColName(Rep, index, 1) = "Gutter" & vbCr & "Spread"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "Gutter Width"
                CustomColName(Rep, index, 1) = "Gutter" & vbCr & "Width"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "HGL Dn"
                CustomColName(Rep, index, 1) = "HGL" & vbCr & "Dn"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "HGL Up"
                CustomColName(Rep, index, 1) = "HGL" & vbCr & "Up"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            ' The HGL junction and hydraulic-jump items get "2.25" in slot 3, which sits between
            ' the common "2" and the "2.5" used for elevations.
            Case "HGL Jnct"
                CustomColName(Rep, index, 1) = "HGL" & vbCr & "Junct"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2.25"
            Case "HGL Jump Up"
                CustomColName(Rep, index, 1) = "HGL Jmp" & vbCr & "Up"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2.25"
            Case "HGL Jump Dn"
                CustomColName(Rep, index, 1) = "HGL Jmp" & vbCr & "Dn"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2.25"
            ' The incremental CxA carries no unit label. Its key is "Incr CxA", while the total
            ' item uses the key "Total CxA" and the header text "C x A".
            Case "Incr CxA"
                CustomColName(Rep, index, 1) = "Incr" & vbCr & "CxA"
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "2"
            ' Incremental flow reads UnitQ like every other Q item.
            Case "Incr Q"
                CustomColName(Rep, index, 1) = "Incr" & vbCr & "Q"
                CustomColName(Rep, index, 2) = UnitQ
                CustomColName(Rep, index, 3) = "2"
            Case "Inlet Depth"
                CustomColName(Rep, index, 1) = "Inlet" & vbCr & "Depth"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "Inlet Efficiency"
                CustomColName(Rep, index, 1) = "Inlet" & vbCr & "Eff"
                CustomColName(Rep, index, 2) = "%"
                CustomColName(Rep, index, 3) = "2"
            ' The inlet identifier items get "2.5" in slot 3, which is smaller than the "4" used
            ' by the "Area Id", "Line ID" and "Runoff Id" items.
            Case "Inlet ID"
                CustomColName(Rep, index, 1) = "Inlet" & vbCr & "ID"
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "2.5"
            Case "Inlet ID DnStr"
                CustomColName(Rep, index, 1) = "Inlet ID" & vbCr & "DownStr"
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "2.5"
            ' Inlet location has no unit label.
            Case "Inlet Location"
                CustomColName(Rep, index, 1) = "Inlet" & vbCr & "Loc"
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "2"
            Case "Inlet Lt"
                CustomColName(Rep, index, 1) = "Inlet" & vbCr & "Lt"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "Inlet Spread"
                CustomColName(Rep, index, 1) = "Inlet" & vbCr & "Spread"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            ' Time items use the literal "min" rather than a unit variable, and that includes
            ' inlet time, pipe travel time and Tc.
            Case "Inlet Time"
                CustomColName(Rep, index, 1) = "Inlet" & vbCr & "Time"
                CustomColName(Rep, index, 2) = "min"
                CustomColName(Rep, index, 3) = "2"
            ' System and inlet intensity both read UnitIntensity. Their headers use a lowercase
            ' "i" on the first line.
            Case "Intensity System"
                CustomColName(Rep, index, 1) = "i" & vbCr & "Syst"
                CustomColName(Rep, index, 2) = UnitIntensity
                CustomColName(Rep, index, 3) = "2"
            Case "Intensity Inlet"
                CustomColName(Rep, index, 1) = "i" & vbCr & "Inlet"
                CustomColName(Rep, index, 2) = UnitIntensity
                CustomColName(Rep, index, 3) = "2"
            ' Invert elevations read UnitFeet and keep the usual "2", while ground/rim elevations
            ' get "2.5".
            Case "Invert Dn"
                CustomColName(Rep, index, 1) = "Invert" & vbCr & "Dn"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "Invert Up"
                CustomColName(Rep, index, 1) = "Invert" & vbCr & "Up"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            ' Jump length and location both read UnitFeet.
            Case "Jump Len"
                CustomColName(Rep, index, 1) = "Jump" & vbCr & "Len"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "Jump Loc"
                CustomColName(Rep, index, 1) = "Jump" & vbCr & "Loc"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "Junction Type"
                CustomColName(Rep, index, 1) = "Junct" & vbCr & "Type"
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "2.5"
            ' A known flow reads UnitQ.
            Case "Known Q"
                CustomColName(Rep, index, 1) = "Known" & vbCr & "Q"
                CustomColName(Rep, index, 2) = UnitQ
                CustomColName(Rep, index, 3) = "2"
            ' "Line ID" and "Line ID Wide" produce the same header and no unit. The only
            ' difference between them is the third value, "4" here and "6" for the wide key, and
            ' "6" is the largest in the table.
            Case "Line ID"
                CustomColName(Rep, index, 1) = "Line" & vbCr & "ID"
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "4"
            Case "Line ID Wide"
                CustomColName(Rep, index, 1) = "Line" & vbCr & "ID"
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "6"
            Case "Line Length"
                CustomColName(Rep, index, 1) = "Line" & vbCr & "Length"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            ' The line number has no unit and keeps "2", unlike the "Line ID" items above it.
            Case "Line No."
                CustomColName(Rep, index, 1) = "Line" & vbCr & "No."
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "2"
            ' Line size reads UnitIn, as do rise, span, throat height, local depression, weir
            ' depth and the riprap D50 and apron depth items.
            Case "Line Size"
                CustomColName(Rep, index, 1) = "Line" & vbCr & "Size"
                CustomColName(Rep, index, 2) = UnitIn
                CustomColName(Rep, index, 3) = "2"
            ' Line slope is labelled with the literal "%", not UnitSlope.
            Case "Line Slope"
                CustomColName(Rep, index, 1) = "Line" & vbCr & "Slope"
                CustomColName(Rep, index, 2) = "%"
                CustomColName(Rep, index, 3) = "2"
            Case "Line Type"
                CustomColName(Rep, index, 1) = "Line" & vbCr & "Type"
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "2"
            Case "Local Depression"
                CustomColName(Rep, index, 1) = "Local" & vbCr & "Depr"
                CustomColName(Rep, index, 2) = UnitIn
                CustomColName(Rep, index, 3) = "2"
            ' Manning's n values for gutter and pipe carry no unit label.
            Case "Mannings n Gutter"
                CustomColName(Rep, index, 1) = "n-value" & vbCr & "Gutter"
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "2"
            Case "Mannings n Pipe"
                CustomColName(Rep, index, 1) = "n-value" & vbCr & "Pipe"
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "2"
            Case "Minor Loss"
                CustomColName(Rep, index, 1) = "Minor" & vbCr & "Loss"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            ' "Northing, Y" is a separate key from "Y" at the end of the table. The two give
            ' different headers ("Northing"/"Y" against "Y"/"Coord") and different third values,
            ' "2.5" against "3.25".
            Case "Northing, Y"
                CustomColName(Rep, index, 1) = "Northing" & vbCr & "Y"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2.5"
            Case "Normal Depth"
                CustomColName(Rep, index, 1) = "Normal" & vbCr & "Depth"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            ' Pipe travel time uses the literal "min".
            Case "Pipe Travel Time"
                CustomColName(Rep, index, 1) = "Pipe" & vbCr & "Travel"
                CustomColName(Rep, index, 2) = "min"
                CustomColName(Rep, index, 3) = "2"
            ' The bypass, captured, carryover and total Q items all read UnitQ.
            Case "Q Bypass"
                CustomColName(Rep, index, 1) = "Q" & vbCr & "Bypass"
                CustomColName(Rep, index, 2) = UnitQ
                CustomColName(Rep, index, 3) = "2"
            Case "Q Captured"
                CustomColName(Rep, index, 1) = "Q" & vbCr & "Capt"
                CustomColName(Rep, index, 2) = UnitQ
                CustomColName(Rep, index, 3) = "2"
            Case "Q Carryover"
                CustomColName(Rep, index, 1) = "Q" & vbCr & "Carry"
                CustomColName(Rep, index, 2) = UnitQ
                CustomColName(Rep, index, 3) = "2"
            Case "Q Total"
                CustomColName(Rep, index, 1) = "Q" & vbCr & "Total"
                CustomColName(Rep, index, 2) = UnitQ
                CustomColName(Rep, index, 3) = "2"
            ' The riprap class puts the literal "FHWA" in the unit slot, so that slot holds a
            ' label rather than a measurement unit.
            Case "Riprap FHWA Class"
                CustomColName(Rep, index, 1) = "Riprap" & vbCr & "Class"
                CustomColName(Rep, index, 2) = "FHWA"
                CustomColName(Rep, index, 3) = "2"
            Case "Riprap D50 Rock Size"
                CustomColName(Rep, index, 1) = "Riprap" & vbCr & "D50"
                CustomColName(Rep, index, 2) = UnitIn
                CustomColName(Rep, index, 3) = "2"
            ' Riprap apron depth reads UnitIn, while apron length below reads UnitFeet.
            Case "Riprap Apron Depth"
                CustomColName(Rep, index, 1) = "Riprap" & vbCr & "Depth"
                CustomColName(Rep, index, 2) = UnitIn
                CustomColName(Rep, index, 3) = "2"
            Case "Riprap Apron Length"
                CustomColName(Rep, index, 1) = "Riprap" & vbCr & "Length"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            ' Riprap velocity reads UnitVel, the same as the velocity items further down.
            Case "Riprap Velocity"
                CustomColName(Rep, index, 1) = "Riprap" & vbCr & "Vel"
                CustomColName(Rep, index, 2) = UnitVel
                CustomColName(Rep, index, 3) = "2"
            ' The "Rise" and "Span" keys both get a "Line" first header line and read UnitIn.
            Case "Rise"
                CustomColName(Rep, index, 1) = "Line" & vbCr & "Rise"
                CustomColName(Rep, index, 2) = UnitIn
                CustomColName(Rep, index, 3) = "2"
            ' The runoff identifier gets "4", the same as "Area Id" and "Line ID".
            Case "Runoff Id"
                CustomColName(Rep, index, 1) = "Runoff" & vbCr & "ID"
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "4"
            ' The runoff coefficient uses the literal "C" as its label.
            Case "Runoff Coeff.(C)"
                CustomColName(Rep, index, 1) = "Runoff" & vbCr & "Coeff"
                CustomColName(Rep, index, 2) = "C"
                CustomColName(Rep, index, 3) = "2"
            Case "Span"
                CustomColName(Rep, index, 1) = "Line" & vbCr & "Span"
                CustomColName(Rep, index, 2) = UnitIn
                CustomColName(Rep, index, 3) = "2"
            ' Two keys, "Tc System" and "Tc", lead to the same output, so either key gives the "Tc
            ' System" header.
            Case "Tc System", "Tc"
                CustomColName(Rep, index, 1) = "Tc" & vbCr & "System"
                CustomColName(Rep, index, 2) = "min"
                CustomColName(Rep, index, 3) = "2"
            Case "Throat Ht"
                CustomColName(Rep, index, 1) = "Throat" & vbCr & "Height"
                CustomColName(Rep, index, 2) = UnitIn
                CustomColName(Rep, index, 3) = "2"
            ' The "To Line" reference has no unit.
            Case "To Line"
                CustomColName(Rep, index, 1) = "To" & vbCr & "Line"
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "2"
            Case "Total Area"
                CustomColName(Rep, index, 1) = "Total" & vbCr & "Area"
                CustomColName(Rep, index, 2) = UnitAcre
                CustomColName(Rep, index, 3) = "2"
            ' The total CxA header text is "C x A", which differs from the key, and it has no
            ' unit.
            Case "Total CxA"
                CustomColName(Rep, index, 1) = "Total" & vbCr & "C x A"
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "2"
            Case "Total Runoff"
                CustomColName(Rep, index, 1) = "Total" & vbCr & "Runoff"
                CustomColName(Rep, index, 2) = UnitQ
                CustomColName(Rep, index, 3) = "2"
            ' Average, downstream, upstream and normal velocities all read UnitVel.
            Case "Velocity Ave"
                CustomColName(Rep, index, 1) = "Vel" & vbCr & "Ave"
                CustomColName(Rep, index, 2) = UnitVel
                CustomColName(Rep, index, 3) = "2"
            Case "Velocity Dn"
                CustomColName(Rep, index, 1) = "Vel" & vbCr & "Dn"
                CustomColName(Rep, index, 2) = UnitVel
                CustomColName(Rep, index, 3) = "2"
            ' The velocity factor is a ratio with the literal label "v/V".
            Case "Velocity Factor"
                CustomColName(Rep, index, 1) = "Vel" & vbCr & "Factor"
                CustomColName(Rep, index, 2) = "v/V"
                CustomColName(Rep, index, 3) = "2"
            ' Full-flow velocity gets "2.25" in slot 3, while the other velocity items keep "2".
            Case "Velocity Full"
                CustomColName(Rep, index, 1) = "Velocity" & vbCr & "Full Flow"
                CustomColName(Rep, index, 2) = UnitVel
                CustomColName(Rep, index, 3) = "2.25"
            ' Velocity heads read UnitFeet, not UnitVel, and that includes the jump variants
            ' below.
            Case "Velocity Head Dn"
                CustomColName(Rep, index, 1) = "Vel Hd" & vbCr & "Dn"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "Velocity Head Up"
                CustomColName(Rep, index, 1) = "Vel Hd" & vbCr & "Up"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            Case "Vel Head Jump Up"
                CustomColName(Rep, index, 1) = "Vel Hd" & vbCr & "Jmp Up"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2.25"
            Case "Vel Head Jump Dn"
                CustomColName(Rep, index, 1) = "Vel Hd" & vbCr & "Jmp Dn"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2.25"
            Case "Velocity Normal"
                CustomColName(Rep, index, 1) = "Vel" & vbCr & "Normal"
                CustomColName(Rep, index, 2) = UnitVel
                CustomColName(Rep, index, 3) = "2"
            Case "Velocity Up"
                CustomColName(Rep, index, 1) = "Vel" & vbCr & "Up"
                CustomColName(Rep, index, 2) = UnitVel
                CustomColName(Rep, index, 3) = "2"
            ' Weir depth reads UnitIn, while weir elevation and weir length read UnitFeet.
            Case "Weir Depth"
                CustomColName(Rep, index, 1) = "Weir" & vbCr & "Depth"
                CustomColName(Rep, index, 2) = UnitIn
                CustomColName(Rep, index, 3) = "2"
            Case "Weir Elev"
                CustomColName(Rep, index, 1) = "Weir" & vbCr & "Elev"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            ' Weir flow reads UnitQ.
            Case "Weir Flow"
                CustomColName(Rep, index, 1) = "Weir" & vbCr & "Flow"
                CustomColName(Rep, index, 2) = UnitQ
                CustomColName(Rep, index, 3) = "2"
            Case "Weir Length"
                CustomColName(Rep, index, 1) = "Weir" & vbCr & "Length"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "2"
            ' The bare "X" and "Y" keys get "3.25", which is larger than the "2.5" given to
            ' "Easting, X" and "Northing, Y".
            Case "X"
                CustomColName(Rep, index, 1) = "X" & vbCr & "Coord"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "3.25"
            Case "Y"
                CustomColName(Rep, index, 1) = "Y" & vbCr & "Coord"
                CustomColName(Rep, index, 2) = UnitFeet
                CustomColName(Rep, index, 3) = "3.25"
            ' An unmatched or misspelled key still fills all three slots, with a "Not Found"
            ' header, no unit and "2". No error is raised, and whatever the position held before
            ' is replaced.
            Case Else
                CustomColName(Rep, index, 1) = "Not" & vbCr & "Found"
                CustomColName(Rep, index, 2) = Nothing
                CustomColName(Rep, index, 3) = "2"
        End Select
    End Sub

End Module
