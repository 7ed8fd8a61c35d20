''' <summary>
''' Add new members before MAX_VALUE so it stays equal to the member count, now 4.
''' </summary>
Public Enum ConnectionType
    Online365
    OnPremises
    OnPremisesWin
    OnPremisesIFD

    ''' <summary>
    ''' defines the number of Enum <see cref="ConnectionType"/>
    ''' </summary>
    MAX_VALUE
End Enum
