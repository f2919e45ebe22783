''' <summary>
''' How the input channels of the shown device are supervised (frmInputs). None is the value an
''' unset variable holds.
''' </summary>
Friend Enum SuperviseStyles
    'No supervision settings
    None = 0
    'Supervision of the device's own (base) input channels
    Base = 1
    'Supervision on the selected serial card
    Local = 2
End Enum
