''' <summary>How long (seconds) the saving of a composed letter's rows may wait: button1 is the save buttons' 15.</summary>
Public Enum EditableModes
    button1 = 15
End Enum
