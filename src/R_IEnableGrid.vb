''' <summary>
''' to Enable /Disabled grid view action control in UI
''' </summary>
Friend Interface R_IEnableGridViewColumn
    ''' <summary>
    ''' To Enable /Disable Add acction in UIGrid Does'nt affect entity(bussiness Object)
    ''' </summary>
    Property R_EnableADD() As Boolean
    ''' <summary>
    ''' To Enable /Disable Edit acction in UIGrid Does'nt affect entity(bussiness Object)
    ''' </summary>
    Property R_EnableEDIT() As Boolean
End Interface

''' <summary>
''' Conductor enable EDIT,ADD,Other Action in Conductor Bussiness Object 
''' </summary>
Friend Interface R_IEnableConductor
    ''' <summary>
    ''' R_EnableADD and R_EnableEDIT share names with R_IEnableGridViewColumn. A class implementing
    ''' both interfaces must bind each through separate Implements clauses.
    ''' </summary>
    Property R_ConductorSource() As R_Conductor
    Property R_ConductorGridSource() As R_ConductorGrid
    ''' <summary>
    ''' To Enable/Disabled Add Action on Bussiness Object(Conductor)
    ''' </summary>
    Property R_EnableADD() As Boolean
    ''' <summary>
    ''' To Enable/Disabled Edit Action on Bussiness Object(Conductor)
    ''' </summary>
    Property R_EnableEDIT() As Boolean
    ''' <summary>
    ''' To Enable/Disabled Aother Action on Bussiness Object(Conductor)
    ''' </summary>
    Property R_EnableOTHER() As Boolean
    ''' <summary>
    ''' To Determined Conductor Has data or Not 
    ''' </summary>
    Property R_EnableHASDATA() As Boolean
End Interface
