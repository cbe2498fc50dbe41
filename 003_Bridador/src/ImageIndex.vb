''' <summary>
''' Positions, in the image list of the outline tree, of the icons that are referred to by name.
''' Each is followed by the resource picture it shows. The icons at 0 to 99 are referred to by
''' number.
''' </summary>
Friend Enum ImageIndex
    Displacement = 100          'displacement
    ElectricCurrent = 101       'electric_current
    Radiation = 102             'radiation
    Robin = 103                 'robin
    Velocities = 104            'velocity
    StressLinearization = 105   'StressLinearization
    NamedSelection = 106        'FolderNamedSelections
    SpThermalExt = 107          'contact_conductance
    ElementAxes = 108           'element_axes
    Assembly = 109              'GeometryAssembly
    AssemblyInvisible = 110     'GeometryAssemblyDotted
    Moment = 111                'moment
    LoadsOffsets = 112          'element_offset
    PropertyAcoustic = 113      'fluid_pressure
    PartImage = 114             'TableResults
    Pressure = 115              'pressure
    ElasticSupport = 116        'elastic_support
    PinnedSupport = 117         'pinned_support
    NodeTemperature = 118       'node_temperature
End Enum
