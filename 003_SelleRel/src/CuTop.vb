''' <summary>
''' Roadway top types held in TopType(): 0 a constant roadway elevation (TopElev, CrestLength),
''' 1 a varied profile (TopStaEl, edited in DefineRoadway). The combo box CulvTopType lists them
''' in this order.
''' </summary>
Friend Enum CuTop
    Constant = 0
    Profile = 1
End Enum
